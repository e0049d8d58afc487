''' <summary>
''' Values follow declaration order from 0; inserting a member renumbers all later ones.
''' </summary>
Public Enum CentipedeCommand
    DrawInBedRegion     'çizim alanı ayarlanıyor.
    DrawInElevationDifference 'yükseklik farkı ayarlanıyor
    DrawInDoorWidth 'kapı genişliği ayarlanıyor.
    DrawInDoorHeight 'kapı eni ayarlanıyor.
    DrawInDoorType
    DrawInDoorBase
    DrawInDoorControl
    DrawInDoorFrame
    SelectLinkedDoor
    ChooseHighPoint
    ChooseHorizontalPoint
    DrawInBoxD
    DrawInBoxLDirectionType
    DrawInBedRegionFrame
    DrawInCheckConsoleWidth
    DrawInCheckConsoleHeight
    DrawInHandRailConsoleWidth 'tutunma balkonu eni ayarlanıyor
    DrawInHandRailConsoleHeight 'tutunma balkonu eni ayarlanıyor
    DrawDone
    ''' <summary>
    ''' An unset variable holds DrawInBedRegion (0), not NoCommand.
    ''' </summary>
    NoCommand
End Enum
