' Appends timestamped, typed error, info and warning entries to one log file. The short methods e,
' i and w look up their immediate caller through a stack trace to prefix "[Class->Method]", then
' pass through log into writeLog, which opens, appends and closes the file on every call. The
' constructor first trims an oversized file via Check, then writes a header with the calling
' assembly, version and OS bitness. File and reflection errors are caught and discarded, and
' nothing is written while LogFile is empty.
Imports System.Reflection
Imports System.IO
Imports CommonUtility.MessagePro
Namespace MessagePro
    ''' <summary>
    '''  log 工具
    ''' </summary>
    Public Class Log
        ''' <summary>
        ''' 日志文件
        ''' </summary>
        Public Property LogFile As String = String.Empty

        ''' <summary>
        ''' Check runs before any write, so a file over the size limit is removed before the header
        ''' is written.
        ''' </summary>
        Public Sub New(ByVal logfile As String, ByVal version As String)
            MyBase.New()
            Me.LogFile = logfile
            Check()
            newLine()
            ' Called from the constructor, frame 1 of i's stack trace is this constructor, a
            ' ConstructorInfo rather than a MethodInfo, so the header lines get no
            ' "[Class->Method]" prefix.
            i("程序集名称:")
            ' GetCallingAssembly returns the assembly whose code called New, so the header names
            ' the host program rather than this logging class.
            i(System.Reflection.Assembly.GetCallingAssembly().FullName + " 文件版本:" + version)
            Dim bit As String = "32位"
            If Utils.Is64BitOperatingSystem() Then
                bit = "64位"
            End If
            i(System.Environment.OSVersion.ToString() + " 运行版本:" + bit)
        End Sub
        ''' <summary>
        ''' 检查日志文件是否超过 4MB 超过则删除
        ''' </summary>
        Public Sub Check()
            Try
                ' The limit is 1024*1024*4 = 4,194,304 bytes; a file of exactly that size is kept,
                ' one byte more and it goes to Utils.DeleteFile.
                If String.IsNullOrEmpty(LogFile) = False AndAlso File.Exists(LogFile) Then
                    '防止日志过于大
                    If New FileInfo(LogFile).Length > (1024 * 1024 * 4) Then
                        Utils.DeleteFile(LogFile)
                    End If
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' error log
        ''' </summary>
        Public Sub e(ByVal content As String)
            Dim className As String = String.Empty
            Dim name As String = String.Empty
            Try
                ' Frame 0 is e itself and frame 1 is whoever called e; a lambda or a missing frame
                ' can raise here, and the Catch leaves the names empty.
                Dim fun As MethodInfo = TryCast((New System.Diagnostics.StackTrace()).GetFrames()(1).GetMethod(), MethodInfo)

                If fun IsNot Nothing Then
                    name = fun.Name
                    className = fun.DeclaringType.Name
                End If
            Catch ex As Exception
            End Try
            ' Both names must be found; otherwise the content is logged without a prefix rather
            ' than with a half-filled one.
            If String.IsNullOrEmpty(className) = False AndAlso String.IsNullOrEmpty(name) = False Then
                log(enumLogType.ERRO, [String].Format("[{0}->{1}] {2}", className, name, content))
            Else
                log(enumLogType.ERRO, content)
            End If


        End Sub
        ''' <summary>
        ''' error  +exception
        ''' </summary>
        Public Sub e(ByVal ex As Exception)
            Dim hasEx As Boolean = ex IsNot Nothing
            Dim className As String
            Dim funcName As String


            ' A Nothing exception writes no entry at all.
            If hasEx Then
                className = String.Empty
                funcName = String.Empty
                Try
                    Dim fun As MethodInfo = TryCast((New System.Diagnostics.StackTrace()).GetFrames()(1).GetMethod(), MethodInfo)

                    If fun IsNot Nothing Then
                        funcName = fun.Name
                        className = fun.DeclaringType.Name
                    End If
                Catch ex1 As Exception
                End Try
                If String.IsNullOrEmpty(className) = False AndAlso String.IsNullOrEmpty(funcName) = False Then
                    ' ex.ToString() includes the message, the stack trace and any inner
                    ' exceptions, so one entry can span several lines.
                    log(enumLogType.ERRO, [String].Format("[{0}->{1}] {2}", className, funcName, ex.ToString()))
                Else
                    log(enumLogType.ERRO, ex.ToString())
                End If

            End If




        End Sub
        ''' <summary>
        ''' The explicit overloads skip the stack walk and format the caller-supplied names as
        ''' given, even if they are empty.
        ''' </summary>
        Public Sub e(ByVal className As String, ByVal funcName As String, ByVal content As String)
            log(enumLogType.ERRO, [String].Format("[{0}->{1}] {2}", className, funcName, content))
        End Sub


        ''' <summary>
        ''' information log
        ''' </summary>
        Public Sub i(ByVal content As String)
            Dim className As String = String.Empty
            Dim name As String = String.Empty

            Try
                Dim fun As MethodInfo = TryCast((New System.Diagnostics.StackTrace()).GetFrames()(1).GetMethod(), MethodInfo)

                If fun IsNot Nothing Then
                    name = fun.Name
                    className = fun.DeclaringType.Name
                End If
            Catch ex As Exception
            End Try

            If String.IsNullOrEmpty(className) = False AndAlso String.IsNullOrEmpty(name) = False Then
                log(enumLogType.Info, [String].Format("[{0}->{1}] {2}", className, name, content))
            Else
                log(enumLogType.Info, content)
            End If

        End Sub
        Public Sub i(ByVal className As String, ByVal funcName As String, ByVal content As String)
            log(enumLogType.Info, [String].Format("[{0}->{1}] {2}", className, funcName, content))
        End Sub

        ''' <summary>
        ''' write 内部方法
        ''' </summary>
        ''' <param name="typeName">log类型</param>
        ''' <param name="content">log内容</param>
        Private Sub writeLog(ByVal typeName As String, ByVal content As String)
            Try
                If String.IsNullOrEmpty(LogFile) = False Then
                    ' A timestamp and type are added whenever either part is present. For example,
                    ' type "Info" with content "x" becomes the timestamp with milliseconds, a tab,
                    ' "Info", a tab, "x", then " ;".
                    If String.IsNullOrEmpty(typeName) = False OrElse String.IsNullOrEmpty(content) = False Then
                        content = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss fff") + vbTab + typeName + vbTab + content + " ;"
                    Else
                        ' Both parts empty, as newLine sends, gives a bare " ;" with no timestamp.
                        content = " ;"
                    End If
                    ' AppendText creates the file if it is missing, and the writer is opened and
                    ' closed on each call, so no handle stays open between entries.
                    Dim sw As StreamWriter = IO.File.AppendText(Me.LogFile)
                    sw.Write(content)
                    sw.Flush()
                    '保证关闭文件
                    sw.Close()
                End If
            Catch ex As Exception
            End Try

        End Sub
        ''' <summary>
        ''' 写日志 统一入口
        ''' </summary>
        ''' <param name="logType">log类型</param>
        ''' <param name="content">log内容</param>
        Public Sub log(ByVal logType As enumLogType, ByVal content As String)
            ' The type column is the enum member's name, such as ERRO, Info or WARN.
            writeLog(logType.ToString(), content)
        End Sub

        Public Sub newLine()
            ' Empty type and content send writeLog down its bare-marker branch.
            writeLog(String.Empty, String.Empty)
        End Sub

        ''' <summary>
        ''' warnning
        ''' </summary>
        Public Sub w(ByVal content As String)
            Dim className As String = String.Empty
            Dim name As String = String.Empty
            Try

                ' As in e, frame 1 is the caller of w, and a lookup failure leaves the message
                ' unprefixed.
                Dim fun As MethodInfo = TryCast((New System.Diagnostics.StackTrace()).GetFrames()(1).GetMethod(), MethodInfo)

                If fun IsNot Nothing Then
                    name = fun.Name
                    className = fun.DeclaringType.Name
                End If
            Catch ex As Exception
            End Try


            If String.IsNullOrEmpty(className) = False AndAlso String.IsNullOrEmpty(name) = False Then
                log(enumLogType.WARN, [String].Format("[{0}->{1}] {2}", className, name, content))
            Else
                log(enumLogType.WARN, content)
            End If
        End Sub
        ''' <summary>
        ''' warnning
        ''' </summary>
        Public Sub w(ByVal className As String, ByVal funcName As String, ByVal content As String)
            log(enumLogType.WARN, [String].Format("[{0}->{1}] {2}", className, funcName, content))
        End Sub
    End Class
End Namespace
