' Shared GDI+ helpers that read a picture from a stream, a file path or an ASP.NET upload, redraw
' it onto a new bitmap with a watermark, crop, thumbnail fit, proportional shrink or square cut,
' and write the result to disk as JPEG. The stream-based watermark, cut and thumbnail methods
' decode with Image.FromStream or new Bitmap, draw through a Graphics, and hand the finished
' bitmap to CompressAsJPG, which attaches a Quality encoder parameter and saves. The path
' overloads only open the file when it exists and forward its stream. The upload methods crop,
' scale and save by themselves. MarkPosition picks the corner for both watermark helpers, and no
' state is shared between calls.
Imports System.Drawing
Imports System.Web
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Partial Public Class ImageUtility

    ''''''''''''''''''''''''''''''''''''''
    ''' -------------------------------- '
    ''' 图片相关调用函数
    ''' -------------------------------- '
    ''''''''''''''''''''''''''''''''''''''

    ''添加文字水印
    ''输入流，要添加水印的文字，保存路径，水印的位置
    Public Shared Sub AddTextWatermarkAsJPG(ByVal inputStream As Stream, ByVal text As String, ByVal saveFilePath As String, ByVal mp As ImageUtility.MarkPosition)

        Dim inputImage As Image = Nothing
        Dim bit As Bitmap = Nothing
        Dim g As Graphics = Nothing

        ' Image.FromStream needs its stream to stay open for as long as the image lives, so the
        ' caller must not close inputStream until this method returns.
        inputImage = Image.FromStream(inputStream)
        ' A new 24-bit canvas is used because Graphics.FromImage cannot draw on indexed source
        ' formats, and it drops any alpha channel; the white clear shows through transparent
        ' source pixels.
        bit = New Bitmap(inputImage.Width, inputImage.Height, PixelFormat.Format24bppRgb)

        g = Graphics.FromImage(bit)
        ' 设置背景色
        g.Clear(Color.White)
        g.SmoothingMode = SmoothingMode.HighQuality
        g.InterpolationMode = InterpolationMode.High

        ' The source is copied at its own size onto a canvas of the same size, so pixels map one
        ' to one before the mark is added.
        g.DrawImage(inputImage, 0, 0, inputImage.Width, inputImage.Height)

        ' The mark is drawn after the picture so it lies on top; swapping these two steps would
        ' hide it.
        Call AddTextWatermark(g, text, mp, inputImage.Width, inputImage.Height)

        Try
            Try
                ' Any exception from encoding or writing is caught, so the method returns normally
                ' whether or not saveFilePath was written.
                CompressAsJPG(bit, saveFilePath, 80)
            Catch ex As Exception
                '忽略错误
            End Try
        Finally
            ' Runs even when saving failed, releasing the canvas and the decoded source.
            bit.Dispose()
            inputImage.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing when sourcePath does not exist; otherwise the file's underlying stream is
    ''' passed on and stays open until the stream overload has finished.
    ''' </summary>
    Public Shared Sub AddTextWatermarkAsJPG(ByVal sourcePath As String, ByVal text As String, ByVal saveFilePath As String, ByVal mp As MarkPosition)

        If System.IO.File.Exists(sourcePath) Then
            ' The Using block closes the file only after the inner call has saved and disposed its
            ' images, which keeps the stream open as Image.FromStream requires.
            Using sr As New StreamReader(sourcePath)
                AddTextWatermarkAsJPG(sr.BaseStream, text, saveFilePath, mp)
            End Using
        End If

    End Sub

    ''添加图片水印
    ''输入流，水印的位置
    Public Shared Sub AddPicWatermarkAsJPG(ByVal inputStream As Stream, ByVal watermarkPath As String, ByVal saveFilePath As String, ByVal mp As ImageUtility.MarkPosition)

        Dim inputImage As Image = Nothing
        Dim bit As Bitmap = Nothing
        Dim g As Graphics = Nothing

        ' Same decode-and-copy sequence as the text variant; the source stream must stay open
        ' until the method returns.
        inputImage = Image.FromStream(inputStream)
        bit = New Bitmap(inputImage.Width, inputImage.Height, PixelFormat.Format24bppRgb)

        g = Graphics.FromImage(bit)
        ' 设置背景色
        g.Clear(Color.White)
        g.SmoothingMode = SmoothingMode.HighQuality
        g.InterpolationMode = InterpolationMode.High

        g.DrawImage(inputImage, 0, 0, inputImage.Width, inputImage.Height)

        ' Drawn after the picture so the semi-transparent mark blends over the image content.
        Call AddPicWatermark(g, watermarkPath, mp, inputImage.Width, inputImage.Height)

        Try
            Try
                ' Encodes at quality 80; failures are caught so the method returns normally either
                ' way.
                CompressAsJPG(bit, saveFilePath, 80)
            Catch ex As Exception
                '忽略错误
            End Try
        Finally
            bit.Dispose()
            inputImage.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Skips silently when sourcePath is missing, else forwards the file's stream to the stream
    ''' overload.
    ''' </summary>
    Public Shared Sub AddPicWatermarkAsJPG(ByVal sourcePath As String, ByVal watermarkPath As String, ByVal saveFilePath As String, ByVal mp As ImageUtility.MarkPosition)

        If System.IO.File.Exists(sourcePath) Then
            Using sr As New StreamReader(sourcePath)
                AddPicWatermarkAsJPG(sr.BaseStream, watermarkPath, saveFilePath, mp)
            End Using
        End If

    End Sub


    ''' <summary>
    ''' 添加文字水印：30% 不透明度的黑色文字，四角各留 10 像素边距，与图片水印相同
    ''' </summary>
    Private Shared Sub AddTextWatermark(g As Graphics, text As String, mp As MarkPosition, width As Integer, height As Integer)
        ' Font and brush are created for each call and released by Using; alpha 77 of 255 gives
        ' the stated opacity.
        Using font As Font = New Font(FontFamily.GenericSansSerif, 12.0F), brush As Brush = New SolidBrush(Color.FromArgb(77, 0, 0, 0))
            ' The measured text box is what pushes the text away from the right or bottom edge.
            Dim markSize As SizeF = g.MeasureString(text, font)
            Dim xpos As Single = 10
            Dim ypos As Single = 10
            ' Example: on an 800-pixel-wide image with text measuring 120 wide, xpos = 800 - 120 -
            ' 10 = 670; left positions keep xpos = 10.
            If mp = MarkPosition.MP_Right_Top OrElse mp = MarkPosition.MP_Right_Bottom Then xpos = width - markSize.Width - 10
            ' Same rule vertically: bottom positions put the text's lower edge 10 pixels above the
            ' image's bottom.
            If mp = MarkPosition.MP_Left_Bottom OrElse mp = MarkPosition.MP_Right_Bottom Then ypos = height - markSize.Height - 10
            g.DrawString(text, font, brush, xpos, ypos)
        End Using
    End Sub

    ''' <summary>
    ''' 图片加入图片水印
    ''' </summary>
    ''' <param name="g"></param>
    ''' <param name="watermarkPath">图片水印地址</param>
    ''' <param name="mp">水印位置</param>
    ''' <param name="width">图片宽</param>
    ''' <param name="height">图片高</param>
    ''' <remarks></remarks>
    Private Shared Sub AddPicWatermark(g As Graphics, watermarkPath As String, mp As MarkPosition, width As Integer, height As Integer)
        ' The mark file is loaded on every call and disposed at the end of the method.
        Dim bitmap As Bitmap = New Bitmap(watermarkPath)

        Dim m As ImageAttributes = New ImageAttributes()

        Dim colormatrix As ColorMatrix = Nothing
        Dim cm As ColorMap = New ColorMap()
        ' Fully opaque pure green is remapped to fully transparent, so green areas in the mark act
        ' as a colour key and vanish.
        cm.OldColor = Color.FromArgb(255, 0, 255, 0)
        cm.NewColor = Color.FromArgb(0, 0, 0, 0)
        ' ColorAdjustType.Bitmap makes the remap apply when a bitmap is drawn with these
        ' attributes.
        m.SetRemapTable(New ColorMap() {cm}, ColorAdjustType.Bitmap)

        ' Identity matrix except the alpha diagonal of 0.3, so every pixel's alpha is multiplied
        ' by 0.3; an opaque pixel (255) is drawn at about 77.
        Dim alphamatrix()() As Single = { _
            New Single() {1.0F, 0.0F, 0.0F, 0.0F, 0.0F}, _
            New Single() {0.0F, 1.0F, 0.0F, 0.0F, 0.0F}, _
            New Single() {0.0F, 0.0F, 1.0F, 0.0F, 0.0F}, _
            New Single() {0.0F, 0.0F, 0.0F, 0.3F, 0.0F}, _
            New Single() {0.0F, 0.0F, 0.0F, 0.0F, 1.0F}}

        colormatrix = New ColorMatrix(alphamatrix)

        m.SetColorMatrix(colormatrix, ColorMatrixFlag.[Default], ColorAdjustType.Bitmap)

        Dim xpos As Integer = 0
        Dim ypos As Integer = 0
        Dim markWidth As Integer = 0
        Dim markHeight As Integer = 0

        ' The mark is scaled so it takes at most a quarter of the image along the limiting side,
        ' and is kept at natural size only when the image exceeds four times the mark in both
        ' directions. "/" is floating division, so height / 4 is not truncated.
        Dim factor As Double = 1
        If width > bitmap.Width * 4 AndAlso height > bitmap.Height * 4 Then
            factor = 1
        ElseIf width > bitmap.Width * 4 AndAlso height < bitmap.Height * 4 Then
            factor = CDbl(height / 4) / bitmap.Height
        ElseIf width < bitmap.Width * 4 AndAlso height > bitmap.Height * 4 Then
            factor = CDbl(width / 4) / bitmap.Width
        Else
            factor = If(width * bitmap.Height <= height * bitmap.Width, CDbl(width / 4) / bitmap.Width, CDbl(height / 4) / bitmap.Height)
        End If

        ' CInt rounds to nearest with halves going to the even integer, so 37.5 becomes 38.
        markWidth = CInt(bitmap.Width * factor)
        markHeight = CInt(bitmap.Height * factor)

        ' There is no Case Else; a value outside the four members leaves xpos and ypos at 0, the
        ' top-left corner without margin.
        Select Case mp
            Case MarkPosition.MP_Left_Top
                xpos = 10
                ypos = 10
            Case MarkPosition.MP_Left_Bottom

                xpos = 10
                ypos = height - markHeight - 10

            Case MarkPosition.MP_Right_Top
                xpos = width - markWidth - 10
                ypos = 10

            Case MarkPosition.MP_Right_Bottom

                xpos = width - markWidth - 10
                ypos = height - markHeight - 10
        End Select


        ' The whole mark (source rectangle) is scaled into the computed rectangle, and the
        ' attributes apply the colour key and the 0.3 alpha together.
        g.DrawImage(bitmap, New Rectangle(xpos, ypos, markWidth, markHeight), 0, 0, bitmap.Width, _
        bitmap.Height, GraphicsUnit.Pixel, m)

        ''free
        bitmap.Dispose()
        m.Dispose()
    End Sub


    ''将Stream流中的图片的质量压缩
    ''stream:需要被压缩的图片流 saveFiePath:压缩后的图片保存位置 quality：压缩的质量：1~100
    Public Shared Sub CompressAsJPG(ByVal bmp As System.Drawing.Bitmap, ByVal saveFilePath As String, ByVal quality As Integer)
        Dim myEncoderParameters As System.Drawing.Imaging.EncoderParameters
        Dim myEncoderParameter As System.Drawing.Imaging.EncoderParameter
        ' The quality value is passed to the encoder unchecked.
        myEncoderParameter = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Quality, quality)
        myEncoderParameters = New System.Drawing.Imaging.EncoderParameters(1)
        myEncoderParameters.Param(0) = myEncoderParameter
        bmp.Save(saveFilePath, GetEncoderInfo(""), myEncoderParameters)
        ' Ownership of bmp passes to this method: it is disposed after saving, so callers must not
        ' draw on or save it afterwards.
        bmp.Dispose()
    End Sub

    ''' <summary>
    ''' Decodes the stream into a Bitmap that the bitmap overload then saves and disposes.
    ''' </summary>
    Public Shared Sub CompressAsJPG(ByVal inputStream As Stream, ByVal saveFilePath As String, ByVal quality As Integer)

        CompressAsJPG(GetBitmapFromStream(inputStream), saveFilePath, quality)

    End Sub

    ''' <summary>
    ''' Linear scan of the installed GDI+ encoders, returning the first one whose MimeType equals
    ''' the argument.
    ''' </summary>
    Private Shared Function GetEncoderInfo(ByVal mimeType As String) As ImageCodecInfo
        For Each codec As ImageCodecInfo In ImageCodecInfo.GetImageEncoders()
            If codec.MimeType = mimeType Then
                Return codec
            End If
        Next
        ' Nothing when no installed encoder matches.
        Return Nothing
    End Function


    '' 切图,bmp输入的图片
    Public Shared Sub CutAsJPG(ByVal bmp As System.Drawing.Bitmap, ByVal saveFilePath As String, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
        Dim originalWidth As Integer
        Dim originalHeight As Integer

        originalWidth = bmp.Width
        originalHeight = bmp.Height

        ' A start point outside the picture, such as x = 500 on a 400-wide image, skips cropping
        ' and re-encodes the whole image.
        If x >= originalWidth OrElse y >= originalHeight Then
            CompressAsJPG(bmp, saveFilePath, 80)
            Exit Sub
        End If

        ' The crop is clipped to the picture: x = 300 with width 200 on a 400-wide image gives
        ' width 100.
        If x + width > originalWidth Then
            width = originalWidth - x
        End If
        If y + height > originalHeight Then
            height = originalHeight - y
        End If

        '开始裁剪
        Dim bmpOut As Bitmap = Nothing
        bmpOut = New Bitmap(width, height, PixelFormat.Format24bppRgb)
        Dim g As Graphics = Graphics.FromImage(bmpOut)
        ' Source and destination rectangles are the same size, so the region is copied one to one
        ' to the origin of the new bitmap.
        g.DrawImage(bmp, New Rectangle(0, 0, width, height), New Rectangle(x, y, width, height), GraphicsUnit.Pixel)
        g.Dispose()
        ' The input bitmap is consumed on both paths (here, or inside CompressAsJPG), so the
        ' caller must not use it after this call.
        bmp.Dispose()
        CompressAsJPG(bmpOut, saveFilePath, 80)
    End Sub

    '' 切图,inputStream是输入的图片流
    Public Shared Sub CutAsJPG(ByVal inputStream As Stream, ByVal saveFilePath As String, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)

        ' The decoded bitmap is owned and disposed by the bitmap overload.
        Dim bmpInput As Bitmap = GetBitmapFromStream(inputStream)
        CutAsJPG(bmpInput, saveFilePath, x, y, width, height)

    End Sub

    '' 生成缩略图
    Public Shared Sub ThumbAsJPG(ByVal inputStream As Stream, ByVal saveFilePath As String, ByVal width As Integer, ByVal height As Integer)
        Dim originalImage As Image = Nothing
        Dim scale As Double
        Dim newX As Integer
        Dim newY As Integer
        Dim newWidth As Integer
        Dim newHeight As Integer
        Dim bmp As Bitmap
        Dim g As System.Drawing.Graphics

        originalImage = Image.FromStream(inputStream)
        ' 是否长宽比例一致
        If originalImage.Width = width AndAlso originalImage.Height = height Then
            ' Only an exact size match takes this shortcut; a picture with the same ratio but
            ' another size still goes through the fit below.
            Call CompressAsJPG(New Bitmap(originalImage), saveFilePath, 80)
            originalImage.Dispose()
            Exit Sub
        End If

        ' Target height per unit of width, used to compare the source's shape with the target's.
        scale = CDbl(height) / width

        ' True when the source is relatively taller than the target: height is fitted and the
        ' picture centred horizontally. Example: target 200x100 (scale 0.5), source 400x400: 200
        ' <= 400, so newHeight 100, newWidth 100, newX 50.
        If originalImage.Width * scale <= originalImage.Height Then
            newHeight = height
            newWidth = CInt(CDbl(originalImage.Width) * newHeight / originalImage.Height)
            newX = CInt((width - newWidth) / 2)
            newY = 0
        Else
            ' Source relatively wider: width is fitted and the picture centred vertically.
            ' Example: target 200x100, source 800x200: newWidth 200, newHeight 50, newY 25.
            newWidth = width
            newHeight = CInt(CDbl(originalImage.Height) * newWidth / originalImage.Width)
            newX = 0
            newY = CInt((height - newHeight) / 2)
        End If

        If newX < 0 Then
            newX = 0
        End If
        If newY < 0 Then
            newY = 0
        End If

        ' The canvas always has the requested size; a smaller source is enlarged to fit and the
        ' bands left over stay white from the clear.
        bmp = New Bitmap(width, height, PixelFormat.Format32bppArgb)
        g = System.Drawing.Graphics.FromImage(bmp)
        g.Clear(Color.White)
        g.DrawImage(originalImage, New Rectangle(newX, newY, newWidth, newHeight))
        ' The source can be released here because its pixels are already on bmp.
        originalImage.Dispose()

        Try
            Try
                ' Encodes at quality 80; exceptions are caught, so no error reaches the caller.
                CompressAsJPG(bmp, saveFilePath, 80)
            Catch ex As Exception
            End Try
        Finally
            bmp.Dispose()
            g.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the upload at its size when it fits inside both limits, otherwise shrinks it
    ''' proportionally; in both cases optional text and image watermarks are added and the result is
    ''' saved as JPEG.
    ''' </summary>
    Public Shared Sub ZoomAuto(ByVal postedFile As HttpPostedFile, ByVal savePath As String, ByVal targetWidth As Double, ByVal targetHeight As Double, ByVal watermarkText As String, ByVal watermarkImage As String)

        ' The target folder is created when missing so the later Save can write there.
        Dim dir As String = Path.GetDirectoryName(savePath)
        If Not Directory.Exists(dir) Then
            Directory.CreateDirectory(dir)
        End If

        Dim img As Image
        Dim drawWidth As Double
        Dim drawHeight As Double

        ' True asks the decoder to use the colour management data embedded in the upload.
        img = Image.FromStream(postedFile.InputStream, True)

        If img.Width <= targetWidth AndAlso img.Height <= targetHeight Then

            ' Graphics.FromImage throws for images with an indexed pixel format. This path
            ' draws on the decoded upload directly, so a palette image such as an 8-bit PNG is
            ' first copied to a 32-bit bitmap.
            If (img.PixelFormat And PixelFormat.Indexed) <> 0 Then
                Dim paletteImage As Image = img
                img = New Bitmap(paletteImage)
                paletteImage.Dispose()
            End If

            ' The text is drawn in white, 10 pixels from the top-left corner, directly on the
            ' unscaled picture.
            If watermarkText <> "" Then
                Using textGraphics As Graphics = Graphics.FromImage(img)
                    Dim textFont As New Font("", 10)
                    Dim textBrush As Brush = New SolidBrush(Color.White)
                    textGraphics.DrawString(watermarkText, textFont, textBrush, 10, 10)
                    textGraphics.Dispose()
                End Using
            End If

            ' The image watermark is used only when a path is given and the file exists.
            If watermarkImage <> "" AndAlso IO.File.Exists(watermarkImage) Then
                Using watermark As Image = Image.FromFile(watermarkImage)
                    ' The mark is drawn at its own size, never scaled, and only when it fits
                    ' inside the picture.
                    If img.Width >= watermark.Width AndAlso img.Height >= watermark.Height Then
                        Dim wmGraphics As Graphics = Graphics.FromImage(img)

                        Dim m As ImageAttributes = New ImageAttributes

                        Dim cm As ColorMap = New ColorMap()
                        cm.OldColor = Color.FromArgb(255, 0, 255, 0)
                        cm.NewColor = Color.FromArgb(0, 0, 0, 0)
                        m.SetRemapTable(New ColorMap() {cm}, ColorAdjustType.Bitmap)

                        ' Alpha diagonal 0.5 draws the mark at half opacity, after the same
                        ' green-to-transparent colour key used by AddPicWatermark.
                        Dim alphamatrix()() As Single = { _
                               New Single() {1.0F, 0.0F, 0.0F, 0.0F, 0.0F}, _
                               New Single() {0.0F, 1.0F, 0.0F, 0.0F, 0.0F}, _
                               New Single() {0.0F, 0.0F, 1.0F, 0.0F, 0.0F}, _
                               New Single() {0.0F, 0.0F, 0.0F, 0.5F, 0.0F}, _
                               New Single() {0.0F, 0.0F, 0.0F, 0.0F, 1.0F}}

                        m.SetColorMatrix(New ColorMatrix(alphamatrix), ColorMatrixFlag.[Default], ColorAdjustType.Bitmap)

                        ' The mark's rectangle touches the bottom-right corner with no margin.
                        wmGraphics.DrawImage(watermark, New Rectangle(img.Width - watermark.Width, img.Height - watermark.Height, watermark.Width, watermark.Height), 0, 0, watermark.Width, watermark.Height, GraphicsUnit.Pixel, m)
                        wmGraphics.Dispose()
                    End If
                    watermark.Dispose()
                End Using
            End If

            ' Saved with the default JPEG encoder settings rather than through CompressAsJPG.
            img.Save(savePath, ImageFormat.Jpeg)

        Else

            ' Drawing size starts at the original size and only ever shrinks.
            drawWidth = img.Width
            drawHeight = img.Height

            ''进行等比缩放
            ' The side that is larger against its own limit is scaled to that limit, so the
            ' other side fits too.
            If img.Width / targetWidth >= img.Height / targetHeight Then
                If img.Width > targetWidth Then
                    drawWidth = targetWidth
                    drawHeight = img.Height * (targetWidth / img.Width)
                End If
            Else
                If img.Height > targetHeight Then
                    drawHeight = targetHeight
                    drawWidth = img.Width * (targetHeight / img.Height)
                End If
            End If

            ' CInt rounds the fractional size to the nearest pixel.
            Dim tmpImg As Image = New System.Drawing.Bitmap(CInt(drawWidth), CInt(drawHeight))
            Dim tmpGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(tmpImg)

            tmpGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
            tmpGraphics.SmoothingMode = SmoothingMode.HighQuality
            ' The white clear shows under any transparent source pixels, since JPEG has no alpha.
            tmpGraphics.Clear(Color.White)

            ' The whole source is resampled into the whole new bitmap with bicubic interpolation.
            tmpGraphics.DrawImage(img, New Rectangle(0, 0, tmpImg.Width, tmpImg.Height), New Rectangle(0, 0, img.Width, img.Height), GraphicsUnit.Pixel)

            ' Same text watermark as the small-image branch, now on the scaled copy.
            If watermarkText <> "" Then
                Using textGraphics As Graphics = Graphics.FromImage(tmpImg)
                    Dim textFont As New Font("", 10)
                    Dim textBrush As Brush = New SolidBrush(Color.White)
                    textGraphics.DrawString(watermarkText, textFont, textBrush, 10, 10)
                    textGraphics.Dispose()
                End Using
            End If

            If watermarkImage <> "" AndAlso IO.File.Exists(watermarkImage) Then
                Using watermark As Image = Image.FromFile(watermarkImage)
                    ' The fit check uses the scaled size, so a mark too large for the shrunk
                    ' picture is skipped.
                    If tmpImg.Width >= watermark.Width AndAlso tmpImg.Height >= watermark.Height Then
                        Dim wmGraphics As Graphics = Graphics.FromImage(tmpImg)

                        Dim m As ImageAttributes = New ImageAttributes

                        Dim cm As ColorMap = New ColorMap()
                        cm.OldColor = Color.FromArgb(255, 0, 255, 0)
                        cm.NewColor = Color.FromArgb(0, 0, 0, 0)
                        m.SetRemapTable(New ColorMap() {cm}, ColorAdjustType.Bitmap)

                        Dim alphamatrix()() As Single = { _
                               New Single() {1.0F, 0.0F, 0.0F, 0.0F, 0.0F}, _
                               New Single() {0.0F, 1.0F, 0.0F, 0.0F, 0.0F}, _
                               New Single() {0.0F, 0.0F, 1.0F, 0.0F, 0.0F}, _
                               New Single() {0.0F, 0.0F, 0.0F, 0.5F, 0.0F}, _
                               New Single() {0.0F, 0.0F, 0.0F, 0.0F, 1.0F}}

                        m.SetColorMatrix(New ColorMatrix(alphamatrix), ColorMatrixFlag.[Default], ColorAdjustType.Bitmap)

                        wmGraphics.DrawImage(watermark, New Rectangle(tmpImg.Width - watermark.Width, tmpImg.Height - watermark.Height, watermark.Width, watermark.Height), 0, 0, watermark.Width, watermark.Height, GraphicsUnit.Pixel, m)
                        wmGraphics.Dispose()
                    End If
                    watermark.Dispose()
                End Using
            End If

            ' The result is saved before the Graphics and bitmaps are released.
            tmpImg.Save(savePath, ImageFormat.Jpeg)
            tmpGraphics.Dispose()
            tmpImg.Dispose()
            img.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' Uploads larger than maxWidth x maxHeight in either direction are centre-cropped to the box's
    ''' aspect ratio and then resampled to exactly that size; smaller uploads are re-encoded
    ''' unchanged.
    ''' </summary>
    Public Shared Sub CutForCustom(ByVal postedFile As HttpPostedFile, ByVal fileSaveUrl As String, ByVal maxWidth As Integer, ByVal maxHeight As Integer, ByVal quality As Integer)
        Dim img As Image

        img = Image.FromStream(postedFile.InputStream, True)

        If img.Width > maxWidth OrElse img.Height > maxHeight Then

            ' Width-to-height ratios of the box and of the upload decide which side gets cropped.
            Dim templateRate As Double = CDbl(maxWidth) / CDbl(maxHeight)
            Dim initRate As Double = CDbl(img.Width) / CDbl(img.Height)

            ' Exact Double comparison, so only identical ratios skip the crop.
            If templateRate <> initRate Then
                Dim pickedImage As Image = Nothing
                Dim pickedGraphics As Graphics = Nothing
                Dim cut As New Rectangle(0, 0, 0, 0)
                Dim dest As New Rectangle(0, 0, 0, 0)

                If templateRate <= initRate Then
                    ' The box is narrower than the upload, so full height is kept and width
                    ' cropped. Example: box 400x300 (1.333), upload 1000x500: crop width 666,
                    ' cut.X = floor(333.33 / 2) = 166.
                    pickedImage = New Bitmap(CInt(Math.Floor(img.Height * templateRate)), img.Height)
                    pickedGraphics = Graphics.FromImage(pickedImage)
                    cut.X = CInt(Math.Floor((img.Width - img.Height * templateRate) / 2))
                    cut.Y = 0
                    cut.Width = CInt(Math.Floor(img.Height * templateRate))
                    cut.Height = img.Height
                    dest.X = 0
                    dest.Y = 0
                    dest.Width = CInt(Math.Floor(img.Height * templateRate))
                    dest.Height = img.Height
                Else
                    ' The box is wider than the upload, so full width is kept and height cropped.
                    ' Example: box 400x300, upload 600x900: crop height 450, cut.Y = 225.
                    pickedImage = New Bitmap(img.Width, CInt(Math.Floor(img.Width / templateRate)))
                    pickedGraphics = Graphics.FromImage(pickedImage)
                    cut.X = 0
                    cut.Y = CInt(Math.Floor((img.Height - img.Width / templateRate) / 2))
                    cut.Width = img.Width
                    cut.Height = CInt(Math.Floor(img.Width / templateRate))
                    dest.X = 0
                    dest.Y = 0
                    dest.Width = img.Width
                    dest.Height = CInt(Math.Floor(img.Width / templateRate))
                End If

                pickedGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                pickedGraphics.SmoothingMode = SmoothingMode.HighQuality
                pickedGraphics.DrawImage(img, dest, cut, GraphicsUnit.Pixel)

                ' The final canvas is exactly the box size; a crop smaller than the box is
                ' enlarged, e.g. a 300x800 upload crops to 300x225 and is stretched to 400x300.
                Dim tmpBmp As Image = New Bitmap(maxWidth, maxHeight)
                Dim tmpGraphics As Graphics = Graphics.FromImage(tmpBmp)
                tmpGraphics.InterpolationMode = InterpolationMode.High
                tmpGraphics.SmoothingMode = SmoothingMode.HighQuality
                tmpGraphics.Clear(Color.White)
                tmpGraphics.DrawImage(pickedImage, New Rectangle(0, 0, maxWidth, maxHeight), New Rectangle(0, 0, pickedImage.Width, pickedImage.Height), GraphicsUnit.Pixel)

                Dim res() As ImageCodecInfo = ImageCodecInfo.GetImageEncoders()
                Dim encoder As ImageCodecInfo = Nothing
                ' The loop does not exit on a match, so the last encoder passing the test is used;
                ' if none passes, encoder stays Nothing.
                For Each codec As ImageCodecInfo In res
                    If codec.MimeType = "" OrElse codec.MimeType = "" OrElse codec.MimeType = "" OrElse codec.MimeType = "" Then
                        encoder = codec
                    End If
                Next

                ' Quality is honoured only on this cropping path; the equal-ratio and small-image
                ' paths save with default JPEG settings.
                Dim encoderParams As New System.Drawing.Imaging.EncoderParameters(1)
                encoderParams.Param(0) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Quality, quality)
                tmpBmp.Save(fileSaveUrl, encoder, encoderParams)

                tmpGraphics.Dispose()
                tmpBmp.Dispose()
                pickedGraphics.Dispose()
                pickedImage.Dispose()
            Else
                ' Ratio already matches, so the upload is resampled straight to the box size.
                Dim tmpBmp As Image = New Bitmap(maxWidth, maxHeight)
                Dim tmpGraphics As Graphics = Graphics.FromImage(tmpBmp)
                tmpGraphics.InterpolationMode = InterpolationMode.High
                tmpGraphics.SmoothingMode = SmoothingMode.HighQuality
                tmpGraphics.Clear(Color.White)
                tmpGraphics.DrawImage(img, New Rectangle(0, 0, maxWidth, maxHeight), New Rectangle(0, 0, img.Width, img.Height), GraphicsUnit.Pixel)
                tmpBmp.Save(fileSaveUrl, ImageFormat.Jpeg)
            End If

        Else
            ' Small enough uploads keep their size and are only re-encoded as JPEG.
            img.Save(fileSaveUrl, ImageFormat.Jpeg)
        End If

        img.Dispose()
    End Sub


    ''修剪成正方形，剪掉多少顾多少，不足不补齐，超过裁剪
    Public Shared Sub CutForSquare(ByVal postedFile As HttpPostedFile, ByVal fileSaveUrl As String, ByVal side As Integer, ByVal quality As Integer)
        ' The target folder is created when missing.
        Dim dir As String = Path.GetDirectoryName(fileSaveUrl)
        If Not Directory.Exists(dir) Then
            Directory.CreateDirectory(dir)
        End If

        Dim img As Image = Image.FromStream(postedFile.InputStream, True)

        ' A picture fitting inside side x side is saved at its own size without squaring or
        ' padding.
        If img.Width <= side AndAlso img.Height <= side Then
            img.Save(fileSaveUrl, ImageFormat.Jpeg)
        Else
            Dim initWidth As Integer = img.Width
            Dim initHeight As Integer = img.Height

            If initWidth <> initHeight Then
                Dim pickedImage As Image = Nothing
                Dim pickedGraphics As Graphics = Nothing

                ' Portrait or square-edge case: full width kept and height centre-cropped.
                ' Example: 600x1000 gives cut.Y = 200 and a 600x600 square.
                If initWidth <= initHeight Then
                    pickedImage = New Bitmap(initWidth, initWidth)
                    pickedGraphics = Graphics.FromImage(pickedImage)
                    pickedGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                    pickedGraphics.SmoothingMode = SmoothingMode.HighQuality
                    Dim cut As New Rectangle(0, CInt((initHeight - initWidth) / 2), initWidth, initWidth)
                    Dim dest As New Rectangle(0, 0, initWidth, initWidth)
                    pickedGraphics.DrawImage(img, dest, cut, GraphicsUnit.Pixel)
                    ' The recorded height now matches the square, so the scaling step reads the
                    ' whole crop.
                    initHeight = initWidth
                Else
                    ' Landscape: full height kept and width centre-cropped around the middle.
                    pickedImage = New Bitmap(initHeight, initHeight)
                    pickedGraphics = Graphics.FromImage(pickedImage)
                    pickedGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                    pickedGraphics.SmoothingMode = SmoothingMode.HighQuality
                    Dim cut As New Rectangle(CInt((initWidth - initHeight) / 2), 0, initHeight, initHeight)
                    Dim dest As New Rectangle(0, 0, initHeight, initHeight)
                    pickedGraphics.DrawImage(img, dest, cut, GraphicsUnit.Pixel)
                    initWidth = initHeight
                End If

                ' The decoded upload is disposed and img now refers to the square copy, so the
                ' scaling step below reads the cropped picture.
                img.Dispose()
                img = CType(pickedImage.Clone(), Image)
                pickedGraphics.Dispose()
                pickedImage.Dispose()
            End If

            ''缩小
            Dim tmpBmp As Image = New Bitmap(side, side)
            Dim tmpGraphics As Graphics = Graphics.FromImage(tmpBmp)
            tmpGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
            tmpGraphics.SmoothingMode = SmoothingMode.HighQuality
            tmpGraphics.Clear(Color.White)
            ' The source rectangle uses the square's size, which is why both dimensions were
            ' updated above.
            tmpGraphics.DrawImage(img, New Rectangle(0, 0, side, side), New Rectangle(0, 0, initWidth, initHeight), GraphicsUnit.Pixel)

            Dim res() As ImageCodecInfo = ImageCodecInfo.GetImageEncoders()
            Dim encoder As ImageCodecInfo = Nothing
            ' The last matching encoder wins; encoder stays Nothing when no codec passes the test.
            For Each codec As ImageCodecInfo In res
                If codec.MimeType = "" OrElse codec.MimeType = "" OrElse codec.MimeType = "" OrElse codec.MimeType = "" Then
                    encoder = codec
                End If
            Next

            ''设置质量图片
            Dim encoderParams As New System.Drawing.Imaging.EncoderParameters(1)
            encoderParams.Param(0) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Quality, quality)
            ' Quality applies only on this path; the small-picture branch saves with default JPEG
            ' settings.
            tmpBmp.Save(fileSaveUrl, encoder, encoderParams)
            encoderParams.Dispose()

            tmpGraphics.Dispose()
            tmpBmp.Dispose()
            img.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Same crop-and-scale rules as the upload overload, reading from a stream the caller owns and
    ''' must keep open for the call.
    ''' </summary>
    Public Shared Sub CutForSquare(ByVal fromFile As Stream, ByVal fileSaveUrl As String, ByVal side As Integer, ByVal quality As Integer)
        Dim dir As String = Path.GetDirectoryName(fileSaveUrl)
        If Not Directory.Exists(dir) Then
            Directory.CreateDirectory(dir)
        End If

        ' Embedded colour management is used when decoding.
        Dim img As Image = Image.FromStream(fromFile, True)

        If img.Width <= side AndAlso img.Height <= side Then
            img.Save(fileSaveUrl, ImageFormat.Jpeg)
        Else
            Dim initWidth As Integer = img.Width
            Dim initHeight As Integer = img.Height

            If initWidth <> initHeight Then
                Dim pickedImage As Image = Nothing
                Dim pickedGraphics As Graphics = Nothing

                If initWidth <= initHeight Then
                    pickedImage = New Bitmap(initWidth, initWidth)
                    pickedGraphics = Graphics.FromImage(pickedImage)
                    pickedGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                    pickedGraphics.SmoothingMode = SmoothingMode.HighQuality
                    Dim cut As New Rectangle(0, CInt((initHeight - initWidth) / 2), initWidth, initWidth)
                    Dim dest As New Rectangle(0, 0, initWidth, initWidth)
                    pickedGraphics.DrawImage(img, dest, cut, GraphicsUnit.Pixel)
                    initHeight = initWidth
                Else
                    pickedImage = New Bitmap(initHeight, initHeight)
                    pickedGraphics = Graphics.FromImage(pickedImage)
                    pickedGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                    pickedGraphics.SmoothingMode = SmoothingMode.HighQuality
                    Dim cut As New Rectangle(CInt((initWidth - initHeight) / 2), 0, initHeight, initHeight)
                    Dim dest As New Rectangle(0, 0, initHeight, initHeight)
                    pickedGraphics.DrawImage(img, dest, cut, GraphicsUnit.Pixel)
                    initWidth = initHeight
                End If

                img.Dispose()
                ' img now refers to the square copy, so the scaling step reads the cropped
                ' picture.
                img = CType(pickedImage.Clone(), Image)
                pickedGraphics.Dispose()
                pickedImage.Dispose()
            End If

            ''缩小
            Dim tmpBmp As Image = New Bitmap(side, side)
            Dim tmpGraphics As Graphics = Graphics.FromImage(tmpBmp)
            tmpGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
            tmpGraphics.SmoothingMode = SmoothingMode.HighQuality
            tmpGraphics.Clear(Color.White)
            ' Resamples the whole square into a side x side canvas with a white background.
            tmpGraphics.DrawImage(img, New Rectangle(0, 0, side, side), New Rectangle(0, 0, initWidth, initHeight), GraphicsUnit.Pixel)

            Dim res() As ImageCodecInfo = ImageCodecInfo.GetImageEncoders()
            Dim encoder As ImageCodecInfo = Nothing
            For Each codec As ImageCodecInfo In res
                If codec.MimeType = "" OrElse codec.MimeType = "" OrElse codec.MimeType = "" OrElse codec.MimeType = "" Then
                    encoder = codec
                End If
            Next

            ''设置质量图片
            Dim encoderParams As New System.Drawing.Imaging.EncoderParameters(1)
            encoderParams.Param(0) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Quality, quality)
            ' The requested quality is applied here; the small-picture branch uses default
            ' settings.
            tmpBmp.Save(fileSaveUrl, encoder, encoderParams)
            encoderParams.Dispose()

            tmpGraphics.Dispose()
            tmpBmp.Dispose()
            img.Dispose()
        End If

    End Sub

