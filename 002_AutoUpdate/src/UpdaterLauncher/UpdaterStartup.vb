' Launches the updater window: enables visual styles, runs AutoUpdate.FrmUpdatePlus as the main
' form, shows a generic message if it throws, then kills its own process.
Imports AutoUpdate
Imports System.Windows.Forms

Namespace Global.UpdaterLauncher
Module UpdaterStartup

    ''' <summary>
    ''' 应用程序的主入口点。
    ''' </summary>
    <STAThread()> _
    Public Sub Main(ByVal args As String())
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Try
            Application.Run(New AutoUpdate.FrmUpdatePlus())
        Catch ex As Exception
            MessageBox.Show("Application Error!")
        End Try
        ' Kill ends the process outright, even if other threads are still running.
        Process.GetCurrentProcess().Kill()
        Return
    End Sub

    ''' <summary>
    ''' Busy-waits while pumping window messages; zero or negative seconds returns at once.
    ''' </summary>
    Public Sub WaitSeconds(ByVal seconds As Double)
        Dim Date1 As DateTime = DateAdd(DateInterval.Second, seconds, Now)
        Dim Waiting As Boolean = System.DateTime.Compare(Date1, Now) > 0
        While Waiting
            System.Windows.Forms.Application.DoEvents()
            Waiting = System.DateTime.Compare(Date1, Now) > 0
        End While
    End Sub
End Module
End Namespace
