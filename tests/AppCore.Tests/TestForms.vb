Imports AppCore
Imports AppCore.FormsBase
Imports AppCore.SkinBase

''' <summary>
''' Forms built on AppCore's bases as a program would, opening the protected members the tests set.
''' </summary>
Public Module TestForms

    ''' <summary>Shows a form and lets its queued events (Shown) run.</summary>
    Friend Sub ShowAndPump(ByVal form As Form, ByVal bounds As Rectangle)
        ' Manual placement keeps the given Bounds when the form is shown, instead of letting
        ' Windows choose a location.
        form.StartPosition = FormStartPosition.Manual
        form.Bounds = bounds
        form.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Closes every form a test left open, the way the program closes them, so that no shadow
    ''' window outlives its test.
    ''' </summary>
    Public MustInherit Class FormTest
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
            ' ToList takes a copy because closing a form removes it from OpenForms, which would
            ' otherwise change the collection during the loop.
            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                ' Forms that are already disposed are skipped, for example shadows that closed
                ' together with their owner.
                If f.IsDisposed Then Continue For
                ' A FormSkinBase goes through DoClose because its Close is refused while
                ' DisableUserClose is set.
                If TypeOf f Is FormSkinBase Then DirectCast(f, FormSkinBase).DoClose() Else f.Close()
                ' Close does not dispose a form shown with ShowDialog, so Dispose makes sure each
                ' handle is released.
                f.Dispose()
            Next
        End Sub
    End Class

    Friend Function OpenFormOf(Of T As Form)() As T
        ' Returns the first open form of type T, or Nothing when none is open.
        Return Application.OpenForms.OfType(Of T)().FirstOrDefault()
    End Function

    Friend Function IsWindowsCallMissing(ByVal ex As Exception) As Boolean
        ' These two exceptions come from a P/Invoke into a library or entry point that cannot be
        ' bound, and the tests read them as a missing Windows call.
        Return TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
    End Function

    Friend Class RoundShadowForm
        Inherits FormSkinShadow

        Public Sub SetRoundStyle(ByVal style As RoundStyle)
            RoundStyle = style
        End Sub
    End Class

    Friend Class ShadowedForm
        Inherits FormShadowed

        Public Sub New(ByVal radius As Integer, ByVal style As RoundStyle)
            CornerRadius = radius
            RoundStyle = style
        End Sub

        Public Sub SetRoundStyle(ByVal style As RoundStyle)
            RoundStyle = style
        End Sub
    End Class

    Friend Class Popup
        Inherits FormSkinNoActiveShadow

        Public Sub New()
            ' ShowAtPlacesThePopupByItsReferencePoint computes its expected locations from this
            ' 200 x 100 size.
            Size = New Size(200, 100)
        End Sub
    End Class

    Friend Class LayeredForm
        Inherits FormSkinLayered

        Public ReadOnly Property ExStyle As Integer
            Get
                ' CreateParams is protected, so this property exposes the extended style that the
                ' form asks for at window creation.
                Return CreateParams.ExStyle
            End Get
        End Property
    End Class

    ''' <summary>A label whose mouse events the test raises.</summary>
    Friend Class DragHandle
        Inherits Label

        Public Sub Press(ByVal x As Integer, ByVal y As Integer)
            ' Calling OnMouseDown directly raises MouseDown without real input. A press or release
            ' counts 1 click, a move 0.
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        End Sub

        Public Sub MoveTo(ByVal x As Integer, ByVal y As Integer)
            OnMouseMove(New MouseEventArgs(MouseButtons.Left, 0, x, y, 0))
        End Sub

        Public Sub Release(ByVal x As Integer, ByVal y As Integer)
            OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        End Sub
    End Class

    Friend Class DragForm
        Inherits FormSkinControlMovable

        ''' <summary>
        ''' Bar and Other are docked at opposite edges, so the two registered handles do not
        ''' overlap.
        ''' </summary>
        Public ReadOnly Bar As New DragHandle With {.Dock = DockStyle.Top}
        Public ReadOnly Other As New DragHandle With {.Dock = DockStyle.Bottom}

        Public Sub New()
            FormBorderStyle = FormBorderStyle.None
            Controls.Add(Bar)
            Controls.Add(Other)
            RegisterMovableControl(Bar)
            RegisterMovableControl(Other)
        End Sub

        Public Sub Unregister(ByVal ctrl As Control)
            UnRegisterMovableControl(ctrl)
        End Sub
    End Class

End Module
