' Bundles a hotkey's name, display text, key string and HotKeyHandler into one object, with a
' RegisteredOK flag that every new instance starts as False.
Namespace keyboard
    Public Class HotkeyInfo
        Public Property Handler As HotKeyHandler
        Public Property Key As String
        Public Property Name As String
        Public Property RegisteredOK As Boolean
        Public Property ShowingText As String
        Sub New(name As String, showingText As String, key As String, handler As HotKeyHandler)

            Me.Name = name
            Me.ShowingText = showingText
            Me.Key = key
            Me.Handler = handler
            ' RegisteredOK has a public setter, so it stays False until other code assigns it.
            Me.RegisteredOK = False
        End Sub
    End Class
End Namespace
