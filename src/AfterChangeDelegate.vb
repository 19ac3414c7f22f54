''' <summary>
''' Parameterless callback handed to IRefinement.ManagerTreeNode together with the mesher
''' parameters.
''' </summary>
Public Delegate Sub AfterChangeDelegate()
