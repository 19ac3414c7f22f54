''' <summary>
''' Supplies the manager tree node for the gravity load. The context menu's Edit item forwards to
''' the load's own editor, and its Delete item removes the gravity load from the model after saving
''' an undo snapshot. Delete_Click is Friend, so code outside the menu can also call it. Activation
''' and expanded state are ignored.
''' </summary>
Friend Class GravityOperations
    Implements IManagerNodeOperations

    Dim Gravity As GravityLoad
    Dim Model As ModelData

    Friend Sub New(ByVal gravity As GravityLoad, ByVal model As ModelData)
        Me.Gravity = gravity
        Me.Model = model
    End Sub

    Public Sub Activate() Implements IManagerNodeOperations.Activate
    End Sub

    Public Function GetMenu() As System.Windows.Forms.ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim contextMenu As ContextMenuStrip = New ContextMenuStrip
        contextMenu.Items.Add("Edit", Nothing, AddressOf Edit_Click)
        ManagerCustomTreeNode.SetLastMenuItemToDefault(contextMenu)
        contextMenu.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)
        Return contextMenu
    End Function


    Private Sub Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Only an accepted dialog marks the model modified; the views refresh either way.
        If Gravity.Edit_Click(sender, e) Then Model.SetModified()
        WindowView.RefreshAll()
    End Sub

    Friend Sub Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Project.SaveForUndo()
        ' The deletion goes through the model rather than through the held Gravity reference.
        Model.DeleteGravityLoad()
        WindowView.RefreshAll()
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
    End Sub
End Class
