' Keeps a named set of element faces, each an element id paired with a face number, for building
' under- or over-constrained systems. The faces live in a dictionary whose keys are the set and
' whose values are ignored. Picking by point, rectangle or circle changes that set through
' ContainsFace, while Render rebuilds a vertex buffer from it on every call. The set is written to
' and read from the file's "faceselection" XML element and can be turned into node, element or
' face selections. An optional link to a geometry id and surface id is kept beside the faces; it
' is saved only when positive and shown in the manager tree.
Imports Lisa8.My.Resources

' for setting up under- or over-constrained systems
Class FaceSelection
    Implements INamedSelection
    Implements IEnumerable(Of AFace)
    ''' <summary>
    ''' Holds the selection most recently made by DeepCopy and is exposed through CopyOfMe; it stays
    ''' Nothing until DeepCopy has been called.
    ''' </summary>
    Private _CopyOfMe As FaceSelection
    ' changing Element & FaceID types to bytes would save a lot of memory
    Private ElementFaces As New Dictionary(Of AFace, Integer)
    Private _GeomId As Integer
    Private _SurfaceId As Integer
    Private _Name As String

    ''' <summary>
    ''' Builds a new selection holding every face with elementOffset added to its element id, and
    ''' copies the name and the geometry and surface link ids. The new copy is also remembered in
    ''' _CopyOfMe so that callers can find it later through CopyOfMe.
    ''' </summary>
    Public Overloads Function DeepCopy(ByVal nodeOffset As Integer, ByVal elementOffset As Integer) As INamedSelection Implements INamedSelection.DeepCopy
        Dim newSelection As New FaceSelection
        For Each anAFace In ElementFaces.Keys
            anAFace.ElemID += elementOffset
            newSelection.ElementFaces.Add(anAFace, 0)
        Next
        newSelection._Name = _Name
        newSelection._GeomId = _GeomId
        newSelection._SurfaceId = _SurfaceId
        Me._CopyOfMe = newSelection
        Return newSelection
    End Function

    ''' <summary>
    ''' Renumbers an element by trying all six face numbers. Only the faces that were present are
    ''' moved, so an element with faces 2 and 5 selected ends up with faces 2 and 5 under newElemID.
    ''' </summary>
    Public Sub ChangeEID(ByVal oldElemID As Integer, ByVal newElemID As Integer) Implements INamedSelection.ChangeEID
        For face = 1 To 6
            If ElementFaces.Remove(New AFace(oldElemID, face)) Then
                ElementFaces.Add(New AFace(newElemID, face), 0)
            End If
        Next
    End Sub

    Private Property NamedSelection_Contains(ByVal nodeID As Integer) As Boolean Implements INamedSelection.ContainsNode
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' The setter adds or removes a face, and setting a value the face already has does nothing.
    ''' Every picking routine toggles faces through this property.
    ''' </summary>
    Property ContainsFace(ByVal theFace As AFace) As Boolean Implements INamedSelection.ContainsFace
        Get
            Return ElementFaces.ContainsKey(theFace)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                If Not ElementFaces.ContainsKey(theFace) Then ElementFaces.Add(theFace, 0)
            Else
                ElementFaces.Remove(theFace)

            End If

        End Set
    End Property

    ''' <summary>
    ''' Setting this to False removes all six possible faces of the element, and setting it to True
    ''' changes nothing.
    ''' </summary>
    Property ContainsElement(ByVal elemID As Integer) As Boolean Implements INamedSelection.ContainsElement
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            If Not value Then
                For face = 1 To 6
                    ElementFaces.Remove(New AFace(elemID, face))
                Next
            End If
        End Set
    End Property

#Region "IEnumerable implementation"
    ''' <summary>
    ''' Each of the three enumerators walks the dictionary keys, so callers see the faces themselves
    ''' in the dictionary's order.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements INamedSelection.GetEnumerator
        Dim FaceEnumerator As System.Collections.IEnumerator = Me.ElementFaces.Keys.GetEnumerator
        Return FaceEnumerator
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.ElementFaces.Keys.GetEnumerator
    End Function

    Public Function GetEnumerator2() As System.Collections.Generic.IEnumerator(Of AFace) Implements System.Collections.Generic.IEnumerable(Of AFace).GetEnumerator
        Return Me.ElementFaces.Keys.GetEnumerator
    End Function
#End Region

