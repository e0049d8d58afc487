/*
 * Extension methods on System.Drawing images and icons that serialize them to streams or byte
 * arrays, or build new bitmaps by fading alpha, scaling, clipping, rotating or stacking. Each
 * drawing method makes a fresh Bitmap and switches to Format32bppArgb when the source format is
 * listed in indexedPixelFormats, because Graphics.FromImage cannot draw onto indexed formats. Both
 * static arrays are built once when the type initialises and are only read afterwards. Image
 * results are new objects owned by the caller, except when CombineImageUpDown hands back its own
 * argument.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace Framework.Extension
{
    public static class ImageExt
    {
        /// <summary>
        /// Pixel formats that are never used for a new target bitmap; when the source has one of
        /// them, Format32bppArgb is used instead.
        /// </summary>
        static readonly PixelFormat[] indexedPixelFormats = { PixelFormat.Undefined, PixelFormat.DontCare, PixelFormat.Format16bppArgb1555, PixelFormat.Format1bppIndexed, PixelFormat.Format4bppIndexed, PixelFormat.Format8bppIndexed, (PixelFormat)8207 };
        /// <summary>
        /// Format GUIDs of the installed GDI+ encoders, used to tell whether an image can be saved
        /// in its own raw format.
        /// </summary>
        static readonly Guid[] imageFormatIDs = Enumerable.Select(ImageCodecInfo.GetImageEncoders(), info => info.FormatID).ToArray();

        /// <summary>
        /// Returns null for a null image; otherwise the caller owns and must dispose the returned
        /// stream.
        /// </summary>
        public static MemoryStream ToMemoryStream(this Image image)
        {
            MemoryStream imgStream;
            if (image != null)
            {
                imgStream = new MemoryStream();

                // A raw format with no matching encoder falls back to BMP so that Save has an
                // encoder. The stream is returned without resetting Position.
                image.Save(imgStream, imageFormatIDs.Contains(image.RawFormat.Guid) ? image.RawFormat : ImageFormat.Bmp);

                return imgStream;

            }
            else
            {
                return null;
            }
        }

        public static byte[] ToBytes(this Image image)
        {
            MemoryStream stream = null;
            byte[] bytes;

            try
            {
                stream = image?.ToMemoryStream();
                // ToArray copies the whole buffer whatever the stream position is, so the
                // unrewound stream from ToMemoryStream is fine here.
                bytes = stream?.ToArray();
            }
            finally
            {
                stream?.Dispose();
            }

            return bytes;
        }

        public static byte[] ToBytes(this Icon icon)
        {
            byte[] bytes;
            MemoryStream stream = null;

            if (icon == null) { return null; }

            try
            {
                stream = new MemoryStream();
                icon.Save(stream);
                bytes = stream.ToArray();
            }
            finally
            {
                stream?.Dispose();
            }

            return bytes;
        }

        /// <summary>
        /// Fades the image by scaling each pixel's alpha with a colour matrix. alpha is on a 0 to
        /// 255 scale, not 0 to 1.
        /// </summary>
        public static Image AlphaImage(this Image image, float alpha)
        {
            Image img;

            // Uses the source size and format, switched to 32bpp ARGB for listed formats, so the
            // drawn alpha has a channel to land in.
            img = new Bitmap(image.Width, image.Height, indexedPixelFormats.Contains(image.PixelFormat) ? PixelFormat.Format32bppArgb : image.PixelFormat);

            using (Graphics g = Graphics.FromImage(img))
            {
                using (var attributes = new ImageAttributes())
                {
                    float[][] matrixItems;

                    matrixItems = new float[5][];
                    matrixItems[0] = new float[5];
                    matrixItems[0][0] = 1;

                    float[] greenRow = new float[5];
                    greenRow[1] = 1;
                    matrixItems[1] = greenRow;

                    float[] blueRow = new float[5];
                    blueRow[2] = 1;
                    matrixItems[2] = blueRow;

                    float[] alphaRow = new float[5];
                    // The matrix is the identity except at [3][3], which multiplies alpha. For
                    // example, alpha 128 is bounded to 0..255 by EnsureRange and gives 128/255 ≈
                    // 0.502, halving every pixel's opacity.
                    alphaRow[3] = MathExt.EnsureRange(alpha, 0, 0xff) / 0xff;
                    matrixItems[3] = alphaRow;

                    matrixItems[4] = new float[] { 0, 0, 0, 0, 1 };

                    attributes.SetColorMatrix(new ColorMatrix(matrixItems), ColorMatrixFlag.Default, ColorAdjustType.Bitmap);

                    g.DrawImage(image, new Rectangle(Point.Empty, img.Size), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes);
                }
            }
            return img;
        }

        /// <summary>
        /// Renders the image onto a new bitmap of exactly the given size. sizeMode decides which
        /// source area lands where, and Tile and unknown modes throw NotSupportedException.
        /// </summary>
        public static Image ScaleImage(this Image image, Size size, ImageLayout sizeMode = ImageLayout.Zoom, InterpolationMode interpolationMode = InterpolationMode.HighQualityBicubic)
        {
            Image img;

            RectangleF srcRect = new Rectangle(Point.Empty, image.Size);
            var imageSize = image.Size;

            // Equal sizes skip drawing and return a clone, so the result is still a separate
            // image.
            if (imageSize == size)
            {
                return image.Clone() as Image;
            }

            var dstRect = new RectangleF();
            switch (sizeMode)
            {
                // Copies the top-left overlap 1:1 with no scaling.
                case ImageLayout.None:
                    srcRect = new RectangleF(0, 0, Math.Min(imageSize.Width, size.Width), Math.Min(imageSize.Height, size.Height));
                    dstRect = new RectangleF(0, 0, Math.Min(imageSize.Width, size.Width), Math.Min(imageSize.Height, size.Height));
                    break;
                case ImageLayout.Tile:
                    throw new NotSupportedException("Not Supported");
                case ImageLayout.Center:
                    // Source offsets crop an image that is too large, and destination offsets pad
                    // one that is too small. For example, 300x100 into 200x200 gives source
                    // (50,0,200,100) and destination (0,50,200,100).
                    var x = (imageSize.Width <= size.Width) ? 0 : (imageSize.Width - size.Width) / 2.0f;
                    var y = (imageSize.Height <= size.Height) ? 0 : (imageSize.Height - size.Height) / 2.0f;
                    srcRect = new RectangleF(x, y, Math.Min(imageSize.Width, size.Width), Math.Min(imageSize.Height, size.Height));
                    var d_x = (imageSize.Width >= size.Width) ? 0 : (size.Width - imageSize.Width) / 2.0f;
                    var d_y = (imageSize.Height >= size.Height) ? 0 : (size.Height - imageSize.Height) / 2.0f;
                    dstRect = new RectangleF(d_x, d_y, Math.Min(imageSize.Width, size.Width), Math.Min(imageSize.Height, size.Height));
                    break;
                case ImageLayout.Stretch:
                    // srcRect keeps the full image here, so it is stretched to fill the target
                    // without keeping its aspect ratio.
                    dstRect = new Rectangle(Point.Empty, size);
                    break;
                case ImageLayout.Zoom:
                    // The smaller ratio wins, so the image fits while keeping its aspect ratio and
                    // is centred on the other axis. For example, 200x100 into 100x100 gives i_x
                    // 0.5 and i_y 1, so the destination is (0,25,100,50).
                    var i_x = (float)(size.Width) / imageSize.Width;
                    var i_y = (float)(size.Height) / imageSize.Height;
                    var n_x = i_x < i_y ? 0.0f : (size.Width - imageSize.Width * i_y) / 2.0f;
                    var n_y = i_x < i_y ? (size.Height - imageSize.Height * i_x) / 2.0f : 0.0f;
                    var n_width = i_x < i_y ? size.Width : imageSize.Width * i_y;
                    var n_height = i_x < i_y ? imageSize.Height * i_x : size.Height;
                    dstRect = new RectangleF(n_x, n_y, n_width, n_height);
                    break;
                default:
                    throw new NotSupportedException("Not Supported");
            }

            var width = size.Width;
            var height = size.Height;
            var format = indexedPixelFormats.Contains(image.PixelFormat) ? PixelFormat.Format32bppArgb : image.PixelFormat;

            img = new Bitmap(width, height, format);

            using (var g = Graphics.FromImage(img))
            {
                g.InterpolationMode = interpolationMode;

                g.DrawImage(image, dstRect, srcRect, GraphicsUnit.Pixel);
            }

            return img;
        }

        public static Image ClipImage(this Image image, Rectangle rect)
        {
            Image img;
            // A rectangle at the origin covering the whole image returns a clone instead of
            // redrawing.
            if (rect.Location.IsEmpty && rect.Size == image.Size)
            {
                return image.Clone() as Image;
            }

            img = new Bitmap(rect.Width, rect.Height, indexedPixelFormats.Contains(image.PixelFormat) ? PixelFormat.Format32bppArgb : image.PixelFormat);

            using (var g = Graphics.FromImage(img))
            {
                // Copies rect 1:1 from the source into a bitmap of rect's size.
                g.DrawImage(image, new Rectangle(Point.Empty, img.Size), rect, GraphicsUnit.Pixel);
            }

            return img;
        }

        public static Image RotateFlipImage(this Image image, RotateFlipType rotateFlip)
        {
            // Works on a clone, so the caller's image is never rotated in place.
            Image img = image.Clone() as Image;
            if (img != null)
            {
                if (rotateFlip != RotateFlipType.RotateNoneFlipNone)
                {
                    img.RotateFlip(rotateFlip);
                }
            }

            return img;
        }

        /// <summary>
        /// Stacks imageDown under imageUp in a bitmap as wide as imageUp. A null imageDown returns
        /// imageUp itself rather than a copy.
        /// </summary>
        public static Image CombineImageUpDown(this Image imageUp, Image imageDown)
        {
            Image img;
            if (imageUp == null) return null;
            if (imageDown == null) return imageUp;

            var width = imageUp.Width;

            var height = imageUp.Height + imageDown.Height;

            img = new Bitmap(width, height, indexedPixelFormats.Contains(imageUp.PixelFormat) ? PixelFormat.Format32bppArgb : imageUp.PixelFormat);

            using (Graphics g = Graphics.FromImage(img))
            {
                // Drawn into a rectangle of its pixel size, since DrawImageUnscaled would scale it
                // by its stored resolution.
                g.DrawImage(imageUp, new Rectangle(0, 0, imageUp.Width, imageUp.Height));

                // Starts the lower image at row imageUp.Height and copies its left img.Width
                // pixels 1:1. For example, 100x40 over 100x60 gives a 100x100 result with the
                // lower image from row 40.
                g.DrawImage(imageDown, new Rectangle(0, imageUp.Height, img.Width, imageDown.Height), new Rectangle(0, 0, img.Width, imageDown.Height), GraphicsUnit.Pixel);
            }

            return img;
        }
    }
}
