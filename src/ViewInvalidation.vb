''' <summary>
''' Flags for the parts of the view to invalidate; a new instance has all False.
''' </summary>
Public Structure ViewInvalidation
    Dim Controls As Boolean
    Dim Manager As Boolean
    Dim LightGraphics As Boolean
    Dim HeavyGraphics As Boolean
    Dim MeshInterior As Boolean
End Structure
