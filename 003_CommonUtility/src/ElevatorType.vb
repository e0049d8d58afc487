''' <summary>
''' Elevator categories with explicit values: Passenger zero, Hospital one.
''' </summary>
Public Enum ElevatorType
    Passenger = 0
    Hospital = 1
End Enum
