''' <summary>
''' Backs one material node in the manager tree. Each action that changes the material first records
''' an undo snapshot through CommonCode.Project.SaveForUndo and then redraws every view with
''' RefreshAll, so a single undo step reverses the whole action.
''' </summary>
Friend Class MaterialOperations
    Implements IManagerNodeOperations

    Private Model As ModelData
    Private Materials As MaterialCollection
    ''' <summary>
    ''' The material this node stands for. The collection it belongs to is kept separately so that
    ''' Rename_Click can pass it to Material.Rename together with the new name.
    ''' </summary>
    Private Material As MaterialProperties

    Sub New(ByVal model As ModelData, ByVal materials As MaterialCollection, ByVal material As MaterialProperties)
        Me.Model = model
        Me.Materials = materials
        Me.Material = material
    End Sub

    ''' <summary>
    ''' Builds a new strip on every call, so the menu reflects the model at the moment it is opened.
    ''' SetLastMenuItemToDefault is called directly after Edit is added, while Edit is still the
    ''' last item, which makes Edit the default entry.
    ''' </summary>
    Public Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim ContextMenuStrip = New ContextMenuStrip()
        ContextMenuStrip.Items.Add("Edit", Nothing, AddressOf Edit_Click)
        ManagerCustomTreeNode.SetLastMenuItemToDefault(ContextMenuStrip)
        ContextMenuStrip.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)
        ContextMenuStrip.Items.Add("Rename", Nothing, AddressOf Rename_Click)
        Return ContextMenuStrip
    End Function

    Public Sub Activate() Implements IManagerNodeOperations.Activate
        'nothing to activate
    End Sub

    ''' <summary>
    ''' The undo snapshot is taken before the editor opens, so it holds the state from before the
    ''' edit whatever the user does in the dialog.
    ''' </summary>
    Sub Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        Material.EditUI()
        CommonCode.WindowView.RefreshAll()
    End Sub

    Sub Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        Model.DeleteMaterial(Material)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub Rename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' InputBox returns an empty string when the user cancels. Both a cancel and an unchanged
        ' name skip the whole block, so no undo snapshot is recorded. For example, if the name is
        ' "Steel" and the user presses OK without editing it, s equals Material.Name and nothing
        ' happens.
        Dim s = InputBox("Name", "Rename Material", Material.Name)
        If Not String.IsNullOrEmpty(s) And s <> Material.Name Then
            CommonCode.Project.SaveForUndo()
            Material.Rename(s, Materials)
            CommonCode.WindowView.RefreshAll()
        End If
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        'nothing to store
    End Sub
End Class

''' <summary>
''' Backs the node that groups all components. While the model shows a solution its menu is empty;
''' otherwise it offers to build a new component from the selected elements.
''' </summary>
Friend Class ComponentCollectionOperations
    Implements IManagerNodeOperations

    Private Model As ModelData
    Private Components As ComponentCollection
    Private _Project As ProjectClass


    Sub New(ByVal project As ProjectClass, ByVal model As ModelData, ByVal components As ComponentCollection)
        Me.Model = model
        Me.Components = components
        _Project = project
    End Sub

    ''' <summary>
    ''' Besides marking the components node active, this switches the project into post-processing
    ''' mode exactly when the model is a solution.
    ''' </summary>
    Public Sub Activate() Implements IManagerNodeOperations.Activate
        Model.ActivateComponentsNode()
        _Project.IsPostPro = Model.IsSolution
    End Sub

    ''' <summary>
    ''' The single possible item is added at index 0, so Items(0) below always refers to it. It is
    ''' greyed out rather than hidden when nothing is selected.
    ''' </summary>
    Public Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim ContextMenuStrip = New ContextMenuStrip()
        If Not Model.IsSolution Then
            ContextMenuStrip.Items.Add("Add selected elements to new component", My.Resources.JigsawPiece, AddressOf Model.AddSelectedElementsToNewComponent_Click)
            If Model.SelectedElements(False, False).Count = 0 Then ContextMenuStrip.Items(0).Enabled = False
        End If
        Return ContextMenuStrip
    End Function

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        Components.StoreExpandedState(isExpanded)
    End Sub
End Class

