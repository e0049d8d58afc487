' Lets the form be dragged by pressing and moving the mouse over chosen controls. Subclasses call
' RegisterMovableControl to hook MouseDown and MouseUp on a control. MouseDown records the form's
' location and the mouse's screen position, then hooks MouseMove on that control only. Each move
' places the form at its start location plus the mouse's screen offset. MouseUp unhooks MouseMove
' and clears the tracked control, so the three fields describe at most one drag at a time.
Public Partial Class FormSkinControlMovable
    Inherits FormSkinBase


#Region "成员变量"
    Private FControlForMove As Control '正在移动的控件
    Private FFormLocationOriginal As Point '窗体原位置
    Private FMouseLocationOriginal As Point '鼠标原位置
#End Region


#Region "事件处理器"

    '鼠标按下 记录 初始位置处理器
    Private Sub MoveableControl_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)

        Dim tCtrl As Control = TryCast(sender, Control)
        If tCtrl Is Nothing Then
            Return
        End If

        ' A press on another control while one is still tracked drops the old MouseMove hook, so
        ' only one control moves the form.
        If FControlForMove IsNot Nothing AndAlso Not FControlForMove Is tCtrl Then
            RemoveHandler FControlForMove.MouseMove, AddressOf ControlForMove_MouseMove
        End If

        '记录窗体开始位置和鼠标开始位置进行计算，加入监听
        FControlForMove = tCtrl
        FFormLocationOriginal = Me.Location
        ' Screen coordinates are used because the control moves with the form, so client
        ' coordinates would shift under the mouse during the drag.
        FMouseLocationOriginal = tCtrl.PointToScreen(e.Location)
        AddHandler tCtrl.MouseMove, AddressOf ControlForMove_MouseMove
    End Sub

    '鼠标移动 处理器
    Private Sub ControlForMove_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)

        Dim tCtrl As Control = TryCast(sender, Control)
        If tCtrl Is Nothing Then
            Return
        End If

        ' Moves from a control that is not the one being tracked are ignored.
        If Not FControlForMove Is tCtrl Then
            Return
        End If

        ' Example: the form starts at (100,50), the press is at screen (300,200) and the mouse is
        ' now at (320,190), so the form moves to (120,40).
        Dim tLocation As Point = tCtrl.PointToScreen(e.Location)

        '窗体新位置 = 鼠标位置发生偏移量 加上窗体位置
        Me.Location = New Point(FFormLocationOriginal.X + (tLocation.X - FMouseLocationOriginal.X), _
                                FFormLocationOriginal.Y + (tLocation.Y - FMouseLocationOriginal.Y))
    End Sub

    '鼠标弹起 清除
    Private Sub MoveableControl_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)

        Dim tCtrl As Control = TryCast(sender, Control)
        If FControlForMove Is Nothing Then
            Return
        End If

        If Not FControlForMove Is tCtrl Then
            Return
        End If

        ' Unhooking here means moves without a pressed button no longer move the form.
        RemoveHandler FControlForMove.MouseMove, AddressOf ControlForMove_MouseMove
        FControlForMove = Nothing
    End Sub

#End Region


#Region "方法"
    Protected Sub RegisterMovableControl(ByVal ctrl As Control)
        If ctrl Is Nothing Then
            Return
        End If

        AddHandler ctrl.MouseDown, AddressOf MoveableControl_MouseDown
        AddHandler ctrl.MouseUp, AddressOf MoveableControl_MouseUp
    End Sub


    Protected Sub UnRegisterMovableControl(ByVal ctrl As Control)
        If ctrl Is Nothing Then
            Return
        End If

        ' MouseMove is also removed, so unregistering a control in the middle of a drag stops it
        ' from moving the form.
        RemoveHandler ctrl.MouseDown, AddressOf MoveableControl_MouseDown
        RemoveHandler ctrl.MouseMove, AddressOf ControlForMove_MouseMove
        RemoveHandler ctrl.MouseUp, AddressOf MoveableControl_MouseUp
    End Sub

#End Region

End Class
