''' <summary>
''' Mesh refinement that edits itself through a UI, deep-copies, writes LIML and builds a manager
''' tree node given an AfterChangeDelegate.
''' </summary>
Friend Interface IRefinement

    Function EditUI() As Boolean
    Function DeepCopy() As IRefinement
    Function ManagerTreeNode(ByVal parameters As MesherParameters, ByVal afterChange As AfterChangeDelegate) As System.Windows.Forms.TreeNode
    Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter)

End Interface
