' A Windows Forms base form that can be shown owned by a native window described by a
' CommWindowInfo, taking that window's icon. Show and ShowDialog first try to show with the native
' window as owner. If that throws, they show the form unowned and set ownerFailed, so OnLoad
' centres it on the screen and OnShown makes it topmost. Show can also run a Dispatcher loop,
' which OnClosed shuts down.
Imports System
Imports System.Linq
Imports System.Windows.Forms
Imports NativeInterop.NativeMethods
Imports System.Windows.Threading


Public Class XFormWindowInfo
    Inherits Form
    ''' <summary>
    ''' Once set this flag is never cleared, so later shows of the same instance still skip centring
    ''' over the owner.
    ''' </summary>
    Private ownerFailed As Boolean = False

    ''' <summary>
    ''' Records whether Show started a Dispatcher loop, so that OnClosed knows to end it.
    ''' </summary>
    Private dispatcherRunning As Boolean = False

    Public Property Win32Window As CommWindowInfo

    Public Sub New()
        '此调用是设计器所必需的。
        InitializeComponent()
        '在 InitializeComponent() 调用之后添加任何初始化。
        Application.EnableVisualStyles()
        InitWin32Window(Nothing)
    End Sub

    Public Sub New(Win32Window As CommWindowInfo)
        '此调用是设计器所必需的。
        InitializeComponent()
        '在 InitializeComponent() 调用之后添加任何初始化。
        Application.EnableVisualStyles()
        InitWin32Window(Win32Window)
    End Sub

    Private Sub InitWin32Window(ByVal window As CommWindowInfo)
        Me.Win32Window = window
        If window IsNot Nothing Then
            Me.Icon = window.Icon
        End If
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim RectPosition As Drawing.Point
        Dim ScreenRectangle As Drawing.Rectangle
        MyBase.OnLoad(e)
        ' Manual placement keeps the Location set below instead of letting the form choose its own
        ' start position.
        Me.StartPosition = FormStartPosition.Manual
        If Not Utils.IsDesignMode() Then
            RectPosition = Utils.GetCenterLocationInRectangle(MyBase.Size, My.Computer.Screen.WorkingArea)
            ' Centre over the owner only when it was attached; ownerFailed means showing with it
            ' failed.
            If Me.Win32Window IsNot Nothing AndAlso Not Me.ownerFailed Then
                RectPosition = Utils.GetCenterLocationInRectangle(MyBase.Size, Me.Win32Window.Rectangle)
            End If
            ScreenRectangle = My.Computer.Screen.WorkingArea
            '小窗体超出大窗体范围
            If Not ScreenRectangle.Contains(New Drawing.Rectangle(RectPosition, MyBase.Size)) Then
                RectPosition = Utils.GetCenterLocationInRectangle(MyBase.Size, My.Computer.Screen.WorkingArea)
            End If
            MyBase.Location = RectPosition
        End If
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As EventArgs)
        If Me.dispatcherRunning Then
            ' This shuts down the closing thread's dispatcher, which makes the blocking
            ' Dispatcher.Run call in Show return.
            System.Windows.Threading.Dispatcher.CurrentDispatcher.InvokeShutdown()
        End If
        MyBase.OnClosed(e)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        If Me.ownerFailed Then
            MyBase.TopMost = True
        End If
    End Sub

    Protected Sub Show(Optional DispatcherInvoke As Boolean = False)
        If Me.Win32Window Is Nothing Then
            MyBase.Show()
        Else
            Try
                MyBase.Show(Me.Win32Window.Win32Window())
            Catch ex As Exception
                Me.ownerFailed = True
                MyBase.Show()
            End Try
        End If
        Me.dispatcherRunning = DispatcherInvoke
        If Me.dispatcherRunning Then
            ' Run blocks until OnClosed shuts the dispatcher down, so with DispatcherInvoke set,
            ' Show returns only after the form closes.
            System.Windows.Threading.Dispatcher.Run()
        End If
    End Sub

    Protected Sub ShowDialog()
        If Me.Win32Window Is Nothing Then
            MyBase.ShowDialog()
        Else
            Try
                MyBase.ShowDialog(Me.Win32Window.Win32Window())
            Catch ex As Exception
                ' The retry has no owner, so OnLoad centres the dialog on the screen.
                Me.ownerFailed = True
                MyBase.ShowDialog()
            End Try
        End If
    End Sub
End Class
