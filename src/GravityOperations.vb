' Serves as the manager-tree handler for a gravity load and is created by
' GravityLoad.ManagerTreeNode with the load and its model. Edit runs the load's own dialog, marks
' the model modified only when that dialog reports a change, and then refreshes the views. Delete
' is handed to a separately constructed Lisa8.GravityOperations. Activate and StoreExpandedState
' do nothing.
Partial Class GravityLoad

    ''' <summary>
    ''' Class with commands that respond to the management of gravity load
    ''' </summary>
    ''' <remarks></remarks>
    Private Class GravityOperations
        Implements IManagerNodeOperations

        Private Gravity As GravityLoad
        Private Model As ModelData

        Sub New(ByVal gravity As GravityLoad, ByVal model As ModelData)
            Me.Gravity = gravity
            Me.Model = model
        End Sub
        Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState

        End Sub

        Function GetMenu() As System.Windows.Forms.ContextMenuStrip Implements Lisa8.IManagerNodeOperations.GetMenu

            Dim ctxMenu As New ContextMenuStrip

            ctxMenu.Items.Add("Edit", Nothing, AddressOf Edit_Click)
            ManagerCustomTreeNode.SetLastMenuItemToDefault(ctxMenu)
            ' The Delete handler belongs to a new Lisa8.GravityOperations, a type distinct from
            ' this nested class, built from the same load and model.
            ctxMenu.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf New Lisa8.GravityOperations(Gravity, Model).Delete_Click)

            Return ctxMenu

        End Function
        Private Sub Edit_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            If Gravity.Edit_Click(sender, e) Then

                Model.SetModified()
            End If

            ' Refreshes even when the dialog was cancelled.
            WindowView.RefreshAll()

        End Sub
        Public Sub Activate() Implements Lisa8.IManagerNodeOperations.Activate
        End Sub
    End Class


End Class
