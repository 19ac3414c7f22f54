''' <summary>
''' Object placeable in an octree, tested against a node given by its center and width.
''' </summary>
Friend Interface OctreeGeometricThing
    Function ExistsInNode(ByVal center As Microsoft.Xna.Framework.Vector3, ByVal width As Single) As Boolean
    Function FullyWithinNode(ByVal center As Microsoft.Xna.Framework.Vector3, ByVal width As Single) As Boolean
End Interface
