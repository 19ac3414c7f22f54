''' <summary>
''' Supplies the manager tree node for a centrifugal load. Its context menu has Edit, which hands
''' the click to the load's own editor, and Delete, which removes the load through the model. Each
''' handler refreshes every view when it finishes. Activation and expanded-state storage do nothing
''' for this node.
''' </summary>
Friend Class CentrifugalForceOperations
    Implements IManagerNodeOperations

    Dim CentrifugalForce As CentrifugalLoad
    Dim Model As ModelData

    Friend Sub New(ByVal centrifugalForce As CentrifugalLoad, ByVal model As ModelData)
        Me.CentrifugalForce = centrifugalForce
        Me.Model = model
    End Sub

    Public Sub Activate() Implements IManagerNodeOperations.Activate
    End Sub

    Public Function GetMenu() As System.Windows.Forms.ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim contextMenu As ContextMenuStrip = New ContextMenuStrip
        contextMenu.Items.Add("Edit", Nothing, AddressOf Edit_Click)
        ' Runs while Edit is the last item, so Edit is the item this call applies to; Delete is
        ' added afterwards.
        ManagerCustomTreeNode.SetLastMenuItemToDefault(contextMenu)
        contextMenu.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)
        Return contextMenu
    End Function


    Private Sub Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Only an accepted dialog marks the model modified; the views refresh either way.
        If CentrifugalForce.Edit_Click(sender, e) Then Model.SetModified()
        WindowView.RefreshAll()
    End Sub

    Private Sub Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The snapshot is taken before the deletion, so it records the model with the load still
        ' present.
        Project.SaveForUndo()
        Model.DeleteCentrifugalForce()
        WindowView.RefreshAll()
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
    End Sub
End Class
