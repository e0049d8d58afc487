Imports System.Drawing.Imaging

''' <summary>
''' The shadow drawn around a FormsBase.FormShadowed. Glossy and Flat are the names FormShadowed
''' picks for square and rounded corners; they stand for the rectangular blue and the round gray
''' shadow images.
''' </summary>
Public Enum FormShadowStyle
    None = 0
    RoundGray
    RectGray
    RectBlue
    Glossy = RectBlue
    Flat = RoundGray
End Enum

Namespace SkinBase
    ''' <summary>
    ''' The corners that are rounded; the single corners combine with Or.
    ''' </summary>
    <Flags()>
    Public Enum RoundStyle
        None = 0
        TopLeft = 1
        TopRight = 2
        BottomLeft = 4
        BottomRight = 8
        All = TopLeft Or TopRight Or BottomLeft Or BottomRight
    End Enum
End Namespace
