' Turns an uploaded or streamed picture into a resized JPEG on disk, and reads a layout of named
' rectangles so tiles can be copied out of a larger composite bitmap. The resizing methods share
' one pattern. Each decodes the input with Image.FromStream and saves it at its own size when it
' already fits the limits. Otherwise it draws it through one or two intermediate bitmaps onto a
' white canvas of the target size and saves that. CutForCustom and both CutForSquare overloads
' crop the centre to the target aspect ratio before scaling, while ZoomAuto keeps the whole
' picture, scales it proportionally and can stamp text and image watermarks. getImageScopeFromXML
' returns rectangles whose X, Y, Width and Height match the parameters of getImageFromImageFile;
' every member is Shared, so calls share no state.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Web
Imports System.Xml

''' <summary>
''' All members are Shared and stateless; each call owns and disposes the images and Graphics it
''' creates, except the bitmap getImageFromImageFile returns.
''' </summary>
Public Class ImageHelper
    ''' <summary>
    ''' Produces an image exactly maxWidth by maxHeight unless the source already fits both limits.
    ''' The quality setting reaches the encoder only on the crop path; the other two paths save with
    ''' the default JPEG encoder. The target folder is not created here, so it must already exist.
    ''' </summary>
    Public Shared Sub CutForCustom(postedFile As HttpPostedFile, fileSaveUrl As String, maxWidth As Integer, maxHeight As Integer, quality As Integer)
        Dim iSource As Image = Image.FromStream(postedFile.InputStream, True)
        ' Both sides must be within their limits; an image over the limit on only one side still
        ' goes to the crop-and-scale path below, which can enlarge the other side.
        If iSource.Width <= maxWidth AndAlso iSource.Height <= maxHeight Then
            ' 如果在一定尺寸范围内，直接保存原文件
            iSource.Save(fileSaveUrl, ImageFormat.Jpeg)
        Else
            Dim tThumbnailScale As Double = CDbl(maxWidth) / CDbl(maxHeight)
            Dim tScale As Double = CDbl(iSource.Width) / CDbl(iSource.Height)
            ' The crop is skipped only when the two Double ratios are exactly equal, for example
            ' 1600x1200 to 800x600, where both are 4/3.
            Dim tNeedCut As Boolean = tThumbnailScale <> tScale
            If tNeedCut Then
                ' 否则进行裁剪、缩放
                Dim iCut As Image = Nothing
                Dim grCut As Graphics = Nothing
                Dim tSourceRect As Rectangle = New Rectangle(0, 0, 0, 0)
                Dim tDestinationRect As Rectangle = New Rectangle(0, 0, 0, 0)
                ' True when the source is relatively wider than the target, so the full height is
                ' kept and the width is trimmed equally from both sides. Example: source 1200x600
                ' (ratio 2), target 300x200 (ratio 1.5): the cut is floor(600*1.5)=900 wide
                ' starting at X=floor((1200-900)/2)=150.
                Dim tAutoSizeByHeight As Boolean = tThumbnailScale <= tScale
                If tAutoSizeByHeight Then
                    '以高度优先 截取中间部分
                    iCut = New Bitmap(CInt(Math.Floor(iSource.Height * tThumbnailScale)), iSource.Height)
                    grCut = Graphics.FromImage(iCut)
                    tSourceRect.X = CInt(Math.Floor((iSource.Width - iSource.Height * tThumbnailScale) / 2))
                    tSourceRect.Y = 0
                    tSourceRect.Width = CInt(Math.Floor(iSource.Height * tThumbnailScale))
                    tSourceRect.Height = iSource.Height
                    tDestinationRect.X = 0
                    tDestinationRect.Y = 0
                    tDestinationRect.Width = CInt(Math.Floor(iSource.Height * tThumbnailScale))
                    tDestinationRect.Height = iSource.Height
                Else
                    '以宽度优先 截取中间部分
                    iCut = New Bitmap(iSource.Width, CInt(Math.Floor(iSource.Width / tThumbnailScale)))
                    grCut = Graphics.FromImage(iCut)
                    tSourceRect.X = 0
                    ' Source relatively taller, so the full width is kept. Example: source
                    ' 600x1200 (ratio 0.5), target 300x200 (ratio 1.5): the cut is
                    ' floor(600/1.5)=400 high starting at Y=floor((1200-400)/2)=400.
                    tSourceRect.Y = CInt(Math.Floor((iSource.Height - iSource.Width / tThumbnailScale) / 2))
                    tSourceRect.Width = iSource.Width
                    tSourceRect.Height = CInt(Math.Floor(iSource.Width / tThumbnailScale))
                    tDestinationRect.X = 0
                    tDestinationRect.Y = 0
                    tDestinationRect.Width = iSource.Width
                    tDestinationRect.Height = CInt(Math.Floor(iSource.Width / tThumbnailScale))
                End If
                grCut.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                grCut.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                ' Copies the centred region one-to-one into iCut; no scaling happens yet, since
                ' the source and destination rectangles have the same size.
                grCut.DrawImage(iSource, tDestinationRect, tSourceRect, GraphicsUnit.Pixel)

                ' Second pass: iCut already has the target aspect ratio, so stretching it to
                ' maxWidth by maxHeight keeps proportions, apart from the rounding by Math.Floor
                ' above. A cut smaller than the target, such as 100x66 from a 100x1000 source, is
                ' enlarged.
                Dim iDestination As Image = New Bitmap(maxWidth, maxHeight)
                Dim gr As Graphics = Graphics.FromImage(iDestination)
                ' 缩放质量:high 高
                gr.InterpolationMode = Drawing2D.InterpolationMode.High
                gr.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                ' 背景白色清空
                gr.Clear(Color.White)
                ' The white clear matters for sources with transparency, because JPEG has no alpha
                ' channel and transparent pixels are blended onto the background.
                gr.DrawImage(iCut, New Rectangle(0, 0, maxWidth, maxHeight), New Rectangle(0, 0, iCut.Width, iCut.Height), GraphicsUnit.Pixel)

                ' 格式化图片  保证统一原理jPEG
                Dim imgCodecInfos As ImageCodecInfo() = ImageCodecInfo.GetImageEncoders()
                Dim jpgEncoderInfo As ImageCodecInfo = Nothing
                For Each ImageCodeInfoJpg As ImageCodecInfo In imgCodecInfos
                    ' Keeps the last encoder whose MimeType equals any of the four strings from
                    ' EL.GetString; that encoder and the quality parameter are passed to Save
                    ' below.
                    If ImageCodeInfoJpg.MimeType = EL.GetString(13590) OrElse ImageCodeInfoJpg.MimeType = EL.GetString(13614) OrElse ImageCodeInfoJpg.MimeType = EL.GetString(13636) OrElse ImageCodeInfoJpg.MimeType = EL.GetString(13658) Then
                        jpgEncoderInfo = ImageCodeInfoJpg
                    End If
                Next

                ' EncoderParameters holds one slot, and Encoder.Quality is the only setting given;
                ' the quality value is passed straight through.
                Dim ePrs As New EncoderParameters(1)
                ePrs.Param(0) = New EncoderParameter(Encoder.Quality, quality)

                iDestination.Save(fileSaveUrl, jpgEncoderInfo, ePrs)

                gr.Dispose()
                iDestination.Dispose()
                grCut.Dispose()
                iCut.Dispose()
            Else
                ' 宽高比一致，直接缩放
                Dim bmpDest As Image = New Bitmap(maxWidth, maxHeight)
                Dim grDest As Graphics = Graphics.FromImage(bmpDest)
                grDest.InterpolationMode = Drawing2D.InterpolationMode.High
                grDest.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                grDest.Clear(Color.White)
                grDest.DrawImage(iSource, New Rectangle(0, 0, maxWidth, maxHeight), New Rectangle(0, 0, iSource.Width, iSource.Height), GraphicsUnit.Pixel)
                ' Equal ratios: one direct scale to the target size, with no intermediate bitmap.
                bmpDest.Save(fileSaveUrl, ImageFormat.Jpeg)
            End If
        End If
        ' iSource is disposed on every path; an exception before this line leaves it undisposed.
        iSource.Dispose()
    End Sub

    ''' <summary>
    ''' 按照正方形进行裁剪、不拉伸尽量只截取其中图片并保持纵横比、适度留白
    ''' </summary>
    ''' <param name="postedFile">原图片文件</param>
    ''' <param name="fileSaveUrl">缩略图存放地址</param>
    ''' <param name="side">正方形边长</param>
    ''' <param name="quality">缩略图质量</param>
    Public Shared Sub CutForSquare(postedFile As HttpPostedFile, fileSaveUrl As String, side As Integer, quality As Integer)
        ' 创建目录
        Dim saveDir As String = Path.GetDirectoryName(fileSaveUrl)
        ' Creates the folder of fileSaveUrl if needed, so Save below can write into it.
        If Not Directory.Exists(saveDir) Then
            Directory.CreateDirectory(saveDir)
        End If

        Dim iSource As Image = Image.FromStream(postedFile.InputStream, True)

        ' Only an image whose both sides are at most side is kept at its own size and saved as
        ' JPEG; a 300x100 image with side 200 is cropped to 100x100 and then enlarged to 200x200.
        If iSource.Width <= side AndAlso iSource.Height <= side Then
            ' 如果在一定尺寸范围内，直接保存原文件
            iSource.Save(fileSaveUrl, ImageFormat.Jpeg)
        Else
            ' 原图宽、高
            Dim dWidth As Integer = iSource.Width
            ' dWidth and dHeight describe the current source. After the crop they both hold the
            ' square's edge, so the final draw reads the whole square.
            Dim dHeight As Integer = iSource.Height

            ' 即需要剪裁(宽高不一致的情况下)
            If dWidth <> dHeight Then
                Dim saveImage As Image = Nothing
                Dim squareGraphics As Graphics = Nothing
                ' The shorter side becomes the square's edge; a tall image loses equal parts from
                ' top and bottom, a wide image from left and right.
                If dWidth <= dHeight Then
                    '先把原始图片转成宽高一致的图片
                    saveImage = New Bitmap(dWidth, dWidth)
                    squareGraphics = Graphics.FromImage(saveImage)
                    squareGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                    squareGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                    ' CInt rounds half to even, so an odd difference is split as evenly as it can
                    ' be: a 600x801 image gives (801-600)/2=100.5, which rounds to Y=100.
                    Dim fromRect As Rectangle = New Rectangle(0, CInt((dHeight - dWidth) / 2), dWidth, dWidth)
                    Dim toRect As Rectangle = New Rectangle(0, 0, dWidth, dWidth)
                    squareGraphics.DrawImage(iSource, toRect, fromRect, GraphicsUnit.Pixel)
                    dHeight = dWidth
                Else
                    '先把原始图片转成宽高一致的图片
                    saveImage = New Bitmap(dHeight, dHeight)
                    squareGraphics = Graphics.FromImage(saveImage)
                    squareGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                    squareGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                    ' Example: 800x600 gives a 600x600 square taken from X=CInt(200/2)=100.
                    Dim fromRect As Rectangle = New Rectangle(CInt((dWidth - dHeight) / 2), 0, dHeight, dHeight)
                    Dim toRect As Rectangle = New Rectangle(0, 0, dHeight, dHeight)
                    squareGraphics.DrawImage(iSource, toRect, fromRect, GraphicsUnit.Pixel)
                    dWidth = dHeight
                End If
                ' The decoded upload is disposed and the square copy replaces iSource, so that
                ' saveImage and squareGraphics can be disposed now. The clone is the image disposed at the end.
                iSource.Dispose()
                iSource = DirectCast(saveImage.Clone(), Image)
                squareGraphics.Dispose()
                saveImage.Dispose()
            End If

            ' Final canvas, always side by side; the square is scaled down, or up, to fill it.
            Dim b As Image = New Bitmap(side, side)
            Dim g As Graphics = Graphics.FromImage(b)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            ' White background so transparent source pixels end up white in the JPEG.
            g.Clear(Color.White)
            '把原始图像绘制成上面所设置宽高的缩小图
            g.DrawImage(iSource, New Rectangle(0, 0, side, side), New Rectangle(0, 0, dWidth, dHeight), GraphicsUnit.Pixel)

            ' 格式化图片  保证统一原理jPEG
            Dim imgCodecInfos As ImageCodecInfo() = ImageCodecInfo.GetImageEncoders()
            Dim jpgEncoderInfo As ImageCodecInfo = Nothing
            For Each ImageCodeInfoJpg As ImageCodecInfo In imgCodecInfos
                ' Same encoder search as in CutForCustom: the last encoder whose MimeType matches
                ' one of the four EL.GetString values is used.
                If ImageCodeInfoJpg.MimeType = EL.GetString(13590) OrElse ImageCodeInfoJpg.MimeType = EL.GetString(13614) OrElse ImageCodeInfoJpg.MimeType = EL.GetString(13636) OrElse ImageCodeInfoJpg.MimeType = EL.GetString(13658) Then
                    jpgEncoderInfo = ImageCodeInfoJpg
                End If
            Next
            Dim ePrs As New EncoderParameters(1)
            ePrs.Param(0) = New EncoderParameter(Encoder.Quality, quality)

            ' Unlike CutForCustom's equal-ratio path, this save always applies the quality
            ' parameter once the image is resized.
            b.Save(fileSaveUrl, jpgEncoderInfo, ePrs)
            ePrs.Dispose()
            g.Dispose()
            b.Dispose()
            iSource.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' 按照正方形进行裁剪、不拉伸尽量只截取其中图片并保持纵横比、适度留白
    ''' </summary>
    ''' <param name="fromFile">原图片文件流</param>
    ''' <param name="fileSaveUrl">缩略图存放地址</param>
    ''' <param name="side">正方形边长</param>
    ''' <param name="quality">缩略图质量</param>
    Public Shared Sub CutForSquare(fromFile As Stream, fileSaveUrl As String, side As Integer, quality As Integer)
        ' 创建目录
        Dim saveDir As String = Path.GetDirectoryName(fileSaveUrl)
        ' Same steps as the HttpPostedFile overload, but the input is a caller-supplied stream
        ' that this method neither rewinds nor closes; decoding starts at the stream's current
        ' position.
        If Not Directory.Exists(saveDir) Then
            Directory.CreateDirectory(saveDir)
        End If

        ' GDI+ requires the stream behind an image to stay open while the image is in use, so the
        ' caller must not close fromFile before this method returns.
        Dim iSource As Image = Image.FromStream(fromFile, True)

        If iSource.Width <= side AndAlso iSource.Height <= side Then
            ' 如果在一定尺寸范围内，直接保存原文件
            iSource.Save(fileSaveUrl, ImageFormat.Jpeg)
        Else
            ' 原图宽、高
            Dim dWidth As Integer = iSource.Width
            Dim dHeight As Integer = iSource.Height

            ' 即需要剪裁(宽高不一致的情况下)
            If dWidth <> dHeight Then
                Dim saveImage As Image = Nothing
                Dim squareGraphics As Graphics = Nothing
                ' Crops the centred square exactly as the other overload does, for example 800x600
                ' to a 600x600 square from X=100.
                If dWidth <= dHeight Then
                    '先把原始图片转成宽高一致的图片
                    saveImage = New Bitmap(dWidth, dWidth)
                    squareGraphics = Graphics.FromImage(saveImage)
                    squareGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                    squareGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                    ' CInt rounds half to even, so an odd difference of the two sides puts the
                    ' extra pixel on one side.
                    Dim fromRect As Rectangle = New Rectangle(0, CInt((dHeight - dWidth) / 2), dWidth, dWidth)
                    Dim toRect As Rectangle = New Rectangle(0, 0, dWidth, dWidth)
                    squareGraphics.DrawImage(iSource, toRect, fromRect, GraphicsUnit.Pixel)
                    dHeight = dWidth
                Else
                    '先把原始图片转成宽高一致的图片
                    saveImage = New Bitmap(dHeight, dHeight)
                    squareGraphics = Graphics.FromImage(saveImage)
                    squareGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                    squareGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                    Dim fromRect As Rectangle = New Rectangle(CInt((dWidth - dHeight) / 2), 0, dHeight, dHeight)
                    Dim toRect As Rectangle = New Rectangle(0, 0, dHeight, dHeight)
                    squareGraphics.DrawImage(iSource, toRect, fromRect, GraphicsUnit.Pixel)
                    dWidth = dHeight
                End If
                iSource.Dispose()
                ' The clone replaces the decoded stream image, so saveImage can be disposed right
                ' away while iSource stays valid until the end.
                iSource = DirectCast(saveImage.Clone(), Image)
                squareGraphics.Dispose()
                saveImage.Dispose()
            End If

            Dim b As Image = New Bitmap(side, side)
            Dim g As Graphics = Graphics.FromImage(b)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            g.Clear(Color.White)
            '把原始图像绘制成上面所设置宽高的缩小图
            g.DrawImage(iSource, New Rectangle(0, 0, side, side), New Rectangle(0, 0, dWidth, dHeight), GraphicsUnit.Pixel)

            ' 格式化图片  保证统一原理jPEG
            Dim imgCodecInfos As ImageCodecInfo() = ImageCodecInfo.GetImageEncoders()
            Dim jpgEncoderInfo As ImageCodecInfo = Nothing
            For Each ImageCodeInfoJpg As ImageCodecInfo In imgCodecInfos
                If ImageCodeInfoJpg.MimeType = EL.GetString(13590) OrElse ImageCodeInfoJpg.MimeType = EL.GetString(13614) OrElse ImageCodeInfoJpg.MimeType = EL.GetString(13636) OrElse ImageCodeInfoJpg.MimeType = EL.GetString(13658) Then
                    jpgEncoderInfo = ImageCodeInfoJpg
                End If
            Next

            Dim ePrs As New EncoderParameters(1)
            ePrs.Param(0) = New EncoderParameter(Encoder.Quality, quality)
            ' The square is scaled to side by side and saved with the chosen encoder and quality.
            b.Save(fileSaveUrl, jpgEncoderInfo, ePrs)
            ePrs.Dispose()
            g.Dispose()
            b.Dispose()
            iSource.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Copies a StartX, StartY, iWidth by iHeight region of AllBitmap into a new bitmap owned by
    ''' the caller.
    ''' </summary>
    Public Shared Function getImageFromImageFile(AllBitmap As Bitmap, StartX As Integer, StartY As Integer, iWidth As Integer, iHeight As Integer) As Bitmap
        ' Returns Nothing instead of throwing when there is no sheet or the start point lies
        ' outside it.
        If AllBitmap Is Nothing Then
            Return Nothing
        End If

        Dim fullWidth As Integer = AllBitmap.Width
        Dim fullHeight As Integer = AllBitmap.Height

        ' A start equal to the width or height is already past the last pixel, so it also returns
        ' Nothing.
        If StartX >= fullWidth OrElse StartY >= fullHeight Then
            Return Nothing
        End If

        ' Clamps the region to the sheet's right and bottom edges. Example: a 256-wide sheet with
        ' StartX=240 and iWidth=32 gives a 16-pixel-wide tile.
        If StartX + iWidth > fullWidth Then
            iWidth = fullWidth - StartX
        End If

        If StartY + iHeight > fullHeight Then
            iHeight = fullHeight - StartY
        End If

        ' The tile is 32-bit ARGB, whatever the source format, so an indexed (palette) image can
        ' be drawn onto it too.
        Dim FinishedBitmap As New Bitmap(iWidth, iHeight)
        Dim g As Graphics = Graphics.FromImage(FinishedBitmap)
        ' The source and destination rectangles have the same size, so pixels are copied without
        ' scaling.
        g.DrawImage(AllBitmap, New Rectangle(0, 0, iWidth, iHeight), New Rectangle(StartX, StartY, iWidth, iHeight), GraphicsUnit.Pixel)
        g.Dispose()

        ' 以左上角像素颜色作为透明色
        FinishedBitmap.MakeTransparent(AllBitmap.GetPixel(0, 0))

        ' The colour made transparent above is the whole sheet's top-left pixel, not the tile's
        ' own, so every tile from one sheet uses the same key colour.
        Return FinishedBitmap
    End Function

    ''' <summary>
    ''' 根据所选的XML文件获取配置信息
    ''' </summary>
    ''' <param name="xmlPath"></param>
    ''' <param name="BigImageName">复合图片的名称</param>
    ''' <param name="ItemName"></param>
    ''' <returns></returns>
    Public Shared Function getImageScopeFromXML(xmlPath As String, <Out()> ByRef BigImageName As String, ItemName As String) As Dictionary(Of String, Rectangle)
        ' Keys are item names and must be unique across all groups, because Dictionary.Add throws
        ' on a duplicate key.
        Dim dic As Dictionary(Of String, Rectangle) = New Dictionary(Of String, Rectangle)
        Dim xmlDoc As XmlDocument = New XmlDocument()
        ' With no resolver, the document loads without fetching any external DTD or entity.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(xmlPath)

        ' The root node is found by an XPath from EL.GetString; its children are assigned but the
        ' groups below are read through a separate query.
        Dim root As XmlNode = xmlDoc.SelectSingleNode(EL.GetString(13680))
        Dim nodes As XmlNodeList = root.ChildNodes

        ' BigImageName comes from an attribute of the root node and is returned through the ByRef
        ' parameter.
        BigImageName = root.Attributes(EL.GetString(13710)).InnerText.ToString()

        Dim t_name As String = String.Empty
        Dim t_w As Integer = 0
        Dim t_h As Integer = 0
        ' The group query is built by placing ItemName between two EL.GetString pieces, so only
        ' groups matching that item name contribute rectangles.
        Dim tempNodes As XmlNodeList = xmlDoc.SelectNodes(EL.GetString(13722) & ItemName & EL.GetString(13760))

        Dim z As Integer = 0
        Do While z < tempNodes.Count
            ' Each matched node is cast to XmlElement; the group's name is read into t_name, and
            ' its width and height apply to every item inside it.
            Dim groupElement As XmlElement = CType(tempNodes(z), XmlElement)
            t_name = groupElement.GetAttribute(EL.GetString(13710)).ToString()
            ' GetAttribute returns an empty string for a missing attribute, and Convert.ToInt32
            ' then throws FormatException, as it does for any non-numeric value.
            t_w = Convert.ToInt32(groupElement.GetAttribute(EL.GetString(13768)).ToString())
            t_h = Convert.ToInt32(groupElement.GetAttribute(EL.GetString(13782)).ToString())

            Dim itemNodes As XmlNodeList = groupElement.ChildNodes
            Dim j As Integer = 0
            Do While j < itemNodes.Count
                ' Every child of a group is cast to XmlElement, so a comment or other non-element
                ' child throws InvalidCastException.
                Dim itemElement As XmlElement = CType(itemNodes.Item(j), XmlElement)
                Dim i_name As String = itemElement.GetAttribute(EL.GetString(13798)).ToString()
                Dim x As Integer = Convert.ToInt32(itemElement.GetAttribute(EL.GetString(13806)).ToString())
                Dim y As Integer = Convert.ToInt32(itemElement.GetAttribute(EL.GetString(13818)).ToString())

                ' Items carry only a position; the size comes from their group. Example: a group
                ' of width 32 and height 32 with an item at x=64, y=0 gives the rectangle (64, 0,
                ' 32, 32).
                Dim dRect As Rectangle = New Rectangle(x, y, t_w, t_h)

                dic.Add(i_name, dRect)
                j += 1
            Loop
            z += 1
        Loop

        ' An empty dictionary is returned when no group matches ItemName.
        Return dic
    End Function

    ''' <summary>
    ''' Returns True only when contentType equals one of five EL.GetString values; the comparison is
    ''' exact and case-sensitive.
    ''' </summary>
    Public Shared Function IsWebImage(contentType As String) As Boolean
        ' Four of these five strings are the same ones the encoder search above compares MimeType
        ' against.
        If contentType <> EL.GetString(13828) AndAlso contentType <> EL.GetString(13590) AndAlso contentType <> EL.GetString(13658) AndAlso contentType <> EL.GetString(13614) AndAlso contentType <> EL.GetString(13636) Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' 按照高或者宽（哪个先到尺寸大就按哪个算）在一定范围内【水印支持】
    ''' </summary>
    ''' <param name="postedFile">原图片文件流</param>
    ''' <param name="savePath">缩略图保存地址</param>
    ''' <param name="targetWidth">宽度</param>
    ''' <param name="targetHeight">高度</param>
    Public Shared Sub ZoomAuto(postedFile As HttpPostedFile, savePath As String, targetWidth As Double, targetHeight As Double, watermarkText As String, watermarkImage As String)
        ' 创建目录
        Dim saveDir As String = Path.GetDirectoryName(savePath)
        ' Creates the folder of savePath if needed before anything is saved.
        If Not Directory.Exists(saveDir) Then
            Directory.CreateDirectory(saveDir)
        End If

        ' Both limits are Doubles, so the image's integer sizes are compared and divided as
        ' floating-point numbers below.
        Dim initImage As Image = Image.FromStream(postedFile.InputStream, True)

        ' Within both limits, the watermarks go onto the original image (or its 32-bit copy),
        ' which is saved at its own size.
        If initImage.Width <= targetWidth AndAlso initImage.Height <= targetHeight Then
            ' Graphics.FromImage throws for indexed pixel formats, so a palette image such as
            ' a GIF is first copied to a 32-bit bitmap that the watermarks can be drawn on.
            If (initImage.PixelFormat And PixelFormat.Indexed) <> 0 Then
                ' The original palette image is disposed once the 32-bit copy exists, and
                ' initImage refers to the copy from here on.
                Dim paletteImage As Image = initImage
                initImage = New Bitmap(paletteImage)
                paletteImage.Dispose()
            End If

            ' 文字水印
            If watermarkText <> "" Then
                Using gText As Graphics = Graphics.FromImage(initImage)
                    ' White text at point size 10 is placed 10 pixels from the top-left corner;
                    ' the font family name comes from EL.GetString.
                    Dim fontText As Font = New Font(EL.GetString(13854), 10)
                    Dim brushText As Brush = New SolidBrush(Color.White)
                    gText.DrawString(watermarkText, fontText, brushText, 10, 10)
                    gText.Dispose()
                End Using
            End If

            ' 图片水印
            If watermarkImage <> "" AndAlso File.Exists(watermarkImage) Then
                Using copyImage As Image = Image.FromFile(watermarkImage)
                    ' The watermark is skipped when it is larger than the picture in either
                    ' direction, because it would not fit in the bottom-right corner.
                    If initImage.Width >= copyImage.Width AndAlso initImage.Height >= copyImage.Height Then
                        Dim gWater As Graphics = Graphics.FromImage(initImage)
                        Dim imageAttr As New ImageAttributes()
                        Dim remapColor As New ColorMap()
                        ' Pure opaque green in the watermark is mapped to fully transparent, so
                        ' that colour acts as a cut-out.
                        remapColor.OldColor = Color.FromArgb(255, 0, 255, 0)
                        remapColor.NewColor = Color.FromArgb(0, 0, 0, 0)
                        Dim remapTable As ColorMap() = {remapColor}
                        imageAttr.SetRemapTable(remapTable, ColorAdjustType.Bitmap)
                        ' Identity matrix except the alpha row, which multiplies every pixel's
                        ' alpha by 0.5, so the watermark is drawn half transparent.
                        Dim colours As Single()() = {
                            New Single() {1, 0, 0, 0, 0},
                            New Single() {0, 1, 0, 0, 0},
                            New Single() {0, 0, 1, 0, 0},
                            New Single() {0, 0, 0, 0.5F, 0},
                            New Single() {0, 0, 0, 0, 1}
                        }
                        imageAttr.SetColorMatrix(New ColorMatrix(colours), ColorMatrixFlag.Default, ColorAdjustType.Bitmap)
                        ' The destination rectangle places the watermark flush with the
                        ' bottom-right corner at its own size, with no scaling.
                        gWater.DrawImage(copyImage, New Rectangle(initImage.Width - copyImage.Width, initImage.Height - copyImage.Height, copyImage.Width, copyImage.Height), 0, 0, copyImage.Width, copyImage.Height, GraphicsUnit.Pixel, imageAttr)
                        gWater.Dispose()
                    End If
                    copyImage.Dispose()
                End Using
            End If

            ' Saved as JPEG at the original size, with any watermarks included.
            initImage.Save(savePath, ImageFormat.Jpeg)
        Else
            ' 缩略图宽、高计算
            Dim [getWidth] As Double = initImage.Width
            Dim [getHeight] As Double = initImage.Height

            ' The side that is larger against its own limit is scaled to that limit, so the
            ' other side fits too. For example, 150x300 with limits 100x400 is 1.5 times the
            ' width limit and 0.75 times the height limit, so it becomes 100x200.
            If initImage.Height / targetHeight > initImage.Width / targetWidth Then
                ' 高先到尺寸
                If initImage.Height > targetHeight Then
                    [getHeight] = targetHeight
                    [getWidth] = initImage.Width * (targetHeight / initImage.Height)
                End If
            Else
                ' 宽先到尺寸（或同时到）
                If initImage.Width > targetWidth Then
                    [getWidth] = targetWidth
                    [getHeight] = initImage.Height * (targetWidth / initImage.Width)
                End If
            End If

            ' CInt rounds to the nearest integer. Example: 333x1000 with limits 100x100 has height
            ' ratio 10 against width ratio 3.33, so the height becomes 100 and the width
            ' 333*0.1=33.3, which is stored as 33.
            Dim img As Image = New Bitmap(CInt([getWidth]), CInt([getHeight]))
            Dim graphic As Graphics = Graphics.FromImage(img)

            '第一次绘制
            graphic.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            graphic.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            graphic.Clear(Color.White)
            ' The whole source is scaled into the new size in one draw onto a white background.
            graphic.DrawImage(initImage, New Rectangle(0, 0, img.Width, img.Height), New Rectangle(0, 0, initImage.Width, initImage.Height), GraphicsUnit.Pixel)

            ' 文字水印
            If watermarkText <> "" Then
                ' Watermarks are drawn after scaling, so their size and position do not depend on
                ' how far the picture was reduced.
                Using gText As Graphics = Graphics.FromImage(img)
                    Dim fontText As Font = New Font(EL.GetString(13862), 10)
                    Dim brushText As Brush = New SolidBrush(Color.White)
                    gText.DrawString(watermarkText, fontText, brushText, 10, 10)
                    gText.Dispose()
                End Using
            End If

            ' 图片水印
            If watermarkImage <> "" AndAlso File.Exists(watermarkImage) Then
                Using copyImage As Image = Image.FromFile(watermarkImage)
                    ' Same fit test as the unscaled branch, checked against the reduced size, so a
                    ' watermark can be dropped once the picture is small.
                    If img.Width >= copyImage.Width AndAlso img.Height >= copyImage.Height Then
                        Dim watermarkGraphics As Graphics = Graphics.FromImage(img)
                        Dim imageAtt As New ImageAttributes()
                        Dim cm As New ColorMap()
                        cm.OldColor = Color.FromArgb(255, 0, 255, 0)
                        cm.NewColor = Color.FromArgb(0, 0, 0, 0)
                        Dim remapTable As ColorMap() = {cm}
                        imageAtt.SetRemapTable(remapTable, ColorAdjustType.Bitmap)
                        Dim colours As Single()() = {
                            New Single() {1, 0, 0, 0, 0},
                            New Single() {0, 1, 0, 0, 0},
                            New Single() {0, 0, 1, 0, 0},
                            New Single() {0, 0, 0, 0.5F, 0},
                            New Single() {0, 0, 0, 0, 1}
                        }
                        imageAtt.SetColorMatrix(New ColorMatrix(colours), ColorMatrixFlag.Default, ColorAdjustType.Bitmap)
                        ' The same green-to-transparent remap and half alpha as above, placed in
                        ' the bottom-right corner of the scaled image.
                        watermarkGraphics.DrawImage(copyImage, New Rectangle(img.Width - copyImage.Width, img.Height - copyImage.Height, copyImage.Width, copyImage.Height), 0, 0, copyImage.Width, copyImage.Height, GraphicsUnit.Pixel, imageAtt)
                        watermarkGraphics.Dispose()
                    End If
                    copyImage.Dispose()
                End Using
            End If

            ' Saved with the default JPEG encoder; unlike the crop methods, no quality parameter
            ' is applied here.
            img.Save(savePath, ImageFormat.Jpeg)
            graphic.Dispose()
            img.Dispose()
            initImage.Dispose()
        End If
    End Sub
End Class
