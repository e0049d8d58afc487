Imports System.Drawing.Imaging
Imports CommonUtility
Imports CommonUtility.Imaging

Public Class ImageTests
    Inherits TempFolderTest

    ''' <summary>
    ''' Makes a solid-colour PNG in memory and rewinds the stream so readers start at its first
    ''' byte.
    ''' </summary>
    Private Shared Function Png(width As Integer, height As Integer, color As Color) As MemoryStream
        Dim ms As New MemoryStream()
        Using bmp As New Bitmap(width, height), g As Graphics = Graphics.FromImage(bmp)
            g.Clear(color)
            bmp.Save(ms, ImageFormat.Png)
        End Using
        ms.Position = 0
        Return ms
    End Function

    ''' <summary>The picture as a palette (8 bits a pixel) GIF.</summary>
    Private Shared Function Gif(width As Integer, height As Integer, color As Color) As MemoryStream
        Dim ms As New MemoryStream()
        ' The GIF is re-encoded from a PNG stream; the Bitmap is disposed after saving while the
        ' returned stream stays open.
        Using bmp As New Bitmap(Png(width, height, color))
            bmp.Save(ms, ImageFormat.Gif)
        End Using
        ms.Position = 0
        Return ms
    End Function

    ''' <summary>The picture as an upload that the web server hands to the page, made through the internal
    ''' constructor of Mono's HttpPostedFile.</summary>
    Private Shared Function Upload(picture As MemoryStream) As Web.HttpPostedFile
        Return CType(Activator.CreateInstance(GetType(Web.HttpPostedFile), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance,
                                              Nothing, New Object() {"upload", "image/png", picture, 0L, picture.Length}, Nothing), Web.HttpPostedFile)
    End Function

    ''' <summary>The size of the saved picture and whether any pixel in area is near white.</summary>
    Private Shared Function Saved(file As String, area As Rectangle) As Tuple(Of Size, Boolean)
        Using img As New Bitmap(file)
            Dim white As Boolean = False
            ' Rectangle.Empty runs no iterations and leaves white False, for callers that only
            ' want the size; a red level above 200 on a blue picture marks the white text.
            For x As Integer = area.Left To area.Right - 1
                For y As Integer = area.Top To area.Bottom - 1
                    If img.GetPixel(x, y).R > 200 Then white = True
                Next
            Next
            Return Tuple.Create(img.Size, white)
        End Using
    End Function

    <Fact>
    Public Sub SquareCutResizeTileAndShapesDrawTheirPictures()
        Dim saved As String = Path.Combine(root, "sq", "small.jpg")
        ' A 40x30 picture under the 64 limit is saved at its own size as JPEG, and the missing
        ' 'sq' folder is created.
        ImageHelper.CutForSquare(Png(40, 30, Color.Red), saved, 64, 90)
        Using img As Image = Image.FromFile(saved)
            Assert.Equal(New Size(40, 30), img.Size)
            Assert.Equal(ImageFormat.Jpeg.Guid, img.RawFormat.Guid)
        End Using

        ' Fitting 400x400 into 200x100 with the ratio kept gives a 100x100 picture on the blue
        ' fill; x 20 lies on the fill and x 100 on the picture.
        Using src As New Bitmap(Png(400, 400, Color.Red)), resized As Bitmap = Utils.ResizeImage(src, True, 200, 100, Color.Blue)
            Assert.Equal(New Size(200, 100), resized.Size)
            Assert.Equal(Color.Blue.ToArgb(), resized.GetPixel(20, 50).ToArgb())
            Assert.Equal(Color.Red.ToArgb(), resized.GetPixel(100, 50).ToArgb())
        End Using

        Using sheet As New Bitmap(100, 50), g As Graphics = Graphics.FromImage(sheet)
            g.Clear(Color.White)
            g.FillRectangle(Brushes.Green, 60, 10, 10, 10)
            ' A tile from x 55 that is 80 wide is clipped to the 45 pixels left; green at sheet
            ' (65, 15) lands at tile (10, 10), and the white corner comes out fully transparent.
            Using tile As Bitmap = ImageHelper.getImageFromImageFile(sheet, 55, 5, 80, 20)
                Assert.Equal(New Size(45, 20), tile.Size)
                Assert.Equal(0, tile.GetPixel(0, 0).A)
                Assert.Equal(Color.Green.ToArgb(), tile.GetPixel(10, 10).ToArgb())
            End Using
            ' A start at x 100, the sheet's width, leaves nothing to cut and gives Nothing.
            Assert.Null(ImageHelper.getImageFromImageFile(sheet, 100, 0, 5, 5))
        End Using

        ' The bounds match the rectangle, but (11, 21) lies outside the 8-pixel corner arc; with
        ' no rounded corners the same point is inside.
        Using path As Drawing2D.GraphicsPath = RoundedRectangle.Create(New Rectangle(10, 20, 100, 50), 8)
            Assert.Equal(New RectangleF(10, 20, 100, 50), path.GetBounds())
            Assert.False(path.IsVisible(11, 21))
            Assert.True(path.IsVisible(60, 45))
        End Using
        Using path As Drawing2D.GraphicsPath = RoundedRectangle.Create(10, 20, 100, 50, 8, RoundedRectangle.RectangleCorners.None)
            Assert.True(path.IsVisible(11, 21))
        End Using

        Using canvas As New Bitmap(4, 4), g As Graphics = Graphics.FromImage(canvas), red As New Bitmap(Png(4, 4, Color.Red))
            g.Clear(Color.White)
            ' Drawing red through the disabled attributes keeps red full and brings green to about
            ' half; the mask brush lightens it further, and the ranges allow for blending.
            g.DrawImage(red, New Rectangle(0, 0, 4, 4), 0, 0, 4, 4, GraphicsUnit.Pixel, ShowDisableMask.DisabledImgAttr)
            Dim px As Color = canvas.GetPixel(2, 2)
            Assert.Equal(255, CInt(px.R))
            Assert.InRange(CInt(px.G), 120, 135)
            g.FillRectangle(ShowDisableMask.DisabledMaskBrush, 0, 0, 4, 4)
            Assert.InRange(CInt(canvas.GetPixel(2, 2).G), 185, 195)
        End Using

        ' image/x-png counts as a web image and image/gif does not.
        Assert.True(ImageUtility.IsWebImage("image/x-png"))
        Assert.False(ImageUtility.IsWebImage("image/gif"))
    End Sub

    <Fact>
    Public Sub ZoomAutoFitsBothSidesIntoTheTarget()
        Dim target As String = Path.Combine(root, "zoom", "out.jpg")
        ' 150 is 1.5 times the width limit, 300 only 0.75 times the height limit.
        ImageHelper.ZoomAuto(Upload(Png(150, 300, Color.Blue)), target, 100, 400, "", "")
        ' The scale comes from the side that overflows most: 100/150 turns 150x300 into 100x200,
        ' and the same rule in ImageUtility gives 200x100.
        Assert.Equal(New Size(100, 200), Saved(target, Rectangle.Empty).Item1)
        ImageUtility.ZoomAuto(Upload(Png(300, 150, Color.Blue)), target, 400, 100, "", "")
        Assert.Equal(New Size(200, 100), Saved(target, Rectangle.Empty).Item1)
    End Sub

    <Fact>
    Public Sub PaletteImagesAreCutIntoTilesAndTakeAWatermark()
        Using sheet As New Bitmap(Gif(100, 50, Color.Blue))
            Assert.Equal(PixelFormat.Format8bppIndexed, sheet.PixelFormat)
            ' On a palette picture the tile at x 90 is clipped to the 10 pixels left of the width.
            Using tile As Bitmap = ImageHelper.getImageFromImageFile(sheet, 90, 10, 20, 20)
                Assert.Equal(New Size(10, 20), tile.Size)
            End Using
        End Using

        ' White watermark text starts ten pixels in from the top-left corner.
        Dim target As String = Path.Combine(root, "mark", "out.jpg")
        ' A 60x40 picture within the 100x100 limit keeps its size, and a near-white pixel in the
        ' checked area shows the text was drawn.
        ImageHelper.ZoomAuto(Upload(Gif(60, 40, Color.Blue)), target, 100, 100, "mark", "")
        Assert.Equal(Tuple.Create(New Size(60, 40), True), Saved(target, New Rectangle(10, 10, 30, 15)))
        ImageUtility.ZoomAuto(Upload(Gif(60, 40, Color.Blue)), target, 100, 100, "mark", "")
        Assert.Equal(Tuple.Create(New Size(60, 40), True), Saved(target, New Rectangle(10, 10, 30, 15)))
    End Sub

    <Fact>
    Public Sub JpegSavesThroughTheBlankEncoderNameFailOrAreSwallowed()
        Dim target As String = Path.Combine(root, "out.jpg")
        ' The encoder is looked up by a blank or hidden MIME type, so none is found.
        Assert.ThrowsAny(Of Exception)(Sub() ImageUtility.CutAsJPG(Png(50, 50, Color.Red), target, 10, 10, 20, 20))
        Assert.ThrowsAny(Of Exception)(Sub() ImageHelper.CutForSquare(Png(200, 100, Color.Red), target, 50, 80))
        ' These calls swallow their failures: each returns without throwing, a missing source
        ' included, and none leaves the target file behind.
        ImageUtility.AddTextWatermarkAsJPG(Png(50, 50, Color.Red), "mark", target, ImageUtility.MarkPosition.MP_Right_Bottom)
        File.WriteAllBytes(Path.Combine(root, "mark.png"), Png(10, 10, Color.Lime).ToArray())
        ImageUtility.AddPicWatermarkAsJPG(Png(50, 50, Color.Red), Path.Combine(root, "mark.png"), target, ImageUtility.MarkPosition.MP_Left_Top)
        ImageUtility.AddPicWatermarkAsJPG(Path.Combine(root, "missing.png"), Path.Combine(root, "mark.png"), target, ImageUtility.MarkPosition.MP_Left_Top)
        ImageUtility.ThumbAsJPG(Png(50, 30, Color.Red), target, 20, 20)
        ' The equal-size branch compresses without a Try, so its failure reaches the caller.
        Assert.ThrowsAny(Of Exception)(Sub() ImageUtility.ThumbAsJPG(Png(20, 20, Color.Red), target, 20, 20))
        Assert.False(File.Exists(target))
    End Sub

End Class
