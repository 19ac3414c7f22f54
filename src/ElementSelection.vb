''' <summary>
''' Holds a named set of element IDs that the user builds by clicking or by rectangle and circle
''' picks, and that can be drawn highlighted, saved to and read from XML, and turned into node or
''' face selections. Membership lives only in the keys of the Elements dictionary, which every
''' picking, toggling, inverting and converting method reads or edits. Each pick asks the model for
''' faces and reduces every face to its element ID before toggling. The node, face and geometry-link
''' members of the shared interface give False, zero or an empty list here. DeepCopy records its
''' result so CopyOfMe can later return the latest copy.
''' </summary>
Friend Class ElementSelection
    Implements Lisa8.INamedSelection
    Implements System.Collections.Generic.IEnumerable(Of Integer)


    Public Sub New()
    End Sub

    ''' <summary>
    ''' The dictionary is used as a set: keys are element IDs and the values are never read, so they
    ''' are left as Nothing (zero).
    ''' </summary>
    Private Elements As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Filled only by DeepCopy, so it stays Nothing until a copy is made and then holds the most
    ''' recent copy.
    ''' </summary>
    Private _CopyOfMe As ElementSelection
    ''' <summary>
    ''' Each ID is shifted by elementOffset and nodeOffset is not applied; for example IDs {4, 9}
    ''' with elementOffset 100 become {104, 109}, and the name is copied unchanged.
    ''' </summary>
    Public Function DeepCopy(ByVal nodeOffset As Integer, ByVal elementOffset As Integer) As Lisa8.INamedSelection Implements Lisa8.INamedSelection.DeepCopy
        Dim answer As New ElementSelection
        For Each element As Integer In Elements.Keys
            answer.Elements.Add(element + elementOffset, Nothing)
        Next
        answer._Name = _Name
        _CopyOfMe = answer
        Return answer
    End Function

    ''' <summary>
    ''' Renumbers one element while keeping its membership; nothing changes when oldElemID is
    ''' absent, and newElemID must not already be a key, because Dictionary.Add throws on a
    ''' duplicate key.
    ''' </summary>
    Public Sub ChangeEID(ByVal oldElemID As Integer, ByVal newElemID As Integer) Implements INamedSelection.ChangeEID
        If Elements.Remove(oldElemID) Then
            Elements.Add(newElemID, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' All three enumerators walk the same dictionary keys, so plain, interface and generic For
    ''' Each loops see the same IDs in the same order.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements INamedSelection.GetEnumerator
        Return Elements.Keys.GetEnumerator()
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Elements.Keys.GetEnumerator()
    End Function

    Public Function GetEnumerator2() As System.Collections.Generic.IEnumerator(Of Integer) Implements System.Collections.Generic.IEnumerable(Of Integer).GetEnumerator
        Return Elements.Keys.GetEnumerator()
    End Function

    ''' <summary>
    ''' Only elements are tracked, so node membership always reads False and setting it does
    ''' nothing.
    ''' </summary>
    Private Property ContainsNode(ByVal nodeID As Integer) As Boolean Implements Lisa8.INamedSelection.ContainsNode
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Face membership always reads False here, and setting it is ignored.
    ''' </summary>
    Public Property ContainsFace(ByVal theFace As Lisa8.AFace) As Boolean Implements Lisa8.INamedSelection.ContainsFace
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Setting True adds the ID only when it is absent, so it never throws on a repeat; setting
    ''' False removes it and is harmless when the ID is not present.
    ''' </summary>
    Public Property ContainsElement(ByVal elemID As Integer) As Boolean Implements Lisa8.INamedSelection.ContainsElement
        Get
            Return Elements.ContainsKey(elemID)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                If Not Elements.ContainsKey(elemID) Then
                    Elements.Add(elemID, Nothing)
                End If
            Else
                Elements.Remove(elemID)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Builds the triangles for every visible selected element into a temporary array and loads
    ''' them into a GPU vertex buffer, returning Nothing when no triangle was produced.
    ''' </summary>
    Private Function VertexBuffer(ByVal Model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByVal editingStyle As Boolean) As Microsoft.Xna.Framework.Graphics.VertexBuffer
        Dim elementColor As Integer
        ' One colour is used when drawing in editing style and a different one otherwise; every
        ' face of the selection gets that single colour.
        If editingStyle Then
            elementColor = &HFF0000FF
        Else
            elementColor = &HFFFFFF00
        End If
        ' Scratch array with room for 10001 vertices, filled by the helper calls while renderCount
        ' tracks how many entries are in use.
        Dim render(10000) As Direct3D.VertexPositionNormalColorTexture
        Dim renderCount As Integer = 0
        For Each ElemID As Integer In Elements.Keys
            If Model.element(ElemID).Visible Then
                ' Line elements are drawn through face indices 1, 2 and 3; when face 1 cannot be
                ' made, a wire-frame line is drawn in its place.
                If Model.element(ElemID).Shape = Lisa8.ShapeType.LINE2 Or _
                   Model.element(ElemID).Shape = Lisa8.ShapeType.LINE3 Then
                    If Not ElementFacesForRendering.MakeAnElementFace(Model, ElemID, renderCount, 0, Nothing, Nothing, elementColor, 1, render, False) Then
                        ElementFacesForRendering.MakeWireFrameLineElement(Model, render, renderCount, ElemID, elementColor)
                    End If
                    ElementFacesForRendering.MakeAnElementFace(Model, ElemID, renderCount, 0, Nothing, Nothing, elementColor, 2, render, False)
                    ElementFacesForRendering.MakeAnElementFace(Model, ElemID, renderCount, 0, Nothing, Nothing, elementColor, 3, render, False)
                ElseIf Model.element(ElemID).Shape = Lisa8.ShapeType.LINE3 Then
                Else
                    ' Every other shape contributes all of its faces.
                    For Each FaceID As Integer In Model.element(ElemID).FaceIDs
                        ElementFacesForRendering.MakeAnElementFace(Model, ElemID, renderCount, 0, Nothing, Nothing, elementColor, FaceID, render, False)
                    Next
                End If
            End If
        Next
        ' Trims the array to the vertices actually written; with renderCount 0 the upper bound
        ' becomes -1, which gives an empty array rather than an error.
        ReDim Preserve render(renderCount - 1)

        ' A zero-length array cannot back a vertex buffer, so an empty or invisible selection
        ' yields Nothing instead.
        If render.Length > 0 Then
            VertexBuffer = New Microsoft.Xna.Framework.Graphics.VertexBuffer( _
                xnaDevice, _
                GetType(Direct3D.VertexPositionNormalColorTexture), _
                render.Length, _
                Microsoft.Xna.Framework.Graphics.BufferUsage.None)
            VertexBuffer.SetData(render)
        Else
            VertexBuffer = Nothing
        End If

    End Function


    Public Sub Render(ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal model As ModelData, ByVal editingStyle As Boolean) Implements Lisa8.INamedSelection.Render
        ' Clockwise faces are culled only for this draw, and culling is switched back off
        ' afterwards so later drawing with the same device is not culled.
        xnaDevice.RenderState.CullMode = Microsoft.Xna.Framework.Graphics.CullMode.CullClockwiseFace
        Direct3D.RenderAVertexBuffer(xnaDevice, effect, VertexBuffer(model, xnaDevice, editingStyle), Microsoft.Xna.Framework.Graphics.PrimitiveType.TriangleList, True)
        xnaDevice.RenderState.CullMode = Microsoft.Xna.Framework.Graphics.CullMode.None
    End Sub

    ''' <summary>
    ''' Toggles the element under the point: a selected element is removed and an unselected one is
    ''' added. The result is always an empty string, whether or not anything was hit.
    ''' </summary>
    Public Function ClickOnPoint(ByVal model As ModelData, ByVal X As Single, ByVal Y As Single) As String Implements Lisa8.INamedSelection.ClickOnPoint
        Dim closestFace As Lisa8.AFace = model.PickFaceByPoint(X, Y)
        If Not closestFace.IsNothing Then
            Dim matName As String
            If model.element(closestFace.ElemID).Material.ActualMaterial IsNot Nothing Then
                matName = model.element(closestFace.ElemID).Material.Name
            Else
                matName = ""
            End If
            ContainsElement(closestFace.ElemID) = Not ContainsElement(closestFace.ElemID)
            Return ""
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Right-clicking an already selected element keeps the whole selection so the menu applies to
    ''' it; clicking an unselected element replaces the selection with just that element, and
    ''' clicking empty space clears it.
    ''' </summary>
    Public Sub PickByPointForContextMenu(ByVal model As ModelData, ByVal X As Single, ByVal Y As Single) Implements Lisa8.INamedSelection.PickByPointForContextMenu
        Dim closestFace As AFace = model.PickFaceByPoint(X, Y)
        If Not closestFace.IsNothing Then
            If Not ContainsElement(closestFace.ElemID) Then
                Clear()
                ContainsElement(closestFace.ElemID) = True
            End If
        Else
            Clear()
        End If
    End Sub

    ''' <summary>
    ''' Picked faces are first gathered into a set of element IDs so each element toggles once;
    ''' without this, an element with two faces in the rectangle would toggle in and then straight
    ''' back out.
    ''' </summary>
    Public Sub PickByRectangle(ByVal model As ModelData, ByVal display As ViewSettings, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single) Implements INamedSelection.PickByRectangle
        Dim Elmcs As New Dictionary(Of Integer, Integer)
        Dim aFace As AFace
        For Each aFace In model.PickFacesByShape(X1, Y1, X2, Y2, False)
            Elmcs(aFace.ElemID) = Nothing
        Next
        Dim ElmNu As Integer
        For Each ElmNu In Elmcs.Keys
            ContainsElement(ElmNu) = Not ContainsElement(ElmNu)
        Next
    End Sub

    Public Sub PickByCircle(ByVal model As ModelData, ByVal display As ViewSettings, ByVal X As Single, ByVal Y As Single, ByVal radius As Single) Implements INamedSelection.PickByCircle
        Dim Elmcs As New Dictionary(Of Integer, Integer)
        Dim aFace As AFace
        ' Same de-duplicate-then-toggle path as the rectangle pick, passing the centre and radius
        ' with the circle flag set.
        For Each aFace In model.PickFacesByShape(X, Y, radius, 0, True)
            Elmcs(aFace.ElemID) = Nothing
        Next
        Dim ElmNu As Integer
        For Each ElmNu In Elmcs.Keys
            ContainsElement(ElmNu) = Not ContainsElement(ElmNu)
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing for an empty selection, so no menu appears; otherwise builds mesh,
    ''' component, named-selection, load, delete and property actions that call back into the model.
    ''' </summary>
    Public Function ContextMenu(ByVal model As ModelData) As System.Windows.Forms.ContextMenuStrip Implements INamedSelection.ContextMenu
        If Elements.Count > 0 Then
            Dim theMenu As New System.Windows.Forms.ContextMenuStrip
            Dim menuItem As System.Windows.Forms.ToolStripMenuItem
            menuItem = theMenu.Items.Add("Mesh tools")
            menuItem.DropDown.Items.AddRange(frmModel.MeshToolsMenu(False, False, True).ToArray)
            theMenu.Items.Add( _
                "Add elements to new component", _
                My.Resources.JigsawPiece, _
                AddressOf model.AddSelectedElementsToNewComponent_Click _
                )
            ' Applies to the item just added, so its icon's fuchsia background is drawn as
            ' transparent.
            theMenu.Items(theMenu.Items.Count - 1).ImageTransparentColor = Color.Fuchsia
            theMenu.Items.Add( _
                "Add elements to new named selection", _
                My.Resources.ElementSelection, _
                AddressOf model.CreateFromCurrent_Click _
                )
            theMenu.Items(theMenu.Items.Count - 1).ImageTransparentColor = Color.Fuchsia
            ' The doubled ampersand shows a single "&" in the menu, because a lone ampersand marks
            ' a keyboard mnemonic.
            menuItem = theMenu.Items.Add("Loads && constraints")
            menuItem.DropDownItems.AddRange(model.LoadsAndConstraintsMenu(False, Nothing).ToArray)
            theMenu.Items.Add( _
                "Delete elements", _
                My.Resources.DeleteIcon, _
                AddressOf model.DeleteSelectedThings_Click _
                )
            theMenu.Items(theMenu.Items.Count - 1).ImageTransparentColor = Color.Fuchsia
            theMenu.Items.Add(New ToolStripSeparator)
            theMenu.Items.Add( _
                "Element properties", _
                My.Resources.element_properties, _
                AddressOf model.EditSelectedElementProperties _
                )
            theMenu.Items(theMenu.Items.Count - 1).ImageTransparentColor = Color.Fuchsia
            Return theMenu
        End If
        Return Nothing
    End Function

    Public Sub Clear() Implements Lisa8.INamedSelection.Clear
        Elements.Clear()
    End Sub

    Public Sub Add(ByVal newItem As Object) Implements Lisa8.INamedSelection.Add
        ' Uses the indexer rather than Add, so adding an ID that is already present just
        ' overwrites it instead of throwing.
        Elements.Item(CInt(newItem)) = Nothing
    End Sub

    Public Sub Remove(ByVal item As Object) Implements Lisa8.INamedSelection.Remove
        Elements.Remove(CInt(item))
    End Sub

    ''' <summary>
    ''' Writes an elementselection element carrying the name, with one child element per ID holding
    ''' it in the eid attribute.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter) Implements Lisa8.INamedSelection.WriteLimlFile
        Writer.WriteStartElement("elementselection")
        Writer.WriteAttributeString("name", Name)
        For Each ElmNu As Integer In Elements.Keys
            Writer.WriteStartElement("element")
            Writer.WriteAttributeString("eid", CStr(ElmNu))
            Writer.WriteEndElement()
        Next
        Writer.WriteEndElement()
    End Sub

    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator) Implements Lisa8.INamedSelection.ReadLimlFile
        ' Moves the shared navigator down into the first element child, reads every sibling named
        ' element, then moves back to the parent so the caller's iterator is left where it
        ' started.
        If xpiter.Current.MoveToChild("element", "") Then
            Do
                Me.Add(valint(xpiter.Current.GetAttribute("eid", "")))
            Loop While xpiter.Current.MoveToNext("element", "")
            xpiter.Current.MoveToParent()
        End If
    End Sub

    Private ManagerNodeExpanded As Boolean
    Public Function ManagerTreeNode(ByVal model As ModelData, ByVal theNamedSelections As NamedSelectionCollection) As System.Windows.Forms.TreeNode Implements Lisa8.INamedSelection.ManagerTreeNode
        ' The label shows the name and the count, for example "Supports <3 elements>".
        Dim theNode As ManagerCustomTreeNode = New ManagerCustomTreeNode(Me.Name & " <" & Elements.Count & " elements>", New NamedSelectionOperations(model, theNamedSelections, Me))
        theNode.ImageIndex = 7
        theNode.SelectedImageIndex = 7
        ' Restores the expanded state saved by StoreExpandedState, because the tree node is
        ' rebuilt on each call.
        If ManagerNodeExpanded Then theNode.Expand()
        Return theNode
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean Implements Lisa8.INamedSelection.DoesItNeedToRefreshManager
        Return False
    End Function


    ''' <summary>
    ''' Collects the nodes linked to each selected element, reading link positions 1 through the
    ''' element's EType value.
    ''' </summary>
    Public Function ToNodeSelection(ByVal model As ModelData) As Lisa8.NodeSelection Implements Lisa8.INamedSelection.ToNodeSelection
        Dim theNodeSelection As New NodeSelection
        For Each elementID As Integer In Elements.Keys
            For eNode As Integer = 1 To model.element(elementID).EType
                theNodeSelection.Add(model.element(elementID).Links(eNode))
            Next
        Next
        Return theNodeSelection
    End Function

    ''' <summary>
    ''' Flat elements map to face index 5 and line elements to face index 1; for other elements only
    ''' faces with no adjacent face are kept.
    ''' </summary>
    Public Function ToFaceSelection(ByVal model As ModelData) As Lisa8.FaceSelection Implements Lisa8.INamedSelection.ToFaceSelection
        Dim theFaceSelection As New FaceSelection
        For Each elementID As Integer In Elements.Keys
            If model.element(elementID).IsFlat Then
                theFaceSelection.Add(New Lisa8.AFace(elementID, 5))
            ElseIf model.element(elementID).IsLine Then
                theFaceSelection.Add(New Lisa8.AFace(elementID, 1))
            Else
                For Each face As Integer In model.element(elementID).FaceIDs
                    If model.AdjacentFaces(New Lisa8.AFace(elementID, face)).Count = 0 Then
                        theFaceSelection.Add(New Lisa8.AFace(elementID, face))
                    End If
                Next
            End If
        Next
        Return theFaceSelection
    End Function

    ''' <summary>
    ''' Returns a copy with no offsets, which also updates CopyOfMe.
    ''' </summary>
    Public Function ToElementSelection(ByVal model As ModelData) As Lisa8.ElementSelection Implements INamedSelection.ToElementSelection
        Return CType(Me.DeepCopy(0, 0), ElementSelection)
    End Function

    ''' <summary>
    ''' Toggles every ID from 1 to the model's NEGESGlobal; for example {2} with NEGESGlobal 3
    ''' becomes {1, 3}, and IDs above that range stay as they are.
    ''' </summary>
    Public Sub Invert(ByVal model As ModelData) Implements Lisa8.INamedSelection.Invert
        For elementNumber As Integer = 1 To model.NEGESGlobal
            If Elements.ContainsKey(elementNumber) Then
                Elements.Remove(elementNumber)
            Else
                Elements.Add(elementNumber, Nothing)
            End If
        Next
    End Sub

    Public Sub CopyFaceSelectionsFromPlaneToVolume(ByVal Model As Lisa8.ModelData) Implements Lisa8.INamedSelection.CopyFaceSelectionsFromPlaneToVolume

    End Sub

    Public Property LinkedGeomId() As Integer Implements Lisa8.INamedSelection.LinkedGeomId
        Get
            Return Nothing
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property

    Public Property LinkedSurfaceId() As Integer Implements Lisa8.INamedSelection.LinkedSurfaceId
        Get
            Return Nothing
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements Lisa8.INamedSelection.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub

    ''' <summary>
    ''' Holds no faces, so the enumeration is always empty.
    ''' </summary>
    Public Function Faces() As System.Collections.Generic.IEnumerable(Of Lisa8.AFace) Implements Lisa8.INamedSelection.Faces
        Return New List(Of AFace)
    End Function

    Public ReadOnly Property CopyOfMe() As INamedSelection Implements INamedSelection.CopyOfMe
        Get
            Return _CopyOfMe
        End Get
    End Property

    Private _Name As String
    Public Property Name() As String Implements INamedSelection.Name
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function

    ''' <summary>
    ''' Tests the Elements bit of a flag value, so any combination of types that includes Elements
    ''' matches.
    ''' </summary>
    Public ReadOnly Property MatchesType(ByVal testSelectionType As Lisa8.SelectionType) As Boolean Implements Lisa8.INamedSelection.MatchesType
        Get
            Return Not (testSelectionType And SelectionType.Elements) = 0
        End Get
    End Property

End Class
