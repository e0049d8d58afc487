''' <summary>
''' Converts between millimetres and inches, printer hundredths of an inch, and pixels at a given
''' DPI, using 25.4 mm per inch.
''' </summary>
Public Module UnitConverter
    Public Function MillimeterToInch(ByVal mm As Single) As Single
        Return mm / 25.4F
    End Function

    Public Function MillimeterToPercentInch(ByVal margins As Printing.Margins) As Printing.Margins
        ' Margins hold Integers, so CInt rounds each side: 10 mm gives 39.37, stored as 39.
        Return New Printing.Margins(
            CInt((margins.Left * 100) / 25.4),
            CInt(margins.Top * 100 / 25.4),
            CInt(margins.Right * 100 / 25.4),
            CInt(margins.Bottom * 100 / 25.4)
            )
    End Function

    Public Function MillimeterToPixel(ByVal mm As Single, ByVal dpi As Integer) As Single
        Return mm / 25.4F * dpi
    End Function

    Public Function PercentInchToMillimeter(ByVal percentInch As Single) As Single
        Return percentInch / 100 * 25.4F
    End Function
End Module
