' Builds names for generated files by one of several rules: a placeholder pattern filled with the
' current date, time and a counter, a date-time string, a bare counter value, or a timestamp with
' an optional counter suffix. GenerateFileName is the main entry point; it dispatches on the rule,
' and if anything throws it logs the error and returns a fixed name. One shared counter, guarded
' by a lock, numbers files across the whole process starting at 1. RemoveErrorChars strips
' characters that are invalid in file names, using the set captured when the type is first used.
Imports System.Text
Imports System.IO
Imports log4net

Public Class FileNameHelper
    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(FileNameHelper))
    Private Shared _pattern As String
    ' Shared Properties
    Public Shared Property FileNameErrorChars As Char()
    Public Shared Property Pattern() As String
        Get
            Return _pattern
        End Get
        Set(value As String)
            ' Null or empty values are ignored, so once a pattern is set it cannot be cleared back
            ' to the time-based fallback.
            If Not String.IsNullOrEmpty(value) Then
                _pattern = value
            End If
        End Set
    End Property
    Shared Sub New()
        ' This set depends on the platform and is read only once. Callers may replace it later
        ' through the public property.
        FileNameErrorChars = Path.GetInvalidFileNameChars()
    End Sub
    ''' <summary>
    ''' Scans for placeholders first, then replaces each one that was found. The loop stops one
    ''' character before the end so that text(i + 1) always exists, which leaves a trailing lone '%'
    ''' as it is. Callers must pass a non-empty pattern.
    ''' </summary>
    Private Shared Function ResolvePattern() As String
        Dim number As Integer
        Dim text As String = Pattern
        Dim hasYear As Boolean = False
        Dim hasMonth As Boolean = False
        Dim hasDay As Boolean = False
        Dim hasHour As Boolean = False
        Dim hasMinute As Boolean = False
        Dim hasSecond As Boolean = False
        Dim hasNumber As Boolean = False
        Dim i As Integer = 0
        Do
            If text(i) = "%"c Then
                Select Case text(i + 1)
                    Case "D"c
                        hasDay = True
                    Case "M"c
                        hasMonth = True
                    Case "Y"c
                        hasYear = True
                    Case "c"c
                        hasNumber = True
                    Case "h"c
                        hasHour = True
                    Case "m"c
                        hasMinute = True
                    Case "s"c
                        hasSecond = True
                End Select
            End If
            i += 1
        Loop While i < text.Length - 1
        ' The time is read once, so every field comes from the same instant. For example, "%h%m%s"
        ' at 9:05:07 becomes "090507".
        Dim currentTime As Date = Date.Now
        If hasYear Then
            number = currentTime.Year
            ' The year is not padded, unlike the two-digit fields below.
            text = text.Replace("%Y", number.ToString())
        End If
        If hasMonth Then
            text = text.Replace("%M", String.Format("{0:00}", currentTime.Month))
        End If
        If hasDay Then
            text = text.Replace("%D", String.Format("{0:00}", currentTime.Day))
        End If
        If hasHour Then
            text = text.Replace("%h", String.Format("{0:00}", currentTime.Hour))
        End If
        If hasMinute Then
            text = text.Replace("%m", String.Format("{0:00}", currentTime.Minute))
        End If
        If hasSecond Then
            text = text.Replace("%s", String.Format("{0:00}", currentTime.Second))
        End If
        If hasNumber Then
            ' The counter advances only when %c is present, and by one per call. Replace puts that
            ' same number into every %c.
            number = GetNextNumber()
            text = text.Replace("%c", number.ToString())
        End If
        Return text
    End Function
    Private Shared Function GenerateFileNameForDatetime() As String
        Dim currentTime As Date = Date.Now
        ' The fields are not padded and there are no milliseconds, so 9:05:07 gives "_9_5_7", and
        ' two calls within the same second return the same name.
        Return String.Format("{0}_{1}_{2}_{3}_{4}_{5}", currentTime.Year, currentTime.Month, currentTime.Day, currentTime.Hour, _
            currentTime.Minute, currentTime.Second)
    End Function
    Private Shared Function GenerateFileNameForPattern() As String
        Dim result As String
        If Not String.IsNullOrEmpty(Pattern) Then
            result = ResolvePattern()
        Else
            result = GetFileNameFromTime()
        End If
        Return result
    End Function
    Public Shared Function GenerateFileName(fileNameRule As FileNameRule) As String
        Dim result As String
        Try
            Select Case fileNameRule
                Case FileNameRule.Pattern
                    result = GenerateFileNameForPattern()
                Case FileNameRule.Datetime
                    result = GenerateFileNameForDatetime()
                Case FileNameRule.Number
                    result = GetNextNumber().ToString()
                Case Else
                    result = GetFileNameFromTime()
            End Select
        Catch exception As System.Exception
            ' Every failure returns the same fixed name, so callers always get a string but may
            ' collide on repeated errors.
            log.ErrorFormat("generate filename errors. {0},{1}", fileNameRule.ToString(), exception.Message)
            result = "FileNameHelper_Generate_Errors"
        End Try
        Return result
    End Function
    Private Shared Function GetFileNameFromTime() As String
        Return GenerateFileNameForDatetime()
    End Function
    Public Shared Function GetFileNameFromTime(time As DateTimeOffset, unique As Boolean) As String
        Dim result As String
        ' Milliseconds are included here, unlike the private overload.
        Dim text As String = String.Format("{0}_{1}_{2}_{3}_{4}_{5}_{6}", time.Year, time.Month, time.Day, time.Hour, time.Minute, time.Second, _
            time.Millisecond)
        Dim notUnique As Boolean = Not unique
        If notUnique Then
            result = text
        Else
            Dim number As Integer = GetNextNumber()
            ' The number follows the milliseconds with no separator, so milliseconds 45 and
            ' counter 3 give "..._453".
            result = text + number.ToString()
        End If
        Return result
    End Function
    ''' <summary>
    ''' This value is not persisted, so numbering restarts at 1 in each process.
    ''' </summary>
    Private Shared counter As Integer = 0
    Private Shared syncRoot As Object = New Object()
    Private Shared Function GetNextNumber() As Integer
        Dim result As Integer
        ' The lock makes the increment and the read one step, so concurrent callers never receive
        ' the same number.
        SyncLock syncRoot
            counter += 1
            result = counter
        End SyncLock
        Return result
    End Function
    'Shared Method
    Public Shared Function RemoveErrorChars(str As String) As String
        Dim result As String
        If Not String.IsNullOrEmpty(str) Then
            Dim stringBuilder = New StringBuilder(str.Length)
            Dim chars = str.ToCharArray()
            Dim index = 0
            While index < chars.Length
                Dim c = chars(index)
                ' If FileNameErrorChars has been set to Nothing, this line throws.
                Dim keep = Not FileNameErrorChars.Contains(c)
                If keep Then
                    stringBuilder.Append(c)
                End If
                index += 1
            End While
            result = stringBuilder.ToString()
        Else
            ' Null and empty input both give an empty string.
            result = ""
        End If
        Return result
    End Function

End Class
