' Logger is a single shared logger that appends timestamped lines to the file named by LogFile,
' and it writes nothing while LogFile is empty. The Error, Info and Warn overloads that take only
' content find the calling method's name from the stack and prefix it with _sHeader. The
' three-argument overloads take the class and function names from the caller instead. Every path
' ends in WriteLog, which swallows any exception, so logging never throws to the caller.
Imports System.IO
Imports System.Reflection
Public Class Logger

#Region "Self"

  Private Shared _instance As Logger = Nothing

  ''' <summary>
  ''' The instance is created on the first access and then reused, so every caller shares one
  ''' LogFile setting.
  ''' </summary>
  Public Shared ReadOnly Property Instance() As Logger
    Get
      If _instance Is Nothing Then
        _instance = New Logger()
      End If
      Return _instance
    End Get
  End Property

#End Region

#Region "Log to file"
  ''' <summary>
  ''' Stays empty until a caller sets it, and every write is skipped until then.
  ''' </summary>
  Public Property LogFile As String

  Public Sub New()
    LogFile = String.Empty
    _sHeader = "autoupdate"
  End Sub

  'Write Error Log To Log File
  Public Sub [Error](ByVal content As String)
    Dim method As String = String.Empty
    Try
      ' Frame 0 is this method and frame 1 is whoever called it. If the lookup throws or the frame
      ' is not a MethodInfo, method stays empty.
      Dim caller = TryCast(New StackTrace().GetFrames()(1).GetMethod(), MethodInfo)

      If caller IsNot Nothing Then
        method = caller.Name
      End If

    Catch ex As Exception
      'Nothing
    End Try

    ' For example, Error("x") called from Main logs "[autoupdate.Main] x". Without a method name,
    ' only the plain content is logged.
    If String.IsNullOrEmpty(_sHeader) OrElse String.IsNullOrEmpty(method) Then
      WriteLog("Error", content)
    Else
      WriteLog("Error", String.Format("[{0}.{1}] {2}", _sHeader, method, content))
    End If
  End Sub

  'Write Error Log With Exception To Log File
  Public Sub [Error](ByVal ex As Exception)
    Dim method As String = String.Empty
    Try
      Dim caller = TryCast(New StackTrace().GetFrames()(1).GetMethod(), MethodInfo)

      If caller IsNot Nothing Then
        method = caller.Name
      End If

    Catch
      'Nothing
    End Try

    If String.IsNullOrEmpty(_sHeader) OrElse String.IsNullOrEmpty(method) Then
      WriteLog("Error", ex.ToString())
    Else
      WriteLog("Error", String.Format("[{0}.{1}] {2}", _sHeader, method, ex.ToString()))
    End If
  End Sub

  'Write Error Log To Log File
  Public Sub [Error](ByVal className As String, ByVal funcName As String, ByVal content As String)
    WriteLog("Error", String.Format("[{0}.{1}] {2}", className, funcName, content))
  End Sub

#End Region

#Region "Log to file"

  'Write Info Log To Log File
  Public Sub Info(ByVal content As String)
    Dim method As String = String.Empty
    Try
      Dim caller = TryCast(New StackTrace().GetFrames()(1).GetMethod(), MethodInfo)

      If caller IsNot Nothing Then
        method = caller.Name
      End If

    Catch
      'Nothing
    End Try

    If String.IsNullOrEmpty(_sHeader) OrElse String.IsNullOrEmpty(method) Then
      WriteLog("Info", content)
    Else
      WriteLog("Info", String.Format("[{0}.{1}] {2}", _sHeader, method, content))
    End If

  End Sub

  'Write Info Log To Log File
  Public Sub Info(ByVal className As String, ByVal funcName As String, ByVal content As String)
    WriteLog("Info", String.Format("[{0}.{1}] {2}", className, funcName, content))
  End Sub

#End Region

#Region "General log to file"

  ''' <summary>
  ''' The enum member's name becomes the type column, through ToString.
  ''' </summary>
  Public Sub log(ByVal logType As enumLogType, ByVal content As String)
    WriteLog(logType.ToString(), content)
  End Sub

#End Region

#Region "Common log"

  Public Sub newLine()
    ' Both arguments are empty, so WriteLog writes a bare line break.
    WriteLog(String.Empty, String.Empty)
  End Sub

#End Region

#Region "Log functions"

  'Write Log
  Public Sub Warn(ByVal content As String)
    Dim method As String = String.Empty
    Try
      Dim caller = TryCast(New StackTrace().GetFrames()(1).GetMethod(), MethodInfo)

      If caller IsNot Nothing Then
        method = caller.Name
      End If

    Catch ex As Exception
      'Nothing
    End Try

    If String.IsNullOrEmpty(_sHeader) OrElse String.IsNullOrEmpty(method) Then
      WriteLog("Log", content)
    Else
      WriteLog("Log", String.Format("[{0}.{1}] {2}", _sHeader, method, content))
    End If
  End Sub

  'Write Log
  Public Sub Warn(ByVal className As String, ByVal funcName As String, ByVal content As String)
    WriteLog("Log", String.Format("[{0}.{1}] {2}", className, funcName, content))
  End Sub

#End Region

#Region "Private methods"

  'Write log to file
  Private Sub WriteLog(ByVal logType As String, ByVal content As String)
    Try
      Dim logFileExisted As Boolean = Not String.IsNullOrEmpty(LogFile)
      If logFileExisted Then
        If Not String.IsNullOrEmpty(logType) OrElse Not String.IsNullOrEmpty(content) Then
          ' This gives a line of the form "timestamp | Error | [autoupdate.Main] x" followed by
          ' CRLF.
          content = String.Concat(DateTime.Now.ToString(Configer.LOG_DATE_FORMAT), " | ", logType, " | ", content, vbCrLf)
        Else
          content = vbCrLf
        End If

        ' The file is opened, appended to and closed on each call, so no handle stays open between
        ' entries.
        Dim streamWriter As StreamWriter = File.AppendText(LogFile)
        streamWriter.Write(content)
        streamWriter.Flush()
        streamWriter.Close()
      End If

    Catch ex As Exception
    End Try
  End Sub

#End Region

#Region "Instance variables"

  ''' <summary>
  ''' Set to "autoupdate" in the constructor and used as the class part of the automatic prefix.
  ''' </summary>
  Private _sHeader As String

#End Region
End Class
