Imports System.Xml.XPath
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics

''' <summary>
''' Holds the named selections plus one unnamed current selection, which is what picking acts on.
''' ViewChanges.General asks for a 3D redraw and ViewChanges.Manager asks for a model tree rebuild;
''' most methods set one or both flags.
''' </summary>
Friend Class NamedSelectionCollection
    Public ViewChanges As ViewNotificationType 'public property - other classes can change this
    Private Items As New List(Of INamedSelection)() 'where I store the selections
    ''' <summary>
    ''' This starts as an empty NodeSelection, so it is never Nothing. Changing the type replaces
    ''' the object rather than changing it in place.
    ''' </summary>
    Private CurrentSelection As INamedSelection = New NodeSelection() 'where I store a selection when the user clicks on a model entity (or selects a node range)
    Public ManagerNodeExpanded As Boolean = True 'Am I showing the manager nodes?
    Private _DisplayedNamedSelection As INamedSelection = Nothing 'am I showing one node in particular?

    Public Sub New()
        ViewChanges.General = True
        ViewChanges.Manager = True
    End Sub

    Public Function DeepCopy() As NamedSelectionCollection
        Dim other As New NamedSelectionCollection()
        For Each ptr As INamedSelection In Items
            ' Both offsets are zero, so the copies keep their node and element numbers.
            other.Items.Add(ptr.DeepCopy(0, 0))
        Next
        other.ManagerNodeExpanded = ManagerNodeExpanded
        If _DisplayedNamedSelection IsNot Nothing Then
            ' Delete compares _DisplayedNamedSelection by reference against the items. Here it is
            ' set from CopyOfMe, not from the matching entry in other.Items.
            other._DisplayedNamedSelection = _DisplayedNamedSelection.CopyOfMe
        End If
        ' ViewNotificationType is a Structure, so this copies the two flags and nothing is shared
        ' with the source.
        other.ViewChanges = ViewChanges
        other.CurrentSelection = CurrentSelection.DeepCopy(0, 0)
        Return other
    End Function

    Public Sub MergeFrom(ByVal incomingNamedSelections As NamedSelectionCollection, ByVal nodeOffset As Integer, ByVal elementOffset As Integer, ByVal geometryIdMap As Dictionary(Of Integer, Integer))
        ViewChanges.General = True
        ViewChanges.Manager = True
        'I'm going to loop through all the named selections we're importing.
        'I assume we are going to import them all. There is no conflict resolution - that's already been done at this point.
        For Each newNS As INamedSelection In incomingNamedSelections.Items
            'Make a copy so the nodes/elements get renumbered as we import.
            'Who knows what kind of funky object it is - could be fancy
            Dim newItem As INamedSelection = newNS.DeepCopy(nodeOffset, elementOffset)
            ' A LinkedGeomId of 0 means unlinked. Any positive id must be a key in geometryIdMap,
            ' or the indexer throws KeyNotFoundException.
            If newItem.LinkedGeomId > 0 Then
                newItem.LinkedGeomId = geometryIdMap(newItem.LinkedGeomId)
            End If

            'The new item might get a funky name. It's best to use "Rename" which makes sure the name is unique
            Rename(newItem, newItem.Name)

            'add it to the end
            Items.Add(newItem)
        Next
    End Sub

    ''' <summary>
    ''' The name is made unique before the item is added to Items, so it is only compared against
    ''' the other selections.
    ''' </summary>
    Public Function AddNodeSelection(ByVal newName As String) As INamedSelection
        ViewChanges.General = True
        ViewChanges.Manager = True

        'Make sure the name is unique, and create a new item
        Dim newItem As New NodeSelection()
        'assume this new item is empty, so I don't need to set the "Container" value.
        Rename(newItem, newName)

        'add it to the existing list
        Items.Add(newItem)

        Return newItem
    End Function

    ''' <summary>
    ''' A linkedSurfaceId of 0 leaves the face selection unlinked. ImportCad only refreshes or
    ''' deletes selections whose surface id is above 0.
    ''' </summary>
    Public Function AddFaceSelection(ByVal newName As String, Optional ByVal linkedSurfaceId As Integer = 0) As INamedSelection
        ViewChanges.General = True
        ViewChanges.Manager = True

        'Make sure the name is unique, and create a new item
        Dim newItem As New FaceSelection()
        newItem.Name = newName
        Rename(newItem, newName)
        'assume this new item is empty, so I don't need to set the "Container" value.
        newItem.LinkedSurfaceId = linkedSurfaceId

        'add it to the existing list
        Items.Add(newItem)

        Return newItem
    End Function


    Public Function AddElementSelection(ByVal newName As String) As INamedSelection
        ViewChanges.General = True
        ViewChanges.Manager = True

        'Make sure the name is unique, and create a new item
        Dim newItem As New ElementSelection()
        'assume this new item is empty, so I don't need to set the "Container" value.
        Rename(newItem, newName)

        'add it to the existing list
        Items.Add(newItem)

        Return newItem
    End Function


    ''' <summary>
    ''' Only the redraw flag is set. Element removal does not trigger a model tree rebuild.
    ''' </summary>
    Public Sub RemoveElement(ByVal removingElemID As Integer)
        ViewChanges.General = True
        'loop through all the named slections, and remove them from it
        For Each myElemSelect As INamedSelection In Items
            myElemSelect.ContainsElement(removingElemID) = False
        Next
        'also remove it from the pretend selection.
        CurrentSelection.ContainsElement(removingElemID) = False
    End Sub

    ''' <summary>
    ''' Named selections keep the element. Only the current pick loses it.
    ''' </summary>
    Public Sub RemoveElementCurrent(ByVal removingElemID As Integer)
        ViewChanges.General = True
        CurrentSelection.ContainsElement(removingElemID) = False
        'Don't remove it from any named selections.
    End Sub
    Public Sub RemoveFace(ByVal removingFaceID As AFace)
        ViewChanges.General = True
        'loop through all the named slections, and remove them from it
        For Each myFaceSelect As INamedSelection In Items
            myFaceSelect.ContainsFace(removingFaceID) = False
        Next
        'also remove it from the pretend selection.
        CurrentSelection.ContainsFace(removingFaceID) = False
    End Sub

    Public Sub RemoveNode(ByVal removingNodeID As Integer)
        ViewChanges.General = True
        ViewChanges.Manager = True

        Dim ns As INamedSelection
        For Each ns In Items
            ns(removingNodeID) = False
        Next
        CurrentSelection(removingNodeID) = False
    End Sub

    Public Sub AddNode(ByVal namedSelection As INamedSelection, ByVal nodeId As Integer)
        ViewChanges.General = True
        'I'm not going to validate at the named selection collection level since these
        'changes should be done by a named selection which enforces validation as appropriate
        If namedSelection Is Nothing Then
            ' A missing selection is an error here, unlike AddElement, which falls back to the
            ' current selection.
            Throw New Exception("E123129")
        Else
            namedSelection(nodeId) = True
        End If
    End Sub

    Public Sub AddFace(ByVal namedSelection As INamedSelection, ByVal faceId As AFace)
        ViewChanges.General = True

        'I'm not going to validate at the named selection collection level since these
        'changes should be done by a named selection which enforces validation as appropriate
        If namedSelection Is Nothing Then
            Throw New Exception("E123122")
        Else
            namedSelection.ContainsFace(faceId) = True
        End If
    End Sub

    Public Sub AddElement(ByVal namedSelection As INamedSelection, ByVal elemId As Integer)
        ViewChanges.General = True
        'With no named selection, the element goes into the current selection.
        If namedSelection Is Nothing Then
            CurrentSelection.ContainsElement(elemId) = True
        Else
            namedSelection.ContainsElement(elemId) = True
        End If
    End Sub
    ''' <summary>
    ''' Setting the ids to zero means later ImportCad or DeleteByGeomId calls for this geometry no
    ''' longer touch these selections. The Manager flag is raised only when something matched.
    ''' </summary>
    Public Sub UnlinkGeometry(ByVal geomId As Integer)
        For Each ns As INamedSelection In Items
            If ns.LinkedGeomId = geomId Then
                ViewChanges.Manager = True
                ns.LinkedGeomId = 0
                ns.LinkedSurfaceId = 0
            End If
        Next

    End Sub


    Public Sub Rename(ByVal namedSelection As INamedSelection, ByVal newName As String)
        ViewChanges.Manager = True
        ' Only the names of the other items are compared, so the selection's own old name is
        ' not counted as taken.
        namedSelection.Name = UniqueName(newName, Items.Where(Function(ns) ns IsNot namedSelection).Select(Function(ns) ns.Name).ToList())
    End Sub

    Public Sub ChangeEID(ByVal oldElemID As Integer, ByVal newElemID As Integer)
        ViewChanges.General = True
        'Go through all named selections
        For Each myItem As INamedSelection In Items
            myItem.ChangeEID(oldElemID, newElemID)
        Next
        CurrentSelection.ChangeEID(oldElemID, newElemID)
    End Sub
    ''' <summary>
    ''' The old id is cleared before the new one is set. When oldNodeID equals newNodeID, the node
    ''' stays in the selection.
    ''' </summary>
    Public Sub ChangeNodeID(ByVal oldNodeID As Integer, ByVal newNodeID As Integer)
        ViewChanges.General = True
        'Go through all named selections
        For Each myItem As INamedSelection In Items
            If myItem(oldNodeID) Then
                myItem(oldNodeID) = False
                myItem(newNodeID) = True
            End If
        Next
        If CurrentSelection(oldNodeID) Then
            CurrentSelection(oldNodeID) = False
            CurrentSelection(newNodeID) = True
        End If
    End Sub


    ''' <summary>
    ''' Only the redraw flag matters here. The tree refresh is checked through
    ''' DoesItNeedToRefreshManager.
    ''' </summary>
    Public Function DoesItNeedToRenderGraphics() As Boolean
        'Only notice the general view change
        Return ViewChanges.General
    End Function

    Public Sub RenderCurrentSelection(ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect, ByVal model As ModelData)
        CurrentSelection.Render(xnaDevice, effect, model, True)
        ' Drawing the current selection clears the redraw flag. Named selections are not drawn
        ' here.
        ViewChanges.General = False
    End Sub


    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter)
        For Each namedSelection As INamedSelection In Items
            namedSelection.WriteLimlFile(Writer)
        Next
    End Sub

    ''' <summary>
    ''' Groups are read in the order node, face, element. Each name passes through the Add*Selection
    ''' methods, so duplicate names from the file get made unique. GetAttribute returns an empty
    ''' string when "name" is absent. Each selection's ReadLimlFile must leave xpiter.Current on its
    ''' own element, or MoveToNext cannot find the next sibling.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As XPathNodeIterator)
        'Loop through the node selections
        If xpiter.Current.MoveToChild("nodeselection", "") Then
            Dim newName As String
            Dim newNamedSelection As INamedSelection

            Do
                'I need to figure out the appropriate name for the new named selection
                newName = xpiter.Current.GetAttribute("name", "")

                'create a new node selection
                newNamedSelection = AddNodeSelection(newName)

                'let it handle it's own file
                newNamedSelection.ReadLimlFile(xpiter)
            Loop While xpiter.Current.MoveToNext("nodeselection", "")

            ' This returns to the parent so the next MoveToChild searches the same children.
            xpiter.Current.MoveToParent()

        End If
        If xpiter.Current.MoveToChild("faceselection", "") Then
            Dim newName As String
            Dim newNamedSelection As INamedSelection

            Do
                'I need to figure out the appropriate name for the new named selection
                newName = xpiter.Current.GetAttribute("name", "")

                'create a new face selection
                newNamedSelection = AddFaceSelection(newName)

                'let it handle it's own file
                newNamedSelection.ReadLimlFile(xpiter)
            Loop While xpiter.Current.MoveToNext("faceselection", "")

            xpiter.Current.MoveToParent()

        End If

        If xpiter.Current.MoveToChild("elementselection", "") Then
            Dim newName As String
            Dim newNamedSelection As INamedSelection

            Do
                'I need to figure out the appropriate name for the new named selection
                newName = xpiter.Current.GetAttribute("name", "")

                'create a new element selection
                newNamedSelection = AddElementSelection(newName)

                'let it handle it's own file
                newNamedSelection.ReadLimlFile(xpiter)
            Loop While xpiter.Current.MoveToNext("elementselection", "")

            xpiter.Current.MoveToParent()

        End If

    End Sub

    Public Function ClickOnPoint(ByVal model As ModelData, ByVal X As Single, ByVal Y As Single) As String
        ViewChanges.General = True
        Return CurrentSelection.ClickOnPoint(model, X, Y)
    End Function
    Public Sub PickByPointForContextMenu(ByVal model As ModelData, ByVal X As Single, ByVal Y As Single)
        ViewChanges.General = True
        CurrentSelection.PickByPointForContextMenu(model, X, Y)
    End Sub
    Public Sub PickByRectangle(ByVal model As ModelData, ByVal display As ViewSettings, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)
        ' The corners are normalised to min and max. For example, a drag from (50,80) to (10,20)
        ' passes 10, 20, 50, 80.
        CurrentSelection.PickByRectangle(model, display, Math.Min(X1, X2), Math.Min(Y1, Y2), Math.Max(X1, X2), Math.Max(Y1, Y2))
        ViewChanges.General = True
    End Sub

    Public Sub PickByCircle(ByVal model As ModelData, ByVal display As ViewSettings, ByVal X As Single, ByVal Y As Single, ByVal radius As Single)
        CurrentSelection.PickByCircle(model, display, X, Y, radius)
        ViewChanges.General = True
    End Sub


    ''' <summary>
    ''' The selection is cleared before the type change, so the conversion carries nothing over.
    ''' Elements are numbered from 1 to NEGESGlobal.
    ''' </summary>
    Public Sub SelectElementsInComponent(ByVal model As ModelData, ByVal componentId As Integer)
        ViewChanges.General = True
        CurrentSelection.Clear()
        CurrentType(model) = SelectionType.Elements
        For ElementIndex As Integer = 1 To model.NEGESGlobal
            If model.element(ElementIndex).ComponentId = componentId Then
                CurrentSelection.ContainsElement(ElementIndex) = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing for a solution model, and callers must allow for that.
    ''' </summary>
    Public Function ContextMenu(ByVal model As ModelData) As ContextMenuStrip
        If Not model.IsSolution Then
            Return CurrentSelection.ContextMenu(model)
        End If
        Return Nothing
    End Function
    Public Function CreateFromCurrent(ByVal newName As String) As INamedSelection
        ViewChanges.General = True
        ViewChanges.Manager = True
        'The new item is just a copy of the current selection.
        Dim newItem As INamedSelection = CurrentSelection.DeepCopy(0, 0)

        'The new item might get a funky name. It's best to use "Rename" which makes sure the name is unique
        Rename(newItem, newName)

        'add it to the end
        Items.Add(newItem)

        Return newItem
    End Function

    Public Property DisplayedNamedSelection() As INamedSelection
        Get
            Return _DisplayedNamedSelection
        End Get
        Set(ByVal value As INamedSelection)
            _DisplayedNamedSelection = value
        End Set
    End Property

    Public Sub CopyToCurrent(ByVal namedSelection As INamedSelection)
        'You would copy a node selection to the current selection if you were about to edit it, or you were
        'about to pop up a property window
        ViewChanges.General = True
        ' CreateFromCurrent copies the current selection into Items together with its link ids.
        ' Without zeroing them, a selection made from it would be matched, refilled or deleted by
        ' ImportCad and DeleteByGeomId for that geometry.
        CurrentSelection = namedSelection.DeepCopy(0, 0)
        'you don't want funky linking weird stuff
        CurrentSelection.LinkedGeomId = 0
        CurrentSelection.LinkedSurfaceId = 0
    End Sub
    Public Sub AddCurrentToSelection(ByVal namedSelection As INamedSelection)
        'Only do this if the current selection "CurrentSelection" is the same type as the named selection
        If CurrentSelection.GetType() Is namedSelection.GetType() Then
            ViewChanges.General = True
            ViewChanges.Manager = True
            Dim eNamedSelection As IEnumerator = CurrentSelection.GetEnumerator()
            eNamedSelection.Reset()
            Do While eNamedSelection.MoveNext()
                namedSelection.Add(eNamedSelection.Current)
            Loop
        End If

    End Sub
    Public Sub RemoveCurrentFromSelection(ByVal namedSelection As INamedSelection)
        'Only do this if the current selection "CurrentSelection" is the same type as the named selection
        If CurrentSelection.GetType() Is namedSelection.GetType() Then
            ViewChanges.General = True
            ViewChanges.Manager = True
            Dim eNamedSelection As IEnumerator = CurrentSelection.GetEnumerator()
            eNamedSelection.Reset()
            Do While eNamedSelection.MoveNext()
                namedSelection.Remove(eNamedSelection.Current)
            Loop
        End If
    End Sub


    ''' <summary>
    ''' Returns the first selection with an equal name, or Nothing if there is none.
    ''' </summary>
    Public Function GetByName(ByVal nsName As String) As INamedSelection
        'This function is kind of stupid. It should not be public. 
        'I think it is being used before I really messed around much with passing named selections as the "PreSelected" selection
        For Each selection As INamedSelection In Items
            If selection.Name = nsName Then Return selection
        Next
        Return Nothing
    End Function

    Public Sub Delete(ByVal namedSelection As INamedSelection)
        ViewChanges.General = True
        ViewChanges.Manager = True

        ' The displayed reference is dropped so it cannot point at a removed item. List.Remove
        ' does nothing if the item is absent.
        If _DisplayedNamedSelection Is namedSelection Then
            _DisplayedNamedSelection = Nothing
        End If
        Items.Remove(namedSelection)
    End Sub

    ''' <summary>
    ''' Only named selections are removed. The current selection is left as it is.
    ''' </summary>
    Public Sub Clear()
        _DisplayedNamedSelection = Nothing
        Items.Clear()
        ViewChanges.Manager = True
        ViewChanges.General = True
    End Sub

    ''' <summary>
    ''' Selections holding ifHasNodeID gain addNodeID and keep the old node. The current selection
    ''' is handled by IfHasNodeThenAddNodeCurrent.
    ''' </summary>
    Public Sub IfHasNodeThenAddNode(ByVal ifHasNodeID As Integer, ByVal addNodeID As Integer)
        'Make sure all named selections include the new nodes.
        For Each selection As INamedSelection In Items
            If selection(ifHasNodeID) Then
                ViewChanges.General = True
                selection(addNodeID) = True
            End If
        Next
    End Sub
    Public Sub IfHasFaceThenAddFace(ByVal ifHasFace As AFace, ByVal addFace As AFace)
        'Make sure all named selections include the new faces.
        For Each selection As INamedSelection In Items
            If selection.ContainsFace(ifHasFace) Then
                ViewChanges.General = True
                selection.ContainsFace(addFace) = True
            End If
        Next
    End Sub
    Public Sub IfHasElementThenAddElement(ByVal ifHasElemID As Integer, ByVal addElemID As Integer)
        'Make sure all named selections include the new elements.
        For Each selection As INamedSelection In Items
            If selection.ContainsElement(ifHasElemID) Then
                ViewChanges.General = True
                selection.ContainsElement(addElemID) = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' With move set, the node is transferred to toNodeID instead of being duplicated.
    ''' </summary>
    Public Sub IfHasNodeThenAddNodeCurrent(ByVal fromNodeID As Integer, ByVal toNodeID As Integer, Optional ByVal move As Boolean = False)
        'Make sure current includes new nodes
        If CurrentSelection(fromNodeID) Then
            ViewChanges.General = True
            CurrentSelection(toNodeID) = True
            If move Then
                CurrentSelection(fromNodeID) = False
            End If
        End If
    End Sub
    Public Sub IfHasFaceThenAddFaceCurrent(ByVal fromFaceID As AFace, ByVal toFaceID As AFace, Optional ByVal move As Boolean = False)
        'Make sure current includes new faces.
        If CurrentSelection.ContainsFace(fromFaceID) Then
            ViewChanges.General = True
            CurrentSelection.ContainsFace(toFaceID) = True
            If move Then
                CurrentSelection.ContainsFace(fromFaceID) = False
            End If
        End If
    End Sub
    Public Sub IfHasElementThenAddElementCurrent(ByVal fromElementID As Integer, ByVal toElementID As Integer)
        If CurrentSelection.ContainsElement(fromElementID) Then
            ViewChanges.General = True
            CurrentSelection.ContainsElement(toElementID) = True
        End If
    End Sub
    ''' <summary>
    ''' Returns a new list on each call, so Items can change while a caller loops over the result.
    ''' </summary>
    Public ReadOnly Property Names() As IEnumerable(Of String)
        Get
            'There is no particular reason this property has to be read only
            Dim myList As New List(Of String)()
            For Each ns As INamedSelection In Items
                myList.Add(ns.Name)
            Next
            Return myList
        End Get
    End Property

    Public Function ManagerTreeNode(ByVal theProject As ProjectClass, ByVal model As ModelData) As Windows.Forms.TreeNode
        Dim namedSelectionsTN As New ManagerCustomTreeNode("Named Selections", New NamedSelectionCollectionOperations(theProject, model, Me), 13)
        For Each namedSelection As INamedSelection In Items
            Dim newNode As TreeNode = namedSelection.ManagerTreeNode(model, Me)
            namedSelectionsTN.Nodes.Add(newNode)
        Next
        'Maybe I should do something with expanded states.
        'Perhaps it is better to store the state of the collection node in the NamedSelectionCollection class.
        If ManagerNodeExpanded Then
            namedSelectionsTN.Expand()
        End If
        ' Building the tree clears the Manager flag. The items' own flags are only read, not
        ' cleared.
        ViewChanges.Manager = False
        Return namedSelectionsTN
    End Function

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean)
        'Not really sure why I design it this way - the quick manager class is responsible for controlling this.
        ManagerNodeExpanded = isExpanded
    End Sub

    ''' <summary>
    ''' Every item is asked, and the result is true if any item or this collection needs a tree
    ''' refresh.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean
        'This one isn't in the OneFileMightChange object, because it's only used to refresh the manager.
        Dim result As Boolean
        For Each ns As INamedSelection In Items
            If ns.DoesItNeedToRefreshManager() Then
                result = True
            End If
        Next
        Return result Or ViewChanges.Manager
    End Function

    ''' <summary>
    ''' A Nothing selection gives an empty list. When emptySelectionIsFull is set, an empty
    ''' selection is replaced by an inverted empty NodeSelection. Without convertToNodes, a
    ''' selection that is not a NodeSelection also gives an empty list.
    ''' </summary>
    Public Function NodesInSelection(ByVal model As ModelData, ByVal emptySelectionIsFull As Boolean, ByVal convertToNodes As Boolean, ByVal namedSelection As INamedSelection) As IEnumerable(Of Integer)
        Dim translated As INamedSelection
        If namedSelection IsNot Nothing Then
            translated = namedSelection
            Dim eNamedSelection As IEnumerator = translated.GetEnumerator()
            eNamedSelection.Reset()
            If emptySelectionIsFull And (Not eNamedSelection.MoveNext) Then
                'I'll assume that empty selections represent the whole model if "emptySelectionIsFull"
                translated = New NodeSelection()
                translated.Invert(model)
            End If
            If convertToNodes Then
                Return translated.ToNodeSelection(model)
            ElseIf TypeOf translated Is NodeSelection Then
                Return CType(translated, NodeSelection)
            End If
        End If

        Return New List(Of Integer)()
    End Function
    Public Function FacesInSelection(ByVal namedSelection As INamedSelection) As IEnumerable(Of AFace)
        If namedSelection IsNot Nothing Then
            'I should be able to just get the faces. 
            'There's no real need to convert the selection to a particular type
            Return namedSelection.Faces()
        End If
        Return New List(Of AFace)()
    End Function

    Public Function ElementsInSelection(ByVal model As ModelData, ByVal emptySelectionIsFull As Boolean, ByVal convertToElements As Boolean, ByVal namedSelection As INamedSelection) As IEnumerable(Of Integer)
        If namedSelection IsNot Nothing Then
            'I'll translate to an element selection whenever I ask for elements
            Dim eNamedSelection As IEnumerator = namedSelection.GetEnumerator()
            eNamedSelection.Reset()
            If emptySelectionIsFull And (Not eNamedSelection.MoveNext) Then
                ' The parameter is passed ByVal, so the caller's selection is not replaced.
                namedSelection = New ElementSelection()
                namedSelection.Invert(model)
            End If
            If convertToElements Then
                Return namedSelection.ToElementSelection(model)
            ElseIf TypeOf namedSelection Is ElementSelection Then
                Return CType(namedSelection, ElementSelection)
            End If
        End If
        Return New List(Of Integer)()
    End Function

    Public Function NodesInCurrentSelection(ByVal model As ModelData, ByVal emptySelectionIsFull As Boolean, ByVal convertToNodes As Boolean) As IEnumerable(Of Integer)
        Return NodesInSelection(model, emptySelectionIsFull, convertToNodes, CurrentSelection)
    End Function
    Public Function FacesInCurrentSelection() As IEnumerable(Of AFace)
        Return FacesInSelection(CurrentSelection)
    End Function

    Public Function ElementsInCurrentSelection(ByVal model As ModelData, ByVal emptySelectionIsFull As Boolean, ByVal convertToElements As Boolean, Optional ByVal namedSelection As INamedSelection = Nothing) As IEnumerable(Of Integer)
        Return ElementsInSelection(model, emptySelectionIsFull, convertToElements, CurrentSelection)
    End Function

    ''' <summary>
    ''' This default property reads or sets node membership of the current selection. For example,
    ''' coll(5) = True adds node 5 to the pick.
    ''' </summary>
    Default Public Property CurrentSelectionHasNode(ByVal nodeID As Integer) As Boolean
        Get
            Return CurrentSelection(nodeID)
        End Get
        Set(ByVal value As Boolean)
            CurrentSelection(nodeID) = value
        End Set
    End Property


    Public Sub InvertSelection(ByVal model As ModelData)
        CurrentSelection.Invert(model)
        ViewChanges.General = True
    End Sub


    Public Sub ClearCurrent()
        CurrentSelection.Clear()
        ViewChanges.General = True
    End Sub

    Public Sub RenderControls()
        'This is a kludge. 
        If TypeOf CurrentSelection Is NodeSelection Then
            frmModel.btnSelectFaces.Checked = False
            frmModel.btnSelectElements.Checked = False
            frmModel.btnSelectNodes.Checked = True
            frmModel.mnuSelectNodes.Checked = True
            frmModel.mnuSelectFaces.Checked = False
            frmModel.mnuSelectElements.Checked = False
        End If
        If TypeOf CurrentSelection Is FaceSelection Then
            frmModel.btnSelectNodes.Checked = False
            frmModel.btnSelectElements.Checked = False
            frmModel.btnSelectFaces.Checked = True
            frmModel.mnuSelectNodes.Checked = False
            frmModel.mnuSelectFaces.Checked = True
            frmModel.mnuSelectElements.Checked = False
        End If
        If TypeOf CurrentSelection Is ElementSelection Then
            frmModel.btnSelectNodes.Checked = False
            frmModel.btnSelectFaces.Checked = False
            frmModel.btnSelectElements.Checked = True
            frmModel.mnuSelectNodes.Checked = False
            frmModel.mnuSelectFaces.Checked = False
            frmModel.mnuSelectElements.Checked = True
        End If
    End Sub


    Public Property CurrentType(ByVal model As ModelData) As SelectionType
        Get
            If TypeOf CurrentSelection Is NodeSelection Then
                Return SelectionType.Nodes
            ElseIf TypeOf CurrentSelection Is FaceSelection Then
                Return SelectionType.Faces
            ElseIf TypeOf CurrentSelection Is ElementSelection Then
                Return SelectionType.Elements
            End If
        End Get
        Set(ByVal value As SelectionType)
            ' The current selection is converted to the new type through the model. Any other
            ' value throws.
            Select Case value
                Case SelectionType.Nodes
                    CurrentSelection = CurrentSelection.ToNodeSelection(model)
                Case SelectionType.Faces
                    CurrentSelection = CurrentSelection.ToFaceSelection(model)
                Case SelectionType.Elements
                    CurrentSelection = CurrentSelection.ToElementSelection(model)
                Case Else
                    Throw New Exception("E135982")
            End Select
            ViewChanges.General = True
        End Set
    End Property

    ''' <summary>
    ''' General means the 3D view needs a redraw. Manager means the model tree needs a rebuild.
    ''' </summary>
    Public Structure ViewNotificationType
        Public General As Boolean
        Public Manager As Boolean
    End Structure

    Public Sub CopyFaceSelectionsFromPlaneToVolume(ByVal Model As ModelData)
        For Each item As INamedSelection In Items
            item.CopyFaceSelectionsFromPlaneToVolume(Model)
        Next
    End Sub

    ''' <summary>
    ''' Existing selections are matched by LinkedGeomId and LinkedSurfaceId, not by name, so a
    ''' matched selection keeps its name. Faces are shifted by elemIdOffset and keep their face
    ''' number: with an offset of 100, face (3, 2) becomes (103, 2). A geomId of 0 does nothing.
    ''' </summary>
    Public Sub ImportCad(ByVal newSelections As NamedSelectionCollection, ByVal elemIdOffset As Integer, ByVal geomId As Integer, ByVal model As ModelData)
        'This is a kludge. I can't just replace every named selection with the latest ones
        'because I need to figure out which ones to create and update.
        ViewChanges.General = True
        ViewChanges.Manager = True

        If geomId > 0 Then
            'What I do is loop through all the named selections, by name.

            'Figure out  all the selections which are linked to this geometry
            Dim namedSelectionDictionary As New Dictionary(Of String, Integer)() 'dictionary of names of all the named selections created so far. Actually, I only use it to record names.

            For Each namedSelectionName As String In newSelections.Names
                'find the incoming named selection
                Dim iNamedSelection As INamedSelection = newSelections.GetByName(namedSelectionName)

                'find the surface ID
                Dim surfaceId As Integer = iNamedSelection.LinkedSurfaceId

                'find the selection with the same linked geometry and surface ID
                Dim found As Boolean = False
                Dim newItem As INamedSelection
                For Each mySelection As INamedSelection In Items
                    If mySelection.LinkedGeomId = geomId And mySelection.LinkedSurfaceId = surfaceId Then
                        'found it
                        found = True
                        ' The selection is cleared before refilling, so faces no longer on the CAD
                        ' surface drop out.
                        mySelection.Clear()
                        For Each oldFace As AFace In iNamedSelection
                            mySelection.ContainsFace(New AFace(oldFace.ElemID + elemIdOffset, oldFace.FaceID)) = True
                        Next
                        ' The name is recorded once, even when two incoming selections share a
                        ' surface id that matches one existing selection.
                        namedSelectionDictionary(mySelection.Name) = 0
                    End If
                Next
                If Not found Then
                    'add a new named selection
                    newItem = model.NamedSelections.AddFaceSelection(namedSelectionName)
                    For Each oldFace As AFace In iNamedSelection
                        Me.AddFace(newItem, New AFace(oldFace.ElemID + elemIdOffset, oldFace.FaceID))
                    Next
                    newItem.LinkedGeomId = geomId
                    newItem.LinkedSurfaceId = surfaceId
                    ' The name recorded is the one after Rename, so the deletion pass below keeps
                    ' the new item.
                    namedSelectionDictionary.Add(newItem.Name, 0)
                End If
            Next

            'I may have to delete some named selections if they're no longer around.
            'loop through all the named selections
            Dim pendingDeleteList As New List(Of INamedSelection)()
            For Each mySelection As INamedSelection In Items
                ' Selections linked to the geometry with a surface id of 0 are never deleted here,
                ' only those tied to a surface that was not in this import.
                If mySelection.LinkedGeomId = geomId And mySelection.LinkedSurfaceId > 0 And Not namedSelectionDictionary.ContainsKey(mySelection.Name) Then
                    pendingDeleteList.Add(mySelection)
                End If
            Next

            'delete the ones that are no longer being used.
            For Each mySelection As INamedSelection In pendingDeleteList
                model.DeleteNamedSelection(mySelection)
            Next
        End If
    End Sub
    Public Sub DeleteByGeomId(ByVal geomId As Integer, ByVal model As ModelData)
        ViewChanges.General = True
        ViewChanges.Manager = True

        ' A geomId of 0 would match every unlinked selection, so it is ignored.
        If geomId > 0 Then
            'Make a list of all the selections to delete
            Dim pendingDeleteList As New List(Of INamedSelection)()
            For Each mySelection As INamedSelection In Items
                If mySelection.LinkedGeomId = geomId Then
                    pendingDeleteList.Add(mySelection)
                End If
            Next

            'delete all of them
            For Each mySelection As INamedSelection In pendingDeleteList
                model.DeleteNamedSelection(mySelection)
            Next
        End If

    End Sub

    Public Sub PopulateComboBox(ByVal target As ComboBox, ByVal selectedSelection As INamedSelection, ByVal allowedTypes As SelectionType)
        target.SuspendLayout()

        target.Items.Clear()
        If CurrentSelection.MatchesType(allowedTypes) Then
            target.Items.Add(New NamedSelectionProvider(Me))
        End If
        Dim foundIndex As Integer
        For Each ns As INamedSelection In Items
            foundIndex = target.Items.Add(New NamedSelectionProvider(ns))
            If ns Is selectedSelection Then
                target.SelectedIndex = foundIndex
            End If
        Next


        If selectedSelection Is Nothing Then
            If CurrentSelection.MatchesType(allowedTypes) Then
                target.SelectedIndex = 0
            Else
                target.SelectedIndex = target.Items.Add(New NamedSelectionProvider())
            End If
        End If
        target.ResumeLayout()
    End Sub

End Class
