''' <summary>
''' Keeps one shared set of application fonts, grouped by size and style, so every caller picks a
''' font from here instead of building its own. On first use the module builds all of them from a
''' single font family chosen for the current interface language. It then rebuilds them whenever the
''' application's Locale property changes or LangHelper raises LanguageChanged. Each font goes
''' through a creation helper, so a family that cannot be created falls back to the system caption
''' font at the same size.
''' </summary>
Public Module Fonts
  Public Property Font8 As Font
  Public Property Font10 As Font
  Public Property Font11 As Font
  Public Property Font11Underline As Font
  Public Property Font12 As Font
  Public Property Font12Bold As Font
  Public Property Font12Italic As Font
  Public Property Font12Underline As Font
  Public Property Font13 As Font
  Public Property Font13Bold As Font
  Public Property Font14 As Font
  Public Property Font14Italic As Font
  Public Property Font14Bold As Font
  Public Property Font15 As Font
  Public Property Font15Bold As Font
  Public Property Font16 As Font
  Public Property Font16Bold As Font
  Public Property Font17Bold As Font
  Public Property Font18 As Font
  Public Property Font18Bold As Font
  Public Property Font20Bold As Font
  Public Property Font22Bold As Font
  Public Property Font24 As Font
  Public Property Font24Bold As Font
  Public Property Font30 As Font
  Public Property Font32 As Font

  Public Property FixedFont11 As Font
  Public Property FixedFont12 As Font
  Public Property FixedFont13 As Font

  ''' <summary>
  ''' The module constructor runs once, before any member is first used. Font8 is created only here,
  ''' with a fixed family, so a language change never replaces it.
  ''' </summary>
  Sub New()
    Font8 = New Font("Microsoft Sans Serif", 8)
    _currentLocale = ""
    SetFonts()
    ' Only a change to the "Locale" property starts a rebuild; changes to other App properties are
    ' ignored.
    AddHandler App.PropertyChanged, Sub(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
                                      If e.PropertyName = "Locale" Then
                                        SetFonts()
                                      End If
                                    End Sub
    ' So does a change of language.
    AddHandler LangHelper.LanguageChanged, AddressOf SetFonts
  End Sub

  Private _currentLocale As String

  ''' <summary>
  ''' Assigns new Font instances to every property except Font8. Controls that already hold an old
  ''' instance keep showing its face until they read the property again.
  ''' </summary>
  Private Sub SetFonts()

    Dim fontName = GetFontName()

    If Not String.IsNullOrEmpty(_currentLocale) AndAlso _currentLocale = fontName Then
      Return
    End If

    ' The point sizes are chosen so that, at 96 DPI, the pixel height matches the number in the
    ' property name: 7.5 pt × 96/72 = 10 px, 9 pt gives 12 px, and 24 pt gives 32 px.
    Font10 = SafeCreateFont(fontName, 7.5, FontStyle.Regular, GraphicsUnit.Point)
    Font11 = SafeCreateFont(fontName, 8, FontStyle.Regular, GraphicsUnit.Point)
    Font11Underline = SafeCreateFont(fontName, 8, FontStyle.Underline, GraphicsUnit.Point)
    Font12 = SafeCreateFont(fontName, 9, FontStyle.Regular, GraphicsUnit.Point)
    Font12Bold = SafeCreateFont(fontName, 9, FontStyle.Bold, GraphicsUnit.Point)
    Font12Italic = SafeCreateFont(fontName, 9, FontStyle.Italic, GraphicsUnit.Point)
    Font12Underline = SafeCreateFont(fontName, 9, FontStyle.Underline, GraphicsUnit.Point)
    Font13 = SafeCreateFont(fontName, 10, FontStyle.Regular, GraphicsUnit.Point)
    Font13Bold = SafeCreateFont(fontName, 10, FontStyle.Bold, GraphicsUnit.Point)
    Font14 = SafeCreateFont(fontName, 10.5, FontStyle.Regular, GraphicsUnit.Point)
    Font14Italic = SafeCreateFont(fontName, 10.5, FontStyle.Italic, GraphicsUnit.Point)
    Font14Bold = SafeCreateFont(fontName, 10.5, FontStyle.Bold, GraphicsUnit.Point)
    Font15 = SafeCreateFont(fontName, 11.25, FontStyle.Regular, GraphicsUnit.Point)
    Font15Bold = SafeCreateFont(fontName, 11.25, FontStyle.Bold, GraphicsUnit.Point)
    Font16 = SafeCreateFont(fontName, 12, FontStyle.Regular, GraphicsUnit.Point)
    Font16Bold = SafeCreateFont(fontName, 12, FontStyle.Bold, GraphicsUnit.Point)
    Font17Bold = SafeCreateFont(fontName, 12.75, FontStyle.Bold, GraphicsUnit.Point)
    Font18 = SafeCreateFont(fontName, 13.5, FontStyle.Regular, GraphicsUnit.Point)
    Font18Bold = SafeCreateFont(fontName, 13.5, FontStyle.Bold, GraphicsUnit.Point)
    Font20Bold = SafeCreateFont(fontName, 15, FontStyle.Bold, GraphicsUnit.Point)
    Font22Bold = SafeCreateFont(fontName, 16, FontStyle.Bold, GraphicsUnit.Point)
    Font24 = SafeCreateFont(fontName, 18, FontStyle.Regular, GraphicsUnit.Point)
    Font24Bold = SafeCreateFont(fontName, 18, FontStyle.Bold, GraphicsUnit.Point)
    Font30 = SafeCreateFont(fontName, 22.5, FontStyle.Regular, GraphicsUnit.Point)
    Font32 = SafeCreateFont(fontName, 24, FontStyle.Regular, GraphicsUnit.Point)

    ' These are measured in pixels, so their size equals the number in the name without any point
    ' conversion.
    FixedFont11 = SafeCreateFont(fontName, 11, FontStyle.Regular, GraphicsUnit.Pixel)
    FixedFont12 = SafeCreateFont(fontName, 12, FontStyle.Regular, GraphicsUnit.Pixel)
    FixedFont13 = SafeCreateFont(fontName, 13, FontStyle.Regular, GraphicsUnit.Pixel)
  End Sub

  Private Function GetFontName() As String
    'Смотрим настройки шрифта
    Dim fontName As String
    ' Finds the neutral culture whose English name equals LangHelper.lang, for example "Arabic"
    ' gives "ar". If no culture matches, locale is Nothing and the default family is used.
    Dim locale = Globalization.CultureInfo.GetCultures(Globalization.CultureTypes.NeutralCultures).FirstOrDefault(Function(c) c.EnglishName = LangHelper.lang)?.TwoLetterISOLanguageName

    If locale = "ar" OrElse locale = "he" Then
      fontName = "Calibri"
    ElseIf locale = "th" Then
      fontName = "AngsanaML"
    Else
      fontName = "Microsoft Sans Serif"
    End If

    Return fontName
  End Function

  ''' <summary>
  ''' The first argument is typed Object but is always cast to String. A FontFamily passed here
  ''' would fail the cast and take the fallback path.
  ''' </summary>
  Private Function SafeCreateFont(fontFamilyOrName As Object, size As Single, style As FontStyle, units As GraphicsUnit) As Font
    Dim result As Font
    Try
      result = New Font(DirectCast(fontFamilyOrName, String), size, style, units)
    Catch ex As Exception
      ' Any exception, whether from the cast or from the Font constructor, is replaced by the
      ' caption font's family with the same size, style and unit.
      result = New Font(SystemFonts.CaptionFont.FontFamily, size, style, units)
    End Try
    Return result
  End Function
End Module
