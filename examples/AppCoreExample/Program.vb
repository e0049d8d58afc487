Imports AppCore
Imports AppCore.FormsBase

''' <summary>
''' Opens forms built on AppCore's bases: a rounded form with a shadow, a label and a button; a
''' form dragged by its title label; and a popup shown with ShowAt below them.
''' </summary>
Module Program

    Class MainForm
        Inherits FormShadowed

        Public Sub New()
            CornerRadius = 8
            RoundStyle = SkinBase.RoundStyle.All
            BackColor = Color.White
            StartPosition = FormStartPosition.Manual
            Location = New Point(60, 60)
            Size = New Size(320, 160)
            Controls.Add(New Label With {.Text = "A rounded form with a shadow", .Font = PFonts.Font14, .Location = New Point(20, 20), .AutoSize = True})
            Dim closeButton As New Button With {.Text = "Close", .Location = New Point(20, 90)}
            AddHandler closeButton.Click, Sub(sender As Object, e As EventArgs) DoClose()
            Controls.Add(closeButton)
        End Sub
    End Class

    Class DragForm
        Inherits FormSkinControlMovable

        Public Sub New()
            FormBorderStyle = FormBorderStyle.None
            StartPosition = FormStartPosition.Manual
            Bounds = New Rectangle(420, 60, 220, 120)
            Dim title As New Label With {.Text = "Drag me by this bar", .Dock = DockStyle.Top, .BackColor = Color.SteelBlue, .ForeColor = Color.White}
            Controls.Add(title)
            RegisterMovableControl(title)
        End Sub
    End Class

    Class Popup
        Inherits FormSkinNoActiveShadow

        Public Sub New()
            Radius = 10
            BackColor = Color.LightYellow
            Size = New Size(200, 60)
            Controls.Add(New Label With {.Text = "A popup; click outside to close", .Location = New Point(10, 20), .AutoSize = True})
            SetAutoClose()
        End Sub
    End Class

    Sub Main()
        Dim mainForm As New MainForm()
        AddHandler mainForm.Shown, Sub(sender As Object, e As EventArgs)
                                       ' The shadow windows are layered windows that only Windows paints; elsewhere
                                       ' they are plain boxes, so the form is raised above its shadow.
                                       mainForm.BeginInvoke(New MethodInvoker(AddressOf mainForm.BringToFront))
                                       Call New DragForm().Show(mainForm)
                                       Dim tip As New Popup()
                                       Try
                                           tip.ShowAt(FormSkinNoActiveShadow.LocationReference.TopLeft, New Point(mainForm.Left, mainForm.Bottom + 30), mainForm)
                                       Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
                                           ' ShowAt shows the popup without activating it through user32, which only
                                           ' Windows has; elsewhere the form's own Show stands in.
                                           Console.WriteLine("ShowAt needs Windows (" & ex.GetType().Name & "); shown with Form.Show instead.")
                                           DirectCast(tip, Form).Show(mainForm)
                                       End Try
                                   End Sub
        Application.Run(mainForm)
    End Sub

End Module