#Region "Drawing the mesh"
    ''' <summary>
    ''' Turns the set into triangle vertices using the editing or normal colour pair. Faces of
    ''' hidden elements are skipped. The local array is cut down to the number of vertices written,
    ''' and Nothing is returned when none were written.
    ''' </summary>
    Private Function VertexBuffer(ByVal Model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByVal editingStyle As Boolean) As Microsoft.Xna.Framework.Graphics.VertexBuffer
        Dim selectionColor As Integer
        Dim transparentSelectionColor As Integer
        If editingStyle Then
            selectionColor = &HFF0000FF  ' ARGB Order
            transparentSelectionColor = &HFF333366
        Else
            selectionColor = &HFFFFFF00
            transparentSelectionColor = &HFF666633
        End If
        Dim XNACustomVertices(10000) As Direct3D.VertexPositionNormalColorTexture
        Dim vertexIndex As Integer = 0
        ' vertexIndex is passed into each MakeAnElementFace and edge call and moves forward as
        ' vertices are written, so after the loop it equals the vertex count.
        For Each aFace In ElementFaces.Keys
            If (Model.element(aFace.ElemID).Visible) Then
                Dim foundOne = ElementFacesForRendering.MakeAnElementFace(Model, aFace.ElemID, vertexIndex,
                                                                              Nothing, Nothing, Nothing, selectionColor, aFace.FaceID,
                                                                              XNACustomVertices, False)
                ' Outside hidden-line mode, a second copy of the face is added in the dimmer
                ' colour with the last flag set to True. On a flat element with both faces 5 and 6
                ' selected, this second copy is left out for faces 5 and 6. Example: faces 5 and 6
                ' of flat element 3 are both selected, so nonHiddenSurfaceBackground becomes 1,
                ' face 6 is found and the Else branch is skipped.
                If Not Model.DisplayInfo.HiddenLine Then
                    Dim nonHiddenSurfaceBackground As Integer = 0
                    If aFace.FaceID >= 5 AndAlso Model.element(aFace.ElemID).IsFlat Then
                        If ContainsFace(New AFace(aFace.ElemID, 5)) Then nonHiddenSurfaceBackground = 1
                    End If
                    If (nonHiddenSurfaceBackground <> 0 And ContainsFace(New AFace(aFace.ElemID, 6))) Then
                    Else
                        ElementFacesForRendering.MakeAnElementFace(Model, aFace.ElemID, vertexIndex,
                                                                   Nothing, Nothing, Nothing, transparentSelectionColor, aFace.FaceID,
                                                                   XNACustomVertices, True)
                    End If
                End If
                ' When no face was produced and the face shape is a two- or three-node line, the
                ' selection is drawn as a thick edge instead.
                If Not foundOne And (Model.element(aFace.ElemID).FaceShape(aFace.FaceID) = FaceShapeType.Line2 Or
                                      Model.element(aFace.ElemID).FaceShape(aFace.FaceID) = FaceShapeType.Line3) Then
                    ElementFacesForRendering.MakeElementEdgeWithThickLine(Model, XNACustomVertices, vertexIndex,
                        aFace, selectionColor)
                End If
            End If
        Next
        ' With 6 vertices written the array becomes indices 0 to 5, length 6. With none written it
        ' becomes empty, and the buffer result is Nothing.
        ReDim Preserve XNACustomVertices(vertexIndex - 1)
        If XNACustomVertices.Length > 0 Then
            VertexBuffer = New Microsoft.Xna.Framework.Graphics.VertexBuffer(xnaDevice, GetType(Direct3D.VertexPositionNormalColorTexture), XNACustomVertices.Length, Microsoft.Xna.Framework.Graphics.BufferUsage.None)
            VertexBuffer.SetData(Of Direct3D.VertexPositionNormalColorTexture)(XNACustomVertices)
        Else
            VertexBuffer = Nothing
        End If
    End Function

    ''' <summary>
    ''' Clockwise faces are culled only while this buffer is drawn, and culling is then reset to
    ''' None for the drawing that follows.
    ''' </summary>
    Sub Render(ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal model As ModelData, ByVal editingStyle As Boolean) Implements INamedSelection.Render
        xnaDevice.RenderState.CullMode = Microsoft.Xna.Framework.Graphics.CullMode.CullClockwiseFace
        Direct3D.RenderAVertexBuffer(xnaDevice, effect, Me.VertexBuffer(model, xnaDevice, editingStyle), Microsoft.Xna.Framework.Graphics.PrimitiveType.TriangleList, True)
        xnaDevice.RenderState.CullMode = Microsoft.Xna.Framework.Graphics.CullMode.None
    End Sub
#End Region

#Region "Picking functions"
    ''' <summary>
    ''' Toggles the face under the point. The result string is always empty.
    ''' </summary>
    Function ClickOnPoint(ByVal model As ModelData, ByVal X As Single, ByVal Y As Single) As String Implements INamedSelection.ClickOnPoint
        Dim returnString As String
        Dim SelectedAFace As AFace
        ' Pick a face in the xy plane at the current level
        SelectedAFace = model.PickFaceByPoint(X, Y)
        If Not (SelectedAFace.IsNothing) Then
            ' set the opposite
            ContainsFace(SelectedAFace) = Not ContainsFace(SelectedAFace)
            returnString = "Element " & CStr(SelectedAFace.ElemID) & ", Face " & CStr(SelectedAFace.FaceID)
            returnString = ""
        Else
            returnString = ""
        End If
        ClickOnPoint = returnString
    End Function

    ''' <summary>
    ''' Right-clicking on a face that is already selected keeps the whole selection so the menu
    ''' applies to it. Clicking on a face that is not selected replaces the selection with that one
    ''' face, and clicking on empty space clears it.
    ''' </summary>
    Public Sub PickByPointForContextMenu(ByVal model As ModelData, ByVal X As Single, ByVal Y As Single) Implements INamedSelection.PickByPointForContextMenu
        Dim SelectedAFace As AFace
        ' Pick a face in the xy plane at the current level
        SelectedAFace = model.PickFaceByPoint(X, Y)
        If Not (SelectedAFace.IsNothing) Then
            If Not ContainsFace(SelectedAFace) Then
                Me.Clear()
                ContainsFace(SelectedAFace) = True
            End If
        Else
            Me.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Each face inside the rectangle is toggled, so dragging over a selected face deselects it.
    ''' </summary>
    Sub PickByRectangle(ByVal model As ModelData, ByVal display As ViewSettings, ByVal X1 As Single, ByVal Y1 As Single,
                        ByVal X2 As Single, ByVal Y2 As Single) Implements INamedSelection.PickByRectangle
        For Each aFace In model.PickFacesByShape(X1, Y1, X2, Y2, False)
            ContainsFace(aFace) = Not ContainsFace(aFace)
        Next
    End Sub

    ''' <summary>
    ''' The same shape picker is called with the radius in place of the second corner, 0 for the
    ''' last coordinate and the flag set to True.
    ''' </summary>
    Sub PickByCircle(ByVal model As ModelData, ByVal display As ViewSettings, ByVal X As Single, ByVal Y As Single, ByVal radius As Single) Implements INamedSelection.PickByCircle
        For Each aFace In model.PickFacesByShape(X, Y, radius, 0, True)
            ContainsFace(aFace) = Not ContainsFace(aFace)
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing when the set is empty, so no menu appears. After each icon item is added,
    ''' the last item in the list is the one just added, and it has fuchsia set as its transparent
    ''' colour.
    ''' </summary>
    Public Function ContextMenu(ByVal model As ModelData) As ContextMenuStrip Implements INamedSelection.ContextMenu
        If ElementFaces.Count > 0 Then
            ContextMenu = New ContextMenuStrip

            Dim menuItem As ToolStripMenuItem
            menuItem = ContextMenu.Items.Add("Mesh tools")
            menuItem.DropDown.Items.AddRange(frmModel.MeshToolsMenu(False, True, False).ToArray)
            ContextMenu.Items.Add("Add elements to new component", My.Resources.JigsawPiece, AddressOf model.AddSelectedElementsToNewComponent_Click)
            ContextMenu.Items(ContextMenu.Items.Count - 1).ImageTransparentColor = Color.Fuchsia
            ContextMenu.Items.Add("Add faces to new named selection", My.Resources.FaceSelection, AddressOf model.CreateFromCurrent_Click)
            ContextMenu.Items(ContextMenu.Items.Count - 1).ImageTransparentColor = Color.Fuchsia

            ' In WinForms menu text "&&" shows a single ampersand rather than marking an access
            ' key.
            menuItem = ContextMenu.Items.Add("Loads && constraints")
            menuItem.DropDownItems.AddRange(model.LoadsAndConstraintsMenu(False, Nothing).ToArray)
            ContextMenu.Items.Add("Delete elements", My.Resources.DeleteIcon, AddressOf model.DeleteSelectedThings_Click)
            ContextMenu.Items(ContextMenu.Items.Count - 1).ImageTransparentColor = Color.Fuchsia
        Else
            ContextMenu = Nothing
        End If
    End Function
#End Region

#Region "Operations"
    Public Sub Clear() Implements INamedSelection.Clear
        ElementFaces.Clear()
    End Sub
    ''' <summary>
    ''' Assigning through the indexer overwrites an existing key, so adding a face twice does not
    ''' throw the way Dictionary.Add would. DirectCast throws if the item is not an AFace.
    ''' </summary>
    Public Sub Add(ByVal newItem As Object) Implements INamedSelection.Add
        ElementFaces(DirectCast(newItem, AFace)) = Nothing
    End Sub
    ''' <summary>
    ''' Removing a face that is not in the set does nothing.
    ''' </summary>
    Public Sub Remove(ByVal item As Object) Implements INamedSelection.Remove
        ElementFaces.Remove(DirectCast(item, AFace))
    End Sub