''' <summary>
''' Backs the node of one component. It moves selected elements in and out of the component and sets
''' its visibility, colour and material. It can also delete and rename the component.
''' </summary>
Friend Class ComponentOperations
    Implements IManagerNodeOperations

    Private Model As ModelData
    Private Component As Component
    ''' <summary>
    ''' The component number used in element assignments. Number 0 acts as the fallback: removed
    ''' elements are reassigned to it, and component 0 itself cannot be deleted and has nothing that
    ''' can be removed from it.
    ''' </summary>
    Private ComponentId As Integer
    Private Components As ComponentCollection

    Sub New(ByVal model As ModelData, ByVal components As ComponentCollection, ByVal componentId As Integer, ByVal component As Component)
        Me.Model = model
        Me.Components = components
        Me.ComponentId = componentId
        Me.Component = component
    End Sub

    ''' <summary>
    ''' The menu is addressed by fixed indices, so the insertion order matters. In a solution only
    ''' Visible exists, at index 0. Otherwise the layout is 0 Add, 1 Remove, 2 separator, 3 Visible,
    ''' 4 Color, 5 Assign material, 6 Assign new material, 7 Delete, 8 Rename. Inserting an item
    ''' earlier would shift every index used below.
    ''' </summary>
    Public Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim ContextMenuStrip = New ContextMenuStrip()
        If Model.IsSolution Then
            ContextMenuStrip.Items.Add(New ToolStripMenuItem("Visible", Nothing, AddressOf Visible_Click))
            CType(ContextMenuStrip.Items(0), ToolStripMenuItem).Checked = Component.Visible
        Else
            ContextMenuStrip.Items.Add("Add elements", Nothing, AddressOf AddElements_Click)
            ContextMenuStrip.Items.Add("Remove elements", Nothing, AddressOf RemoveElements_Click)
            If Model.SelectedElements(False, False).Count = 0 Then
                ContextMenuStrip.Items(0).Enabled = False
                ContextMenuStrip.Items(1).Enabled = False
            End If
            ' Removing elements from component 0 would only reassign them to 0 again, so the item
            ' is disabled for that component.
            If ComponentId = 0 Then ContextMenuStrip.Items(1).Enabled = False
            ContextMenuStrip.Items.Add(New ToolStripSeparator())
            ContextMenuStrip.Items.Add(New ToolStripMenuItem("Visible", Nothing, AddressOf Visible_Click))
            CType(ContextMenuStrip.Items(3), ToolStripMenuItem).Checked = Component.Visible
            ContextMenuStrip.Items.Add("Color", Nothing, AddressOf SetColor_Click)
            ContextMenuStrip.Items.Add("Assign material", Nothing, AddressOf Material_Click)
            ' Assigning an existing material needs at least one material to exist. Assign new
            ' material at index 6 stays enabled because it creates one.
            If Model.Materials.IsEmpty Then ContextMenuStrip.Items(5).Enabled = False
            ContextMenuStrip.Items.Add("Assign new material", Nothing, AddressOf NewMaterial_Click)
            ContextMenuStrip.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)
            ' Component 0 is the fallback that removed elements go to, so it cannot be deleted.
            If ComponentId = 0 Then ContextMenuStrip.Items(7).Enabled = False
            ContextMenuStrip.Items.Add("Rename", Nothing, AddressOf Rename_Click)
        End If
        Return ContextMenuStrip
    End Function

    Public Sub Activate() Implements IManagerNodeOperations.Activate
        ' Activating the node selects the component's elements through the named-selection
        ' collection before the components node is marked active.
        Model.NamedSelections.SelectElementsInComponent(Model, ComponentId)
        Model.ActivateComponentsNode()
    End Sub

    ''' <summary>
    ''' Uses the colour dialog held on frmModel. The undo snapshot and the colour change happen only
    ''' when the dialog returns OK, so a cancelled dialog leaves no undo step.
    ''' </summary>
    Private Sub SetColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If frmModel.CommonDialog1Color.ShowDialog = DialogResult.OK Then
            CommonCode.Project.SaveForUndo()
            Component.Color = frmModel.CommonDialog1Color.Color
            CommonCode.WindowView.RefreshAll()
        End If
    End Sub

    Private Sub SelectElements_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Model.NamedSelections.SelectElementsInComponent(Model, ComponentId)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub AddElements_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        ' Each selected element is assigned to this component, whatever component it belonged to
        ' before.
        For Each i In Model.SelectedElements(False, False)
            Model.SetElementComponent(i, ComponentId)
        Next
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub RemoveElements_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        For Each i In Model.SelectedElements(False, False)
            ' Only elements that currently belong to this component go back to component 0. For
            ' example, if the selection holds elements of components 2 and 3 and this is component
            ' 2, the component-3 elements are left unchanged.
            If Model.element(i).ComponentId = ComponentId Then Model.SetElementComponent(i, 0)
        Next
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub Material_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        Component.ChangeMaterialUI(Model.Materials)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub NewMaterial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        ' The new material is created with an empty name and assigned to the component before its
        ' editor opens. EditUI's result is not checked, so the material and the assignment remain
        ' whatever the user does in the editor.
        Dim Material = Model.Materials.Add("")
        Component.Material = Material
        Material.EditUI()
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub Visible_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' This toggle calls no SaveForUndo, unlike the other actions in this class.
        Component.Visible = Not Component.Visible
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        Model.DeleteComponent(ComponentId)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub Rename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Follows the same rule as the material rename: cancel or an unchanged name does nothing.
        ' The rename itself goes through the component collection rather than the component.
        Dim s = InputBox("Name", "Rename component", Component.Name)
        If Not String.IsNullOrEmpty(s) And s <> Component.Name Then
            CommonCode.Project.SaveForUndo()
            Components.Rename(Component, s)
            CommonCode.WindowView.RefreshAll()
        End If
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        Component.StoreExpandedState(isExpanded)
    End Sub
End Class

''' <summary>
''' Backs the node that holds all named selections. It creates node, face or element selections
''' pre-filled with whatever is currently selected.
''' </summary>
Friend Class NamedSelectionCollectionOperations
    Implements IManagerNodeOperations

    Private Model As ModelData
    Private NamedSelections As NamedSelectionCollection
    Private _Project As ProjectClass

    Sub New(ByVal project As ProjectClass, ByVal model As ModelData, ByVal namedSelections As NamedSelectionCollection)
        Me.Model = model
        Me.NamedSelections = namedSelections
        _Project = project
    End Sub

    Public Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim ContextMenuStrip = New ContextMenuStrip()
        ContextMenuStrip.Items.Add("New node selection", Nothing, AddressOf NewNodeSelection_Click)
        ContextMenuStrip.Items.Add("New face selection", Nothing, AddressOf NewFaceSelection_Click)
        ContextMenuStrip.Items.Add("New element selection", Nothing, AddressOf NewElementSelection_Click)
        Return ContextMenuStrip
    End Function

    Public Sub Activate() Implements IManagerNodeOperations.Activate
        ' Clears the active state of every node and sets post-processing mode from whether the
        ' model is a solution.
        Model.DeActivateAllNodes()
        _Project.IsPostPro = Model.IsSolution
    End Sub

    Public Sub NewNodeSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        ' The selection must exist before the current selection can be copied into it, so creating
        ' it comes first. The default name is passed as given for each kind of selection.
        Dim NamedSelection = NamedSelections.AddNodeSelection("Node Selection")
        NamedSelections.AddCurrentToSelection(NamedSelection)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Public Sub NewFaceSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        ' Face selections take an extra argument of 0 in addition to the default name.
        Dim NamedSelection = NamedSelections.AddFaceSelection("Face Selection", 0)
        NamedSelections.AddCurrentToSelection(NamedSelection)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Public Sub NewElementSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        Dim NamedSelection = NamedSelections.AddElementSelection("Element Selection")
        NamedSelections.AddCurrentToSelection(NamedSelection)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        NamedSelections.StoreExpandedState(isExpanded)
    End Sub
End Class

''' <summary>
''' Backs one named selection. It adds the current selection to it or removes the current selection
''' from it, builds a submenu of loads and constraints aimed at it, and deletes or renames it.
''' </summary>
Friend Class NamedSelectionOperations
    Implements IManagerNodeOperations

    Private Model As ModelData
    Private NamedSelections As NamedSelectionCollection
    Private NamedSelection As INamedSelection

    Sub New(ByVal model As ModelData, ByVal namedSelections As NamedSelectionCollection, ByVal namedSelection As INamedSelection)
        Me.Model = model
        Me.NamedSelections = namedSelections
        Me.NamedSelection = namedSelection
    End Sub

    Public Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim ContextMenuStrip = New ContextMenuStrip()
        ContextMenuStrip.Items.Add("Add items", Nothing, AddressOf AddCurrent_Click)
        ContextMenuStrip.Items.Add("Remove items", Nothing, AddressOf RemoveCurrent_Click)
        ' Items.Add with only a text creates a menu item, which is why the cast to
        ' ToolStripMenuItem holds. The doubled "&&" shows a literal ampersand, because a single
        ' one would mark a keyboard mnemonic.
        Dim NewLoadsAndConstraints = CType(ContextMenuStrip.Items.Add("New loads && constraints"), ToolStripMenuItem)
        ' The submenu comes from the same model method the loads node uses, but here it is called
        ' with False and this selection, not True and Nothing, so the entries it builds are tied
        ' to this selection.
        NewLoadsAndConstraints.DropDownItems.AddRange(Model.LoadsAndConstraintsMenu(False, NamedSelection).ToArray)
        ContextMenuStrip.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)
        ContextMenuStrip.Items.Add("Rename", Nothing, AddressOf Rename_Click)
        Return ContextMenuStrip
    End Function

    Public Sub Activate() Implements IManagerNodeOperations.Activate
        ' Activation makes this the displayed selection and copies its members into the current
        ' selection, so actions taken afterwards act on its items.
        NamedSelections.DisplayedNamedSelection = NamedSelection
        NamedSelections.CopyToCurrent(NamedSelection)
        Model.ActivateNamedSelectionsNode()
    End Sub

    Private Sub Select_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        NamedSelections.CopyToCurrent(NamedSelection)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub AddCurrent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        NamedSelections.AddCurrentToSelection(NamedSelection)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub RemoveCurrent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        NamedSelections.RemoveCurrentFromSelection(NamedSelection)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        Model.DeleteNamedSelection(NamedSelection)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub Rename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Unlike the material and component renames, the undo snapshot is taken before the rename
        ' dialog opens, so it is recorded even when the dialog makes no change.
        CommonCode.Project.SaveForUndo()
        Model.RenameNamedSelectionUI(NamedSelection)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        NamedSelection.StoreExpandedState(isExpanded)
    End Sub
End Class

''' <summary>
''' Backs the initial-conditions node. It creates temperature entries either as a selection property
''' or as values on the selected nodes, and can copy temperatures from the solution model.
''' </summary>
Friend Class InitialConditionsOperations
    Implements IManagerNodeOperations

    Private Model As ModelData
    Private _Project As ProjectClass
    Private InitialConditions As InitialConditionsCollection

    Sub New(ByVal project As ProjectClass, ByVal model As ModelData, ByVal initialConditions As InitialConditionsCollection)
        Me.Model = model
        _Project = project
        Me.InitialConditions = initialConditions
    End Sub

    Public Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim ContextMenuStrip = New ContextMenuStrip()
        ' The item's Tag carries the default name, which NewSelectionProperty_Click matches in its
        ' Select Case to decide what to create.
        Dim NewLoad = CType(ContextMenuStrip.Items.Add("New " & spTemperature.DefaultNameShared, Nothing, AddressOf NewSelectionProperty_Click), ToolStripMenuItem)
        NewLoad.Tag = spTemperature.DefaultNameShared

        Dim Type = PointLoadType.Temperature
        ' The per-node temperature entry appears only when the model rates that node property as
        ' USEFUL. It is disabled while no nodes are selected.
        If Model.ValidityNodeProp(Type) = VALID.USEFUL Then
            NewLoad = CType(ContextMenuStrip.Items.Add("New " & NodePropertyCollection.APointLoad.TypeToTypeName(Type) & " on selected nodes", Nothing, AddressOf NewNodeProperty_Click), ToolStripMenuItem)
            ' Here the Tag holds the PointLoadType itself, not a name. NewNodeProperty_Click reads
            ' it back as that type.
            NewLoad.Tag = Type
            NewLoad.Enabled = (Model.SelectedNodes(False, False).Count > 0)
        End If
        ContextMenuStrip.Items.Add("Transfer temperatures from solution", Nothing, AddressOf CopyTemperatures_Click)
        Return ContextMenuStrip
    End Function

    Public Sub Activate() Implements IManagerNodeOperations.Activate
        Model.ActivateInitialConditionsNode()
        ' Passes PointLoadType.Invalid and Nothing, so no particular node property type or
        ' selection property is named while the collection node is active.
        InitialConditions.NodeProperties.Activate(PointLoadType.Invalid)
        InitialConditions.SelectionProperties.Activate(Nothing)
        _Project.IsPostPro = Model.IsSolution
    End Sub

    Public Sub NewSelectionProperty_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim PopupName As String = CType(CType(sender, ToolStripItem).Tag, String)
        CommonCode.Project.SaveForUndo()
        Dim SelectionProperty As ISelectionProperty = Nothing
        ' Only the temperature name is handled. Any other Tag value leaves SelectionProperty as
        ' Nothing.
        Select Case PopupName
            Case spTemperature.DefaultNameShared
                SelectionProperty = New spTemperature(Nothing)
        End Select
        ' The property is added first and then edited. If the editor returns False, the entry just
        ' added is deleted again, while the undo snapshot from above stays recorded. If Add
        ' returns False, the editor is never opened. Initial conditions always pass False as the
        ' first EditUI argument.
        Dim AddOK As Boolean = InitialConditions.SelectionProperties.Add(SelectionProperty)
        If AddOK And Not SelectionProperty.EditUI(False, Model.NamedSelections) Then
            InitialConditions.SelectionProperties.Delete(SelectionProperty)
        End If
        CommonCode.WindowView.RefreshAll()
    End Sub

    Public Sub NewNodeProperty_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The default answer is "0", and an empty result means the user cancelled. For example,
        ' entering "25" with three nodes selected stores valdbl("25") under each node and the
        ' Tag's type through the InitialConditions indexer.
        Dim ans As String = InputBox("Value", , "0")
        If ans <> "" Then
            CommonCode.Project.SaveForUndo()
            For Each i In Model.SelectedNodes(False, False)
                ' Tag is read through a late-bound Object cast and converted to the PointLoadType
                ' stored by GetMenu.
                InitialConditions(i, CType(CType(sender, Object).Tag, PointLoadType)) = valdbl(ans)
            Next
            CommonCode.WindowView.RefreshAll()
        End If
    End Sub

    Public Sub CopyTemperatures_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        ' The snapshot is taken before the copy, so a failed transfer still leaves an undo step. A
        ' False result is reported as a node-count mismatch between the model and
        ' _Project.GPHModel.
        If Not InitialConditions.NodeProperties.CopyTemperatureFromSolution(Model, _Project.GPHModel) Then MsgBox("Error: The model and solution have different numbers of nodes. Cannot transfer values.")
        CommonCode.WindowView.RefreshAll()
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        InitialConditions.StoreExpandedState(isExpanded)
    End Sub
End Class

''' <summary>
''' Backs the loads-and-constraints node. Its menu collects every kind of load or constraint the
''' current analysis type allows, and each New handler creates the object and then opens its editor.
''' </summary>
Friend Class LoadsAndConstraintsOperations
    Implements IManagerNodeOperations

    Private Model As ModelData
    Private LoadCases As LoadCaseCollection
    Private _Project As ProjectClass
    Private NodeProperties As NodePropertyCollection

    Sub New(ByVal project As ProjectClass, ByVal model As ModelData, ByVal loadCases As LoadCaseCollection, ByVal nodeProperties As NodePropertyCollection)
        Me.Model = model
        Me.LoadCases = loadCases
        _Project = project
        Me.NodeProperties = nodeProperties
    End Sub

    ''' <summary>
    ''' The menu is built in groups: node load types from the model, transfer actions, selection
    ''' properties, coupled DOF, gravity and centrifugal force, then load cases after a separator.
    ''' Each entry after the first group appears only if its validity check passes for the model's
    ''' analysis type.
    ''' </summary>
    Public Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim ContextMenuStrip = New ContextMenuStrip()
        Dim NewLoad As ToolStripMenuItem
        Dim strNew = "New "

        'all node load types
        ContextMenuStrip.Items.AddRange(Model.LoadsAndConstraintsMenu(True, Nothing).ToArray)
        If Model.ValidityNodeProp(PointLoadType.Temperature) = VALID.USEFUL Then
            ContextMenuStrip.Items.Add("Transfer temperatures from solution", Nothing, AddressOf CopyTemperatures_Click)
        End If
        ' The start-velocity transfer is offered when either the X or the Y start velocity is
        ' USEFUL.
        If Model.ValidityNodeProp(PointLoadType.StartVelX) = VALID.USEFUL Or Model.ValidityNodeProp(PointLoadType.StartVelY) = VALID.USEFUL Then
            ContextMenuStrip.Items.Add("Transfer start velocities from solution", Nothing, AddressOf CopyStartVel_Click)
        End If

        'selection properties:
        If spThermalStrain.ValidityAnalysisType(Model.AnalysisType) Then
            NewLoad = CType(ContextMenuStrip.Items.Add(strNew & spThermalStrain.DefaultNameShared, Nothing, AddressOf NewSelectionProperty_Click), ToolStripMenuItem)
            NewLoad.Tag = spThermalStrain.DefaultNameShared
        End If
        If spCyclicSymmetry.ValidityAnalysisType(Model.AnalysisType) Then
            NewLoad = CType(ContextMenuStrip.Items.Add(strNew & spCyclicSymmetry.DefaultNameShared, Nothing, AddressOf NewSelectionProperty_Click), ToolStripMenuItem)
            NewLoad.Tag = spCyclicSymmetry.DefaultNameShared
        End If
        If spStressStiffening.ValidityAnalysisType(Model.AnalysisType) Then
            NewLoad = CType(ContextMenuStrip.Items.Add(strNew & spStressStiffening.DefaultNameShared, Nothing, AddressOf NewSelectionProperty_Click), ToolStripMenuItem)
            NewLoad.Tag = spStressStiffening.DefaultNameShared
        End If
        If spTensionPerLength.ValidityAnalysisType(Model.AnalysisType) Then
            NewLoad = CType(ContextMenuStrip.Items.Add(strNew & spTensionPerLength.DefaultNameShared, Nothing, AddressOf NewSelectionProperty_Click), ToolStripMenuItem)
            NewLoad.Tag = spTensionPerLength.DefaultNameShared
        End If

        'other Loads_Constraints:
        If CoupledDofCollection.ValidityAnalysisType(Model.AnalysisType) Then
            ContextMenuStrip.Items.Add(strNew & "coupled DOF", Nothing, AddressOf NewCoupledDOF_Click)
        End If
        If GravityLoad.ValidityAnalysisType(Model.AnalysisType) Then
            ContextMenuStrip.Items.Add(strNew & "gravity", Nothing, AddressOf NewGravity_Click)
        End If
        If CentrifugalLoad.ValidityAnalysisType(Model.AnalysisType) Then
            ContextMenuStrip.Items.Add(strNew & "centrifugal force", Nothing, AddressOf NewCentrifugal_Click)
        End If

        'Loadcases
        If Model.ValidityGlobal(PropID.LoadCases, Nothing) = VALID.USEFUL Then
            ContextMenuStrip.Items.Add(New ToolStripSeparator())
            ContextMenuStrip.Items.Add("New load case", Nothing, AddressOf NewLoadCase_Click)
        End If

        Return ContextMenuStrip
    End Function

    Public Sub Activate() Implements IManagerNodeOperations.Activate
        ' Clears the active node-property type and the active selection property before marking
        ' the loads node active and setting post-processing mode.
        NodeProperties.Activate(PointLoadType.Invalid)
        Model.SelectionProperties.Activate(Nothing)
        Model.ActivateLoadsNode()
        _Project.IsPostPro = Model.IsSolution
    End Sub

    Sub NewLoadCase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        LoadCases.Add("Load Case")
        CommonCode.WindowView.RefreshAll()
    End Sub

    Sub NewCoupledDOF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        Model.CoupledDOFs.AddUI(Model)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Sub NewGravity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        ' NewGravity reports whether a gravity load was created. The editor runs only in that
        ' case, and a False result from the editor removes the load again.
        Dim OK = Model.NewGravity()
        If OK And Not Model.Gravity.Edit_Click(Nothing, Nothing) Then
            Model.DeleteGravityLoad()  'user clicked Cancel
        End If
        CommonCode.WindowView.RefreshAll()
    End Sub

    Sub NewCentrifugal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        ' Same pattern as gravity: create, edit, and delete again when the editor returns False.
        Dim OK = Model.NewCentrifugalForce()
        If OK And Not Model.CentrifugalForce.Edit_Click(Nothing, Nothing) Then
            Model.DeleteCentrifugalForce() 'user clicked Cancel
        End If
        CommonCode.WindowView.RefreshAll()
    End Sub

    Public Sub NewSelectionProperty_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The Tag set in GetMenu is the default name of one of the four property types, and it
        ' selects which one is constructed.
        Dim PopupName As String = CType(CType(sender, ToolStripItem).Tag, String)
        CommonCode.Project.SaveForUndo()
        Dim SelectionProperty As ISelectionProperty = Nothing
        Select Case PopupName
            Case spThermalStrain.DefaultNameShared
                SelectionProperty = New spThermalStrain()
            Case spCyclicSymmetry.DefaultNameShared
                SelectionProperty = New spCyclicSymmetry()
            Case spStressStiffening.DefaultNameShared
                SelectionProperty = New spStressStiffening()
            Case spTensionPerLength.DefaultNameShared
                SelectionProperty = New spTensionPerLength()
        End Select
        Dim AddOK As Boolean = Model.SelectionProperties.Add(SelectionProperty)
        ' Passes Model.HasTime as the time-dependence flag, whereas initial conditions always pass
        ' False. A False result from the editor removes the property that was just added.
        If AddOK And Not SelectionProperty.EditUI(Model.HasTime, Model.NamedSelections) Then
            Model.SelectionProperties.Delete(SelectionProperty)
        End If
        CommonCode.WindowView.RefreshAll()
    End Sub

    Sub CopyTemperatures_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        ' Returns False when the transfer cannot be done, which the message attributes to
        ' differing node counts. The undo snapshot is already recorded at that point.
        If Not NodeProperties.CopyTemperatureFromSolution(Model, _Project.GPHModel) Then
            MsgBox("Error: The model and solution have different numbers of nodes. Cannot transfer values.")
        End If
        CommonCode.WindowView.RefreshAll()
    End Sub

    Sub CopyStartVel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        If Not NodeProperties.CopyStartVelFromSolution(Model, _Project.GPHModel) Then
            MsgBox("Error: The model and solution have different numbers of nodes. Cannot transfer values.")
        End If
        CommonCode.WindowView.RefreshAll()
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        ' This node keeps its expanded state on the model itself, not on a collection.
        Model.ManagerLoadsNodeExpanded = isExpanded
    End Sub
End Class

''' <summary>
''' Backs the node of one node-property type. It edits the properties of the selected nodes in a
''' grid dialog and deletes this type from the selected nodes.
''' </summary>
Friend Class NodePropertyOperations
    Implements IManagerNodeOperations

    Private Model As ModelData
    Private NodeProperties As NodePropertyCollection
    ''' <summary>
    ''' The load type this node handles. It is used to activate the type and to limit deletions to
    ''' that type.
    ''' </summary>
    Private NodePropertyType As PointLoadType

    Sub New(ByVal model As ModelData, ByVal nodeProperties As NodePropertyCollection, ByVal type As PointLoadType)
        Me.Model = model
        Me.NodeProperties = nodeProperties
        Me.NodePropertyType = type
    End Sub

    Public Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim ContextMenuStrip = New ContextMenuStrip()
        ContextMenuStrip.Items.Add("Edit", Nothing, AddressOf EditAllNodeLoads_Click)
        ManagerCustomTreeNode.SetLastMenuItemToDefault(ContextMenuStrip)
        ContextMenuStrip.Items.Add("Delete from selected nodes", My.Resources.DeleteIcon, AddressOf Delete_Click)
        Return ContextMenuStrip
    End Function

    Private Sub EditAllNodeLoads_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        ' The dialog receives the editing rows for the selected nodes and the three column
        ' headers. Using disposes the form after it closes. The snapshot is taken before the
        ' dialog and the views refresh afterwards, whatever the dialog's result.
        Using f As New frmSubObjectLoads
        f.Setup(NodeProperties.GetEditingRows(Nothing, Model.SelectedNodes(False, False)), "Node Loads & Constraints", New String() {"Type", "Node", "Value"})
        f.ShowDialog()
        End Using
        CommonCode.WindowView.RefreshAll()
    End Sub

    Public Sub Activate() Implements IManagerNodeOperations.Activate
        NodeProperties.Activate(NodePropertyType)
    End Sub

    Private Sub Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        ' Removes only this node's type from each selected node. Other property types on the same
        ' nodes stay.
        For Each i In Model.SelectedNodes(False, False)
            NodeProperties.Delete(i, NodePropertyType)
        Next
        CommonCode.WindowView.RefreshAll()
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        'nothing to store
    End Sub
End Class

''' <summary>
''' Backs one selection property. It edits or deletes the property and, on activation, marks it
''' active in its collection.
''' </summary>
Friend Class SelectionPropertyOperations
    Implements IManagerNodeOperations

    Private SelectionProperties As SelectionPropertyCollection
    Private SelectionProperty As ISelectionProperty
    ''' <summary>
    ''' Forwarded to EditUI. It decides whether the editor offers time dependence.
    ''' </summary>
    Private AllowTimeDependence As Boolean
    Private NamedSelections As NamedSelectionCollection

    Sub New(ByVal selectionProperties As SelectionPropertyCollection, ByVal selectionProperty As ISelectionProperty, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection)
        Me.SelectionProperties = selectionProperties
        Me.SelectionProperty = selectionProperty
        Me.AllowTimeDependence = allowTimeDependence
        Me.NamedSelections = namedSelections
    End Sub

    Public Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim ContextMenuStrip = New ContextMenuStrip()
        ContextMenuStrip.Items.Add("Edit", Nothing, AddressOf Edit_Click)
        ManagerCustomTreeNode.SetLastMenuItemToDefault(ContextMenuStrip)
        ContextMenuStrip.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)
        Return ContextMenuStrip
    End Function

    Public Sub Activate() Implements IManagerNodeOperations.Activate
        SelectionProperties.Activate(SelectionProperty)
        ' The graph is shown only when the collection does not hold initial conditions.
        If Not SelectionProperties.ContainsInitialConditions Then
            SelectionProperty.ShowGraph()
        End If
    End Sub

    Public Sub Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        SelectionProperties.Delete(SelectionProperty)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Public Sub Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        ' EditUI's result is ignored here because the property already exists, so a cancelled edit
        ' keeps it. The undo snapshot is recorded either way.
        SelectionProperty.EditUI(AllowTimeDependence, NamedSelections)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        SelectionProperty.StoreExpandedState(isExpanded)
    End Sub
