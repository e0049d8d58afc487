Imports System.IO

Namespace MessagePro
    
    ''' <summary>
    ''' All state is Shared, so one log file and one debug switch serve the whole process.
    ''' </summary>
    Public Class LogManager
        ''' <summary>
        ''' specify debug mode or not
        ''' </summary>
        Public Shared Property IsDebug As Boolean

        Private Shared _logFileName As String

        Public Shared ReadOnly Property LogFileName() As String
            Get
                Return LogManager._logFileName
            End Get
        End Property

        Private Shared _isLogExists As Boolean

        ''' <summary>
        ''' The listener that SetLogFile made last. It holds its file open.
        ''' </summary>
        Private Shared _listener As TextWriterTraceListener

        ''' <summary>
        ''' clears the log
        ''' </summary>
        ''' <returns>True if succeeded else False</returns>
        Public Shared Function ClearLog() As Boolean
            ' This returns False only after SetLogFile has run with a null or empty name. Before
            ' that, a missing name passes and the method returns True.
            If (_isLogExists) AndAlso String.IsNullOrEmpty(LogManager._logFileName) Then
                Return False
            End If

            ' Closed, the listener lets go of its file, so the file can be deleted, and opens it anew at
            ' its next line.
            If LogManager._listener IsNot Nothing Then LogManager._listener.Close()
            Dim exists As Boolean = File.Exists(LogManager._logFileName)
            If (exists) Then
                File.Delete(LogManager._logFileName)
            End If

            Return True
        End Function

        ''' <summary>
        ''' sets file name to use as log file
        ''' </summary>
        ''' <param name="fileName">the file name to use as log file</param>
        Public Shared Sub SetLogFile(ByVal fileName As String)
            ' The same file again gets a new listener in place of the last one, not a second one.
            If LogManager._listener IsNot Nothing AndAlso fileName = LogManager._logFileName Then Trace.Listeners.Remove(LogManager._listener)
            LogManager._logFileName = fileName

            ' The old file is deleted before the listener is created, so the new log starts empty.
            LogManager.ClearLog()

            Dim objListener As TextWriterTraceListener = New TextWriterTraceListener(fileName)

            ' Listeners added by earlier calls for other files stay registered, so every file set so
            ' far keeps receiving lines.
            Trace.Listeners.Add(objListener)
            LogManager._listener = objListener

            ' With AutoFlush on, each line reaches the file without an explicit Flush or Close.
            Debug.AutoFlush = True
            Trace.AutoFlush = True

            ' This is set last, so the name guard applies only after a file has been set.
            LogManager._isLogExists = True
        End Sub

        ''' <summary>
        ''' writes a line
        ''' </summary>
        ''' <param name="str">log to write</param>
        ''' <param name="it">information type</param>
        ''' <returns>True if succeeded else False</returns>
        Public Shared Function WriteLine(ByVal str As String, _
            Optional ByVal it As InfoType = InfoType.INFO) As Boolean
            If (_isLogExists) AndAlso String.IsNullOrEmpty(LogManager._logFileName) Then
                Return False
            End If

            Dim result As Boolean = True

            Select Case it
                Case InfoType.WARNING
                    Trace.WriteLine(CStr(Logs.LBLogCaption) & str)
                Case InfoType.DEBUG
                    ' A debug line written while IsDebug is False is dropped, but the call still
                    ' returns True.
                    If LogManager.IsDebug Then
                        Trace.WriteLine("" & str)
                    End If
                Case InfoType.ERROR
                    Trace.WriteLine(CStr(Logs.errorString) & str)
                Case InfoType.INFO
                    Trace.WriteLine(CStr(Logs.LBLogInfo) & str)
                ' Other values write nothing and still return True.
                Case Else
            End Select

            Return result
        End Function

        ''' <summary>
        ''' writes a debug line
        ''' <param name="str">log to write</param>
        ''' <returns>True if succeeded else False</returns>
        ''' </summary>
        Public Shared Function WriteLineDebug(ByVal str As String) As Boolean
            Return LogManager.WriteLine(str, InfoType.DEBUG)
        End Function

        ''' <summary>
        ''' writes an error line
        ''' <param name="str">log to write</param>
        ''' <returns>True if succeeded else False</returns>
        ''' </summary>
        Public Shared Function WriteLineError(ByVal str As String) As Boolean
            Return LogManager.WriteLine(str, InfoType.ERROR)
        End Function

        ''' <summary>
        ''' writes a warning line 
        ''' <param name="str">log to write</param>
        ''' <returns>True if succeeded else False</returns>
        ''' </summary>
        Public Shared Function WriteLineWarning(ByVal str As String) As Boolean
            Return LogManager.WriteLine(str, InfoType.WARNING)
        End Function
    End Class
End Namespace
