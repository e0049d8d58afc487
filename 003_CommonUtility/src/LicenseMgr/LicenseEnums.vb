' Declares six enumerations with no behaviour of their own; each member takes an Integer value
' counting up from zero in declaration order, so reordering or inserting members changes any
' number already stored or compared.
Namespace LicenseMgr

#Region "EnumVerify"
    ''' <summary>
    ''' Unknown is value 0, which an unassigned field of this type holds by default.
    ''' </summary>
    Public Enum EnumVerify
        Unknown
        LocalVerify
        OnLineVerify
    End Enum
#End Region

#Region "ProductTypeEnum"
    Public Enum ProductTypeEnum
        Unknown
        Charge
        Gifts
        Giveaway
    End Enum
#End Region

#Region "ProductUsedTimeLimitEnum"
    ''' <summary>
    ''' Spans run from short to long, ending with Unlimited at value 7.
    ''' </summary>
    Public Enum ProductUsedTimeLimitEnum
        Unknown
        HalfMonth
        OneMonth
        HalfYear
        OneYear
        TwoYears
        ThreeYears
        Unlimited
    End Enum
#End Region

#Region "enumAppActivateType"
    Public Enum enumAppActivateType
        enumNone
        enumLicenseOnly
        enumPassportOnly
        enumBothLicenseAndPassport
    End Enum
#End Region

#Region "enumLicenseLocation"
    Public Enum enumLicenseLocation
        locationFileForCurrentUser
        locationFileForAllUsers
        locationRegistry
        locationFileAndRegistry
    End Enum
#End Region

#Region "enumLicenseState"
    Public Enum enumLicenseState
        stateUnRegistered
        stateRegistered
        stateRevoked
        stateExpired
        stateAlreadyAcitvated
        stateInvalidVersion
    End Enum
#End Region

End Namespace
