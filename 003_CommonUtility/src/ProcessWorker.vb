Imports System.ComponentModel

''' <summary>
''' 异步运行进程所需的数据
''' </summary>
Public Class Document
    Public FileName As String
    Public Args As String
    Public OutputDataReceivedHandler As DataReceivedEventHandler
    Public ErrorDataReceivedHandler As DataReceivedEventHandler
    ''' <summary>
    ''' Called with the process and the exception from DoWork, or Nothing when the process ran to
    ''' its end.
    ''' </summary>
    Public ProcessExitedHandler As Utils.ProcessExitedEventHandler
    Public OutputData As String
    Public ErrorData As String
End Class

''' <summary>
''' 在后台线程中运行 Document 描述的进程
''' </summary>
Public Class ProcessWorker
    Public Data As Document
    ''' <summary>
    ''' The caller must create this Process before DoWork runs; DoWork only fills its StartInfo.
    ''' </summary>
    Public WorkerProcess As Process

    ''' <summary>
    ''' 启动进程，把标准输出和错误输出交给两个处理程序，进程退出后（或启动失败时带上异常）调用 ProcessExitedHandler
    ''' </summary>
    Public Sub DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        ' Stays Nothing unless setup, start or waiting throws.
        Dim failure As Exception = Nothing
        Try
            With WorkerProcess.StartInfo
                .FileName = Data.FileName
                .Arguments = Data.Args
                ' Redirecting output requires UseShellExecute to be False.
                .UseShellExecute = False
                .CreateNoWindow = True
                .RedirectStandardOutput = True
                .RedirectStandardError = True
            End With
            ' The handlers are attached before Start so that no early line is lost; they run on
            ' threads other than this one.
            If Data.OutputDataReceivedHandler IsNot Nothing Then AddHandler WorkerProcess.OutputDataReceived, Data.OutputDataReceivedHandler
            If Data.ErrorDataReceivedHandler IsNot Nothing Then AddHandler WorkerProcess.ErrorDataReceived, Data.ErrorDataReceivedHandler
            WorkerProcess.Start()
            ' Both streams are read asynchronously, so a full pipe cannot stall the child while
            ' this thread waits.
            WorkerProcess.BeginOutputReadLine()
            WorkerProcess.BeginErrorReadLine()
            ' Blocks the background thread with no timeout; the parameterless form also waits for
            ' the redirected streams to end, so every line has reached the handlers before the
            ' exit handler runs.
            WorkerProcess.WaitForExit()
        Catch ex As Exception
            failure = ex
        End Try
        ' Runs on this worker thread after both success and failure, so the callback must marshal
        ' to the UI thread itself.
        If Data.ProcessExitedHandler IsNot Nothing Then Data.ProcessExitedHandler(WorkerProcess, failure)
    End Sub
End Class
