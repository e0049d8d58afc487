''' <summary>
''' Three connection states, with Unknown as the default zero value.
''' </summary>
Public Enum ConnectionStateTypes
    [Unknown]
    [Connected]
    [Disconnected]
End Enum