End Class

''' <summary>
''' Backs the coupled-DOF node. Its only action opens a grid editor over the coupled DOFs of the
''' selected nodes.
''' </summary>
Friend Class CoupledDofOperations
    Implements IManagerNodeOperations

    Private CoupledDofs As CoupledDofCollection
    Private Model As ModelData

    Sub New(ByVal coupledDofs As CoupledDofCollection, ByVal model As ModelData)
        Me.CoupledDofs = coupledDofs
        Me.Model = model
    End Sub

    Public Sub Activate() Implements IManagerNodeOperations.Activate
        'nothing to activate
    End Sub

    Public Function GetMenu() As ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim ContextMenuStrip = New ContextMenuStrip()
        ContextMenuStrip.Items.Add("Edit", Nothing, AddressOf Edit_Click)
        ManagerCustomTreeNode.SetLastMenuItemToDefault(ContextMenuStrip)
        Return ContextMenuStrip
    End Function

    Private Sub Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonCode.Project.SaveForUndo()
        Using f As New frmSubObjectLoads
        ' The rows are built from the selected nodes, and the four headers name the master and
        ' slave node and DOF of each coupling. The form is disposed when the Using block ends.
        f.Setup(CoupledDofs.GetEditingRows(Nothing, Model.SelectedNodes(False, False)), "Coupled DOF", New String() {"Master Node", "Master DOF", "Slave Node", "Slave DOF"})
        f.ShowDialog()
        End Using
        CommonCode.WindowView.RefreshAll()
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        'nothing to store
    End Sub
End Class
