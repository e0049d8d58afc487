''' <summary>
''' Closes a popup when the mouse is pressed on any window that is not the popup or one of its
''' controls, and removes itself from the application once the popup is closed.
''' </summary>
Public Class PopupWindowHelperMessageFilter
    Implements IMessageFilter

    Private Const WM_LBUTTONDOWN As Integer = &H201
    Private Const WM_RBUTTONDOWN As Integer = &H204
    Private Const WM_MBUTTONDOWN As Integer = &H207
    Private Const WM_NCLBUTTONDOWN As Integer = &HA1
    Private Const WM_NCRBUTTONDOWN As Integer = &HA4
    Private Const WM_NCMBUTTONDOWN As Integer = &HA7

    Private ReadOnly _popup As Form

    Public Sub New(ByVal popup As Form)
        _popup = popup
        AddHandler popup.FormClosed, Sub(sender As Object, e As FormClosedEventArgs) Application.RemoveMessageFilter(Me)
    End Sub

    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        Select Case m.Msg
            Case WM_LBUTTONDOWN, WM_RBUTTONDOWN, WM_MBUTTONDOWN, WM_NCLBUTTONDOWN, WM_NCRBUTTONDOWN, WM_NCMBUTTONDOWN
                Dim target As Control = Control.FromHandle(m.HWnd)
                If _popup.Visible AndAlso target IsNot _popup AndAlso Not _popup.Contains(target) Then
                    _popup.Close()
                End If
        End Select
        ' The press still goes on to the window it was meant for.
        Return False
    End Function
End Class
