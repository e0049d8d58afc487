' Extension methods on Image that crop one rectangle into a new Bitmap, cut an image into equal
' horizontal or vertical strips, and make the top-left pixel's color transparent. Each returns
' newly created bitmaps and leaves the source image unchanged.
Imports System.Drawing

Public Module Extensions_Image
    ''' <summary>
    ''' 截取图像
    ''' </summary>
    ''' <param name="sourceImage">源图像</param>
    ''' <param name="x">X坐标轴</param>
    ''' <param name="y">Y坐标轴</param>
    ''' <param name="width">截取的宽度</param>
    ''' <param name="height">截取的高度</param>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function GetSubImages(sourceImage As Image, x As Integer, y As Integer, width As Integer, height As Integer) As Image

        Dim b As Bitmap = New Bitmap(width, height)
        Dim g As Graphics = Graphics.FromImage(b)

        ' Locking on the source image makes concurrent callers cropping the same Image draw from
        ' it one at a time.
        SyncLock sourceImage
            g.DrawImage(sourceImage, New Rectangle(0, 0, width, height), _
                        New Rectangle(x, y, width, height), _
                        GraphicsUnit.Pixel)
        End SyncLock

        g.Dispose()
        Return b
    End Function

    ''' <summary>
    ''' 横向或纵向切图
    ''' </summary>
    ''' <param name="sourceImage">图像</param>
    ''' <param name="imageNum">需要水平或垂直分成的个数</param>
    ''' <param name="isVertical">是否垂直分割</param>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function GetSubImages(sourceImage As Image, imageNum As Integer, isVertical As Boolean) As Image()

        Dim imgs(imageNum - 1) As Bitmap
        Dim width As Integer = sourceImage.Width
        Dim height As Integer = sourceImage.Height
        Dim isHorizontal As Boolean = Not isVertical

        If isHorizontal Then
            ' CInt rounds to the nearest integer, so strips may not cover the image exactly: width
            ' 100 in 3 gives 33 and drops the last column, while width 11 in 4 gives 3 and the
            ' last strip reads past the edge.
            width = CInt(width / imageNum)
        Else
            height = CInt(height / imageNum)
        End If

        ''目标绘制区
        Dim rectDest As Rectangle = New Rectangle(0, 0, width, height)

        ''切第i片
        For i As Integer = 0 To imageNum - 1

            ''对应原图绘制区
            Dim rectSour As Rectangle
            ' With isVertical False, strips sit side by side along x; with True, they are stacked
            ' along y at offsets of i times height.
            If isVertical = False Then
                rectSour = New Rectangle(i * width, 0, width, height)
            Else
                rectSour = New Rectangle(0, i * height, width, height)
            End If

            imgs(i) = New Bitmap(width, height)

            Dim g As Graphics = Graphics.FromImage(imgs(i))

            ' Each strip's source region is drawn at the origin of its own bitmap, so every piece
            ' reuses the same rectDest.
            g.DrawImage(sourceImage, rectDest, rectSour, GraphicsUnit.Pixel)
        Next

        Return imgs
    End Function

    ''' <summary>
    ''' 设置透明色,需要调整
    ''' </summary>
    ''' <param name="sourceImage">需转换的图像</param>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function SetTransparent(sourceImage As Image) As Image
        Dim p As New Bitmap(sourceImage)
        ' The color of pixel (0,0) is treated as the background, and every pixel of exactly that
        ' color becomes transparent.
        Dim color As Color = p.GetPixel(0, 0)
        p.MakeTransparent(color)
        Return p
    End Function
End Module
