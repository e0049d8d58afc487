Imports Utils
Public Class IniFile
    ''' <summary>
    ''' Every Get and Write passes this path to INI, so it should be set before the first call.
    ''' </summary>
    Public Shared Property IniFilePath As String

    Public Shared Function [Get](ByVal section As String, ByVal keyName As String, ByVal defaultValue As String) As String
        Dim c As Boolean
        Dim v As String
        ' After trimming, a blank or whitespace-only value counts as missing and returns
        ' defaultValue.
        v = INI.GetINI(section, keyName, defaultValue, IniFile.IniFilePath).Trim
        c = Not String.IsNullOrEmpty(v)
        If Not c Then
            Return defaultValue
        End If
        Return v
    End Function
    Public Shared Function [Get](ByVal section As String, ByVal keyName As String, ByVal defaultValue As Integer) As Integer
        Dim c As Boolean
        Dim v As Integer
        ' The default's own text is the fallback, so a missing key parses back to defaultValue.
        ' Unparseable text also returns defaultValue.
        c = Integer.TryParse(INI.GetINI(section, keyName, defaultValue.ToString, IniFile.IniFilePath), v)
        If c Then
            Return v
        End If
        Return defaultValue
    End Function
    Public Shared Function [Get](ByVal section As String, ByVal keyName As String, ByVal defaultValue As Single) As Single
        Dim c As Boolean
        Dim v As Single
        ' ToString and TryParse both use the current culture, as Write does.
        c = Single.TryParse(INI.GetINI(section, keyName, defaultValue.ToString, IniFile.IniFilePath), v)
        If c Then
            Return v
        End If
        Return defaultValue
    End Function
    Public Shared Function [Get](ByVal section As String, ByVal keyName As String, ByVal defaultValue As Double) As Double
        Dim c As Boolean
        Dim v As Double

        c = Double.TryParse(INI.GetINI(section, keyName, defaultValue.ToString, IniFile.IniFilePath), v)

        If c Then
            Return v
        End If
        Return defaultValue
    End Function
    Public Shared Function [Get](ByVal section As String, ByVal keyName As String, ByVal defaultValue As Boolean) As Boolean
        Dim c As Boolean
        Dim v As String

        ' Only "true", in any letter case, gives True. Any other non-empty text, such as "yes" or
        ' "1", gives False.
        v = INI.GetINI(section, keyName, defaultValue.ToString, IniFile.IniFilePath).ToLower.Trim
        c = Not String.IsNullOrEmpty(v)
        If c Then
            Return v = "true"
        End If
        Return defaultValue
    End Function
    Public Shared Function [Get](ByVal section As String, ByVal keyName As String, ByVal defaultValue As System.Drawing.Color) As System.Drawing.Color
        Dim colva As String
        Dim colInt As Integer
        Dim c, a As Boolean
        ' The empty fallback sends a missing key to defaultValue. Named colours such as "Red" fail
        ' to parse and also return defaultValue.
        colva = INI.GetINI(section, keyName, "", IniFile.IniFilePath).Trim
        c = String.IsNullOrEmpty(colva)
        If c Then
            Return defaultValue
        End If
        a = Integer.TryParse(colva, colInt)
        If a Then
            Return System.Drawing.Color.FromArgb(colInt)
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
        ' Stored as the signed ARGB integer that Get parses back. For example, opaque red is
        ' -65536.
        INI.WriteINI(section, keyName, colValue.ToArgb.ToString, IniFile.IniFilePath)
    End Sub
End Class
