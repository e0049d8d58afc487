' A helper module for a Windows Forms app that checks the connection state, reads the current time
' from web servers, detects or ends other running copies of a program, and pauses without freezing
' the window. Its members do not call one another. The only shared state is the language setting.
' Both pause routines run Application.DoEvents, so they are meant for the UI thread.
Imports System.ComponentModel
Imports System.Management
Imports System.Net
Imports System.Windows.Forms

Public Module App
    Public Event PropertyChanged As PropertyChangedEventHandler

    Private _appLanguage As String

    ''' <summary>
    ''' The setter writes the backing field only when the new value differs from the stored one.
    ''' </summary>
    Public Property AppLanguage As String
        Get
            Return _appLanguage
        End Get
        Set(value As String)
            If (_appLanguage <> value) Then
                _appLanguage = value
            End If
        End Set
    End Property


    ''' <summary>  
    ''' 判断网络 
    ''' </summary>  
    ''' <returns></returns>  
    Private Declare Function InternetGetConnectedState Lib "wininet.dll" _
(ByRef dwFlag As Integer, ByVal dwReserved As Integer) As Boolean

    ''' <summary>
    ''' 检查是否联网
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function VerifyInternetConnected() As Boolean
        Dim result As Boolean
        Dim flags As Integer
        Dim connected As Boolean
        ' wininet returns True when the system reports a connection; the flags it fills in are not
        ' looked at.
        connected = InternetGetConnectedState(flags, 0)
        If connected = False Then
            result = False
        Else
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Tries each address in order and returns the first Date response header that parses, or
    ''' Nothing when no address gives one.
    ''' </summary>
    Public Function GetHttpWebDate() As DateTime?
        Dim dateTime2 As DateTime? = Nothing
        Dim uris As String() = {"http://www.baidu.com", "http://www.qq.com", "http://www.sina.com.cn", "http://www.selveren.com.cn"}
        If uris IsNot Nothing AndAlso uris.Count > 0 Then
            Dim count As Integer = uris.Count
            For i As Integer = 0 To count
                Try
                    Dim headers As WebHeaderCollection = (DirectCast(DirectCast(WebRequest.Create(New Uri(uris(i))), HttpWebRequest).GetResponse(), HttpWebResponse)).Headers
                    If headers IsNot Nothing AndAlso headers.Count > 0 Then
                        Dim dateStr As String = headers.[Get]("Date")
                        If Not String.IsNullOrEmpty(dateStr) Then
                            dateTime2 = Convert.ToDateTime(dateStr)
                            Exit For
                        End If
                    End If
                Catch
                    ' A failed request or parse clears the result and moves on to the next
                    ' address.
                    dateTime2 = Nothing
                End Try
            Next

        End If
        Return dateTime2
    End Function
    ''' <summary>
    ''' 检查软件是否在运行
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckRuning() As Boolean
        Dim mark As Boolean = False
        ' Every instance sharing this executable's process name is listed, and any entry whose Id
        ' differs from ours counts as another running copy.
        Dim lcp As Process() = Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName)
        If lcp IsNot Nothing Then

            For Each p As Process In lcp
                If p.Id <> Process.GetCurrentProcess().Id Then
                    mark = True
                    Exit For
                Else
                    mark = False
                End If
            Next

        End If

        Return mark
    End Function

    Public Sub DelProcessByName(proName As String)

        Try

            Dim ProcessAll() As Process = Process.GetProcessesByName(proName)
            If ProcessAll IsNot Nothing Then
                Dim i As Integer
                For i = 0 To ProcessAll.Length
                    Dim p As Process = ProcessAll(i)

                    ' Only processes whose executable path equals StartupPath\proName.exe are
                    ' killed, so same-named programs elsewhere survive; errors such as a denied
                    ' MainModule read fall into the empty Catch.
                    If p.MainModule.FileName = System.Windows.Forms.Application.StartupPath & "\" & proName & ".exe" Then
                        p.Kill()
                    End If
                Next

            End If

        Catch

        End Try
    End Sub
    ''' <summary>
    ''' 自定义延时
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Delay(ByVal Timelate As Double)
        Dim dtOld As DateTime
        ' Sets an absolute deadline, for example Timelate 2 gives now plus two seconds, then spins
        ' until the clock passes it.
        dtOld = DateAdd(DateInterval.Second, Timelate, Now)
        Do While dtOld > Now
            ' DoEvents keeps the window responsive, but the loop still keeps the CPU busy.
            Application.DoEvents()
        Loop
    End Sub
    ''' <summary>
    ''' 延时函数
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Delays(ByVal Timelate As Double)
        Dim dtOld As DateTime
        Dim blnEnd As Boolean
        dtOld = Now
        Do
            Dim dtNow = Now
            ' Elapsed time is measured from the start, so a zero or negative Timelate exits on the
            ' first pass.
            blnEnd = (dtNow.Subtract(dtOld) >= TimeSpan.FromSeconds(Timelate))
            If blnEnd Then Exit Do
            Application.DoEvents()
        Loop
    End Sub
End Module
