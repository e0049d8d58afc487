/*
 * Drawing helpers for WinForms painting, written as extension methods on Graphics, Control and the
 * rectangle types. Every rounded shape comes from the RectangleF/ArcRadiusF overload of
 * CreateRoundPath, and the other overloads convert their arguments into it. DrawRoundRectangle
 * calls it several times while shrinking one working rectangle through the shadow, background,
 * border and inner border. The static constructor looks up non-public System.Drawing members once;
 * DrawImage reads native handles through them to call the GDI+ flat API directly and report its
 * status through Graphics. Other members centre or fit images, push a bitmap into a layered window
 * through Win32, and binary-search a font size for a target text width.
 */
namespace Framework.Extension
{
    using System;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Drawing.Imaging;
    using System.Linq;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;

    using Framework.NativeMethod;

    public static class GraphicsExt
    {
        /// <summary>
        /// Reflection handles are filled once by the static constructor and only read afterwards.
        /// DrawImage depends on the graphics, image and image-attributes fields and on
        /// CheckErrorStatus.
        /// </summary>
        private static readonly MethodInfo CheckErrorStatusMethod;
        private static readonly FieldInfo GraphicsNativeFieldInfo;
        private static readonly FieldInfo FontNativeFieldInfo;
        private static readonly FieldInfo BrushNativeFieldInfo;
        private static readonly FieldInfo MatrixNativeFieldInfo;
        private static readonly FieldInfo ImageNativeFieldInfo;
        private static readonly FieldInfo ImageAttributesNativeFieldInfo;

        #region 静态构造器

        /// <summary>
        ///     初始化<see cref="GraphicsExt"/>类的静态成员。
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        static GraphicsExt()
        {
            // Each lookup names a non-public member of the System.Drawing implementation.
            // GetMethod and GetField return null when the loaded assembly has no member by that
            // name, and the matching field then stays null.
            CheckErrorStatusMethod = typeof(Graphics).GetMethod("CheckErrorStatus", BindingFlags.Instance | BindingFlags.NonPublic);
            GraphicsNativeFieldInfo = typeof(Graphics).GetField("nativeGraphics", BindingFlags.Instance | BindingFlags.NonPublic);
            FontNativeFieldInfo = typeof(Font).GetField("nativeFont", BindingFlags.Instance | BindingFlags.NonPublic);
            BrushNativeFieldInfo = typeof(Brush).GetField("nativeBrush", BindingFlags.Instance | BindingFlags.NonPublic);
            MatrixNativeFieldInfo = typeof(Matrix).GetField("nativeMatrix", BindingFlags.Instance | BindingFlags.NonPublic);
            ImageNativeFieldInfo = typeof(Image).GetField("nativeImage", BindingFlags.Instance | BindingFlags.NonPublic);
            ImageAttributesNativeFieldInfo = typeof(ImageAttributes).GetField("nativeImageAttributes", BindingFlags.Instance | BindingFlags.NonPublic);
        }

        #endregion

