''' <summary>
''' Face shapes: Empty 0, Point 1, then Line2 through Quad9 as 2 to 8.
''' </summary>
Friend Enum FaceShapeType
    Empty = 0
    Point = 1
    Line2
    Line3
    Tri3
    Tri6
    Quad4
    Quad8
    Quad9
End Enum
