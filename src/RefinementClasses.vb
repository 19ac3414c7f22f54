Imports System.Xml.XPath

''' <summary>
''' A spherical region, given by centre and radius, with the maximum element size to use inside it,
''' stored as a refinesphere element.
''' </summary>
Friend Class SphereRefine
    Implements IRefinement
    Public X As Double
    Public Y As Double
    Public Z As Double
    Public Radius As Double
    Public MaxSize As Double

    ''' <summary>
    ''' Reads the navigator's current element without moving it. The attribute names match
    ''' WriteLimlFile, so the values round-trip.
    ''' </summary>
    Public Sub New(ByVal xpiter As XPathNodeIterator)
        MaxSize = valdbl(xpiter.Current.GetAttribute("maxsize", ""))
        X = valdbl(xpiter.Current.GetAttribute("x", ""))
        Y = valdbl(xpiter.Current.GetAttribute("y", ""))
        Z = valdbl(xpiter.Current.GetAttribute("z", ""))
        Radius = valdbl(xpiter.Current.GetAttribute("radius", ""))
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copies all five values into a new instance, which MesherParameters relies on to keep its
    ''' list private.
    ''' </summary>
    Public Function DeepCopy() As IRefinement Implements IRefinement.DeepCopy
        Dim a As New SphereRefine
        a.X = Me.X
        a.Y = Me.Y
        a.Z = Me.Z
        a.MaxSize = Me.MaxSize
        a.Radius = Me.Radius
        Return a
    End Function

    ''' <summary>
    ''' The node carries an operations object tied to this refinement, the owning parameters and the
    ''' change callback.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal parameters As MesherParameters, ByVal afterChange As AfterChangeDelegate) As System.Windows.Forms.TreeNode Implements IRefinement.ManagerTreeNode
        Return New ManagerCustomTreeNode("Local Refinement", New MeshRefinementOperations(Me, parameters, afterChange))
    End Function

    ''' <summary>
    ''' CustomInputBox gets label/value pairs, and its answers are read back by position, from index
    ''' 0 for X to index 4 for the maximum size. A Nothing result leaves the fields unchanged and
    ''' returns False.
    ''' </summary>
    Public Function EditUI() As Boolean Implements IRefinement.EditUI
        Dim z = CustomInputBox("Local Refinement", Nothing, _
            New String() {"X", Me.X, "Y", Me.Y, "Z", Me.Z, "Radius", Me.Radius, "Maximum element size", Me.MaxSize})
        If z Is Nothing = False Then
            Me.X = valdbl(z(0))
            Me.Y = valdbl(z(1))
            Me.Z = valdbl(z(2))
            Me.Radius = valdbl(z(3))
            Me.MaxSize = valdbl(z(4))
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter) Implements IRefinement.WriteLimlFile
        Writer.WriteStartElement("refinesphere")
        Writer.WriteAttributeString("maxsize", "", Me.MaxSize)
        Writer.WriteAttributeString("x", "", Me.X)
        Writer.WriteAttributeString("y", "", Me.Y)
        Writer.WriteAttributeString("z", "", Me.Z)
        Writer.WriteAttributeString("radius", "", Me.Radius)
        Writer.WriteEndElement()
    End Sub
End Class

''' <summary>
''' Refines around a boundary node by a factor. MesherParameters reads back only refinesphere
''' elements, so this type is not reloaded from a file.
''' </summary>
Friend Class NodeRefine
    Implements IRefinement

    Public NodeId As Integer
    Public Factor As Double

    Public Function DeepCopy() As IRefinement Implements IRefinement.DeepCopy
        Dim a As New NodeRefine
        a.NodeId = Me.NodeId
        a.Factor = Me.Factor
        Return a
    End Function

    Public Function ManagerTreeNode(ByVal parameters As MesherParameters, ByVal afterChange As AfterChangeDelegate) As System.Windows.Forms.TreeNode Implements IRefinement.ManagerTreeNode
        Return New ManagerCustomTreeNode("Local Refinement", New MeshRefinementOperations(Me, parameters, afterChange))
    End Function

    ''' <summary>
    ''' Uses the same prompt-and-read-back pattern as SphereRefine, parsing the node number as an
    ''' integer and the factor as a double.
    ''' </summary>
    Public Function EditUI() As Boolean Implements IRefinement.EditUI
        Dim z = CustomInputBox("Local Refinement", Nothing, _
          New String() {"Boundary node number", NodeId, "Refinement factor", Factor})
        If z Is Nothing = False Then
            NodeId = CommonCode.valint(z(0))
            Factor = CommonCode.valdbl(z(1))
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter) Implements IRefinement.WriteLimlFile

    End Sub
End Class
