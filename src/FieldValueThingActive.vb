''' <summary>
''' Which store of a field value is shown: the thing ids the manager nodes pass to SetActiveThing.
''' </summary>
Friend Enum FieldValueThingActive
    None = 0
    ActiveNode = 1
    ActiveElement = 2
    ActiveGaussPoints = 3
End Enum
