''' <summary>
''' Mouse modes; SelectCircle is 1, then explicit values leave gaps up to 16.
''' </summary>
Public Enum MouseModeType
    SelectRectangle = 0
    SelectCircle
    PolyLine = 6
    TapeMeasure = 12
    Zoom = 13
    Pan = 14
    Rotate = 15
    AddElement = 16
End Enum
