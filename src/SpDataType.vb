''' <summary>
''' How a value is given: a constant 0 or a time list 1; Undefined is 2.
''' </summary>
Friend Enum SpDataType
    Constant = 0
    TimeList
    Undefined
End Enum
