' Reads and writes typed settings through the INI helper, and every call uses the one shared
' IniFilePath, so that path must be set before any Get or Write. Each Get overload fetches the raw
' text, parses it to the wanted type and returns the caller's default when the text is blank or
' does not parse. Each Write overload turns its value into text that the matching Get can parse
' back.
Imports Utils
Public Class IniFile
    ''' <summary>
    ''' Shared across the whole class, so changing it redirects all later reads and writes.
    ''' </summary>
    Public Shared Property IniFilePath As String

    Public Shared Function [Get](ByVal section As String, ByVal keyName As String, ByVal defaultValue As String) As String
        Dim hasValue As Boolean
        Dim value As String
        value = INI.GetINI(section, keyName, defaultValue, IniFile.IniFilePath).Trim
        ' A blank or whitespace-only value counts as missing, so the default is returned instead
        ' of an empty string.
        hasValue = Not String.IsNullOrEmpty(value)
        If Not hasValue Then
            Return defaultValue
        End If
        Return value
    End Function
    Public Shared Function [Get](ByVal section As String, ByVal keyName As String, ByVal defaultValue As Integer) As Integer
        Dim parsed As Boolean
        Dim value As Integer
        parsed = Integer.TryParse(INI.GetINI(section, keyName, defaultValue.ToString, IniFile.IniFilePath), value)
        If parsed Then
            Return value
        End If
        Return defaultValue
    End Function
    Public Shared Function [Get](ByVal section As String, ByVal keyName As String, ByVal defaultValue As Single) As Single
        Dim parsed As Boolean
        Dim value As Single
        ' Both this parse and the Write overload's ToString use the current culture's number
        ' format, so a decimal separator written under one culture may fail to parse under another
        ' and fall back to the default.
        parsed = Single.TryParse(INI.GetINI(section, keyName, defaultValue.ToString, IniFile.IniFilePath), value)
        If parsed Then
            Return value
        End If
        Return defaultValue
    End Function
    Public Shared Function [Get](ByVal section As String, ByVal keyName As String, ByVal defaultValue As Double) As Double
        Dim parsed As Boolean
        Dim value As Double

        parsed = Double.TryParse(INI.GetINI(section, keyName, defaultValue.ToString, IniFile.IniFilePath), value)

        If parsed Then
            Return value
        End If
        Return defaultValue
    End Function
    Public Shared Function [Get](ByVal section As String, ByVal keyName As String, ByVal defaultValue As Boolean) As Boolean
        Dim hasValue As Boolean
        Dim value As String

        value = INI.GetINI(section, keyName, defaultValue.ToString, IniFile.IniFilePath).ToLower.Trim
        hasValue = Not String.IsNullOrEmpty(value)
        If hasValue Then
            ' Any other non-empty text, such as "yes" or "1", reads as False rather than the
            ' default.
            Return value = "true"
        End If
        Return defaultValue
    End Function
    Public Shared Function [Get](ByVal section As String, ByVal keyName As String, ByVal defaultValue As System.Drawing.Color) As System.Drawing.Color
        Dim text As String
        Dim argb As Integer
        Dim isEmpty, parsed As Boolean
        ' No default text is passed, so a missing key ends at the empty check below.
        text = INI.GetINI(section, keyName, "", IniFile.IniFilePath).Trim
        isEmpty = String.IsNullOrEmpty(text)
        If isEmpty Then
            Return defaultValue
        End If
        ' Colors are stored as signed ARGB integers: opaque red is written as "-65536" and parses
        ' back to the same color.
        parsed = Integer.TryParse(text, argb)
        If parsed Then
            Return System.Drawing.Color.FromArgb(argb)
        End If
        Return defaultValue
    End Function
    Public Shared Sub Write(ByVal section As String, ByVal keyName As String, ByVal strValue As String)
        INI.WriteINI(section, keyName, strValue, IniFile.IniFilePath)
    End Sub
    Public Shared Sub Write(ByVal section As String, ByVal keyName As String, ByVal boolValue As Boolean)
        INI.WriteINI(section, keyName, boolValue.ToString, IniFile.IniFilePath)
    End Sub
    Public Shared Sub Write(ByVal section As String, ByVal keyName As String, ByVal intValue As Integer)
        INI.WriteINI(section, keyName, intValue.ToString, IniFile.IniFilePath)
    End Sub
    Public Shared Sub Write(ByVal section As String, ByVal keyName As String, ByVal floatValue As Single)
        INI.WriteINI(section, keyName, floatValue.ToString, IniFile.IniFilePath)
    End Sub
    Public Shared Sub Write(ByVal section As String, ByVal keyName As String, ByVal floatValue As Double)
        INI.WriteINI(section, keyName, floatValue.ToString, IniFile.IniFilePath)
    End Sub
    Public Shared Sub Write(ByVal section As String, ByVal keyName As String, ByVal colValue As System.Drawing.Color)
        ' ToArgb keeps the alpha byte, so transparency survives the round trip.
        INI.WriteINI(section, keyName, colValue.ToArgb.ToString, IniFile.IniFilePath)
    End Sub
End Class
