' Stand-in for the obfuscator's run-time string tables (outside code): the real tables hide the
' updater's strings. Each look-up returns the placeholder "[string N]", N the id in decimal.

Namespace Resources2
    Public Class ResourceStrings
        Public Shared Function GetString(ByVal id As Integer) As String
            Return String.Format("[string {0}]", id)
        End Function
    End Class
End Namespace

Public Class Misc
    Public Shared Function GetText(ByVal id As Integer) As String
        Return String.Format("[string {0}]", id)
    End Function
End Class
