''' <summary>
''' Gives a table's manager tree node a single Open item, set as the menu's default, which opens the
''' table's editor against the model. Activation and expanded state are ignored.
''' </summary>
Friend Class TableOperations
    Implements IManagerNodeOperations

    Dim Model As ModelData
    Dim theTable As Table

    Friend Sub New(ByVal model As ModelData, ByVal theTable As Table)
        Me.Model = model
        Me.theTable = theTable
    End Sub

    Public Function GetMenu() As System.Windows.Forms.ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim contextMenu As ContextMenuStrip = New ContextMenuStrip
        contextMenu.Items.Add("Open", Nothing, AddressOf Open_Click)
        ManagerCustomTreeNode.SetLastMenuItemToDefault(contextMenu)
        Return contextMenu
    End Function

    Private Sub Open_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Unlike the load edit handlers, this handler does not mark the model modified or refresh
        ' the views after the editor returns.
        theTable.EditUI(Me.Model)
    End Sub

    Public Sub Activate() Implements IManagerNodeOperations.Activate
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
    End Sub
End Class
