' Keeps a set of node IDs and gives it the named-selection behaviour: picking, drawing, a context
' menu, XML save and load, and conversion to other selection kinds. Point, rectangle and circle
' picks toggle IDs in the Nodes dictionary, and every other member reads or changes that same set.
' Render rebuilds a screen-facing quad per visible selected node on each call, so it follows the
' current view. ToFaceSelection and ToElementSelection keep the faces or elements whose nodes are
' all selected, and ToFaceSelection then prunes duplicate and overlapping faces. Face and element
' membership getters return False here.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Microsoft.Xna.Framework.Graphics
Partial Friend Class NodeSelection
    Implements INamedSelection
    Implements IEnumerable(Of Integer)

    ''' <summary>
    ''' Used as a set: only the keys (node IDs) matter, and the values stay 0 whether written by
    ''' ContainsNode or by Add (Nothing becomes 0 for Integer).
    ''' </summary>
    Private Nodes As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Holds the selection most recently built by DeepCopy, and is Nothing until DeepCopy has run;
    ''' ToNodeSelection also sets it.
    ''' </summary>
    Private _CopyOfMe As NodeSelection
    Private _Name As String

#Region "INamedSelection implementation"

    Public ReadOnly Property CopyOfMe() As INamedSelection Implements INamedSelection.CopyOfMe
        Get
            Return _CopyOfMe
        End Get
    End Property

    ''' <summary>
    ''' Each ID is shifted by nodeOffset, so {3, 7} with offset 100 becomes {103, 107};
    ''' elementOffset is ignored because a node selection holds no element IDs.
    ''' </summary>
    Public Function DeepCopy(ByVal nodeOffset As Integer, ByVal elementOffset As Integer) As INamedSelection Implements INamedSelection.DeepCopy
        Dim Result As New NodeSelection
        For Each NodeId As Integer In Nodes.Keys
            Result.Nodes.Add(NodeId + nodeOffset, 0)
        Next
        Result._Name = Me._Name
        Me._CopyOfMe = Result
        Return Result
    End Function

    Public Sub ChangeEID(ByVal oldElemID As Integer, ByVal newElemID As Integer) Implements INamedSelection.ChangeEID
        'Do nothing, since nodes are not associated with elements.
    End Sub

#End Region

