Imports System.Threading
Imports CommonUtility

''' <summary>
''' Runs real programs through /bin/sh and sleep, so these tests need a POSIX shell and a sleep
''' command on the path.
''' </summary>
Public Class ProcessTests

    <Fact>
    Public Sub ProcessHelpersRunReadAndStopPrograms()
        ' The result is expected to hold standard output first and standard error after it, each
        ' line ending in LF.
        Assert.Equal("out" & vbLf & "err" & vbLf, Utils.GetProcessOutput("/bin/sh", "-c ""echo out; echo err 1>&2"""))

        Dim lines As New List(Of String)
        Dim exited As New ManualResetEventSlim()
        ' Failure starts as a non-Nothing value, so the Assert.Null below passes only if the exit
        ' callback actually ran and passed Nothing.
        Dim failure As Exception = New Exception("not called")
        ' The output and error callbacks can run on pool threads, hence the SyncLock on lines; a
        ' Nothing e.Data marks the end of a stream and is skipped.
        Dim p As Process = Utils.RunProcessAsync("/bin/sh", "-c ""echo one; echo two 1>&2""",
            Sub(s, e) If e.Data IsNot Nothing Then SyncLock lines : lines.Add("out:" & e.Data) : End SyncLock,
            Sub(s, e) If e.Data IsNot Nothing Then SyncLock lines : lines.Add("err:" & e.Data) : End SyncLock,
            Sub(sender, ex)
                failure = ex
                exited.Set()
            End Sub)
        Assert.True(exited.Wait(10000), "exit")
        Assert.Null(failure)
        Assert.Equal(0, p.ExitCode)
        ' The last data lines can be delivered after the exit callback has fired, so the test
        ' waits up to two seconds for both lines.
        SpinWait.SpinUntil(Function() lines.Count = 2, 2000)
        ' The lines are sorted because the order in which the two streams arrive is not fixed.
        Assert.Equal({"err:two", "out:one"}, lines.OrderBy(Function(l) l).ToArray())

        Dim sleeper As Process = Process.Start("sleep", "30")
        ' Both KillProcess overloads are checked: one takes a process id and one takes a Process
        ' object.
        Utils.KillProcess(sleeper.Id)
        Assert.True(sleeper.WaitForExit(5000), "kill by id")
        Dim sleeper2 As Process = Process.Start("sleep", "30")
        Utils.KillProcess(sleeper2)
        Assert.True(sleeper2.WaitForExit(5000), "kill")

        Dim started As Date = Date.Now
        ' Delay counts whole seconds; Delays honours fractions.
        App.Delay(1)
        ' 990 ms rather than 1000 leaves room for the coarse resolution of Date.Now.
        Assert.True(Date.Now - started >= TimeSpan.FromMilliseconds(990))
        started = Date.Now
        App.Delays(0.2)
        Assert.True(Date.Now - started >= TimeSpan.FromMilliseconds(190))
    End Sub

    <Fact>
    Public Sub ProcessOutputIsReadWhenTheProgramWritesMuchToStandardErrorFirst()
        ' 200000 bytes on standard error is more than a pipe buffer usually holds, so reading
        ' standard output to the end first would block the child; the Task with a 20-second wait
        ' turns such a deadlock into a failure instead of a hang.
        Dim run = Tasks.Task.Run(Function() Utils.GetProcessOutput("/bin/sh", "-c ""head -c 200000 /dev/zero | tr '\0' e 1>&2; echo out"""))
        Assert.True(run.Wait(20000), "no deadlock")
        ' Standard output still comes first in the result, although the shell wrote it last.
        Assert.Equal("out" & vbLf & New String("e"c, 200000), run.Result)
    End Sub

    <Fact>
    Public Sub ProcessHelpersGiveNothingForAMissingProgram()
        Dim ex As Exception = Nothing
        ' For a program that cannot start, this overload returns "" and passes the exception back
        ' through ex.
        Assert.Equal("", Utils.GetProcessOutput("/no/such/program", "", ex))
        Assert.NotNull(ex)
        Assert.Null(Utils.RunProcessAsync("/no/such/program", "", Nothing, Nothing, Nothing))
        ' A zero id and a Nothing process are expected to return quietly, without throwing.
        Utils.KillProcess(0)
        Utils.KillProcess(CType(Nothing, Process))
        App.DelProcessByName("no-such-process-name")
    End Sub

    <Fact>
    Public Sub RunProcessAsyncReportsAProgramThatCannotStart()
        ' GetTempFileName makes an empty file that cannot be executed, so the start fails and the
        ' failure reaches the exit callback.
        Dim file As String = Path.GetTempFileName()
        Try
            Dim exited As New ManualResetEventSlim()
            Dim failure As Exception = Nothing
            Utils.RunProcessAsync(file, "", Nothing, Nothing, Sub(sender, ex)
                                                                  failure = ex
                                                                  exited.Set()
                                                              End Sub)
            Assert.True(exited.Wait(10000))
            Assert.NotNull(failure)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub SingleInstanceMutexIsRefusedWhileHeld()
        ' Without a GuidAttribute the name is the entry assembly's, which a test host may lack.
        Assert.Equal(Reflection.Assembly.GetEntryAssembly() IsNot Nothing, SingleInstance.CreateMutex())
        Dim second As Boolean = True
        ' A mutex is owned by the thread that took it, so a second attempt from another thread
        ' while the first thread holds it has to be refused.
        Dim t As New Thread(Sub() second = SingleInstance.CreateMutex())
        t.Start()
        t.Join()
        Assert.False(second)
        ' Releasing the mutex lets later tests and later runs take it again.
        SingleInstance.ReleaseMutex()
    End Sub

End Class
