Friend Enum ShapeType
    ''' <summary>
    ''' MaxShape shares 15 with HEX20; ToString of 15 may return either name.
    ''' </summary>
    MaxShape = 15
    LINE2 = 1
    LINE3 = 2
    TRI3 = 3
    TRI6 = 4
    QUAD4 = 5
    QUAD8 = 6
    QUAD9 = 7
    TET4 = 8
    TET10 = 9
    PYR5 = 10
    PYR13 = 11
    WEDGE6 = 12
    WEDGE15 = 13
    HEX8 = 14
    HEX20 = 15
    QUAD12 = 16
    ' Other names that callers use for the shapes above.
    None = 0
    SolidQuadrilateral = QUAD4
    shell = QUAD4
    Cube_8Nodes = HEX8
    SPLINE3 = LINE3
    RectHex = LINE2
End Enum