#End Region

#Region "Reading and writing"
    ''' <summary>
    ''' The geometry and surface attributes are written only for a positive geometry id, and each
    ''' face becomes a child "face" element with eid and faceid.
    ''' </summary>
    Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter) Implements INamedSelection.WriteLimlFile
        Writer.WriteStartElement("faceselection")
        Writer.WriteAttributeString("name", Me.Name)
        If (LinkedGeomId > 0) Then
            Writer.WriteAttributeString("geomid", LinkedGeomId)
            Writer.WriteAttributeString("geomsurfaceid", LinkedSurfaceId)
        End If
        For Each anAFace In ElementFaces.Keys
            Writer.WriteStartElement("face")
            Writer.WriteAttributeString("eid", (anAFace.ElemID))
            Writer.WriteAttributeString("faceid", (anAFace.FaceID))
            Writer.WriteEndElement()
        Next
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Reads the link ids and every child "face" element. The name is not read here. MoveToParent
    ''' returns the navigator to the selection element so the caller's iterator stays in place.
    ''' </summary>
    Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator) Implements INamedSelection.ReadLimlFile
        LinkedGeomId = valint(xpiter.Current.GetAttribute("geomid", ""))
        LinkedSurfaceId = valint(xpiter.Current.GetAttribute("geomsurfaceid", ""))
        If xpiter.Current.MoveToChild("face", "") Then
            Do
                Add(New AFace(valint(xpiter.Current.GetAttribute("eid", "")), valint(xpiter.Current.GetAttribute("faceid", ""))))
            Loop While xpiter.Current.MoveToNext("face", "")
            xpiter.Current.MoveToParent()
        End If
    End Sub

    ''' <summary>
    ''' A linked selection shows "&lt;linked&gt;"; otherwise the face count is shown, for example a
    ''' selection with 12 faces appears as its name followed by "&lt;12 faces&gt;". The node is
    ''' expanded when StoreExpandedState last recorded it as expanded.
    ''' </summary>
    Function ManagerTreeNode(ByVal model As ModelData, ByVal theNamedSelections As NamedSelectionCollection) As System.Windows.Forms.TreeNode Implements INamedSelection.ManagerTreeNode
        Dim suffix As String
        If Me._GeomId = 0 Then
            suffix = "<" & CStr(ElementFaces.Count) & " faces>"
        Else
            suffix = "<linked>"
        End If
        ManagerTreeNode = New ManagerCustomTreeNode(Me.Name & " " & suffix, New NamedSelectionOperations(model, theNamedSelections, Me))
        ManagerTreeNode.ImageIndex = 6
        ManagerTreeNode.SelectedImageIndex = 6
        If ManagerNodeExpanded Then ManagerTreeNode.Expand()
    End Function

    Function DoesItNeedToRefreshManager() As Boolean Implements INamedSelection.DoesItNeedToRefreshManager
        Return False
    End Function

#End Region

#Region "Conversions"
    ''' <summary>
    ''' For each selected face, every node of that face is looked up through the element's face-node
    ''' mapping and added.
    ''' </summary>
    Function ToNodeSelection(ByVal model As ModelData) As NodeSelection Implements INamedSelection.ToNodeSelection
        Dim returnSelection As New NodeSelection
        Dim Element As ElementWrapper
        For Each aFace In ElementFaces.Keys
            Element = model.element(aFace.ElemID)
            For iFaceNode = 1 To Element.NumFaceNodes(aFace.FaceID)
                returnSelection.Add(Element(Element.FaceAnyNode(iFaceNode, aFace.FaceID)))
            Next
        Next
        Return returnSelection
    End Function
    ''' <summary>
    ''' The copy is made through DeepCopy with zero offsets, so it also replaces CopyOfMe.
    ''' </summary>
    Function ToFaceSelection(ByVal model As ModelData) As FaceSelection Implements INamedSelection.ToFaceSelection
        ToFaceSelection = DeepCopy(0, 0)
    End Function
    ''' <summary>
    ''' An element with several selected faces is passed to Add once for each of those faces.
    ''' </summary>
    Function ToElementSelection(ByVal model As ModelData) As ElementSelection Implements INamedSelection.ToElementSelection
        Dim returnSelection As New ElementSelection
        For Each aFace In ElementFaces.Keys
            returnSelection.Add(aFace.ElemID)
        Next
        Return (returnSelection)
    End Function

    ''' <summary>
    ''' Copies the current faces, clears the set and then adds every candidate face of elements 1 to
    ''' NEGESGlobal that was not selected before. For volume elements, only faces with no adjacent
    ''' face count as candidates, which leaves out faces shared between elements. For other
    ''' elements, every face counts.
    ''' </summary>
    Sub Invert(ByVal model As ModelData) Implements INamedSelection.Invert
        Dim existingFaces As New Dictionary(Of AFace, Integer)
        For Each aFace In ElementFaces.Keys
            existingFaces.Add(aFace, Nothing)
        Next
        Me.Clear()
        For iElement = 1 To model.NEGESGlobal
            For Each iFace In model.element(iElement).FaceIDs
                Dim newFace As New AFace(iElement, iFace)
                If Not model.element(iElement).IsVolume OrElse model.AdjacentFaces(newFace).Count = 0 Then
                    If Not existingFaces.ContainsKey(newFace) Then ElementFaces.Add(newFace, Nothing)
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' For each selected face 5 of a flat element, the adjacent faces that belong to other elements
    ''' are collected. They are added only after the loop because changing the dictionary while its
    ''' keys are being enumerated would throw.
    ''' </summary>
    Sub CopyFaceSelectionsFromPlaneToVolume(ByVal Model As ModelData) Implements INamedSelection.CopyFaceSelectionsFromPlaneToVolume
        Dim elfaces(20) As Integer
        Dim newsurface As New List(Of AFace)
        Dim lastElement As ElementWrapper
        For Each aFace In Me.ElementFaces.Keys
            If Model.element(aFace.ElemID).IsFlat And aFace.FaceID = 5 Then
                lastElement = Model.element(aFace.ElemID)
                For Each newface In Model.AdjacentFaces(aFace)
                    If newface.ElemID <> aFace.ElemID Then newsurface.Add(newface)
                Next
            End If
        Next
        For Each anAFace In newsurface
            Me.Add(anAFace)
        Next
    End Sub
