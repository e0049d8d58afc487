' Stand-in for the obfuscator's run-time string table (outside code): the real table hides the
' library's strings. Each look-up returns the placeholder "[string N]", N the id in decimal.

Public Class EL
    Public Shared Function GetString(ByVal id As Integer) As String
        Return String.Format("[string {0}]", id)
    End Function
End Class
