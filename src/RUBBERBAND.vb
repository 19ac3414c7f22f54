''' <summary>
''' Rubber-band shapes: None 0, then Rectangle, Circle and Line as 1 to 3.
''' </summary>
Public Enum RUBBERBAND
    None = 0
    Rectangle
    Circle
    Line
End Enum
