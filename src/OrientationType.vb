''' <summary>
''' Orientation choices; values jump from 0 to 4, then 5 and 6.
''' </summary>
Friend Enum OrientationType
    DefaultWay = 0
    OtherOrientation = 4
    VectorU = 5
    VectorV = 6
End Enum
