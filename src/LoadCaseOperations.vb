''' <summary>
''' Provides the manager tree node for one load case. Its context menu creates selection-based
''' loads, sets a temperature on the selected nodes, copies temperatures from a solution model, and
''' deletes or renames the case. The editing actions save an undo snapshot before changing anything
''' and refresh all views at the end. Activating the node switches the model to the load cases node,
''' resets the case's active node and selection properties, and makes this case the active one by
''' name.
''' </summary>
Friend Class LoadCaseOperations
    Implements IManagerNodeOperations

    Dim LoadCases As LoadCaseCollection
    Dim Name, SolutionName As String
    Dim lcase As LoadCase
    Dim Model, SolutionModel As ModelData

    Friend Sub New(ByVal loadCases As LoadCaseCollection, ByVal lcName As String, ByVal loadCase As LoadCase, ByVal model As ModelData, ByVal solutionModel As ModelData)
        Me.LoadCases = loadCases
        Me.Name = lcName
        Me.lcase = loadCase
        Me.Model = model
        Me.SolutionModel = solutionModel
    End Sub

    Public Function GetMenu() As System.Windows.Forms.ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim contextMenu As ContextMenuStrip = New ContextMenuStrip()
        Dim tItem As ToolStripMenuItem
        Dim txt = "New "
        ' Each creating item carries its property's default name as Tag, and
        ' NewSelectionProperty_Click reads the Tag to choose which type to build.
        tItem = contextMenu.Items.Add(txt + spForce.DefaultNameShared, Nothing, AddressOf NewSelectionProperty_Click)
        tItem.Tag = spForce.DefaultNameShared
        tItem = contextMenu.Items.Add(txt + spPressure.DefaultNameShared, Nothing, AddressOf NewSelectionProperty_Click)
        tItem.Tag = spPressure.DefaultNameShared
        tItem = contextMenu.Items.Add(txt + spLinePressure.DefaultNameShared, Nothing, AddressOf NewSelectionProperty_Click)
        tItem.Tag = spLinePressure.DefaultNameShared
        tItem = contextMenu.Items.Add(txt + spMoment.DefaultNameShared, Nothing, AddressOf NewSelectionProperty_Click)
        tItem.Tag = spMoment.DefaultNameShared
        tItem = contextMenu.Items.Add(txt + spTemperature.DefaultNameShared, Nothing, AddressOf NewSelectionProperty_Click)
        tItem.Tag = spTemperature.DefaultNameShared
        contextMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
        tItem = contextMenu.Items.Add(txt + "Temperature on selected nodes", Nothing, AddressOf NewNodeTemperature_Click)
        ' Disabled when no nodes are selected, because the handler writes only to the selected
        ' nodes.
        tItem.Enabled = Model.SelectedNodes(False, False).Count > 0
        contextMenu.Items.Add("Transfer temperatures from solution", Nothing, AddressOf CopyTemperatures_Click)
        contextMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
        contextMenu.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)
        contextMenu.Items.Add("Rename", Nothing, AddressOf Rename_Click)
        Return contextMenu
    End Function

    Public Sub NewSelectionProperty_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tag As String = CType(CType(sender, ToolStripItem).Tag, String)
        Project.SaveForUndo()
        Dim tProp As ISelectionProperty
        Select Case tag
            Case spForce.DefaultNameShared
                tProp = New spForce(Nothing)
            Case spPressure.DefaultNameShared
                tProp = New spPressure(Nothing)
            Case spLinePressure.DefaultNameShared
                tProp = New spLinePressure(Nothing)
            Case spMoment.DefaultNameShared
                tProp = New spMoment(Nothing)
            Case spTemperature.DefaultNameShared
                tProp = New spTemperature(Nothing)
        End Select
        ' The property is added before its editor opens; if the editor returns False, the property
        ' is deleted again, and the undo snapshot above has already been taken either way.
        lcase.SelectionProperties.Add(tProp)
        If Not tProp.EditUI(Model.HasTime, Model.NamedSelections) Then
            lcase.SelectionProperties.Delete(tProp)
        End If
        WindowView.RefreshAll()
    End Sub

    Public Sub NewNodeTemperature_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' An empty string, which includes a cancelled InputBox, exits with no change and no undo
        ' snapshot; any other text is parsed by valdbl for each selected node.
        Dim val As String = InputBox("Value", , "0")
        If val = "" Then
            Exit Sub
        End If
        Project.SaveForUndo()
        Dim i As Integer
        For Each i In Model.SelectedNodes(False, False)
            ' Writes through the load case's node-property indexer, keyed by node id and load
            ' type.
            lcase.NodeProperties(i, PointLoadType.Temperature) = valdbl(val)
        Next
        WindowView.RefreshAll()
    End Sub

    Public Sub Activate() Implements IManagerNodeOperations.Activate
        Model.ActivateLoadCasesNode()
        lcase.NodeProperties.Activate(PointLoadType.Invalid)
        lcase.SelectionProperties.Activate(Nothing)
        LoadCases.ActiveLCname = Me.Name
    End Sub

    Public Sub CopyTemperatures_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Project.SaveForUndo()
        ' A False result is reported as a node-count mismatch between model and solution; the undo
        ' snapshot has already been taken by then.
        If Not lcase.NodeProperties.CopyTemperatureFromSolution(Model, SolutionModel) Then
            MsgBox("Error: The model and solution have different numbers of nodes. Cannot transfer values.")
        End If
        WindowView.RefreshAll()
    End Sub

    Private Sub Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Project.SaveForUndo()
        ' The case is removed by its stored name, not by the LoadCase reference.
        LoadCases.Delete(Me.Name)
        WindowView.RefreshAll()
    End Sub

    Private Sub Rename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim newName As String = InputBox("New name", "Rename Load Case", Me.Name)
        ' A blank or unchanged name skips both the undo snapshot and the rename; the views refresh
        ' in every case.
        If newName <> "" And newName <> Me.Name Then
            Project.SaveForUndo()
            LoadCases.Rename(Me.Name, newName)
        End If
        WindowView.RefreshAll()
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        lcase.StoreExpandedState(isExpanded)
    End Sub
End Class
