''' <summary>
''' Face load kinds: force per area in global or local axes, or force per length.
''' </summary>
Friend Enum FaceThingType
    ForcePerAreaGlobal = 1
    ForcePerAreaLocal = 2
    ForcePerLengthGlobal = 3
End Enum
