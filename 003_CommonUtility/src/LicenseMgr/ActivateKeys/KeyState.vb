' Carries license key state as plain settable properties with no logic or checks, so any agreement
' between fields such as Valid and the date parts rests on the callers.
Namespace LicenseMgr.ActivateKeys
    Public Class KeyState
        Public Property Activiate As Int32
        Public Property Day As Int32
        Public Property Duration As Int32
        Public Property License As Int32
        Public Property Month As Int32
        Public Property Quota As Int32
        Public Property Reserved1 As Int32
        Public Property Reserved2 As Int32
        Public Property Reserved3 As Int32
        Public Property Timelimitation As Int32
        ''' <summary>
        ''' Valid is the only Boolean; it starts False and every Int32 property starts at zero until
        ''' set.
        ''' </summary>
        Public Property Valid As Boolean
        Public Property Versiolimitation As Int32
        Public Property Version1 As Int32
        Public Property Version2 As Int32
        Public Property Version3 As Int32
        Public Property Year As Int32
    End Class
End Namespace
