' Splits durations given in milliseconds or seconds into hour, minute and second parts and formats
' them as text. The three formatted variants follow one pattern: negative input returns an empty
' string, otherwise integer division splits the total and the largest nonzero unit picks a format
' string from DTOSummary. returnFullTimes builds a zero-padded hh:mm:ss string by hand instead.
' The import supplies the Out attribute on the first routine's ByRef parameters.
Imports System.Runtime.InteropServices

Public Module TimeHelper

    Public Sub MillisecondToHourMinSec(ByVal millisecond As Long,
                                   <Out()> ByRef hour As Long, <Out()> ByRef minute As Long,
                                   <Out()> ByRef second As Long)
        ' Math.Round defaults to banker's rounding, so 2500 ms gives 2 s and 3500 ms gives 4 s;
        ' 3725400 ms gives 3725 s, which splits into 1 h, 2 min, 5 s.
        Dim toplamSaniye As Long = Math.Round(millisecond / 1000.0)
        hour = toplamSaniye \ 3600
        minute = (toplamSaniye Mod 3600) \ 60
        ' Seconds are what remains after removing whole hours and minutes, so this always falls
        ' between 0 and 59.
        second = toplamSaniye - hour * 3600 - minute * 60
    End Sub

    Public Function SecondToFormattedTime(ByVal totoalSeconds As Long) As String
        Dim result As String
        Dim hour As Long, minute As Long, second As Long
        Dim day As Long
        Dim negative As Boolean, underOneDay As Boolean

        negative = totoalSeconds < 0

        If negative Then
            result = ""
        Else
            ' Days are removed first so hours stay below 24; for example, 90061 gives 1 day and a
            ' remainder of 3661, which splits into 1 h, 1 min, 1 s.
            day = totoalSeconds \ 86400
            totoalSeconds = totoalSeconds - 86400 * day

            hour = totoalSeconds \ 3600
            minute = (totoalSeconds Mod 3600) \ 60
            second = totoalSeconds - hour * 3600 - minute * 60

            underOneDay = day <= 0

            ' The day format is chosen only when at least one full day exists.
            If Not underOneDay Then
                result = String.Format(DTOSummary.formattedSecondStrDay, day, hour, minute, second)
            Else
                result = String.Format(DTOSummary.formattedSecondStr, hour, minute, second)
            End If
        End If

        Return result

    End Function

    Public Function SecondToFormattedTimeNoDay(ByVal totoalSeconds As Long) As String
        Dim result As String
        Dim hour As Long, minute As Long, second As Long
        Dim negative As Boolean, underOneHour As Boolean

        negative = totoalSeconds < 0

        If negative Then
            result = ""
        Else
            ' With no day split, hours can exceed 23: 90061 gives 25 h, 1 min, 1 s.
            hour = totoalSeconds \ 3600
            minute = (totoalSeconds Mod 3600) \ 60
            second = totoalSeconds - hour * 3600 - minute * 60

            underOneHour = hour <= 0

            If Not underOneHour Then
                result = String.Format(DTOSummary.formattedSecondStr, hour, minute, second)
            Else
                ' Below one hour, only minutes and seconds are passed, so 125 formats from 2 and
                ' 5.
                result = String.Format(DTOSummary.twoDigitFormattedSecondStr, minute, second)
            End If
        End If

        Return result

    End Function

    Public Function SecondToShortFormattedTime(ByVal totoalSeconds As Long) As String
        Dim result As String
        Dim hour As Long, minute As Long, second As Long
        Dim day As Long
        Dim negative As Boolean, underOneDay As Boolean, underOneHour As Boolean
        negative = totoalSeconds < 0

        If negative Then
            result = ""
        Else
            day = totoalSeconds \ 86400
            totoalSeconds = totoalSeconds - 86400 * day

            hour = totoalSeconds \ 3600
            minute = (totoalSeconds Mod 3600) \ 60
            second = totoalSeconds - hour * 3600 - minute * 60

            underOneDay = day <= 0

            ' Three tiers, chosen by the largest nonzero unit: days, then hours, then minutes and
            ' seconds.
            If Not underOneDay Then
                result = String.Format(DTOSummary.formattedSecondStrDay, day, hour, minute, second)
            Else
                underOneHour = hour <= 0

                If Not underOneHour Then
                    result = String.Format(DTOSummary.formattedSecondStr, hour, minute, second)
                Else
                    result = String.Format(DTOSummary.twoDigitFormattedSecondStr, minute, second)
                End If
            End If
        End If

        Return result

    End Function

    Public Function returnFullTimes(ByVal theSecond As Integer) As String
        Dim result As String
        Dim hour As Integer = 0, minute As Integer = 0, second As Integer = 0
        Dim hourStr As String, minuteStr As String, secondStr As String

        ' The floating-point division is floored and then narrowed to Integer; for 3725, hour is
        ' 1.
        hour = Math.Floor(theSecond / 3600)

        If hour <= 0 Then
            minute = Math.Floor(theSecond / 60)

            If minute <= 0 Then
                second = theSecond
            Else
                second = theSecond - minute * 60
            End If
        Else
            ' Continuing the 3725 example: floor(125 / 60) gives minute 2, and second becomes 3725
            ' - 3600 - 120 = 5, so the result is 01:02:05.
            minute = Math.Floor(((theSecond - hour * 3600) / 60))

            If minute <= 0 Then
                second = theSecond - hour * 3600
            Else
                second = theSecond - hour * 3600 - minute * 60
            End If
        End If

        ' Only values below 10 get a leading zero, so 100 or more hours keep all their digits.
        hourStr = If(hour < 10, "0" & hour.ToString(), hour.ToString())
        minuteStr = If(minute < 10, "0" & minute.ToString(), minute.ToString())
        secondStr = If(second < 10, "0" & second.ToString, second.ToString())
        result = hourStr & ":" & minuteStr & ":" & secondStr

        Return result
    End Function
End Module
