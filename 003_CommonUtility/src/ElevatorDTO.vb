''' <summary>
''' Groups two elevator enumerations with a structure of elevator record fields, mostly strings; the
''' structure's ELETYPE and ELESTATE fields are plain Integers and do not reference the enums.
''' </summary>
Public Module ElevatorDTO
    Public Enum EleTypeEnum
        Asansör
        Yürüyen_Merdiven
    End Enum

    ''' <summary>
    ''' Members take values zero to three in declaration order.
    ''' </summary>
    Public Enum EleStateEnum
        Yeni
        Standart
        Onarım_Görüyor
        Hizmetten_Alınmış
    End Enum

    ''' <summary>
    ''' Dim fields in a Structure are Public, and being a value type, assignment copies every field.
    ''' </summary>
    Public Structure ElevatorStruct
        Dim stateName As String
        Dim stateId As String
        Dim name As String
        Dim id As String
        Dim oldid As String
        Dim SurNo As String
        Dim ELEID As String
        Dim ELENO As String
        Dim ELENOSEH As String
        Dim ELETYPE As Integer
        Dim ELESTATE As Integer
        Dim ELEPRODNO As String
        Dim ELEPRODDATE As String
        Dim ELEBEGGUARANTY As String
        Dim ELEENDGUARANTY As String
        Dim ELEREFNO As String
        Dim ELEREFDATE As String
        Dim ELEDUTYCUST As String
        Dim ELEWT As String

    End Structure

End Module
