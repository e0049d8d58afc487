' Creates two shared drawing objects for a disabled look, an image attribute that halves alpha and
' a half-transparent white brush, in the module's constructor.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Public Module ShowDisableMask

    Public DisabledImgAttr As ImageAttributes
    Public DisabledMaskBrush As Brush


    ''' <summary>
    ''' Runs once, before the first use of either field.
    ''' </summary>
    Sub New()
        'Custom Matrix for creating a disabled image attribute
        Dim rgbaMatrix As Single()() = New Single()() { _
                   New Single() {1, 0, 0, 0, 0},
                   New Single() {0, 1, 0, 0, 0},
                   New Single() {0, 0, 1, 0, 0},
                   New Single() {0, 0, 0, 0.5F, 0},
                   New Single() {0, 0, 0, 0, 1}}


        DisabledImgAttr = New ImageAttributes()
        ' Alpha 128 of 255 washes whatever lies underneath about halfway toward white.
        DisabledMaskBrush = New SolidBrush(Color.FromArgb(128, 255, 255, 255))

        'semi-transparent disabled image attribute...
        DisabledImgAttr.SetColorMatrix(New ColorMatrix(rgbaMatrix))
    End Sub

End Module
