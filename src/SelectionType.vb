''' <summary>
''' Flags enum with one bit per kind, so Nodes Or Elements gives 5.
''' </summary>
<Flags()> _
Public Enum SelectionType
    None = 0
    Nodes = 1
    Faces = 2
    Elements = 4
End Enum