#Region "Web图片相关"

    ''' <summary>
    ''' 根据标识获取Bitmap
    ''' </summary>
    ''' <param name="inputStream">图片的流</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetBitmapFromStream(inputStream As Stream) As Bitmap
        ' The stream must stay open as long as the returned bitmap is used, as for any GDI+ image
        ' built from a stream.
        Return New Bitmap(inputStream)
    End Function

    ''' <summary>
    ''' 是否是网络图片
    ''' </summary>
    ''' <param name="contentType">contentType字符串</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsWebImage(contentType As String) As Boolean
        ' Only these five exact content-type strings return True; any other value, including one
        ' of these with parameters appended, returns False.
        Select Case contentType
            Case "image/jpeg", "image/pjpeg", "image/bmp", "image/x-png", "image/png"
                Return True
            Case Else
                Return False
        End Select
    End Function

#End Region

    ''' <summary>
    ''' 响应HttpRequest流，上传图片
    ''' </summary>
    ''' <param name="postedFile">上传至Web服务器的文件的包装</param>
    ''' <param name="templateWidth">模板宽度</param>
    ''' <param name="templateHeight">模板高度</param>
    ''' <param name="fileSaveUrl">保存路径</param>
    ''' <remarks></remarks>
    Public Shared Sub UploadImage(postedFile As HttpPostedFile, templateWidth As Integer, templateHeight As Integer, fileSaveUrl As String)
        ' Same crop-to-ratio-then-resample rules as CutForCustom, but every branch saves with
        ' default JPEG settings.
        Dim img As Image

        img = Image.FromStream(postedFile.InputStream, True)

        ' Uploads within the template in both directions skip to the unchanged save at the end.
        If img.Width > templateWidth OrElse img.Height > templateHeight Then

            ''模板的宽高比
            Dim templateProportion As Double = Double.Parse(templateWidth.ToString) / templateHeight
            Dim mProportion As Double = Double.Parse(img.Width.ToString) / img.Height

            ' Exact comparison of the two ratios; only identical ones go straight to resampling.
            If templateProportion <> mProportion Then
                Dim tempbm As Image = Nothing
                Dim tempg As Graphics = Nothing
                Dim cut As New Rectangle(0, 0, 0, 0)
                Dim dest As New Rectangle(0, 0, 0, 0)

                If templateProportion <= mProportion Then
                    ' Template narrower than the upload: full height, width cropped around the
                    ' centre. Example: template 300x200 (1.5), upload 900x400: width 600, cut.X =
                    ' 150.
                    tempbm = New Bitmap(Integer.Parse(Math.Floor(img.Height * templateProportion).ToString), img.Height)
                    tempg = Graphics.FromImage(tempbm)
                    cut.X = Integer.Parse(Math.Floor((img.Width - img.Height * templateProportion) / 2).ToString)  '从什么位置X开始获取图片的宽
                    cut.Y = 0  '从什么位置Y开始获取图片的高
                    cut.Width = Integer.Parse(Math.Floor(img.Height * templateProportion).ToString)
                    cut.Height = img.Height
                    dest.X = 0
                    dest.Y = 0
                    dest.Width = Integer.Parse(Math.Floor(img.Height * templateProportion).ToString)
                    dest.Height = img.Height
                Else
                    ' Template wider than the upload: full width, height cropped around the centre
                    ' by the same rule.
                    tempbm = New Bitmap(img.Width, Integer.Parse(Math.Floor(img.Width / templateProportion).ToString))
                    tempg = Graphics.FromImage(tempbm)
                    cut.X = 0  '从什么位置X开始获取图片的宽
                    cut.Y = Integer.Parse(Math.Floor((img.Height - img.Width / templateProportion) / 2).ToString)  '从什么位置Y开始获取图片的高
                    cut.Width = img.Width
                    cut.Height = Integer.Parse(Math.Floor(img.Width / templateProportion).ToString)
                    dest.X = 0
                    dest.Y = 0
                    dest.Width = img.Width
                    dest.Height = Integer.Parse(Math.Floor(img.Width / templateProportion).ToString)
                End If

                tempg.InterpolationMode = InterpolationMode.HighQualityBicubic
                tempg.SmoothingMode = SmoothingMode.HighQuality

                '将原图按要求截取一部分
                tempg.DrawImage(img, dest, cut, GraphicsUnit.Pixel)

                ' The crop is resampled to exactly the template size, enlarging it when the crop
                ' is smaller in a direction.
                Dim resultImage As Image = New Bitmap(templateWidth, templateHeight)
                Dim resultGraphics As Graphics = Graphics.FromImage(resultImage)
                resultGraphics.InterpolationMode = InterpolationMode.High
                resultGraphics.SmoothingMode = SmoothingMode.HighQuality
                resultGraphics.Clear(Color.White)
                resultGraphics.DrawImage(tempbm, New Rectangle(0, 0, templateWidth, templateHeight), New Rectangle(0, 0, tempbm.Width, tempbm.Height), GraphicsUnit.Pixel)

                resultImage.Save(fileSaveUrl, ImageFormat.Jpeg)

                resultGraphics.Dispose()
                resultImage.Dispose()
                tempg.Dispose()
                tempbm.Dispose()
            Else
                ' Ratios match, so the upload is resampled directly to the template size.
                Dim tempbm As Image = New Bitmap(templateWidth, templateHeight)
                Dim tempg As Graphics = Graphics.FromImage(tempbm)
                tempg.InterpolationMode = InterpolationMode.High
                tempg.SmoothingMode = SmoothingMode.HighQuality
                tempg.Clear(Color.White)
                tempg.DrawImage(img, New Rectangle(0, 0, templateWidth, templateHeight), New Rectangle(0, 0, img.Width, img.Height), GraphicsUnit.Pixel)

                tempbm.Save(fileSaveUrl, ImageFormat.Jpeg)
            End If

        Else
            ' Small uploads are re-encoded at their own size.
            img.Save(fileSaveUrl, ImageFormat.Jpeg)
        End If

        img.Dispose()
    End Sub

    ''' <summary>
    ''' Corners used by both watermark helpers, each placing the mark 10 pixels in from the chosen
    ''' edges.
    ''' </summary>
    Public Enum MarkPosition

        MP_Left_Top

        MP_Left_Bottom

        MP_Right_Top

        MP_Right_Bottom

    End Enum

End Class
