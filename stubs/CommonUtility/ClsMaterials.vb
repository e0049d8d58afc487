' Stand-in for the maker's shared art library (outside code, namespace CompanyComm.Common): GenI
' gives the information icon that message boxes show, here a blank 32x32 transparent image.

Namespace Global.CompanyComm.Common
    Public Class ClsMaterials
        Public Shared Function GenI() As Image
            Return New Bitmap(32, 32)
        End Function
    End Class
End Namespace