#End Region

#Region "INamedSelection Implementation"

    Public Property LinkedGeomId As Integer Implements INamedSelection.LinkedGeomId
        Get
            Return _GeomId
        End Get
        Set(ByVal value As Integer)
            _GeomId = value
        End Set
    End Property

    Public Property LinkedSurfaceId As Integer Implements INamedSelection.LinkedSurfaceId
        Get
            Return _SurfaceId
        End Get
        Set(ByVal value As Integer)
            _SurfaceId = value
        End Set
    End Property

    ''' <summary>
    ''' Set through StoreExpandedState and read by ManagerTreeNode so that a rebuilt tree node keeps
    ''' its expanded state.
    ''' </summary>
    Dim ManagerNodeExpanded As Boolean
    Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements INamedSelection.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub

    ''' <summary>
    ''' Returns the live key collection, not a snapshot, so later changes to the set show through
    ''' it.
    ''' </summary>
    Public Function Faces() As System.Collections.Generic.IEnumerable(Of AFace) Implements INamedSelection.Faces
        Return ElementFaces.Keys
    End Function

    Public ReadOnly Property CopyOfMe() As INamedSelection Implements INamedSelection.CopyOfMe
        Get
            Return _CopyOfMe
        End Get
    End Property

    Public Property Name() As String Implements INamedSelection.Name
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return Me.Name
    End Function

    ''' <summary>
    ''' The flag test is nonzero whenever testSelectionType includes the Faces bit, and it converts
    ''' to True in that case, even when other bits are set as well.
    ''' </summary>
    ReadOnly Property MatchesType(ByVal testSelectionType As SelectionType) As Boolean Implements INamedSelection.MatchesType
        Get
            Return testSelectionType And SelectionType.Faces
        End Get
    End Property
#End Region

End Class
