Imports System.Globalization
Imports System.Threading
Imports CommonUtility

Public Class TimeSizeTests
    Implements IDisposable

    ''' <summary>
    ''' Saved at construction and restored in Dispose; the invariant culture in between makes "."
    ''' the decimal separator expected below.
    ''' </summary>
    Private ReadOnly culture As CultureInfo = Thread.CurrentThread.CurrentCulture

    Public Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Thread.CurrentThread.CurrentCulture = culture
    End Sub

    <Fact>
    Public Sub TimesUnitsAndSizesAreFormatted()
        ' 90061 s = 86400 + 3600 + 60 + 1, which is 1 day and 01:01:01; the NoDay form counts the
        ' day as 24 hours, giving 25:01:01.
        Assert.Equal("1d 01:01:01", TimeHelper.SecondToFormattedTime(90061))
        Assert.Equal("25:01:01", TimeHelper.SecondToFormattedTimeNoDay(90061))
        Assert.Equal("01:01", TimeHelper.SecondToShortFormattedTime(61))
        ' 3725 s = 3600 + 120 + 5, which is 01:02:05.
        Assert.Equal("01:02:05", TimeHelper.returnFullTimes(3725))
        Dim h, m, s As Long
        ' 3723400 ms = 3723.4 s, which is 1 h 2 min 3 s with the fraction dropped.
        TimeHelper.MillisecondToHourMinSec(3723400, h, m, s)
        Assert.Equal({1L, 2L, 3L}, {h, m, s})

        ' 25.4 mm is one inch, so at 96 dpi it is 96 pixels; the last argument is the number of
        ' decimal places compared.
        Assert.Equal(96.0F, UnitConverter.MillimeterToPixel(25.4F, 96), 3)
        Assert.Equal(1.0F, UnitConverter.MillimeterToInch(25.4F), 5)
        Assert.Equal(25.4F, UnitConverter.PercentInchToMillimeter(100), 4)
        ' Each millimetre value becomes hundredths of an inch: 254 gives 1000, 127 gives 500, and
        ' 25 gives 98 once 98.4 loses its fraction.
        Dim margins = UnitConverter.MillimeterToPercentInch(New Printing.Margins(254, 127, 0, 25))
        Assert.Equal({1000, 500, 0, 98}, {margins.Left, margins.Top, margins.Right, margins.Bottom})

        ' 1536 / 1024 = 1.5, shown with two decimals; GetFileSize drops the space, and
        ' FormatSizeFromByte keeps just one decimal.
        Assert.Equal("1.50 KB", SizeHelper.SizeToFormatted(1536))
        ' 2147483648 is 2 × 1024³.
        Assert.Equal("2.00 GB", SizeHelper.SizeToFormatted(2147483648L))
        Assert.Equal("1.50MB", SizeHelper.GetFileSize(1572864))
        Assert.Equal("1.50 KB", SizeHelper.GetOutPutSizeString(1536))
        Assert.Equal("1.5 KB", Utils.FormatSizeFromByte(1536))
        ' 71 = 1 × 36 + 35, and digit 35 is written z.
        Assert.Equal("1z", Utils.Base10To36(71))
        Assert.Equal(71L, Utils.Base36To10("1z"))
        Assert.InRange(Utils.GetTimestamp(), DateTimeOffset.UtcNow.ToUnixTimeSeconds() - 2, DateTimeOffset.UtcNow.ToUnixTimeSeconds() + 2)
        ' The first argument fills the low 16 bits and the second the high 16 bits: (2 << 16) Or 1
        ' gives &H20001, and -1 as the high word gives &HFFFF0000.
        Assert.Equal(&H20001, Utils.MakeLong(1, 2))
        Assert.Equal(&HFFFF0000, Utils.MakeLong(0, -1))
    End Sub

    <Fact>
    Public Sub EdgesOfTheRangesTakeTheLowerUnit()
        Assert.Equal("", TimeHelper.SecondToFormattedTime(-1))
        Assert.Equal("", TimeHelper.SecondToFormattedTimeNoDay(-1))
        Assert.Equal("", TimeHelper.SecondToShortFormattedTime(-1))
        ' At exactly one day the short format gains the day part, and at exactly one hour it gains
        ' the hour part.
        Assert.Equal("1d 00:00:00", TimeHelper.SecondToShortFormattedTime(86400))
        Assert.Equal("01:00:00", TimeHelper.SecondToShortFormattedTime(3600))
        Assert.Equal("500 B", SizeHelper.SizeToFormatted(500))
        ' Below 1024, GetFileSize shows the number with no unit; at exactly 1024 it switches to
        ' KB.
        Assert.Equal("500.00", SizeHelper.GetFileSize(500))
        Assert.Equal("1.00KB", SizeHelper.GetFileSize(1024))
        ' GetOutPutSizeString moves up a unit only above its threshold, so 1024 stays in B and
        ' 1048576 stays in KB.
        Assert.Equal("1024 B", SizeHelper.GetOutPutSizeString(1024))
        Assert.Equal("1024.00 KB", SizeHelper.GetOutPutSizeString(1048576))
        Assert.Equal("1023 B", Utils.FormatSizeFromByte(1023))
        ' Zero gives "" rather than "0".
        Assert.Equal("", Utils.Base10To36(0))
    End Sub

End Class
