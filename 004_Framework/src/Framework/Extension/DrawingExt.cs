/*
 * Extension methods that scale System.Drawing points, sizes and rectangles, and WinForms Padding,
 * by separate X and Y factors, and that resize a rectangle in proportion when its container
 * changes size. Each ScaleBy multiplies horizontal values by scale.X and vertical values by
 * scale.Y; the rectangle versions are built from the point and size versions. Every Scale overload
 * takes some mix of Rectangle/RectangleF and Size/SizeF and uses casts to pass its arguments on
 * until the call reaches the RectangleF/SizeF/SizeF overload, the only one that does the
 * arithmetic. The class holds no state, and each method returns a new struct value.
 */
#region Using
using System;
using System.Runtime.CompilerServices;
using System.Drawing;
using System.Windows.Forms;
#endregion 

namespace Framework.Extension
{
    public static class DrawingExt
    {
        /// <summary>
        /// 将point在平面内按照scale缩放
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static PointF ScaleBy(this PointF point, PointF scale)
        {
            return new PointF(point.X * scale.X, point.Y * scale.Y);
        }


        /// <summary>
        /// 将SizeF在平面内按照scale缩放
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static SizeF ScaleBy(this SizeF size, PointF scale)
        {
            return new SizeF(size.Width * scale.X, size.Height * scale.Y);
        }

        /// <summary>
        /// 将RectangleF在平面内按照scale缩放
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static RectangleF ScaleBy(this RectangleF rectangle, PointF scale)
        {
            // The location is scaled as well, so the rectangle moves towards or away from the
            // origin. For example, (10,10,20,20) scaled by (2,2) becomes (20,20,40,40).
            return new RectangleF(rectangle.Location.ScaleBy(scale), rectangle.Size.ScaleBy(scale));
        }

        /// <summary>
        /// 将RectangleF在平面内按照scale缩放,xy值不改变
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static RectangleF ScaleByNoMove(this RectangleF rectangle, PointF scale)
        {
            // Only the size changes, so the top-left corner stays put while the rectangle grows or
            // shrinks.
            return new RectangleF(rectangle.Location, rectangle.Size.ScaleBy(scale));
        }
        
        /// <summary>
        /// 将Padding在平面内按照scale缩放
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Padding ScaleBy(this Padding padding, PointF scale)
        {
            // Math.Ceiling rounds each side up to a whole pixel, so a positive result is never
            // smaller than the exact value. For example, Left 5 with scale.X 1.5 gives 7.5, which
            // becomes 8. Convert.ToInt32 throws OverflowException if the result falls outside the
            // int range.
            return new Padding(Convert.ToInt32(Math.Ceiling(padding.Left * scale.X)), Convert.ToInt32(Math.Ceiling(padding.Top * scale.Y)), Convert.ToInt32(Math.Ceiling(padding.Right * scale.X)), Convert.ToInt32(Math.Ceiling(padding.Bottom * scale.Y)));
        }

        /// <summary>
        /// 根据新的容器尺寸大小对目标矩形进行缩放
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static RectangleF Scale(this Rectangle rectangle, Size oldContainerSize, Size newContainerSize)
        {
            // The cast to SizeF sends this call through the SizeF/Size overload, which converts the
            // new size in turn.
            return Scale(rectangle, (SizeF)oldContainerSize, newContainerSize);
        }

        /// <summary>
        /// 根据新的容器尺寸大小对目标矩形进行缩放
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static RectangleF Scale(this Rectangle rectangle, SizeF oldContainerSize, Size newContainerSize)
        {
            // The cast is what moves the call on to a different overload. Without it, this method
            // would call itself with no end.
            return Scale(rectangle, oldContainerSize, (SizeF)newContainerSize);
        }

       

        /// <summary>
        /// 根据新的容器尺寸大小对目标矩形进行缩放
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static RectangleF Scale(this Rectangle rectangle, Size oldContainerSize, SizeF newContainerSize)
        {
            // Both casts send the call to the Rectangle/SizeF/SizeF overload; without them this
            // method would call itself.
            return Scale(rectangle, (SizeF)oldContainerSize, (SizeF)newContainerSize);
        }



        /// <summary>
        /// 根据新的容器尺寸大小对目标矩形进行缩放
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static RectangleF Scale(this Rectangle rectangle, SizeF oldContainerSize, SizeF newContainerSize)
        {
            // The cast to RectangleF selects the overload that does the arithmetic. Without the
            // cast, this call would resolve to this same method and recurse.
            return Scale((RectangleF)rectangle, oldContainerSize, newContainerSize);
        }



        /// <summary>
        /// 根据新的容器尺寸大小对目标矩形进行缩放
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static RectangleF Scale(this RectangleF rectangle, Size oldContainerSize, Size newContainerSize)
        {
            return Scale(rectangle, (SizeF)oldContainerSize, (SizeF)newContainerSize);
        }

        /// <summary>
        /// 根据新的容器尺寸大小对目标矩形进行缩放
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static RectangleF Scale(this RectangleF rectangle, SizeF oldContainerSize, Size newContainerSize)
        {
            return Scale(rectangle, oldContainerSize, (SizeF)newContainerSize);
        }

        /// <summary>
        /// 根据新的容器尺寸大小对目标矩形进行缩放
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static RectangleF Scale(this RectangleF rectangle, Size oldContainerSize, SizeF newContainerSize)
        {
            return Scale(rectangle, (SizeF)oldContainerSize, newContainerSize);
        }

        /// <summary>
        /// 根据新的容器尺寸大小对目标矩形进行缩放
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static RectangleF Scale(this RectangleF rectangle, SizeF oldContainerSize, SizeF newContainerSize)
        {
            float widthMultiple;
            float heightMultiple;
            // The six dimensions are multiplied together so that one test catches a zero in any of
            // them. Otherwise a zero old container would make the division below produce Infinity
            // or NaN.
            if (!MathExt.ApproxEquals(rectangle.Width * rectangle.Height * oldContainerSize.Width * oldContainerSize.Height * newContainerSize.Width * newContainerSize.Height, 0f))
            {
                // The two ratios are worked out separately, so the aspect ratio is not preserved.
                // For example, a rectangle (10,20,30,40) with an old container of 100x200 and a
                // new one of 200x100 gives ratios 2 and 0.5. The result is (20,10,60,20).
                widthMultiple = newContainerSize.Width / oldContainerSize.Width;
                heightMultiple = newContainerSize.Height / oldContainerSize.Height;
                RectangleF newRectangle = new RectangleF();
                newRectangle.X = rectangle.X * widthMultiple;
                newRectangle.Y = rectangle.Y * heightMultiple;
                newRectangle.Width = rectangle.Width * widthMultiple;
                newRectangle.Height = rectangle.Height * heightMultiple;
                return newRectangle;
            }
            else
            {
                // When the product counts as zero, the input is returned unscaled rather than
                // collapsed or filled with NaN.
                return rectangle;
            }
        }
    }
}
