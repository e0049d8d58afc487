''' <summary>
''' Drives the windows of this display with xdotool (the tests run under xvfb-run). Mono gives each
''' control its own X window named by its text, so a button is found and clicked by its caption.
''' </summary>
Public Module Xdo

    Public Function Run(args As String) As String
        Dim psi As New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p = Process.Start(psi)
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    ''' <summary>
    ''' The ids of the shown windows whose name is exactly name (xdotool's own search does not match
    ''' CJK names); with sameClientAs, only those of the program that owns that window (the window
    ''' ids of one X client share their bits above the lowest 21).
    ''' </summary>
    Public Function FindWindows(name As String, Optional sameClientAs As String = Nothing) As List(Of String)
        Return Run("search --onlyvisible --name .").Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).
            Where(Function(id) sameClientAs Is Nothing OrElse (CLng(id) >> 21) = (CLng(sameClientAs) >> 21)).
            Where(Function(id) Run("getwindowname " & id).TrimEnd(ControlChars.Lf) = name).ToList()
    End Function

    ''' <summary>Waits for a window named name and returns its id, or Nothing after timeoutMs.</summary>
    Public Function WaitWindow(name As String, Optional timeoutMs As Integer = 30000, Optional sameClientAs As String = Nothing) As String
        Dim watch = Stopwatch.StartNew()
        Do
            Dim found = FindWindows(name, sameClientAs)
            If found.Count > 0 Then Return found(0)
            Threading.Thread.Sleep(300)
        Loop While watch.ElapsedMilliseconds < timeoutMs
        Return Nothing
    End Function

    ''' <summary>Clicks the middle of the window with the given id (a button, say).</summary>
    Public Sub Click(id As String)
        Dim geometry = Run("getwindowgeometry --shell " & id)
        Dim values = geometry.Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).
            Select(Function(l) l.Split("="c)).ToDictionary(Function(kv) kv(0), Function(kv) Integer.Parse(kv(1)))
        Run(String.Format("mousemove --window {0} {1} {2} click 1", id, values("WIDTH") \ 2, values("HEIGHT") \ 2))
    End Sub

    ''' <summary>Waits for a window captioned name (a button) and clicks it; False when none came.</summary>
    Public Function ClickWhenShown(name As String, Optional timeoutMs As Integer = 30000, Optional sameClientAs As String = Nothing) As Boolean
        Dim id = WaitWindow(name, timeoutMs, sameClientAs)
        If id Is Nothing Then Return False
        Click(id)
        Return True
    End Function

End Module
