''' <summary>
''' Holds one shared set of fonts in the system caption font's family, created once when the module
''' is first used and reused by every caller, so disposing one breaks it for all other users. Each
''' point-sized font is named by a pixel height at 96 DPI and sized at three quarters of that
''' number, so it grows with the display's DPI. The Fixed fonts take the named number directly in
''' pixels and keep that height at any DPI. Bold and italic variants exist only for some sizes, and
''' a property gives a separate family for subtitle text.
''' </summary>
Public Module PFonts
    ''' <summary>
    ''' Module fields are initialized in declaration order, so this must stay above every font that
    ''' uses it; if it were moved below them, those fonts would be built with a null family and the
    ''' module's initialization would throw. The caption family is read only once, so later changes
    ''' to the system font settings are not picked up.
    ''' </summary>
    Public ReadOnly DefaultFontFamily As FontFamily = SystemFonts.CaptionFont.FontFamily

    ''' <summary>
    ''' Size is the name's number times 0.75: Font6 is 6 px at 96 DPI, and 6 × 72 ÷ 96 = 4.5 pt. The
    ''' same rule gives every point font below, for example Font12 = 9 pt and Font32 = 24 pt.
    ''' </summary>
    Public ReadOnly Font6 As New Font(DefaultFontFamily, 4.5, GraphicsUnit.Point)
    Public ReadOnly Font7 As New Font(DefaultFontFamily, 5.25, GraphicsUnit.Point)
    Public ReadOnly Font8 As New Font(DefaultFontFamily, 6.0, GraphicsUnit.Point)
    Public ReadOnly Font9 As New Font(DefaultFontFamily, 6.75, GraphicsUnit.Point)
    Public ReadOnly Font10 As New Font(DefaultFontFamily, 7.5, GraphicsUnit.Point)
    Public ReadOnly Font11 As New Font(DefaultFontFamily, 8.25, GraphicsUnit.Point)
    Public ReadOnly Font12 As New Font(DefaultFontFamily, 9.0, GraphicsUnit.Point)
    ''' <summary>
    ''' A Font's style is fixed when it is built, so each bold or italic variant is its own object
    ''' with the same size as the plain font.
    ''' </summary>
    Public ReadOnly Font12Bold As New Font(DefaultFontFamily, 9.0, FontStyle.Bold, GraphicsUnit.Point)
    Public ReadOnly Font12Italic As New Font(DefaultFontFamily, 9.0, FontStyle.Italic, GraphicsUnit.Point)
    Public ReadOnly Font13 As New Font(DefaultFontFamily, 9.75, GraphicsUnit.Point)
    Public ReadOnly Font13Bold As New Font(DefaultFontFamily, 9.75, FontStyle.Bold, GraphicsUnit.Point)
    Public ReadOnly Font14 As New Font(DefaultFontFamily, 10.5, GraphicsUnit.Point)
    Public ReadOnly Font14Bold As New Font(DefaultFontFamily, 10.5, FontStyle.Bold, GraphicsUnit.Point)
    Public ReadOnly Font15 As New Font(DefaultFontFamily, 11.25, GraphicsUnit.Point)
    Public ReadOnly Font15Bold As New Font(DefaultFontFamily, 11.25, FontStyle.Bold, GraphicsUnit.Point)
    Public ReadOnly Font16 As New Font(DefaultFontFamily, 12, GraphicsUnit.Point)
    Public ReadOnly Font16Bold As New Font(DefaultFontFamily, 12, FontStyle.Bold, GraphicsUnit.Point)
    Public ReadOnly Font17 As New Font(DefaultFontFamily, 12.75, GraphicsUnit.Point)
    Public ReadOnly Font17Bold As New Font(DefaultFontFamily, 12.75, FontStyle.Bold, GraphicsUnit.Point)
    Public ReadOnly Font18 As New Font(DefaultFontFamily, 13.5, GraphicsUnit.Point)
    Public ReadOnly Font18Bold As New Font(DefaultFontFamily, 13.5, FontStyle.Bold, GraphicsUnit.Point)
    Public ReadOnly Font20 As New Font(DefaultFontFamily, 15, GraphicsUnit.Point)
    Public ReadOnly Font20Bold As New Font(DefaultFontFamily, 15, FontStyle.Bold, GraphicsUnit.Point)
    Public ReadOnly Font24 As New Font(DefaultFontFamily, 18, GraphicsUnit.Point)
    Public ReadOnly Font24Bold As New Font(DefaultFontFamily, 18, FontStyle.Bold, GraphicsUnit.Point)
    Public ReadOnly Font26 As New Font(DefaultFontFamily, 19.5, GraphicsUnit.Point)
    Public ReadOnly Font26Bold As New Font(DefaultFontFamily, 19.5, FontStyle.Bold, GraphicsUnit.Point)
    Public ReadOnly Font28 As New Font(DefaultFontFamily, 21, GraphicsUnit.Point)
    Public ReadOnly Font28Bold As New Font(DefaultFontFamily, 21, FontStyle.Bold, GraphicsUnit.Point)
    Public ReadOnly Font28Italic As New Font(DefaultFontFamily, 21, FontStyle.Italic, GraphicsUnit.Point)
    Public ReadOnly Font32 As New Font(DefaultFontFamily, 24, GraphicsUnit.Point)
    Public ReadOnly Font32Bold As New Font(DefaultFontFamily, 24, FontStyle.Bold, GraphicsUnit.Point)

    ''' <summary>
    ''' Same rule as above: 72 × 0.75 = 54 pt.
    ''' </summary>
    Public ReadOnly Font72 As New Font(DefaultFontFamily, 54, GraphicsUnit.Point)
    Public ReadOnly Font72Bold As New Font(DefaultFontFamily, 54, FontStyle.Bold, GraphicsUnit.Point)

    ''' <summary>
    ''' This is not tied to the caption family, so subtitle text can use a different face from the
    ''' fonts in this module.
    ''' </summary>
    Public ReadOnly Property DefaultSubtitleFontFamily() As FontFamily
        Get
            Return FontFamily.GenericSansSerif
        End Get
    End Property

    ''' <summary>
    ''' GraphicsUnit.Pixel makes the size a fixed pixel height. Font10Fixed is 10 px at any DPI,
    ''' while Font10 is 7.5 pt, which is 10 px at 96 DPI but 20 px at 192 DPI.
    ''' </summary>
    Public ReadOnly Font10Fixed As New Font(DefaultFontFamily, 10, GraphicsUnit.Pixel)
    Public ReadOnly Font10BoldFixed As New Font(DefaultFontFamily, 10, FontStyle.Bold, GraphicsUnit.Pixel)
    Public ReadOnly Font11Fixed As New Font(DefaultFontFamily, 11, GraphicsUnit.Pixel)
    Public ReadOnly Font11BoldFixed As New Font(DefaultFontFamily, 11, FontStyle.Bold, GraphicsUnit.Pixel)
    Public ReadOnly Font12Fixed As New Font(DefaultFontFamily, 12, GraphicsUnit.Pixel)
    Public ReadOnly Font12BoldFixed As New Font(DefaultFontFamily, 12, FontStyle.Bold, GraphicsUnit.Pixel)
    Public ReadOnly Font16Fixed As New Font(DefaultFontFamily, 16, GraphicsUnit.Pixel)
    Public ReadOnly Font16BoldFixed As New Font(DefaultFontFamily, 16, FontStyle.Bold, GraphicsUnit.Pixel)
    Public ReadOnly Font17Fixed As New Font(DefaultFontFamily, 17, GraphicsUnit.Pixel)
    Public ReadOnly Font17BoldFixed As New Font(DefaultFontFamily, 17, FontStyle.Bold, GraphicsUnit.Pixel)
    Public ReadOnly Font18Fixed As New Font(DefaultFontFamily, 18, GraphicsUnit.Pixel)
    Public ReadOnly Font18BoldFixed As New Font(DefaultFontFamily, 18, FontStyle.Bold, GraphicsUnit.Pixel)
    Public ReadOnly Font28Fixed As New Font(DefaultFontFamily, 28, GraphicsUnit.Pixel)
    Public ReadOnly Font28BoldFixed As New Font(DefaultFontFamily, 28, FontStyle.Bold, GraphicsUnit.Pixel)
    Public ReadOnly Font28ItalicFixed As New Font(DefaultFontFamily, 28, FontStyle.Italic, GraphicsUnit.Pixel)

End Module
