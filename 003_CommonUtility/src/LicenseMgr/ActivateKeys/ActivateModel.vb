' Carries one DateTime and nine integer index values as plain auto-properties, with no validation
' or behaviour of its own.
Namespace LicenseMgr.ActivateKeys
Public Class ActivateModel
    Public Property ActiviateIndex As Integer
    ''' <summary>
    ''' Stays DateTime.MinValue, and each index stays 0, until a caller assigns it.
    ''' </summary>
    Public Property DateTimePicker As DateTime
    Public Property DurationIndex As Integer
    Public Property LicenseIndex As Integer
    Public Property LimitationIndex As Integer
    Public Property QuotaIndex As Integer
    Public Property VersionIndex As Integer
    Public Property VersionIndex1 As Integer
    Public Property VersionIndex2 As Integer
    Public Property VersionIndex3 As Integer

End Class
End Namespace