        /// <summary>
        /// Paints up to four layers in a fixed order: shadow ring, background fill, border and
        /// inner border, each switched on by its own Draw flag. Each layer shrinks renderRect so
        /// the next one sits inside it. Nothing is drawn for a null Graphics or an empty rectangle.
        /// Pens and brushes from arg are cloned, and only the clones are disposed, so the caller
        /// keeps ownership of the originals.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void DrawRoundRectangle(
            this Graphics g,
            RoundRectangleArgs arg)
        {
            if (g == null || arg.Rectangle.IsEmpty)
            {
                return;
            }

            // A scale of zero or below counts as 1, so the inflate amounts and path sizes below
            // never collapse or flip sign.
            arg.ScaleX = arg.ScaleX <= 0f ? 1f : arg.ScaleX;
            arg.ScaleY = arg.ScaleY <= 0f ? 1f : arg.ScaleY;
            var renderRect = arg.Rectangle;
            // Fills run with PixelOffsetMode.Half, which shifts pixel centres by half a pixel. The
            // caller's mode is saved here and put back before the borders are stroked.
            var lastPixelOffsetMode = g.PixelOffsetMode;
            g.PixelOffsetMode = PixelOffsetMode.Half;

            if (arg.DrawShadow)
            {
                // The shadow is a ring. The outer path covers the whole rectangle, and the inner
                // one is the rectangle shrunk by ShadowWidth on every side, scaled per axis.
                var innerRect = renderRect;
                innerRect.Inflate(-arg.ShadowWidth * arg.ScaleX, -arg.ShadowWidth * arg.ScaleY);
                // Outer corner radii are the base radii times RadiusFactor (1 when RadiusFactor is
                // not positive) plus ShadowWidth, so the outer curve follows the inner one at the
                // shadow's distance. With radius 4, RadiusFactor 0 and ShadowWidth 5, the outer
                // corners get radius 9 around inner corners of radius 4.
                using (var shadowGraphicsPath = renderRect.CreateRoundPath(
                    new ArcRadiusF(
                        arg.CornerRadius.LeftTop * (arg.RadiusFactor <= 0 ? 1 : arg.RadiusFactor) + arg.ShadowWidth,
                        arg.CornerRadius.RightTop * (arg.RadiusFactor <= 0 ? 1 : arg.RadiusFactor) + arg.ShadowWidth,
                        arg.CornerRadius.LeftBottom * (arg.RadiusFactor <= 0 ? 1 : arg.RadiusFactor) + arg.ShadowWidth,
                        arg.CornerRadius.RightBottom * (arg.RadiusFactor <= 0 ? 1 : arg.RadiusFactor) + arg.ShadowWidth),
                    arg.ScaleX,
                    arg.ScaleY))
                using (var innerGraphicsPath = innerRect.CreateRoundPath(arg.CornerRadius, arg.ScaleX, arg.ScaleY))
                using (var region = new Region(shadowGraphicsPath))
                {
                    // Removing the inner shape leaves only the band between the two paths, so the
                    // gradient never paints under the background.
                    region.Exclude(innerGraphicsPath);

                    // FocusScales shrinks the brush's solid centre by the shadow band on each
                    // axis. For a 100×60 rectangle and ShadowWidth 5 they are 0.9 and about 0.833,
                    // so the colour change happens across the ring.
                    var backgroundPathGradientBrush = new PathGradientBrush(shadowGraphicsPath)
                                                          {
                                                              CenterPoint = new PointF(
                                                                  renderRect.X + renderRect.Width / 2f,
                                                                  renderRect.Y + renderRect.Height / 2f),
                                                              FocusScales = new PointF(
                                                                  1f - 2f * arg.ShadowWidth / renderRect.Width,
                                                                  1f - 2f * arg.ShadowWidth / renderRect.Height)
                                                          };
                    // In a PathGradientBrush blend, position 0 is the path boundary and 1 is the
                    // centre. ShadowColorOuter therefore sits on the outer edge and fades to
                    // ShadowColorInner toward the inside.
                    var cb = new ColorBlend
                                 {
                                     Positions = new[] { 0f, 1f },
                                     Colors = new[] { arg.ShadowColorOuter, arg.ShadowColorInner }
                                 };
                    backgroundPathGradientBrush.InterpolationColors = cb;

                    using (backgroundPathGradientBrush)
                    {
                        g.FillRegion(backgroundPathGradientBrush, region);
                    }
                }

                // Background and borders then start inside the shadow band.
                renderRect.Inflate(-arg.ShadowWidth * arg.ScaleX, -arg.ShadowWidth * arg.ScaleY);
            }

            if (arg.DrawBackground)
            {
                // Cloning leaves arg.BackgroundBrush untouched and gives this method a brush it
                // can dispose. If the clone is not a Brush, the as cast yields null, using accepts
                // null, and the fill is skipped.
                var backgroundBrush = arg.BackgroundBrush.Clone() as Brush;
                using (backgroundBrush)
                {
                    if (backgroundBrush != null)
                    {
                        using (var graphicsPath = renderRect.CreateRoundPath(arg.CornerRadius, arg.ScaleX, arg.ScaleY))
                        {
                            g.FillPath(backgroundBrush, graphicsPath);
                        }
                    }
                }
            }

            // Borders are stroked under the caller's own pixel offset mode, while the fills above
            // used Half.
            g.PixelOffsetMode = lastPixelOffsetMode;

            if (arg.DrawBorder)
            {
                var borderRadius = arg.CornerRadius;
                // The pen width is scaled by ScaleX only, and that width is used for the vertical
                // edges too.
                var borderWidth = arg.BorderPen.Width * arg.ScaleX;
                // A stroke is centred on its path, so a wide pen would spill half its width
                // outside the rectangle. The rectangle is pulled in and the radii reduced to keep
                // the stroke inside. With width 3 and ScaleX 1, offset is -1, each side moves in
                // by 1.5, and each corner radius drops by 1. Widths of 1 or less are drawn on the
                // rectangle as it is.
                if (borderWidth > 1f)
                {
                    var offset = (1f - borderWidth) / 2f;
                    renderRect.Inflate(offset - arg.ScaleX / 2f, offset - arg.ScaleX / 2f);
                    borderRadius = new ArcRadiusF(
                        borderRadius.LeftTop + offset,
                        borderRadius.RightTop + offset,
                        borderRadius.LeftBottom + offset,
                        borderRadius.RightBottom + offset);
                }

                // The clone gets the scaled width while arg.BorderPen keeps its own. A failed cast
                // leaves null and skips the stroke, as with the brush.
                var borderPen = arg.BorderPen.Clone() as Pen;
                using (borderPen)
                {
                    if (borderPen != null)
                    {
                        borderPen.Width = borderWidth;
                        using (var graphicsPath = renderRect.CreateRoundPath(borderRadius, arg.ScaleX, arg.ScaleY))
                        {
                            g.DrawPath(borderPen, graphicsPath);
                            // Shrinking by the pen width moves the following inner border inward,
                            // so it sits next to this border rather than on top of it.
                            renderRect.Inflate(-borderPen.Width, -borderPen.Width);
                        }
                    }
                }
            }

            // Uses the same geometry as the outer border, applied to the rectangle left after it.
            // The width rule and the worked example above hold here with InnerBorderPen.
            if (arg.DrawInnerBorder)
            {
                var innerBorderRadius = arg.CornerRadius;
                var innerBorderWidth = arg.InnerBorderPen.Width * arg.ScaleX;
                if (innerBorderWidth > 1f)
                {
                    var offset = (1f - innerBorderWidth) / 2f;
                    renderRect.Inflate(offset - arg.ScaleX / 2f, offset - arg.ScaleX / 2f);
                    innerBorderRadius = new ArcRadiusF(
                        innerBorderRadius.LeftTop + offset,
                        innerBorderRadius.RightTop + offset,
                        innerBorderRadius.LeftBottom + offset,
                        innerBorderRadius.RightBottom + offset);
                }

                var innerBorderPen = arg.InnerBorderPen.Clone() as Pen;
                using (innerBorderPen)
                {
                    if (innerBorderPen != null)
                    {
                        innerBorderPen.Width = innerBorderWidth;
                        using (var graphicsPath = renderRect.CreateRoundPath(innerBorderRadius, arg.ScaleX, arg.ScaleY))
                        {
                            g.DrawPath(innerBorderPen, graphicsPath);
                            renderRect.Inflate(-innerBorderPen.Width, -innerBorderPen.Width);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The convenience overloads only convert their arguments: Rectangle to RectangleF, an int
        /// or float radius to an ArcRadiusF, and ArcRadius to ArcRadiusF by cast. They then call
        /// the RectangleF/ArcRadiusF overload that builds the path. The returned GraphicsPath
        /// belongs to the caller, who must dispose it.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static GraphicsPath CreateRoundPath(this Rectangle rectangle, int allRadius, float scaleX = 1f, float scaleY = 1f)
        {
            return CreateRoundPath((RectangleF)rectangle, Convert.ToSingle(allRadius), scaleX, scaleY);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static GraphicsPath CreateRoundPath(this Rectangle rectangle, ArcRadius arcRadius, float scaleX = 1f, float scaleY = 1f)
        {
            return CreateRoundPath(rectangle, (ArcRadiusF)arcRadius, scaleX, scaleY);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static GraphicsPath CreateRoundPath(this Rectangle rectangle, ArcRadiusF arcRadius, float scaleX = 1f, float scaleY = 1f)
        {
            return CreateRoundPath((RectangleF)rectangle, arcRadius, scaleX, scaleY);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static GraphicsPath CreateRoundPath(this RectangleF rectangle, float allRadius, float scaleX = 1f, float scaleY = 1f)
        {
            return CreateRoundPath(rectangle, new ArcRadiusF(allRadius), scaleX, scaleY);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static GraphicsPath CreateRoundPath(this RectangleF rectangle, ArcRadius arcRadius, float scaleX = 1f, float scaleY = 1f)
        {
            return CreateRoundPath(rectangle, (ArcRadiusF)arcRadius, scaleX, scaleY);
        }

        /// <summary>
        /// Builds the outline clockwise from the top-left corner: corner, top edge, top-right
        /// corner, right edge and so on, ending with CloseFigure. GraphicsPath joins each new
        /// segment to the end of the previous one, so edges need not touch the arcs exactly. An
        /// empty rectangle yields an empty path and an empty radius a plain rectangle; both are
        /// still new paths the caller must dispose.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static GraphicsPath CreateRoundPath(this RectangleF rectangle, ArcRadiusF arcRadius, float scaleX = 1f, float scaleY = 1f)
        {
            var graphicsPath = new GraphicsPath();
            if (rectangle.IsEmpty)
            {
                return graphicsPath;
            }

            if (arcRadius.IsEmpty)
            {
                graphicsPath.AddRectangle(rectangle);
                return graphicsPath;
            }

            // Each corner radius goes through MathExt.Clamp with a floor of 0 before the tests
            // below decide which corners are rounded.
            arcRadius = new ArcRadiusF(
                MathExt.Clamp(arcRadius.LeftTop, 0f, float.MaxValue),
                MathExt.Clamp(arcRadius.RightTop, 0f, float.MaxValue),
                MathExt.Clamp(arcRadius.LeftBottom, 0f, float.MaxValue),
                MathExt.Clamp(arcRadius.RightBottom, 0f, float.MaxValue));
            // As in DrawRoundRectangle, a non-positive scale counts as 1. Radii are multiplied by
            // scaleX horizontally and by scaleY vertically, so unequal scales give elliptical
            // corners.
            scaleX = scaleX <= 0 ? 1 : scaleX;
            scaleY = scaleY <= 0 ? 1 : scaleY;

            // A corner radius above 1.99999 gets a quarter arc whose bounding box is twice the
            // radius on each axis. A smaller positive radius adds a zero-length line at the
            // corner, leaving it square, and a zero radius adds nothing so the edges meet
            // directly. For rectangle (0, 0, 100, 50) with radius 10, the top-left arc box is (0,
            // 0, 20, 20), sweeping from 180° to 270°.
            if (arcRadius.LeftTop > 0f)
            {
                if (arcRadius.LeftTop > 1.99999f)
                {
                    graphicsPath.AddArc(rectangle.Left, rectangle.Top, arcRadius.LeftTop * 2 * scaleX, arcRadius.LeftTop * 2 * scaleY, 180, 90);
                }
                else
                {
                    graphicsPath.AddLine(rectangle.Left, rectangle.Top, rectangle.Left, rectangle.Top);
                }
            }

            // The top edge runs between the tangent points of the two top corners. In the example
            // above, it goes from (10, 0) to (90, 0).
            graphicsPath.AddLine(
                new PointF(rectangle.Left + arcRadius.LeftTop * scaleX, rectangle.Top),
                new PointF(rectangle.Right - arcRadius.RightTop * scaleX, rectangle.Top));

            if (arcRadius.RightTop > 0f)
            {
                if (arcRadius.RightTop > 1.99999f)
                {
                    // The top-right arc starts at 270°, the top of its box, and sweeps 90° down to
                    // the right edge.
                    graphicsPath.AddArc(
                        rectangle.Right - arcRadius.RightTop * 2 * scaleX,
                        rectangle.Top,
                        arcRadius.RightTop * 2 * scaleX,
                        arcRadius.RightTop * 2 * scaleY,
                        270, 90);
                }
                else
                {
                    graphicsPath.AddLine(rectangle.Right, rectangle.Top, rectangle.Right, rectangle.Top);
                }
            }

            graphicsPath.AddLine(
                new PointF(rectangle.Right, rectangle.Top + arcRadius.RightTop * scaleY),
                new PointF(rectangle.Right, rectangle.Bottom - arcRadius.RightBottom * scaleY));

            if (arcRadius.RightBottom > 0f)
            {
                if (arcRadius.RightBottom > 1.99999f)
                {
                    // The bottom-right arc sweeps from 0°, its right side, to 90°, its bottom,
                    // continuing clockwise.
                    graphicsPath.AddArc(
                        rectangle.Right - arcRadius.RightBottom * 2 * scaleX,
                        rectangle.Bottom - arcRadius.RightBottom * 2 * scaleY,
                        arcRadius.RightBottom * 2 * scaleX,
                        arcRadius.RightBottom * 2 * scaleY,
                        0, 90);
                }
                else
                {
                    graphicsPath.AddLine(rectangle.Right, rectangle.Bottom, rectangle.Right, rectangle.Bottom);
                }
            }

            graphicsPath.AddLine(
                new PointF(rectangle.Right - arcRadius.RightBottom * scaleX, rectangle.Bottom),
                new PointF(rectangle.Left + arcRadius.LeftBottom * scaleX, rectangle.Bottom));

            if (arcRadius.LeftBottom > 0f)
            {
                if (arcRadius.LeftBottom > 1.99999f)
                {
                    // The bottom-left arc sweeps from 90° to 180°, leaving the path on the left
                    // edge heading up.
                    graphicsPath.AddArc(rectangle.Left, rectangle.Bottom - arcRadius.LeftBottom * 2 * scaleY, arcRadius.LeftBottom * 2 * scaleX, arcRadius.LeftBottom * 2 * scaleY, 90, 90);
                }
                else
                {
                    graphicsPath.AddLine(rectangle.Left, rectangle.Bottom, rectangle.Left, rectangle.Bottom);
                }
            }

            // The left edge climbs back to where the first corner began, and CloseFigure then
            // joins the last point to the first.
            graphicsPath.AddLine(
                new PointF(rectangle.Left, rectangle.Bottom - arcRadius.LeftBottom * scaleY),
                new PointF(rectangle.Left, rectangle.Top + arcRadius.LeftTop * scaleY));

            graphicsPath.CloseFigure();
            return graphicsPath;
        }

        /// <summary>
        ///     将矩形坐标转换为整数坐标
        /// </summary>
        /// <param name="rect">
        ///     矩形
        /// </param>
        /// <param name="x">
        ///     整数x轴方向放大或缩放量
        /// </param>
        /// <param name="y">
        ///     整数y轴方向放大或缩放量
        /// </param>
        /// <returns>
        ///     返回转换后矩形
        /// </returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Rectangle ExpandRect(this RectangleF rect, float x = 0, float y = 0)
        {
            // Grows the rectangle by x and y, then floors the left and top and ceils the right and
            // bottom, so the integer result covers the grown float rectangle. For (0.4, 1.6, 10.2,
            // 5) with x = y = 1: left -0.6 becomes -1, top 0.6 becomes 0, right 11.6 becomes 12
            // and bottom 7.6 becomes 8, giving LTRB(-1, 0, 12, 8). Values outside the int range
            // make Convert.ToInt32 throw OverflowException.
            return Rectangle.FromLTRB(
                Convert.ToInt32(Math.Floor(rect.Left - x)),
                Convert.ToInt32(Math.Floor(rect.Top - y)),
                Convert.ToInt32(Math.Ceiling(rect.Right + x)),
                Convert.ToInt32(Math.Ceiling(rect.Bottom + y)));
        }

        /// <summary>
        ///     使用分层模式更新给定图像,该方法可做到alpha混合
        /// </summary>
        /// <param name="ctrl">
        ///     要更新的控件
        /// </param>
        /// <param name="bitmap">
        ///     要更新的图像
        /// </param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void DrawImageLayered(
            this Control ctrl,
            Bitmap bitmap)
        {
            var bHandle = IntPtr.Zero;
            // Nothing happens unless the control is live and already owns a window handle.
            if (ctrl == null || bitmap == null || !ctrl.IsHandleCreated || ctrl.IsDisposed)
            {
                return;
            }

            IntPtr memHandle = IntPtr.Zero;
            var screenDc = NativeMethods.GetDC(IntPtr.Zero);
            // A memory DC compatible with the screen DC holds the bitmap while UpdateLayeredWindow
            // copies from it.
            var memDc = NativeMethods.CreateCompatibleDC(screenDc);
            try
            {
                var topLeft = new NativeMethods.POINT(0, 0);
                // The position comes from ctrl.Left and ctrl.Top and the size from ctrl.Width and
                // ctrl.Height. The source starts at the bitmap's top-left corner.
                var pnt = new NativeMethods.POINT(ctrl.Left, ctrl.Top);
                var size = new NativeMethods.SIZE(ctrl.Width, ctrl.Height);
                // SourceConstantAlpha 255 adds no extra fade, so only the bitmap's own alpha,
                // applied under ULW_ALPHA, makes pixels transparent.
                var blend = new NativeMethods.BlendFunction
                                {
                                    BlendOp = 0,
                                    BlendFlags = 0,
                                    SourceConstantAlpha = 255,
                                    AlphaFormat = 1
                                };

                // GetHbitmap allocates a new GDI bitmap that this method owns and deletes in the
                // finally block.
                bHandle = bitmap.GetHbitmap(Color.FromArgb(0));
                // SelectObject returns the object the DC held before, which is kept so it can be
                // restored.
                memHandle = NativeMethods.SelectObject(memDc, bHandle);

                NativeMethods.UpdateLayeredWindow(
                    ctrl.Handle,
                    screenDc,
                    ref pnt,
                    ref size,
                    memDc,
                    ref topLeft,
                    0,
                    ref blend,
                    NativeMethods.UpdateLayeredWindowFlags.ULW_ALPHA);
            }
            finally
            {
                // The bitmap is deselected first by selecting the previous object back, because a
                // GDI object still selected into a DC should not be deleted. When GetHbitmap never
                // succeeded, there is nothing to restore or delete.
                if (bHandle != IntPtr.Zero)
                {
                    NativeMethods.SelectObject(memDc, memHandle);
                    NativeMethods.DeleteObject(bHandle);
                }

                // The screen DC came from GetDC, so it is released; the memory DC came from
                // CreateCompatibleDC, so it is deleted.
                NativeMethods.ReleaseDC(IntPtr.Zero, screenDc);
                NativeMethods.DeleteDC(memDc);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void ScaleTransform(
            this Graphics graphics,
            Control control)
        {
            float scaleX = 1f, scaleY = 1f;
            graphics.ScaleTransform(scaleX, scaleY);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void ScaleTransform(
            this Graphics graphics,
            Control control,
            out float scaleX,
            out float scaleY)
        {
            scaleX = 1f;
            scaleY = 1f;
            graphics.ScaleTransform(scaleX, scaleY);
        }

        /// <summary>
        /// Performs the same operation as the matching Graphics.DrawImage overload, but takes a
        /// RectangleF destination. It reads the private native handles of the graphics, image and
        /// optional attributes through the cached reflection fields and calls GdipDrawImageRectRect
        /// itself.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void DrawImage(
            this Graphics graphics,
            Image image,
            RectangleF destRect,
            float srcX,
            float srcY,
            float srcWidth,
            float srcHeight,
            GraphicsUnit srcUnit,
            ImageAttributes imageAttrs)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException("graphics");
            }

            if (image == null)
            {
                throw new ArgumentNullException("image");
            }

            var graphicsNativeHandle = (IntPtr)GraphicsNativeFieldInfo.GetValue(graphics);
            var imageNativeHandle = (IntPtr)ImageNativeFieldInfo.GetValue(image);

            // HandleRef keeps each managed wrapper reachable until the native call returns, so its
            // finalizer cannot free the handle mid-call. A null imageAttrs is passed as a zero
            // handle. The trailing null and zero handle fill the abort callback and its data.
            int status = NativeMethods.GdipDrawImageRectRect(
                new HandleRef(graphics, graphicsNativeHandle),
                new HandleRef(image, imageNativeHandle), destRect.X, destRect.Y, destRect.Width, destRect.Height,
                srcX, srcY, srcWidth, srcHeight, (int)srcUnit, new HandleRef(
                    imageAttrs, imageAttrs == null ? IntPtr.Zero : (IntPtr)ImageAttributesNativeFieldInfo.GetValue(imageAttrs)),
                null, new HandleRef(null, IntPtr.Zero));
            // A failing status is discarded for EMF images, so a metafile that cannot be drawn
            // raises no error here.
            if (status != 0 && Equals(image.RawFormat, ImageFormat.Emf))
            {
                status = 0;
            }

            // Graphics' own non-public CheckErrorStatus receives the status. Because it is called
            // through MethodInfo.Invoke, any exception it throws reaches the caller wrapped in a
            // TargetInvocationException.
            CheckErrorStatusMethod.Invoke(
                graphics,
                new object[]
                    { status });
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void DrawImageCenter(
            this Graphics graphics,
            Image image,
            RectangleF destRect)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException("graphics");
            }

            if (image == null)
            {
                throw new ArgumentNullException("image");
            }

            // Draws at the image's own size in pixels, whatever resolution it stores, centred,
            // with no scaling. A 40×20 image in (0, 0, 100, 100) lands at (30, 40). An image larger
            // than the rectangle spills past it on both sides.
            var srcSize = image.Size;
            var renderRect = new RectangleF(
                new PointF(
                    destRect.Left + (destRect.Width - srcSize.Width) / 2,
                    destRect.Top + (destRect.Height - srcSize.Height) / 2),
                srcSize);
            // Rectangle.Round snaps the centred position to whole pixels, rounding halves to even.
            // A 41-pixel-wide image in a 100-wide rectangle would start at 29.5, which becomes 30.
            graphics.DrawImage(image, Rectangle.Round(renderRect));
        }

        /// <summary>
        ///     按比例缩放并居中绘制图像(不裁剪原图像)
        /// </summary>
        /// <param name="graphics">
        ///     图形上下文
        /// </param>
        /// <param name="image">
        ///     要绘制的图像
        /// </param>
        /// <param name="destRect">
        ///     图像在图形上下文中的绘制区域
        /// </param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void DrawImageZoom(this Graphics graphics, Image image, RectangleF destRect)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException("graphics");
            }

            if (image == null)
            {
                throw new ArgumentNullException("image");
            }

            // The smaller of the two scales fits the whole image inside destRect with its aspect
            // ratio kept, and the image is centred on the other axis. For a 200×100 image in a
            // 100×100 rectangle the scales are 0.5 and 1, so the image is drawn at (0, 25, 100,
            // 50).
            var bitmapSize = image.Size;
            var widthScale = destRect.Width / bitmapSize.Width;
            var heightScale = destRect.Height / bitmapSize.Height;

            RectangleF rect;
            // When both scales are equal, the else branch yields destRect itself.
            if (widthScale < heightScale)
            {
                rect = new RectangleF(
                    destRect.Left,
                    destRect.Top + (destRect.Height - bitmapSize.Height * widthScale) / 2,
                    destRect.Width,
                    bitmapSize.Height * widthScale);
            }
            else
            {
                rect = new RectangleF(
                    destRect.Left + (destRect.Width - bitmapSize.Width * heightScale) / 2,
                    destRect.Top,
                    bitmapSize.Width * heightScale,
                    destRect.Height);
            }

            graphics.DrawImage(image, rect);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void DrawRectangle(
            this Graphics graphics,
            Pen pen,
            RectangleF rect)
        {
            // Forwards a RectangleF to the float overload of Graphics.DrawRectangle.
            graphics.DrawRectangle(pen, rect.X, rect.Y, rect.Width, rect.Height);
        }

        /// <summary>
        ///     获取最接近指定宽度的字体大小
        /// </summary>
        /// <param name="graphics">
        ///     图形上下文
        /// </param>
        /// <param name="fontFamily">
        ///     字体
        /// </param>
        /// <param name="expectWidth">
        ///     期望宽度
        /// </param>
        /// <param name="text">
        ///     要显示的字符串
        /// </param>
        /// <param name="precision">
        ///     精度（字号的精确度)
        /// </param>
        /// <param name="minSize">
        ///     字号最小值
        /// </param>
        /// <param name="maxSize">
        ///     字号最大值
        /// </param>
        /// <returns>
        ///     返回字号大小
        /// </returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static float GetNearestFontSize(
            this Graphics graphics,
            FontFamily fontFamily,
            float expectWidth,
            string text,
            float precision = 0.1f,
            float minSize = 1,
            float maxSize = 1000f)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException("graphics");
            }

            if (fontFamily == null)
            {
                throw new ArgumentNullException("fontFamily");
            }

            if (text == null)
            {
                throw new ArgumentNullException("text");
            }

            // A negative minimum becomes 0, and a maximum not above the minimum becomes the
            // minimum plus 1, so the size range is never empty.
            if (minSize < 0)
            {
                minSize = 0;
            }

            if (maxSize <= minSize)
            {
                maxSize = minSize + 1;
            }

            // Candidate sizes are spaced precision/30 apart, starting at minSize. With the
            // defaults (precision 0.1, range 1 to 1000), the step is about 0.00333 and the array
            // holds about 299,700 sizes. Precision must be positive: zero makes the count infinite
            // and Convert.ToInt32 throws OverflowException, while a negative value makes
            // Enumerable.Range throw.
            float step = precision / 30;
            var fontSizes =
                Enumerable.Range(
                    0,
                    Convert.ToInt32(Math.Ceiling((maxSize - minSize) / step))).Select(i => i * step + minSize).ToArray();

            // GenericTypographic measures without the extra padding of the default format, and
            // MeasureTrailingSpaces counts trailing spaces in the width.
            var stringFormat = new StringFormat(StringFormat.GenericTypographic);
            stringFormat.Alignment = StringAlignment.Center;
            stringFormat.LineAlignment = StringAlignment.Center;
            stringFormat.FormatFlags = StringFormatFlags.MeasureTrailingSpaces;

            using (stringFormat)
            {
                // Binary search over the ascending candidate array, steered by measured width and
                // relying on width growing with font size. It stops as soon as a width lies within
                // precision of expectWidth; otherwise the index range narrows until it is empty.
                var min = fontSizes.GetLowerBound(0);
                var max = fontSizes.GetUpperBound(0);
                var iMid = min;
                while (min <= max)
                {
                    // The checked context makes an overflowing index sum throw instead of
                    // wrapping.
                    iMid = checked(min + max) / 2;
                    // Font(FontFamily, float) gives the size in points, and each probe builds and
                    // disposes its own font.
                    using (var font = new Font(fontFamily, fontSizes[iMid]))
                    {
                        var size = graphics.MeasureString(text, font, PointF.Empty, stringFormat);
                        if (
                            Math.Abs(size.Width - expectWidth) < precision)
                        {
                            break;
                        }

                        if (size.Width > expectWidth)
                        {
                            max = checked(iMid - 1);
                        }
                        else if (size.Width < expectWidth)
                        {
                            min = checked(iMid + 1);
                        }
                    }
                }

                // When no width came within precision, the result is the last size probed, which
                // can lie just above or just below the target width.
                return fontSizes[iMid];
            }
        }
    }
}
