Imports CommonUtility
Imports CommonUtility.MessagePro

Public Class LogTests
    Inherits TempFolderTest

    <Fact>
    Public Sub LogsWriteTheirEntriesToTheirFiles()
        Dim file As String = Path.Combine(root, "app.log")
        ' The file opens with ' ;' and a version header, each entry ends in ' ;', and each carries
        ' its level between tabs and the caller as [class->method].
        Dim log As New Log(file, "1.2")
        log.e("boom")
        log.i("note")
        log.w("careful")
        ' The three-argument form takes the class and method names as given instead of the
        ' caller's.
        log.w("Cls", "Fn", "given")
        Dim text As String = IO.File.ReadAllText(file)
        Assert.StartsWith(" ;", text)
        Assert.Contains("文件版本:1.2 ;", text)
        Assert.Matches(vbTab & "ERRO" & vbTab & "\[LogTests->LogsWriteTheirEntriesToTheirFiles\] boom ;", text)
        Assert.Contains(vbTab & "INFO" & vbTab & "[LogTests->LogsWriteTheirEntriesToTheirFiles] note ;", text)
        Assert.Contains(vbTab & "WARN" & vbTab & "[Cls->Fn] given ;", text)

        Dim folders As New ConfigFolders()
        Try
            Logger.i("hello")
            ' Logger writes to the shared CommUtilitiesLogFile; the text after the last 'I - '
            ' marker is encrypted, and DecryptString with an empty password recovers it.
            Dim last As String = IO.File.ReadAllText(Config.CommUtilitiesLogFile).Split(";"c).Last(Function(entry) entry.Contains("I - "))
            Dim encrypted As String = last.Substring(last.IndexOf("I - ") + 4).Trim()
            Assert.Equal("[LogTests][LogsWriteTheirEntriesToTheirFiles] hello", Utils.DecryptString(encrypted, ""))
        Finally
            folders.Remove()
        End Try

        ' Listeners are counted first so only those added here are closed and removed afterwards.
        Dim listeners As Integer = Trace.Listeners.Count
        Dim traceFile As String = Path.Combine(root, "trace.log")
        Try
            LogManager.SetLogFile(traceFile)
            LogManager.IsDebug = False
            Assert.True(LogManager.WriteLine("started"))
            Assert.True(LogManager.WriteLineWarning("low disk"))
            Assert.True(LogManager.WriteLineError("failed"))
            ' With IsDebug False the debug line still returns True but is not written; with True
            ' it is written without a prefix.
            Assert.True(LogManager.WriteLineDebug("hidden"))
            LogManager.IsDebug = True
            Assert.True(LogManager.WriteLineDebug("shown"))
            Assert.Equal({"[INFO] started", "[WARN] low disk", "[ERROR] failed", "shown"}, IO.File.ReadAllLines(traceFile))
        Finally
            LogManager.IsDebug = False
            CloseListenersAbove(listeners)
        End Try
        ' ClearLog deletes the file once its listener is closed.
        Assert.True(LogManager.ClearLog())
        Assert.False(IO.File.Exists(traceFile))
    End Sub

    ''' <summary>Closes and removes the trace listeners that a test added above the first count.</summary>
    Private Shared Sub CloseListenersAbove(count As Integer)
        While Trace.Listeners.Count > count
            ' Closing before removing releases the file; removal runs from the end of the
            ' collection.
            Trace.Listeners(Trace.Listeners.Count - 1).Close()
            Trace.Listeners.RemoveAt(Trace.Listeners.Count - 1)
        End While
    End Sub

    <Fact>
    Public Sub TheTraceLogStartsAnewAfterClearLogAndWhenItsFileIsSetAgain()
        Dim listeners As Integer = Trace.Listeners.Count
        Dim traceFile As String = Path.Combine(root, "trace.log")
        Try
            LogManager.SetLogFile(traceFile)
            LogManager.WriteLine("first")
            Assert.True(LogManager.ClearLog())
            ' After ClearLog the file holds only what is written later.
            LogManager.WriteLine("after clear")
            Assert.Equal({"[INFO] after clear"}, IO.File.ReadAllLines(traceFile))

            ' The file set again has one listener, not two writing over each other.
            LogManager.SetLogFile(traceFile)
            LogManager.WriteLine("set again")
            Assert.Equal({"[INFO] set again"}, IO.File.ReadAllLines(traceFile))
            ' Setting the same file again replaces its listener, leaving one more than at the
            ' start.
            Assert.Equal(listeners + 1, Trace.Listeners.Count)
        Finally
            CloseListenersAbove(listeners)
        End Try
    End Sub

    <Fact>
    Public Sub LogFileOverFourMegabytesIsDroppedAtStart()
        Dim big As String = Path.Combine(root, "big.log")
        ' VB array bounds are inclusive, so this is 4 MB plus one byte; a file over 4 MB is
        ' dropped and starts again small.
        IO.File.WriteAllBytes(big, New Byte(4 * 1024 * 1024) {})
        Dim unused As New Log(big, "1")
        Assert.InRange(New FileInfo(big).Length, 1, 4096)

        Dim limit As String = Path.Combine(root, "limit.log")
        ' Exactly 4 MB is kept, and writing at start pushes it past 4 MB.
        IO.File.WriteAllBytes(limit, New Byte(4 * 1024 * 1024 - 1) {})
        unused = New Log(limit, "1")
        Assert.True(New FileInfo(limit).Length > 4 * 1024 * 1024)

        ' An empty path and a Nothing exception are handled without throwing.
        Dim none As New Log("", "1")
        none.e(New Exception("nowhere"))
        none.e(CType(Nothing, Exception))
    End Sub

End Class
