''' <summary>
''' Draws a border around a rectangle from one image cut into a three-by-three grid, copying the
''' corner pieces at their own size and stretching the edge pieces to fill the target's sides. Each
''' of the three public drawing routines receives the Graphics and Image as Object, returns at once
''' when the image is Nothing, and sends every piece through DrawImagePart, which casts both
''' arguments and calls Graphics.DrawImage. ImageWidth and ImageHeight supply the image size, so
''' source pieces can be measured back from the image's right and bottom edges. The module
''' constructor fills the shared alignment masks once, before any module member is first used.
''' </summary>
Module BorderImageRenderer
    ''' <summary>
    ''' Each mask ORs the three ContentAlignment flags of one row or column, so a test such as
    ''' (align And AnyRight) &lt;&gt; 0 is true for TopRight, MiddleRight and BottomRight alike and
    ''' false for the other six values.
    ''' </summary>
    Public AnyRight, AnyTop, AnyBottom, AnyCenter, AnyMiddle As ContentAlignment

    ''' <summary>
    ''' Shared module constructor: it runs once, so the masks are set before any code in the module
    ''' can read them.
    ''' </summary>
    Sub New()
        AnyRight = ContentAlignment.TopRight Or ContentAlignment.MiddleRight Or ContentAlignment.BottomRight

        AnyTop = ContentAlignment.TopLeft Or ContentAlignment.TopCenter Or ContentAlignment.TopRight

        AnyBottom = ContentAlignment.BottomLeft Or ContentAlignment.BottomCenter Or ContentAlignment.BottomRight

        AnyCenter = ContentAlignment.TopCenter Or ContentAlignment.MiddleCenter Or ContentAlignment.BottomCenter

        AnyMiddle = ContentAlignment.MiddleLeft Or ContentAlignment.MiddleCenter Or ContentAlignment.MiddleRight
    End Sub

    '3*3 images are composed as follows:
    '1  2  3
    '4  5  6
    '7  8  9
    'margins.Left and margins.Width are the widths of the left and right columns,
    'margins.Top and margins.Height are the heights of the top and bottom rows.
    'The middle piece (5) is not drawn.

    Public Sub DrawBorder(g As Object, image As Object, bounds As Rectangle, margins As Rectangle)
        ' srcX and srcY stay zero because source pieces are measured from the image's top-left,
        ' while destX and destY carry the target offset from bounds.
        Dim srcX, srcY, destX, destY As Integer
        Dim src, dest As Rectangle

        ' Only the image is checked; a Nothing g passes here and fails later in DrawImagePart.
        If image Is Nothing Then
            Return
        End If

        srcX = 0
        srcY = 0
        destX = bounds.Left
        destY = bounds.Top

        '1
        src = New Rectangle(srcX, srcY, margins.Left, margins.Top)
        dest = New Rectangle(destX, destY, margins.Left, margins.Top)
        ' Corner pieces use the same width and height for src and dest, so they are copied
        ' unscaled; only the edge pieces stretch.
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        '7
        src = New Rectangle(srcX, srcY + ImageHeight(image) - margins.Height, margins.Left, margins.Height)
        ' Bottom pieces are placed from the bottom edges: in the image at ImageHeight -
        ' margins.Height, in the target at bounds.Height - margins.Height.
        dest = New Rectangle(destX, destY + bounds.Height - margins.Height, margins.Left, margins.Height)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        '4
        src = New Rectangle(srcX, srcY + margins.Top, margins.Left, ImageHeight(image) - margins.Top - margins.Height)
        ' Edge pieces stretch along one axis. With a 30x30 image, margins of 10 on every side and
        ' a 100x50 target, piece 4 maps src (0,10,10,10) onto dest (0,10,10,30), tripling its
        ' height.
        dest = New Rectangle(destX, destY + margins.Top, margins.Left, bounds.Height - margins.Top - margins.Height)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        '2
        src = New Rectangle(srcX + margins.Left, srcY, ImageWidth(image) - margins.Left - margins.Width, margins.Top)
        ' In the same example piece 2 maps src (10,0,10,10) onto dest (10,0,80,10). If bounds is
        ' narrower than margins.Left + margins.Width, this width becomes zero or negative, and
        ' corner 3 overlaps corner 1 and is painted over it.
        dest = New Rectangle(destX + margins.Left, destY, bounds.Width - margins.Left - margins.Width, margins.Top)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        '3
        src = New Rectangle(srcX + ImageWidth(image) - margins.Width, srcY, margins.Width, margins.Top)
        ' Right-column pieces start at ImageWidth - margins.Width in the image and at bounds.Width
        ' - margins.Width in the target.
        dest = New Rectangle(destX + bounds.Width - margins.Width, destY, margins.Width, margins.Top)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        '6
        src = New Rectangle(srcX + ImageWidth(image) - margins.Width, srcY + margins.Top, margins.Width, ImageHeight(image) - margins.Top - margins.Height)
        dest = New Rectangle(destX + bounds.Width - margins.Width, destY + margins.Top, margins.Width, bounds.Height - margins.Top - margins.Height)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        '9
        src = New Rectangle(srcX + ImageWidth(image) - margins.Width, srcY + ImageHeight(image) - margins.Height, margins.Width, margins.Height)
        dest = New Rectangle(destX + bounds.Width - margins.Width, destY + bounds.Height - margins.Height, margins.Width, margins.Height)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        '8
        src = New Rectangle(srcX + margins.Left, srcY + ImageHeight(image) - margins.Height, ImageWidth(image) - margins.Left - margins.Width, margins.Height)
        dest = New Rectangle(destX + margins.Left, destY + bounds.Height - margins.Height, bounds.Width - margins.Left - margins.Width, margins.Height)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)

    End Sub

    'The corners are enlarged by cornerSize in both directions and the edges shortened accordingly.
    Public Sub DrawBorderWithLargeCorners(g As Object, image As Object, bounds As Rectangle, margins As Rectangle, cornerSize As Integer)
        ' The grid lines move inward by cornerSize, so the image needs at least margins plus 2 *
        ' cornerSize in each direction, or the edge source sizes go zero or negative.
        Dim srcX, srcY, destX, destY As Integer
        Dim src, dest As Rectangle

        If image Is Nothing Then
            Return
        End If

        srcX = 0
        srcY = 0
        destX = bounds.Left
        destY = bounds.Top

        '1
        src = New Rectangle(srcX, srcY, margins.Left + cornerSize, margins.Top + cornerSize)
        ' Corner squares grow by cornerSize in both directions. With margins of 10, cornerSize 5,
        ' a 40x40 image and a 100x60 target, corner 1 copies a 15x15 square unscaled.
        dest = New Rectangle(destX, destY, margins.Left + cornerSize, margins.Top + cornerSize)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        '7
        src = New Rectangle(srcX, srcY + ImageHeight(image) - margins.Height - cornerSize, margins.Left + cornerSize, margins.Height + cornerSize)
        dest = New Rectangle(destX, destY + bounds.Height - margins.Height - cornerSize, margins.Left + cornerSize, margins.Height + cornerSize)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        '4
        src = New Rectangle(srcX, srcY + margins.Top + cornerSize, margins.Left, ImageHeight(image) - margins.Top - margins.Height - cornerSize * 2)
        ' The side edges keep only margin thickness (margins.Left wide here), so each enlarged
        ' corner reaches into the undrawn interior by cornerSize. Piece 4's length shrinks by two
        ' corner sizes: source 40-20-10 = 10 and target 60-20-10 = 30 in the example.
        dest = New Rectangle(destX, destY + margins.Top + cornerSize, margins.Left, bounds.Height - margins.Top - margins.Height - cornerSize * 2)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        '2
        src = New Rectangle(srcX + margins.Left + cornerSize, srcY, ImageWidth(image) - margins.Left - margins.Width - cornerSize * 2, margins.Top)
        ' Piece 2 starts after the enlarged corner, at x = 15, and spans 10 source pixels
        ' stretched to 100-20-10 = 70 target pixels.
        dest = New Rectangle(destX + margins.Left + cornerSize, destY, bounds.Width - margins.Left - margins.Width - cornerSize * 2, margins.Top)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        '3
        src = New Rectangle(srcX + ImageWidth(image) - margins.Width - cornerSize, srcY, margins.Width + cornerSize, margins.Top + cornerSize)
        dest = New Rectangle(destX + bounds.Width - margins.Width - cornerSize, destY, margins.Width + cornerSize, margins.Top + cornerSize)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        '6
        src = New Rectangle(srcX + ImageWidth(image) - margins.Width, srcY + margins.Top + cornerSize, margins.Width, ImageHeight(image) - margins.Top - margins.Height - cornerSize * 2)
        ' Piece 6 still begins at ImageWidth - margins.Width, not further left, because only the
        ' corners widen and the edge stays margin thick.
        dest = New Rectangle(destX + bounds.Width - margins.Width, destY + margins.Top + cornerSize, margins.Width, bounds.Height - margins.Top - margins.Height - cornerSize * 2)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        '9
        src = New Rectangle(srcX + ImageWidth(image) - margins.Width - cornerSize, srcY + ImageHeight(image) - margins.Height - cornerSize, margins.Width + cornerSize, margins.Height + cornerSize)
        dest = New Rectangle(destX + bounds.Width - margins.Width - cornerSize, destY + bounds.Height - margins.Height - cornerSize, margins.Width + cornerSize, margins.Height + cornerSize)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        '8
        src = New Rectangle(srcX + margins.Left + cornerSize, srcY + ImageHeight(image) - margins.Height, ImageWidth(image) - margins.Left - margins.Width - cornerSize * 2, margins.Height)
        dest = New Rectangle(destX + margins.Left + cornerSize, destY + bounds.Height - margins.Height, bounds.Width - margins.Left - margins.Width - cornerSize * 2, margins.Height)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)

    End Sub

    'Like DrawBorder, but also draws the inner corners: a square of srcCornerSize taken from the image
    'just inside each outer corner is drawn as a square of destCornerSize inside the target's corners.
    Public Sub DrawBorderWithInnerCorners(g As Object, image As Object, bounds As Rectangle, margins As Rectangle, destCornerSize As Integer, srcCornerSize As Integer)
        ' Outer pieces 1 to 9 are cut exactly as in DrawBorder; only the four inner squares are
        ' added, each drawn right after its outer corner.
        Dim srcX, srcY, destX, destY As Integer
        Dim src, dest As Rectangle

        If image Is Nothing Then
            Return
        End If

        srcX = 0
        srcY = 0
        destX = bounds.Left
        destY = bounds.Top

        '1
        src = New Rectangle(srcX, srcY, margins.Left, margins.Top)
        dest = New Rectangle(destX, destY, margins.Left, margins.Top)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        'inner top left
        If destCornerSize > 0 AndAlso srcCornerSize > 0 Then
            ' The inner square sits at the interior's corner, just past both margins, so it covers
            ' none of the edge strips. It is scaled from srcCornerSize to destCornerSize, for
            ' example 4 to 8 doubles it.
            src = New Rectangle(srcX + margins.Left, srcY + margins.Top, srcCornerSize, srcCornerSize)
            dest = New Rectangle(destX + margins.Left, destY + margins.Top, destCornerSize, destCornerSize)
            DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        End If
        '7
        src = New Rectangle(srcX, srcY + ImageHeight(image) - margins.Height, margins.Left, margins.Height)
        dest = New Rectangle(destX, destY + bounds.Height - margins.Height, margins.Left, margins.Height)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        'inner bottom left
        If destCornerSize > 0 AndAlso srcCornerSize > 0 Then
            ' The source square is taken directly above the bottom strip. With a 30-pixel-tall
            ' image, margins.Height 10 and srcCornerSize 4, it starts at y = 16 and covers rows 16
            ' to 19.
            src = New Rectangle(srcX + margins.Left, srcY + ImageHeight(image) - margins.Height - srcCornerSize, srcCornerSize, srcCornerSize)
            dest = New Rectangle(destX + margins.Left, destY + bounds.Height - margins.Height - destCornerSize, destCornerSize, destCornerSize)
            DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        End If
        '4
        src = New Rectangle(srcX, srcY + margins.Top, margins.Left, ImageHeight(image) - margins.Top - margins.Height)
        dest = New Rectangle(destX, destY + margins.Top, margins.Left, bounds.Height - margins.Top - margins.Height)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        '2
        src = New Rectangle(srcX + margins.Left, srcY, ImageWidth(image) - margins.Left - margins.Width, margins.Top)
        dest = New Rectangle(destX + margins.Left, destY, bounds.Width - margins.Left - margins.Width, margins.Top)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        '3
        src = New Rectangle(srcX + ImageWidth(image) - margins.Width, srcY, margins.Width, margins.Top)
        dest = New Rectangle(destX + bounds.Width - margins.Width, destY, margins.Width, margins.Top)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        'inner top right
        If destCornerSize > 0 AndAlso srcCornerSize > 0 Then
            ' Right-hand inner squares are cut back from the right strip by srcCornerSize in the
            ' image and placed back by destCornerSize in the target, so source and target may
            ' differ in size.
            src = New Rectangle(srcX + ImageWidth(image) - margins.Width - srcCornerSize, srcY + margins.Top, srcCornerSize, srcCornerSize)
            dest = New Rectangle(destX + bounds.Width - margins.Width - destCornerSize, destY + margins.Top, destCornerSize, destCornerSize)
            DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        End If
        '6
        src = New Rectangle(srcX + ImageWidth(image) - margins.Width, srcY + margins.Top, margins.Width, ImageHeight(image) - margins.Top - margins.Height)
        dest = New Rectangle(destX + bounds.Width - margins.Width, destY + margins.Top, margins.Width, bounds.Height - margins.Top - margins.Height)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        '9
        src = New Rectangle(srcX + ImageWidth(image) - margins.Width, srcY + ImageHeight(image) - margins.Height, margins.Width, margins.Height)
        dest = New Rectangle(destX + bounds.Width - margins.Width, destY + bounds.Height - margins.Height, margins.Width, margins.Height)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        'inner bottom right
        If destCornerSize > 0 AndAlso srcCornerSize > 0 Then
            ' Both offsets are taken back from the right and bottom strips, which keeps this
            ' square in the interior's bottom-right corner at any scale.
            src = New Rectangle(srcX + ImageWidth(image) - margins.Width - srcCornerSize, srcY + ImageHeight(image) - margins.Height - srcCornerSize, srcCornerSize, srcCornerSize)
            dest = New Rectangle(destX + bounds.Width - margins.Width - destCornerSize, destY + bounds.Height - margins.Height - destCornerSize, destCornerSize, destCornerSize)
            DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)
        End If
        '8
        src = New Rectangle(srcX + margins.Left, srcY + ImageHeight(image) - margins.Height, ImageWidth(image) - margins.Left - margins.Width, margins.Height)
        dest = New Rectangle(destX + margins.Left, destY + bounds.Height - margins.Height, bounds.Width - margins.Left - margins.Width, margins.Height)
        DrawImagePart(g, image, dest, src, GraphicsUnit.Pixel)

    End Sub

    ''' <summary>
    ''' Every drawing call in the module comes through here. src is read in pixels of the image, and
    ''' DrawImage scales it to fill dest.
    ''' </summary>
    Sub DrawImagePart(ByVal g As Object, ByVal image As Object, ByVal dest As Rectangle, ByVal src As Rectangle, ByVal unit As GraphicsUnit)
        ' CType throws InvalidCastException when g or image is of another type. A Nothing g makes
        ' the DrawImage call throw NullReferenceException.
        CType(g, Graphics).DrawImage(CType(image, Image), dest, src, unit)
    End Sub

    Function ImageHeight(ByVal image As Object) As Integer
        ' Reached only after the image has been checked for Nothing. The image is cast again on
        ' each call, which happens several times per border.
        Return CType(image, Image).Height
    End Function

    Function ImageWidth(ByVal image As Object) As Integer
        Return CType(image, Image).Width
    End Function

End Module
