''' <summary>
''' Shows a modal message box with an image and text, built new on each ShowWindow call. On load, it
''' centres the label vertically beside the picture, 30 pixels to its right. When shown, it beeps
''' and comes to the front.
''' </summary>
Public Class XFormMsgBox
    Inherits XFormWindowInfo

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Me.Font = SystemFonts.CaptionFont
        ' For example, a picture at top 10 and height 48 with a label of height 20 puts the label
        ' at 10 + 14 = 24.
        lblContent.Top = CInt(Math.Round(picImage.Top + (picImage.Height - lblContent.Height) / 2))
        lblContent.Left = picImage.Right + 30
    End Sub

    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        MyBase.OnShown(e)
        Beep()
        Me.BringToFront()
    End Sub

    Private Shared dlgMsgBox As XFormMsgBox
    Public Overloads Shared Sub ShowWindow(ByVal msg As String, ByVal img As Image, Optional ByVal Title As String = "Information")
        dlgMsgBox = New XFormMsgBox
        dlgMsgBox.lblContent.Text = msg
        dlgMsgBox.picImage.Image = img
        dlgMsgBox.Text = Title
        ' This blocks until the OK button closes the dialog.
        dlgMsgBox.ShowDialog()
    End Sub

End Class
