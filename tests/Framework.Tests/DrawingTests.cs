/*
 * Drives the Graphics, rectangle, image and arc-radius extensions by drawing into small bitmaps
 * and reading pixels back. The Draw helper hands a fresh 32-bit ARGB bitmap to a callback; new
 * bitmaps start fully transparent, so an alpha of 0 means nothing was painted there. Geometry
 * checks compare path points or rectangles directly.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;
using Framework.Extension;
using Xunit;

namespace Framework.Tests
{
    public class DrawingTests
    {
        private static Bitmap Draw(Action<Graphics> draw, int width = 40, int height = 40)
        {
            var bitmap = new Bitmap(width, height, PixelFormat.Format32bppArgb);
            using (var g = Graphics.FromImage(bitmap))
            {
                draw(g);
            }
            return bitmap;
        }

        [Fact]
        public void RoundRectangleFillsInsideTheRoundedCorners()
        {
            var arg = new RoundRectangleArgs
            {
                Rectangle = new RectangleF(0, 0, 40, 40),
                CornerRadius = new ArcRadiusF(10),
                DrawBackground = true,
                BackgroundBrush = Brushes.Red,
                DrawBorder = true,
                BorderPen = new Pen(Color.Blue, 3),
            };
            using (var bitmap = Draw(g => g.DrawRoundRectangle(arg)))
            {
                // The corner pixel lies outside the 10-pixel arc and stays transparent, the centre
                // gets the red fill, and one pixel below the top edge falls inside the 3-pixel
                // blue border.
                Assert.Equal(0, bitmap.GetPixel(0, 0).A);
                Assert.Equal(Color.Red.ToArgb(), bitmap.GetPixel(20, 20).ToArgb());
                Assert.Equal(Color.Blue.ToArgb(), bitmap.GetPixel(20, 1).ToArgb());
            }
        }

        [Fact]
        public void RoundRectangleShadowRingLeavesTheMiddleAlone()
        {
            var arg = new RoundRectangleArgs
            {
                Rectangle = new RectangleF(0, 0, 40, 40),
                DrawShadow = true,
                ShadowWidth = 5,
                ShadowColorOuter = Color.Black,
                ShadowColorInner = Color.Black,
            };
            using (var bitmap = Draw(g => g.DrawRoundRectangle(arg)))
            {
                // With no background only the 5-pixel shadow band is painted: x = 2 lies inside it
                // along the left edge while the centre stays clear.
                Assert.Equal(255, bitmap.GetPixel(2, 20).A);
                Assert.Equal(0, bitmap.GetPixel(20, 20).A);
            }
            // An empty rectangle paints no shadow at all.
            arg.Rectangle = RectangleF.Empty;
            using (var bitmap = Draw(g => g.DrawRoundRectangle(arg)))
            {
                Assert.Equal(0, bitmap.GetPixel(2, 20).A);
            }
            // The shading is the same wherever the rectangle sits.
            arg.ShadowColorInner = Color.Red;
            arg.Rectangle = new RectangleF(0, 0, 40, 40);
            using (var atOrigin = Draw(g => g.DrawRoundRectangle(arg), 80, 80))
            {
                arg.Rectangle = new RectangleF(40, 40, 40, 40);
                using (var moved = Draw(g => g.DrawRoundRectangle(arg), 80, 80))
                {
                    // Each pair is offset by 40 in both axes, (2, 20) against (42, 60) and (20,
                    // 37) against (60, 77); with differing inner and outer colours they match only
                    // if the shading follows the rectangle.
                    Assert.Equal(atOrigin.GetPixel(2, 20), moved.GetPixel(42, 60));
                    Assert.Equal(atOrigin.GetPixel(20, 37), moved.GetPixel(60, 77));
                }
            }
        }

        [Fact]
        public void RoundPathOverloadsAgree()
        {
            var bounds = new RectangleF(0, 0, 40, 20);

            // An int Rectangle, a RectangleF with an ArcRadius and a plain float radius of 4 must
            // yield the same points, and the path's bounds equal the rectangle.
            using (var fromInt = new Rectangle(0, 0, 40, 20).CreateRoundPath(new ArcRadius(4)))
            using (var fromFloat = bounds.CreateRoundPath(new ArcRadius(4)))
            using (var reference = bounds.CreateRoundPath(4f))
            {
                Assert.Equal(reference.PathPoints, fromInt.PathPoints);
                Assert.Equal(reference.PathPoints, fromFloat.PathPoints);
                Assert.Equal(bounds, reference.GetBounds());
            }
            using (var square = bounds.CreateRoundPath(ArcRadiusF.Empty))
            using (var scaled = new Rectangle(0, 0, 40, 20).CreateRoundPath(4, 2f, 2f))
            {
                // A zero radius yields just the four corners.
                Assert.Equal(4, square.PointCount);
                // The extra 2f, 2f arguments still leave the centre inside the path and the corner
                // point (1, 1) outside it.
                Assert.True(scaled.IsVisible(20, 10));
                Assert.False(scaled.IsVisible(1, 1));
            }
            // An empty rectangle gives a path with no points.
            Assert.Equal(0, RectangleF.Empty.CreateRoundPath(3f).PointCount);
        }

        [Fact]
        public void ScaleTransformKeepsTheDrawingVisible()
        {
            // For a fresh control both factors come back as 1, so the red square lands at its
            // plain coordinates and (5, 5) is red.
            using (var control = new Control())
            using (var bitmap = Draw(g =>
            {
                g.ScaleTransform(control);
                g.FillRectangle(Brushes.Red, 0, 0, 10, 10);
                float x, y;
                g.ScaleTransform(control, out x, out y);
                Assert.Equal(new[] { 1f, 1f }, new[] { x, y });
            }))
            {
                Assert.Equal(Color.Red.ToArgb(), bitmap.GetPixel(5, 5).ToArgb());
            }
        }

        [Fact]
        public void DrawImageChecksItsArguments()
        {
            // The drawing itself reads System.Drawing's private handles by their Windows names.
            using (var image = new Bitmap(4, 4))
            using (var g = Graphics.FromImage(image))
            {
                // Both null checks fire before any drawing, for the Graphics and for the image.
                Assert.Throws<ArgumentNullException>(() => ((Graphics)null).DrawImage(image, RectangleF.Empty, 0, 0, 4, 4, GraphicsUnit.Pixel, null));
                Assert.Throws<ArgumentNullException>(() => g.DrawImage(null, RectangleF.Empty, 0, 0, 4, 4, GraphicsUnit.Pixel, null));
            }
        }

        [Fact]
        public void DrawImageCenterAndZoomPlaceTheImage()
        {
            // A solid 20 by 10 red image centred in 40 by 40 covers x 10 to 29 and y 15 to 24, so
            // (9, 20) is just left of it and (10, 15) is its first pixel.
            using (var image = Color.Red.CreateImage(20, 10))
            {
                using (var centred = Draw(g => g.DrawImageCenter(image, new RectangleF(0, 0, 40, 40))))
                {
                    Assert.Equal(0, centred.GetPixel(9, 20).A);
                    Assert.Equal(Color.Red.ToArgb(), centred.GetPixel(10, 15).ToArgb());
                }
                // Zoom doubles it to 40 by 20 and centres it vertically at y 10 to 29, leaving
                // (20, 8) above it and (1, 12) inside.
                using (var zoomed = Draw(g => g.DrawImageZoom(image, new RectangleF(0, 0, 40, 40))))
                {
                    Assert.Equal(0, zoomed.GetPixel(20, 8).A);
                    Assert.Equal(Color.Red.ToArgb(), zoomed.GetPixel(1, 12).ToArgb());
                }
            }
        }

        [Fact]
        public void ExpandRectCoversTheFloatRectangle()
        {
            var rect = RectangleF.FromLTRB(0.4f, 0.6f, 10.6f, 5.7f);

            // Left and top round down, right and bottom round up: 0.4, 0.6, 10.6, 5.7 become 0, 0,
            // 11, 6; the second call widens each side by one more.
            Assert.Equal(new Rectangle(0, 0, 11, 6), rect.ExpandRect());
            Assert.Equal(Rectangle.FromLTRB(-1, -1, 12, 7), rect.ExpandRect(1, 1));
        }

        [Fact]
        public void NearestFontSizeFitsTheWidth()
        {
            using (var bitmap = new Bitmap(1, 1))
            using (var g = Graphics.FromImage(bitmap))
            {
                // The measured width is checked to within 0.5 of the 100 target, the same 0.5
                // passed in, using typographic formatting that counts trailing spaces.
                var size = g.GetNearestFontSize(FontFamily.GenericSansSerif, 100f, "Hello world", 0.5f, 1, 100);
                using (var font = new Font(FontFamily.GenericSansSerif, size))
                using (var format = new StringFormat(StringFormat.GenericTypographic) { FormatFlags = StringFormatFlags.MeasureTrailingSpaces })
                {
                    Assert.InRange(g.MeasureString("Hello world", font, PointF.Empty, format).Width, 99.5f, 100.5f);
                }
                Assert.Throws<ArgumentNullException>(() => g.GetNearestFontSize(null, 100f, "x"));
            }
        }

        [Fact]
        public void ScalingPointsSizesAndRectangles()
        {
            var scale = new PointF(2, 0.5f);

            // ScaleBy scales location and size, so (10, 20, 30, 40) by (2, 0.5) gives (20, 10, 60,
            // 20); ScaleByNoMove keeps the location.
            Assert.Equal(new RectangleF(20, 10, 60, 20), new RectangleF(10, 20, 30, 40).ScaleBy(scale));
            Assert.Equal(new RectangleF(10, 20, 60, 20), new RectangleF(10, 20, 30, 40).ScaleByNoMove(scale));
            // Padding sides scale the same way, and the halves 0.5 and 2.5 come out as 1 and 3.
            Assert.Equal(new Padding(10, 1, 2, 3), new Padding(5, 1, 1, 5).ScaleBy(scale));
            // Going from 200 by 100 to 400 by 50 gives the same factors 2 and 0.5; a zero source
            // width leaves the rectangle as it was.
            Assert.Equal(new RectangleF(20, 10, 60, 20), new Rectangle(10, 20, 30, 40).Scale(new Size(200, 100), new Size(400, 50)));
            Assert.Equal(new RectangleF(10, 20, 30, 40), new Rectangle(10, 20, 30, 40).Scale(new Size(0, 100), new SizeF(400, 50)));
        }

        [Fact]
        public void ImagesScaleClipRotateCombineAndFade()
        {
            using (var red = Color.Red.CreateImage(20, 10))
            using (var blue = Color.Blue.CreateImage(10, 10))
            {
                // Zoom fits 20 by 10 into 10 by 10 as 10 by 5, centred vertically, so row 1 stays
                // transparent while (5, 5) is red.
                using (var zoom = (Bitmap)red.ScaleImage(new Size(10, 10)))
                {
                    Assert.Equal(0, zoom.GetPixel(5, 1).A);
                    Assert.Equal(Color.Red.ToArgb(), zoom.GetPixel(5, 5).ToArgb());
                }
                // ImageLayout.None does not stretch, so x = 25 lies beyond the 20-pixel-wide
                // image; Tile is refused outright.
                using (var none = (Bitmap)red.ScaleImage(new Size(30, 30), ImageLayout.None))
                {
                    Assert.Equal(0, none.GetPixel(25, 5).A);
                }
                Assert.Throws<NotSupportedException>(() => red.ScaleImage(new Size(1, 1), ImageLayout.Tile));
                using (var clip = red.ClipImage(new Rectangle(5, 5, 4, 3)))
                using (var rotated = red.RotateFlipImage(RotateFlipType.Rotate90FlipNone))
                using (var combined = (Bitmap)red.CombineImageUpDown(blue))
                using (var faded = (Bitmap)red.AlphaImage(128))
                {
                    Assert.Equal(new Size(4, 3), clip.Size);
                    Assert.Equal(new Size(10, 20), rotated.Size);
                    // Stacking the 20 by 10 red above the 10 by 10 blue gives 20 by 20, with blue
                    // in the lower left and the lower right transparent.
                    Assert.Equal(new Size(20, 20), combined.Size);
                    Assert.Equal(Color.Blue.ToArgb(), combined.GetPixel(5, 15).ToArgb());
                    Assert.Equal(0, combined.GetPixel(15, 15).A);
                    // Alpha 128 is allowed one step either way for rounding.
                    Assert.InRange(faded.GetPixel(5, 5).A, 127, 129);
                }
                // With no second image the first comes back as the same object.
                Assert.Same(red, red.CombineImageUpDown(null));
                // ToBytes output must load back as an image of the same size; a null image gives
                // null.
                using (var copy = Image.FromStream(new MemoryStream(red.ToBytes())))
                {
                    Assert.Equal(red.Size, copy.Size);
                }
                Assert.Null(((Image)null).ToBytes());
            }
        }

        [Fact]
        public void ArcRadiusClampsAndConverts()
        {
            var radius = new ArcRadius(-1, 2, 3, 4);
            ArcRadiusF converted = radius;
            var converter = new ArcRadiusF.Converter();

            // The negative left-top corner is clamped to 0 while All reads -1 here, and a single
            // negative radius clamps to an empty one.
            Assert.Equal(0, radius.LeftTop);
            Assert.Equal(-1, radius.All);
            Assert.True(new ArcRadius(-5).IsEmpty);
            Assert.Equal(new ArcRadiusF(0, 2, 3, 4), converted);
            // The converter drops the empty entry and the space in "4,,4, 0,0" to get four values,
            // writes them back comma-separated, and refuses text with only two.
            Assert.Equal(new ArcRadiusF(4, 4, 0, 0), converter.ConvertFrom(null, null, "4,,4, 0,0"));
            Assert.Equal("4,4,0,0", converter.ConvertTo(null, null, new ArcRadiusF(4, 4, 0, 0), typeof(string)));
            Assert.Throws<NotSupportedException>(() => converter.ConvertFrom(null, null, "1,2"));
        }
    }
}