#Region "IEnumerable implementation"

    ''' <summary>
    ''' All three enumerators walk the dictionary keys, so they yield the selected node IDs in the
    ''' dictionary's order.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements INamedSelection.GetEnumerator
        Return Nodes.Keys.GetEnumerator
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Nodes.Keys.GetEnumerator
    End Function

    Public Function GetEnumerator2() As IEnumerator(Of Integer) Implements IEnumerable(Of Integer).GetEnumerator
        Return Nodes.Keys.GetEnumerator
    End Function

#End Region

#Region "Public function and sub-routines to define the selection behavior in different application contexts."

    ''' <summary>
    ''' The default member, so selection(id) = True adds the ID if it is absent, and False removes
    ''' it; removing an absent ID changes nothing.
    ''' </summary>
    Default Public Property ContainsNode(ByVal nodeID As Integer) As Boolean Implements INamedSelection.ContainsNode
        Get
            Return Nodes.ContainsKey(nodeID)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                If Not Nodes.ContainsKey(nodeID) Then Nodes.Add(nodeID, 0)
            Else
                Nodes.Remove(nodeID)
            End If
        End Set
    End Property

    Public Property ContainsFace(ByVal theFace As AFace) As Boolean Implements INamedSelection.ContainsFace
        Get
            'Cannot contain faces
            Return False
        End Get
        Set(ByVal value As Boolean)
            ' Faces can't be stored; the assert only stops debug builds, and elsewhere the value
            ' is dropped.
            Debug.Assert(False)
        End Set
    End Property

    Public Property ContainsElement(ByVal elemID As Integer) As Boolean Implements INamedSelection.ContainsElement
        'Cannot contain elements
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            ' Elements can't be stored either; outside debug builds the assignment is ignored.
            Debug.Assert(False)
        End Set
    End Property

    ''' <summary>
    ''' Two triangles per visible selected node: a square NodeDotPixels wide on screen, centred on
    ''' the node and facing the viewer, with texture coordinates 0 to 1 for the node dot texture.
    ''' The corners are placed in screen space and unprojected, as Direct3D.MakeAText does, so the
    ''' buffer has to be rebuilt when the view changes. Returns Nothing when no node is drawn.
    ''' editingStyle is not used here; Render picks the texture from it.
    ''' </summary>
    Private Function VertexBuffer(ByVal model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByVal editingStyle As Boolean) As Microsoft.Xna.Framework.Graphics.VertexBuffer
        Const NodeDotPixels As Single = 12
        Dim h As Single = NodeDotPixels / 2
        ' Sized for every selected node; hidden nodes add nothing, so the array is trimmed at the
        ' end.
        Dim vertices(6 * Nodes.Count - 1) As VertexPositionNormalColorTexture
        Dim count As Integer = 0
        Dim centre, topLeft, topRight, bottomLeft, bottomRight, normal As Microsoft.Xna.Framework.Vector3
        For Each nodeID As Integer In Nodes.Keys
            If model.NodeVisible(nodeID) Then
                ' ProjectPoint gives screen X, Y and a depth Z; the four corners are unprojected
                ' at that same depth, h = 6 pixels each way, so every dot is 12 by 12 pixels
                ' whatever the zoom.
                model.DisplayInfo.ProjectPoint(New Microsoft.Xna.Framework.Vector3(model.XGlobal(nodeID, False), model.YGlobal(nodeID, False), model.ZGlobal(nodeID, False)), centre)
                ' Screen Y grows downwards, so "top" has the smaller Y.
                model.DisplayInfo.UnProject(centre.X - h, centre.Y - h, centre.Z, topLeft)
                model.DisplayInfo.UnProject(centre.X + h, centre.Y - h, centre.Z, topRight)
                model.DisplayInfo.UnProject(centre.X - h, centre.Y + h, centre.Z, bottomLeft)
                model.DisplayInfo.UnProject(centre.X + h, centre.Y + h, centre.Z, bottomRight)
                ' Top left, bottom left, bottom right runs counter-clockwise as seen, so this
                ' normal points at the viewer.
                normal = Microsoft.Xna.Framework.Vector3.Normalize(Microsoft.Xna.Framework.Vector3.Cross(bottomLeft - topLeft, bottomRight - topLeft))
                ' Two triangles, top-left/bottom-left/bottom-right and
                ' top-left/bottom-right/top-right, both wound the same way as the normal.
                Dim corners() As Microsoft.Xna.Framework.Vector3 = {topLeft, bottomLeft, bottomRight, topLeft, bottomRight, topRight}
                ' u runs 0 on the left to 1 on the right and v runs 0 at the top to 1 at the
                ' bottom, so the whole texture fills the square.
                Dim us() As Single = {0, 0, 1, 0, 1, 1}
                Dim vs() As Single = {0, 1, 1, 0, 1, 0}
                For i As Integer = 0 To 5
                    vertices(count).position = corners(i)
                    vertices(count).normal = normal
                    vertices(count).tu = us(i)
                    vertices(count).tv = vs(i)
                    count += 1
                Next
            End If
        Next
        ' With no visible selected node there is nothing to draw, and Render skips drawing when it
        ' gets Nothing.
        If count = 0 Then Return Nothing
        ' Trim to the vertices actually written so the buffer's vertex count matches its contents.
        ReDim Preserve vertices(count - 1)
        VertexBuffer = New Microsoft.Xna.Framework.Graphics.VertexBuffer(xnaDevice, GetType(VertexPositionNormalColorTexture), count, BufferUsage.None)
        VertexBuffer.SetData(vertices)
    End Function

    ''' <summary>
    ''' Rebuilds the buffer on every call because its corners depend on the current projection, then
    ''' disposes it when drawing is done.
    ''' </summary>
    Public Sub Render(ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal model As ModelData, ByVal editingStyle As Boolean) Implements INamedSelection.Render
        Dim theBuffer As VertexBuffer = Me.VertexBuffer(model, xnaDevice, editingStyle)
        If theBuffer IsNot Nothing Then
            ' Texturing is switched on and vertex colours off only for this draw, and both are put
            ' back afterwards.
            effect.TextureEnabled = True
            effect.VertexColorEnabled = False
            If editingStyle Then
                effect.Texture = Tex_SelectedNodeCurrent
            Else
                effect.Texture = Tex_SelectedNodeNamed
            End If
            Using vdecl As New VertexDeclaration(xnaDevice, VertexPositionNormalColorTexture.VertexElements)
            xnaDevice.VertexDeclaration = vdecl
            xnaDevice.Vertices(0).SetSource(theBuffer, 0, vdecl.GetVertexStrideSize(0))
            ' The vertex count comes from bytes divided by stride; two visible nodes give 12
            ' vertices, drawn as four triangles.
            DrawVertices(effect, PrimitiveType.TriangleList, 0, theBuffer.SizeInBytes \ vdecl.GetVertexStrideSize(0))
            End Using
            theBuffer.Dispose()
            effect.TextureEnabled = False
            effect.VertexColorEnabled = True
        End If
    End Sub
    ''' <summary>
    ''' A positive ID means a node was hit: its membership is toggled and a text describing it is
    ''' returned. A miss returns an empty string and leaves the set unchanged.
    ''' </summary>
    Public Function ClickOnPoint(ByVal model As ModelData, ByVal X As Single, ByVal Y As Single) As String Implements INamedSelection.ClickOnPoint
        Dim NodeID As Integer
        NodeID = model.PickNodeByPoint(X, Y)
        If NodeID > 0 Then
            ContainsNode(NodeID) = Not ContainsNode(NodeID)
            Dim show_string = "Node  " & NodeID & vbCrLf & "X  " & model.XGlobal(NodeID, False) & vbCrLf & "Y  " & model.YGlobal(NodeID, False) & vbCrLf & "Z  " & model.ZGlobal(NodeID, False) & vbCrLf
            ' Field values, the per-element lines and the time graph are added only when an active
            ' field value type is set (greater than 0).
            If model.ActiveFieldValueType > 0 Then
                Dim FieldValue As Double
                FieldValue = model.ActiveNodeFieldValue(model.ActiveFieldValueType, NodeID)
                ' BlankValue marks a node with no value; it is shown as "n/a" instead of the
                ' number.
                If FieldValue = ModelData.BlankValue Then
                    show_string = show_string & FieldValueName(model.ActiveFieldValueType) & " = n/a" & vbCrLf
                Else
                    show_string = show_string & FieldValueName(model.ActiveFieldValueType) & " = " & FieldValue & vbCrLf
                End If
                Dim ElementID As Integer
                For Each ElementID In model.ElementsConnectedToNode(NodeID)
                    ' EType is used as the element's node count; the loop finds the local slot or
                    ' slots holding this node, so the element value is read at the right position.
                    ' Blank element values are left out.
                    For NodeNum = 1 To model.Element(ElementID).EType
                        If model.ElementNode(ElementID, NodeNum) = NodeID Then
                            FieldValue = model.ActiveElementFieldValue(model.ActiveFieldValueType, ElementID, NodeNum)
                            If FieldValue <> ModelData.BlankValue Then
                                show_string = show_string & "Element " & ElementID & " " & FieldValueName(model.ActiveFieldValueType) & " = " & FieldValue & vbCrLf
                            End If
                        End If
                    Next
                Next
                model.ShowTimeGraph(NodeID)
            End If
            Return show_string
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' When the clicked node is already selected, the selection stays as it is so the menu acts on
    ''' all of it. Otherwise it becomes that one node, and a click on empty space clears it.
    ''' </summary>
    Public Sub PickByPointForContextMenu(ByVal model As ModelData, ByVal X As Single, ByVal Y As Single) Implements INamedSelection.PickByPointForContextMenu
        Dim NodeID As Integer
        NodeID = model.PickNodeByPoint(X, Y)
        If NodeID > 0 Then
            If Not ContainsNode(NodeID) Then
                Me.Clear()
                ContainsNode(NodeID) = True
            End If
        Else
            Me.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Scans node IDs 1 to NNGESGlobal. The test is inclusive and needs X1 &lt;= X2 and Y1 &lt;=
    ''' Y2, or no node can match. Visible, unoccluded nodes inside the box are toggled, so sweeping
    ''' over selected nodes deselects them.
    ''' </summary>
    Public Sub PickByRectangle(ByVal model As ModelData, ByVal display As ViewSettings, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single) Implements INamedSelection.PickByRectangle
        Dim PointVec As Microsoft.Xna.Framework.Vector3
        For N1 = 1 To model.NNGESGlobal
            If model.NodeVisible(N1) Then
                display.ProjectPoint(model.XGlobal(N1, True), model.YGlobal(N1, True), model.ZGlobal(N1, True), PointVec.X, PointVec.Y, PointVec.Z)
                If PointVec.X <= X2 And PointVec.X >= X1 And PointVec.Y <= Y2 And PointVec.Y >= Y1 Then
                    If Not model.IsNodeOccluded(N1, False) Then
                        ContainsNode(N1) = Not ContainsNode(N1)
                    End If
                End If
            End If
        Next N1
    End Sub

    ''' <summary>
    ''' Uses straight-line screen distance: with centre (100, 100) and radius 10, a node projected
    ''' to (106, 108) is exactly 10 away and is toggled.
    ''' </summary>
    Public Sub PickByCircle(ByVal model As ModelData, ByVal display As ViewSettings, ByVal X As Single, ByVal Y As Single, ByVal radius As Single) Implements INamedSelection.PickByCircle
        Dim PointVec As Microsoft.Xna.Framework.Vector3
        For N1 = 1 To model.NNGESGlobal
            If model.NodeVisible(N1) Then
                display.ProjectPoint(model.XGlobal(N1, True), model.YGlobal(N1, True), model.ZGlobal(N1, True), PointVec.X, PointVec.Y, PointVec.Z)
                If Math.Sqrt((PointVec.X - X) ^ 2 + (PointVec.Y - Y) ^ 2) <= radius Then
                    If Not model.IsNodeOccluded(N1, False) Then
                        ContainsNode(N1) = Not ContainsNode(N1)
                    End If
                End If
            End If
        Next N1
    End Sub

    ''' <summary>
    ''' Returns Nothing for an empty selection, so no menu is shown.
    ''' </summary>
    Public Function ContextMenu(ByVal model As ModelData) As System.Windows.Forms.ContextMenuStrip Implements INamedSelection.ContextMenu
        If Nodes.Count > 0 Then
            ContextMenu = New System.Windows.Forms.ContextMenuStrip
            Dim NewMesh As ToolStripMenuItem = ContextMenu.Items.Add("Mesh tools")
            NewMesh.DropDown.Items.AddRange(frmModel.MeshToolsMenu(True, False, False).ToArray)

            ContextMenu.Items.Add("Add elements to new component", My.Resources.Resources.JigsawPiece, AddressOf model.AddSelectedElementsToNewComponent_Click)
            ' ImageTransparentColor is set on the last item added, so each such line has to come
            ' straight after its Add.
            ContextMenu.Items(ContextMenu.Items.Count - 1).ImageTransparentColor = System.Drawing.Color.Fuchsia
            ContextMenu.Items.Add("Add nodes to new named selection", My.Resources.Resources.NodeSelection, AddressOf model.CreateFromCurrent_Click)
            ContextMenu.Items(ContextMenu.Items.Count - 1).ImageTransparentColor = System.Drawing.Color.Fuchsia

            ' The doubled ampersand makes the menu show a literal "&" instead of marking an access
            ' key.
            Dim LoadsAndConstraints As ToolStripMenuItem = ContextMenu.Items.Add("Loads && constraints")
            LoadsAndConstraints.DropDownItems.AddRange(model.LoadsAndConstraintsMenu(False, Nothing).ToArray)

            ContextMenu.Items.Add("Delete nodes", My.Resources.Resources.DeleteIcon, AddressOf model.DeleteSelectedThings_Click)
            ContextMenu.Items(ContextMenu.Items.Count - 1).ImageTransparentColor = System.Drawing.Color.Fuchsia
            ContextMenu.Items.Add(New ToolStripSeparator)
            ContextMenu.Items.Add("Node coordinates", My.Resources.Resources.node_properties, AddressOf model.EditNodeCoordinates_Click)
            ContextMenu.Items(ContextMenu.Items.Count - 1).ImageTransparentColor = System.Drawing.Color.Fuchsia
            ContextMenu.Items.Add("Coupled DOF", Nothing, AddressOf model.EditSelectedNodeCoupledDofs)
            Return ContextMenu
        End If
        Return Nothing
    End Function

    Public Sub Clear() Implements INamedSelection.Clear
        Me.Nodes.Clear()
    End Sub

    ''' <summary>
    ''' Assigning through the indexer adds or overwrites, so adding an ID that is already present
    ''' does not throw. The CType fails for input that can't convert to Integer.
    ''' </summary>
    Public Sub Add(ByVal newItem As Object) Implements INamedSelection.Add
        Me.Nodes(CType(newItem, Integer)) = Nothing
    End Sub

    Public Sub Remove(ByVal item As Object) Implements INamedSelection.Remove
        ' Removing an ID that is not in the set is ignored.
        Me.Nodes.Remove(CType(item, Integer))
    End Sub


    ''' <summary>
    ''' Writes a nodeselection element holding the name and one node child with an nid attribute per
    ''' selected ID; ReadLimlFile reads those children back.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter) Implements INamedSelection.WriteLimlFile
        Writer.WriteStartElement("nodeselection")
        Writer.WriteAttributeString("name", Me.Name)
        For Each nid As Integer In Me.Nodes.Keys
            Writer.WriteStartElement("node")
            Writer.WriteAttributeString("nid", nid)
            Writer.WriteEndElement()
        Next
        Writer.WriteEndElement()
    End Sub
    ''' <summary>
    ''' The iterator must be on the nodeselection element. The loop visits each node child, then
    ''' moves back to the parent so the caller's position is unchanged. IDs are merged into the
    ''' current set, which is not cleared first, and the name is not read here.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator) Implements INamedSelection.ReadLimlFile
        If xpiter.Current.MoveToChild("node", "") = True Then
            Do
                Me.Add(valint(xpiter.Current.GetAttribute("nid", "")))
            Loop While xpiter.Current.MoveToNext("node", "") = True
            xpiter.Current.MoveToParent()
        End If
    End Sub

    ''' <summary>
    ''' The expanded state saved by StoreExpandedState, which ManagerTreeNode applies to each tree
    ''' node it builds.
    ''' </summary>
    Dim ManagerNodeExpanded As Boolean
    Public Function ManagerTreeNode(ByVal model As ModelData, ByVal theNamedSelections As NamedSelectionCollection) As TreeNode Implements INamedSelection.ManagerTreeNode
        ' The label shows the name and the count, for example "Supports <12 nodes>".
        Dim theNode As New ManagerCustomTreeNode(Name & " <" & Nodes.Count & " nodes>", New NamedSelectionOperations(model, theNamedSelections, Me))
        theNode.ImageIndex = 5
        theNode.SelectedImageIndex = 5
        If ManagerNodeExpanded Then theNode.Expand()
        Return theNode
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean Implements INamedSelection.DoesItNeedToRefreshManager
        'Does nothing
        Return False
    End Function
    Public Function ToNodeSelection(ByVal model As ModelData) As NodeSelection Implements INamedSelection.ToNodeSelection
        ' A zero-offset copy; as with any DeepCopy call, it also replaces CopyOfMe.
        Return Me.DeepCopy(0, 0)
    End Function
    Public Function ToFaceSelection(ByVal model As ModelData) As FaceSelection Implements INamedSelection.ToFaceSelection

        'Add faces to the list if they have all fo their nodes selected.
        Dim NewFaces As New FaceSelection
        Dim PurgeFaces As New List(Of AFace)
        Dim elem As ElementWrapper
        ' First pass: a face is kept only when every node on it is selected. On flat elements face
        ' 6 is dropped, and on volume elements a face is dropped when AdjacentFaces reports any
        ' face for it.
        For ElementID = 1 To model.NEGESGlobal
            elem = model.Element(ElementID)
            For Each FaceId In elem.FaceIDs
                Dim IncludeFace As Boolean = True
                For FaceNodeNum = 1 To elem.NumFaceNodes(FaceId)
                    ' FaceAnyNode gives the element-local node slot of a face node, and indexing
                    ' the element maps that slot to a global node ID.
                    If Not Me.ContainsNode(elem(elem.FaceAnyNode(FaceNodeNum, FaceId))) Then IncludeFace = False
                Next
                If elem.IsFlat And FaceId = 6 Then IncludeFace = False 'We must have at least two faces selected for flat elements.
                If IncludeFace AndAlso elem.IsVolume Then If model.AdjacentFaces(New AFace(ElementID, FaceId)).Count > 0 Then IncludeFace = False
                If IncludeFace Then NewFaces.ContainsFace(New AFace(ElementID, FaceId)) = True
            Next
        Next

        ' Node IDs of line elements whose face 1 was selected, used as a set.
        Dim LineNodes As New Dictionary(Of Integer, Integer)

        'Get the list of nodes of the "lines" on face 1.
        For Each TheFace As AFace In NewFaces
            elem = model.Element(TheFace.ElemID)
            If elem.IsLine And TheFace.FaceID = 1 Then
                'We see a line.
                For node = 1 To elem.EType
                    LineNodes(elem(node)) = 0
                Next
            End If
        Next

        'Remove the other faces of lines that are selected on face 1.
        For Each TheFace As AFace In NewFaces
            elem = model.Element(TheFace.ElemID)
            ' A higher face of a line is purged when its first node lies on a selected line's face
            ' 1. Removals are collected and applied after the loop, so NewFaces isn't changed
            ' while it is being enumerated.
            If elem.IsLine And TheFace.FaceID > 1 Then
                'It's a face on a line.  Check if it lies on a selected line face 1.
                If LineNodes.ContainsKey(elem(elem.FaceAnyNode(1, TheFace.FaceID))) Then
                    'The line face lies on a selected line face 1, so it does not get included.
                    PurgeFaces.Add(TheFace)
                End If
            End If
        Next
        For Each TheFace In PurgeFaces
            NewFaces.ContainsFace(TheFace) = False
        Next
        ' The purge list is reused by the next two passes, so it is emptied after each one.
        PurgeFaces.Clear()

        'Does any face touch itself across its edge or diagonal?  Only allow shell elements to self-touch.
        For Each TheFace As AFace In NewFaces
            ' A face 1 to 4 of a flat element is purged if any face touching it is selected and is
            ' either face 5 or 6 of a flat element or a face of a volume element. Because And
            ' binds tighter than Or, the condition reads as (face 5 or 6 And flat) Or volume.
            If TheFace.FaceID < 5 And model.Element(TheFace.ElemID).IsFlat Then ' only square and tri faces
                For Each AdjacentFace In model.AdjacentFaces(TheFace)
                    If NewFaces.ContainsFace(AdjacentFace) AndAlso ((AdjacentFace.FaceID = 5 Or AdjacentFace.FaceID = 6) And model.Element(AdjacentFace.ElemID).IsFlat Or model.Element(AdjacentFace.ElemID).IsVolume) Then
                        PurgeFaces.Add(TheFace)
                        ' One matching neighbour is enough, so the face is added to the purge list
                        ' only once.
                        Exit For
                    End If
                Next
            End If
        Next
        For Each TheFace In PurgeFaces
            NewFaces.ContainsFace(TheFace) = False
        Next

        'Does any 2D element exactly overlap a second 2D element. Only eliminate flat elements; surface loads do not display for curved elements
        Dim OrderedFaces As New Generic.List(Of AFace)
        For Each TheFace As AFace In NewFaces
            If model.Element(TheFace.ElemID).IsFlat And TheFace.FaceID < 5 Then OrderedFaces.Add(TheFace)
        Next
        ' One row per flat face 1 to 4: column 0 holds the node count and columns 1 onward hold
        ' the global node IDs, allowing up to 12 nodes. An empty OrderedFaces gives an empty
        ' array, and the loops below then do nothing.
        Dim NodeSets(0 To OrderedFaces.Count - 1, 0 To 12) As Integer
        Dim elid, facid As Integer
        Dim ind As Integer = 0
        For Each TheFace In OrderedFaces
            elid = TheFace.ElemID
            facid = TheFace.FaceID
            NodeSets(ind, 0) = 0
            For nodenum = 1 To model.Element(elid).NumFaceNodes(facid)
                NodeSets(ind, 0) = NodeSets(ind, 0) + 1
                NodeSets(ind, NodeSets(ind, 0)) = model.Element(elid)(model.Element(elid).FaceAnyNode(nodenum, facid))
            Next
            ind = ind + 1
        Next
        PurgeFaces.Clear()
        ' Each pair of faces is compared once. If both have the same node count and every node of
        ' the earlier face appears in the later one, the later face is purged and the earlier
        ' kept; {1, 2, 3} and {3, 1, 2} leave only the first.
        For this_elem = 0 To OrderedFaces.Count - 1
            For other_elem = this_elem + 1 To OrderedFaces.Count - 1
                If NodeSets(this_elem, 0) = NodeSets(other_elem, 0) Then 'check only for the same number of nodes
                    Dim allin As Boolean = True
                    Dim somein As Boolean
                    For ant = 1 To NodeSets(this_elem, 0)
                        somein = False
                        For oant = 1 To NodeSets(other_elem, 0)
                            If NodeSets(this_elem, ant) = NodeSets(other_elem, oant) Then somein = True
                        Next
                        If somein = False Then allin = False : Exit For
                    Next
                    If allin = True Then PurgeFaces.Add(OrderedFaces(other_elem))
                End If
            Next
        Next
        For Each TheFace In PurgeFaces
            NewFaces.ContainsFace(TheFace) = False
        Next
        Return NewFaces
    End Function

    ''' <summary>
    ''' An element is added when all of its nodes, counted 1 to EType, are selected. One unselected
    ''' node is enough to leave it out.
    ''' </summary>
    Public Function ToElementSelection(ByVal model As ModelData) As ElementSelection Implements INamedSelection.ToElementSelection
        'Add elements to the list if they have all of their nodes selected.
        Dim NewElements As New ElementSelection
        Dim AddElement As Boolean
        Dim elem As ElementWrapper
        For ElementID = 1 To model.NEGESGlobal
            AddElement = True
            elem = model.Element(ElementID)
            For NodeNum = 1 To elem.EType
                If Not Me.ContainsNode(elem(NodeNum)) Then AddElement = False
            Next
            If AddElement Then NewElements.Add(ElementID)
        Next
        Return NewElements
    End Function
    ''' <summary>
    ''' Flips each ID from 1 to NNGESGlobal, so an ID outside that range stays in the set unchanged.
    ''' </summary>
    Public Sub Invert(ByVal model As ModelData) Implements INamedSelection.Invert
        For NodeID As Integer = 1 To model.NNGESGlobal
            If Me.ContainsNode(NodeID) Then
                Me.ContainsNode(NodeID) = False
            Else
                Me.ContainsNode(NodeID) = True
            End If
        Next
    End Sub

    Public Sub CopyFaceSelectionsFromPlaneToVolume(ByVal Model As ModelData) Implements INamedSelection.CopyFaceSelectionsFromPlaneToVolume
        'Does nothing.
    End Sub
    ''' <summary>
    ''' Always 0, and the setter discards its value: a node selection never links to geometry.
    ''' </summary>
    Public Property LinkedGeomId() As Integer Implements INamedSelection.LinkedGeomId
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property

    ''' <summary>
    ''' Also fixed at 0, with assignments ignored.
    ''' </summary>
    Public Property LinkedSurfaceId() As Integer Implements INamedSelection.LinkedSurfaceId
        ' Used when the selection is a face selection to identify the generating surface of a geometry
        ' selection.  No geometry selection attaches to a node selection.
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements INamedSelection.StoreExpandedState
        ' Remembered so a rebuilt manager tree keeps this node expanded or collapsed.
        ManagerNodeExpanded = isExpanded
    End Sub

    ''' <summary>
    ''' Returns a new empty list on every call.
    ''' </summary>
    Public Function Faces() As IEnumerable(Of AFace) Implements INamedSelection.Faces
        'Not supported for node selection
        Return New List(Of AFace)
    End Function

    ''' <summary>
    ''' Returns the name, so lists and combo boxes show the selection by name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function

#End Region

    ''' <summary>
    ''' Type of selection information supported by the implementing class.
    ''' Can be Nodes, Faces or Elements.  Typically faces are also returned as elements.
    ''' </summary>
    ''' <value>True if the selection type matches the test value.</value>
    ''' <remarks>A face or element selection that is also represented as a node selection will yield 
    ''' True for Nodes and for the other types that it suports.</remarks>
    Public ReadOnly Property MatchesType(ByVal testSelectionType As SelectionType) As Boolean Implements INamedSelection.MatchesType
        Get
            ' Bitwise And of the flags; any nonzero result converts to True, so the test succeeds
            ' whenever testSelectionType includes the Nodes flag.
            Return testSelectionType And SelectionType.Nodes
        End Get
    End Property

    ''' <summary>
    ''' Written by DeepCopy and by callers; WriteLimlFile saves it, but ReadLimlFile does not
    ''' restore it.
    ''' </summary>
    Public Property Name() As String Implements INamedSelection.Name
        Get
            Return Me._Name
        End Get
        Set(ByVal value As String)
            Me._Name = value
        End Set
    End Property

End Class
