Namespace ProjectInfoManger
Public Class Companys
    Public Shared Name As String = "_Company"
    Public Shared DomainExt As String

    Public Shared ReadOnly Property CopyRight As String
        Get
            ' With Name left at "_Company", this returns "_CPRight_Company_Rsv".
            Return "_CPRight" & Name & "_Rsv"
        End Get
    End Property

    Enum enumDomainsID
        NONE
        ixvitro
        drabeto
    End Enum

    Public Shared ReadOnly Property OurDomains As String()
        Get
            ' A new array is built on each read, so a caller that changes an element does not
            ' affect the list others see.
            Return New [String]() {"ixvitro.example", "drabeto.example"}
        End Get
    End Property

    Public Shared ReadOnly Property GetDomain As String
        Get
            Dim domain As String
            ' Only the names Init sets, "Vendor One" and "Vendor Two", map to a domain, so Init must
            ' run before this is read.
            Dim IsCompany1 As Boolean = Name = "Vendor One"
            If (IsCompany1 = True) Then
                domain = "ixvitro.example"
            Else
                Dim IsCompany2 As Boolean = Name = "Vendor Two"
                If IsCompany2 Then
                    domain = "drabeto.example"
                End If
            End If

            Return domain.ToString
        End Get
    End Property

    Friend Shared Function IsOurDomain(ByVal url As Object) As Boolean
        Dim domains As String() = Companys.OurDomains
        Dim val As String
        ' Domains are tested in array order and the loop stops at the first match.
        For Each val In domains
            ' The url argument must hold a Uri. A host that merely contains a listed domain
            ' counts, so "shop.ixvitro.example" matches.
            If CType(url, Uri).Host.Contains(val) Then
                Return True
            End If
        Next
        Return False
    End Function
End Class

''' <summary>
''' Each property is shared across the process and reads as Nothing until assigned.
''' </summary>
Public Class Urls
    Public Shared Property HomePage As String

    Public Shared Property Product As String
    Public Shared Property ProductUse As String
    Public Shared Property Purchase As String
    Public Shared Property FAQ As String
    Public Shared Property Support As String
    Public Shared Property Store As String
    Public Shared Property Update As String
    Public Shared Property Release As String
    Public Shared Property Forum As String
    Public Shared Property SerialNumberBlock As String

    Private Function GetParentDir() As String
        Return Nothing
    End Function
End Class
End Namespace
