Imports System.IO

Public Class FileUtils

    ''' <summary>
    ''' Gives False for a missing file, a directory, an empty path or one the caller cannot access.
    ''' </summary>
    Public Shared Function FileExist(ByVal path As String) As Boolean
        Return File.Exists(path)
    End Function

    ''' <summary>
    ''' Creates the file or replaces all of its content; the text is written as UTF-8.
    ''' </summary>
    Public Shared Sub WriteToFile(ByVal path As String, ByVal content As String)
        File.WriteAllText(path, content)
    End Sub

    ''' <summary>
    ''' Any existing file is replaced by exactly these bytes.
    ''' </summary>
    Public Shared Sub WriteToFile(ByVal path As String, ByVal content As Byte())
        File.WriteAllBytes(path, content)
    End Sub

End Class

Public Class PathUtils

    ''' <summary>
    ''' 目录分隔符
    ''' </summary>
    Public Shared ReadOnly DS As String = Path.DirectorySeparatorChar

    ''' <summary>
    ''' 程序所在目录（末尾不带分隔符）
    ''' </summary>
    Public Shared ReadOnly Property CurrApp As String
        Get
            ' TrimEnd drops the trailing separator, so "C:\App\" becomes "C:\App" and callers join
            ' paths as CurrApp & DS & name.
            Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)
        End Get
    End Property

End Class
