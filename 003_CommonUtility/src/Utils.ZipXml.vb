Imports System.Drawing.Drawing2D
Imports System.Text
Imports System.Xml
Imports System.Management
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Collections.Generic
Imports System.Web
Imports System.Net.Mail
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq


Partial Public Class Utils

    ''' <summary>
    ''' Cắt 1 mảng thành mảng con
    ''' </summary>
    ''' <param name="Source">Mảng gốc</param>
    ''' <param name="StartIndex">Chỉ số bắt đầu (tính từ 0)</param>
    ''' <param name="EndIndex">Chỉ số kết thúc (tính từ 0)</param>
    ''' <returns>Mảng con</returns>
    ''' <remarks></remarks>
    Public Shared Function SplitArray(Source As Array, StartIndex As Integer, EndIndex As Integer) As Array
        ' The result has EndIndex - StartIndex + 1 slots because VB array bounds name the last
        ' index. For example, StartIndex 2 and EndIndex 4 copy Source(2), Source(3) and Source(4).
        ' EndIndex = StartIndex - 1 gives an empty array.
        Try
            Dim arr(EndIndex - StartIndex) As String
            For i As Integer = 0 To EndIndex - StartIndex
                ' Every element is converted with CStr, so the result is always a String array,
                ' whatever the element type of Source.
                arr(i) = CStr(Source(i + StartIndex))
            Next
            Return arr
        Catch ex As IndexOutOfRangeException
            ' An out-of-range index comes back as a plain Exception carrying the same message.
            ' Other errors propagate unchanged.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Giải nén file zip (thử với 7zip)
    ''' </summary>
    ''' <param name="ZipFile">File nén</param>
    ''' <param name="DestDir">Thư mục đích</param>
    ''' <param name="errorMsg">Nội dung lỗi</param>
    ''' <returns>True nếu thành công</returns>
    ''' <remarks>Thư mục đích phải tồn tại</remarks>
    Public Shared Function Unzip(ByVal ZipFile As String, ByVal DestDir As String, Optional ByRef errorMsg As String = "") As Boolean
        Try
            Dim exe As String = GetWinDir()
            Dim output As StringBuilder
            Dim p As Process
            Dim ps As ProcessStartInfo
            Dim argument As String
            Dim returncode As Integer
            Dim success As Boolean

            ' When the archiver path is empty or missing, the result stays False and errorMsg is
            ' left untouched.
            If Not String.IsNullOrEmpty(exe) AndAlso FileUtils.FileExist(exe) Then
                ' x extracts with full paths, -y answers every prompt with yes, and -o sets the
                ' output folder, with no space after it.
                argument = String.Format("x -y -o""{0}"" ""{1}""", DestDir, ZipFile)
                p = New Process()
                ps = p.StartInfo
                ps.FileName = exe
                ps.UseShellExecute = False
                ps.RedirectStandardOutput = True
                ps.RedirectStandardError = True
                ps.CreateNoWindow = True
                ps.Arguments = argument
                output = New StringBuilder()
                AddHandler p.OutputDataReceived, Sub(sender As Object, args As DataReceivedEventArgs) output.AppendLine(args.Data)
                AddHandler p.ErrorDataReceived, Sub(sender As Object, args As DataReceivedEventArgs) output.AppendLine(args.Data)
                p.Start()
                ' Both pipes are read asynchronously before WaitForExit. Otherwise a full output
                ' buffer could block the child and the wait would never end.
                p.BeginOutputReadLine()
                p.BeginErrorReadLine()
                p.WaitForExit()
                returncode = p.ExitCode
                success = (returncode = 0)
                ' errorMsg is set only for a nonzero exit code. It holds the archiver's combined
                ' output followed by the code.
                If Not success Then
                    output.Append("; " & "Error code: " & CStr(returncode))
                    errorMsg = output.ToString()
                Else
                    Unzip = True
                End If
            End If
        Catch ex As Exception
            Unzip = False
        End Try
    End Function

    ''' <summary>
    ''' Ghi nội dung vào file
    ''' </summary>
    ''' <param name="file">File</param>
    ''' <param name="content">Nội dung</param>
    ''' <returns>True nếu thành công</returns>
    ''' <remarks></remarks>
    Public Shared Function WriteFile(ByVal file As String, ByVal content As String) As Boolean
        Try
            FileUtils.WriteToFile(file, content)
            WriteFile = True
        Catch ex As Exception
            WriteFile = False
        End Try
    End Function

    ''' <summary>
    ''' Ghi stream xuống file
    ''' </summary>
    ''' <param name="file">File</param>
    ''' <param name="stream">Nội dung</param>
    ''' <returns>True nếu thành công</returns>
    ''' <remarks></remarks>
    Public Shared Function WriteFile(ByVal file As String, ByVal stream As Stream) As Boolean
        Try
            If stream IsNot Nothing AndAlso (Not String.IsNullOrEmpty(file)) Then
                ' Using disposes the caller's stream, so it cannot be used after this call.
                Using fs As Stream = stream
                    ' The whole stream is buffered in memory, so it must support Length.
                    Dim b(stream.Length - 1) As Byte
                    stream.Read(b, 0, stream.Length)
                    FileUtils.WriteToFile(file, b)
                End Using
                WriteFile = True
            End If
        Catch ex As Exception
            WriteFile = False
        End Try
    End Function

    ''' <summary>
    ''' Ghi giá trị vào Registry
    ''' </summary>
    ''' <param name="AppName">Tên chương trình</param>
    ''' <param name="Key">Key</param>
    ''' <param name="Value">Giá trị</param>
    ''' <remarks></remarks>
    Public Shared Sub WriteRegistry(AppName As String, Key As String, Value As String)
        Try
            Dim sFullAppName As String = REGEDIT_SOFTWARE & "\" & AppName
            ' The key is opened writable, so SetValue can succeed on an existing key.
            Dim RegKey As Object = My.Computer.Registry.CurrentUser.OpenSubKey(sFullAppName, True)

            If RegKey Is Nothing Then
                RegKey = My.Computer.Registry.CurrentUser.CreateSubKey(sFullAppName) ' (tên chương trình đặt ko đúng)
            End If

            ' The value is stored as a string value, and any failure is silently ignored.
            DirectCast(RegKey, RegistryKey).SetValue(Key, DirectCast(Value, Object), RegistryValueKind.String) 'ghi giá trị vào key

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Giải mã chuỗi XML
    ''' </summary>
    ''' <param name="content">Chuỗi đã mã hóa</param>
    ''' <returns>Chuỗi giải mã</returns>
    ''' <remarks></remarks>
    Public Shared Function XMLDecode(ByVal content As String) As String
        Return _DoXMLCoding(content, False)
    End Function

    ''' <summary>
    ''' Mã hóa chuỗi XML
    ''' </summary>
    ''' <param name="content">Chuỗi ban đầu</param>
    ''' <returns>Chuỗi mã hóa</returns>
    ''' <remarks></remarks>
    Public Shared Function XMLEncode(ByVal content As String) As String
        Return _DoXMLCoding(content, True)
    End Function

    ''' <summary>
    ''' Mã hóa chuỗi cho XML theo hướng encode hoặc decode
    ''' </summary>
    ''' <param name="value">Chuỗi</param>
    ''' <param name="isEncode">Hướng thực hiện</param>
    ''' <returns>Chuỗi đã encode hay decode</returns>
    ''' <remarks></remarks>
    Private Shared Function _DoXMLCoding(ByVal value As Object, ByVal isEncode As Boolean) As String
        Dim dictionary As Dictionary(Of String, String)

        dictionary = New Dictionary(Of String, String)
        ' "&" must be escaped before the other entities are inserted. Otherwise the ampersands
        ' they add would be escaped again.
        dictionary.Add("&", "&amp;")
        dictionary.Add(">", "&gt;")
        dictionary.Add("<", "&lt;")
        dictionary.Add("'", "&apos;")
        dictionary.Add("""", "&quot;")
        For Each keyValuePair As KeyValuePair(Of String, String) In dictionary
            If Not isEncode Then
                ' value is Object, so Replace is bound at run time. Nothing as content raises an
                ' exception that is not caught here.
                value = value.Replace(keyValuePair.Value, keyValuePair.Key)
            Else
                value = value.Replace(keyValuePair.Key, keyValuePair.Value)
            End If
        Next
        Return CStr(value)
    End Function

    ''' <summary>
    ''' Nén files
    ''' </summary>
    ''' <param name="inputFiles">Mảng đường dẫn các file cần nén</param>
    ''' <param name="destFile">File kết quả (đường dẫn đầy đủ)</param>
    ''' <returns>Đường đẫn đến file kết quả nếu thành công, chuỗi rỗng nếu thất bại</returns>
    ''' <remarks></remarks>
    Public Shared Function ZipFiles(ByVal InputFiles() As String, ByVal Type As enumZipType, Optional ByVal DestFile As String = "") As String
        Try
            Dim param As String = "-tzip"
            Dim is7z As Boolean = (Type = enumZipType.Zip7)
            Dim exe As String
            Dim argument As String
            Dim p As Process
            Dim ps As ProcessStartInfo

            If is7z Then
                param = "-t7z"
            End If
            exe = GetWinDir()

            If Not String.IsNullOrEmpty(exe) AndAlso FileUtils.FileExist(exe) Then
                If String.IsNullOrEmpty(DestFile) Then
                    DestFile = PathUtils.CurrApp & PathUtils.DS & "Output" & "." & param.Substring(2)
                End If
                ' The archiver runs once per file, and "a" adds to the same archive each time, so
                ' the files accumulate in DestFile. Paths that do not exist are skipped.
                For Each file As String In InputFiles
                    If FileUtils.FileExist(file) Then
                        argument = String.Format("a {2} ""{0}"" ""{1}""", DestFile, file, param)
                        p = New Process()
                        ps = p.StartInfo
                        ps.FileName = exe
                        ps.UseShellExecute = False
                        ps.CreateNoWindow = True
                        ps.Arguments = argument
                        p.Start()
                        p.WaitForExit()
                        ' A nonzero exit code means the archiver failed on this file.
                        If p.ExitCode <> 0 Then Return String.Empty
                    End If
                Next
                Return DestFile
            End If
        Catch ex As Exception
        End Try
        ' An empty string means the archiver was not found, failed or an exception occurred.
        Return String.Empty
    End Function

    Public Shared Function ZipFiles(ByVal InputFiles() As String, Optional ByVal DestFile As String = "") As String
        ' This overload always builds a zip archive.
        Return ZipFiles(InputFiles, enumZipType.Zip, DestFile)
    End Function

    Public Const REGEDIT_SOFTWARE As String = "Software"

    ''' <summary>
    ''' Chương trình 7-Zip: 7z.exe (hoặc 7z) cạnh chương trình hoặc trong PATH
    ''' </summary>
    ''' <returns>Đường dẫn, chuỗi rỗng nếu không tìm thấy</returns>
    Public Shared Function GetWinDir() As String
        Dim dirs As New List(Of String) From {PathUtils.CurrApp}
        dirs.AddRange(If(Environment.GetEnvironmentVariable("PATH"), String.Empty).Split(Path.PathSeparator))
        For Each dir As String In dirs
            For Each name As String In {"7z.exe", "7z"}
                If dir <> String.Empty AndAlso FileUtils.FileExist(Path.Combine(dir, name)) Then Return Path.Combine(dir, name)
            Next
        Next
        Return String.Empty
    End Function

End Class
