' Groups a nested BaseAES subclass that holds one shared, writable key string.
Namespace LicenseMgr

    Public Class OnlineActivateAES

        Public Class j
            Inherits BaseAES
            Public Shared AesKey1 As String = ""

        End Class

    End Class

End Namespace
