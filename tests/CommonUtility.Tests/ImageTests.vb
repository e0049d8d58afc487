Imports System.Drawing.Imaging
Imports CommonUtility
Imports CommonUtility.Imaging

Public Class ImageTests
    Inherits TempFolderTest

    Private Shared Function Png(width As Integer, height As Integer, color As Color) As MemoryStream
        Dim ms As New MemoryStream()
        Using bmp As New Bitmap(width, height), g As Graphics = Graphics.FromImage(bmp)
            g.Clear(color)
            bmp.Save(ms, ImageFormat.Png)
        End Using
        ms.Position = 0
        Return ms
    End Function

    <Fact>
    Public Sub SquareCutResizeTileAndShapesDrawTheirPictures()
        Dim saved As String = Path.Combine(root, "sq", "small.jpg")
        ImageHelper.CutForSquare(Png(40, 30, Color.Red), saved, 64, 90)
        Using img As Image = Image.FromFile(saved)
            Assert.Equal(New Size(40, 30), img.Size)
            Assert.Equal(ImageFormat.Jpeg.Guid, img.RawFormat.Guid)
        End Using

        Using src As New Bitmap(Png(400, 400, Color.Red)), resized As Bitmap = Utils.ResizeImage(src, True, 200, 100, Color.Blue)
            Assert.Equal(New Size(200, 100), resized.Size)
            Assert.Equal(Color.Blue.ToArgb(), resized.GetPixel(20, 50).ToArgb())
            Assert.Equal(Color.Red.ToArgb(), resized.GetPixel(100, 50).ToArgb())
        End Using

        Using sheet As New Bitmap(100, 50), g As Graphics = Graphics.FromImage(sheet)
            g.Clear(Color.White)
            g.FillRectangle(Brushes.Green, 60, 10, 10, 10)
            Using tile As Bitmap = ImageHelper.getImageFromImageFile(sheet, 55, 5, 80, 20)
                Assert.Equal(New Size(45, 20), tile.Size)
                Assert.Equal(0, tile.GetPixel(0, 0).A)
                Assert.Equal(Color.Green.ToArgb(), tile.GetPixel(10, 10).ToArgb())
            End Using
            Assert.Null(ImageHelper.getImageFromImageFile(sheet, 100, 0, 5, 5))
        End Using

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
            g.DrawImage(red, New Rectangle(0, 0, 4, 4), 0, 0, 4, 4, GraphicsUnit.Pixel, ShowDisableMask.DisabledImgAttr)
            Dim px As Color = canvas.GetPixel(2, 2)
            Assert.Equal(255, CInt(px.R))
            Assert.InRange(CInt(px.G), 120, 135)
            g.FillRectangle(ShowDisableMask.DisabledMaskBrush, 0, 0, 4, 4)
            Assert.InRange(CInt(canvas.GetPixel(2, 2).G), 185, 195)
        End Using

        Assert.True(ImageUtility.IsWebImage("image/x-png"))
        Assert.False(ImageUtility.IsWebImage("image/gif"))
    End Sub

    <Fact>
    Public Sub JpegSavesThroughTheBlankEncoderNameFailOrAreSwallowed()
        Dim target As String = Path.Combine(root, "out.jpg")
        ' The encoder is looked up by a blank or hidden MIME type, so none is found.
        Assert.ThrowsAny(Of Exception)(Sub() ImageUtility.CutAsJPG(Png(50, 50, Color.Red), target, 10, 10, 20, 20))
        Assert.ThrowsAny(Of Exception)(Sub() ImageHelper.CutForSquare(Png(200, 100, Color.Red), target, 50, 80))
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
