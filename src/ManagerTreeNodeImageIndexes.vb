''' <summary>
''' Indexes into the manager tree's image list, in the order ViewPort.RefreshAll adds the images.
''' </summary>
Friend Enum ManagerTreeNodeImageIndexes
    BoundaryCondition = 21
End Enum

Friend Enum CustomImageExes
    LoadCase = 24
End Enum
