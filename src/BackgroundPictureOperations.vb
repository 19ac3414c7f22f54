''' <summary>
''' Manager node for one background picture. Its only menu action is Delete.
''' </summary>
Friend Class BackgroundPictureOperations
    Implements IManagerNodeOperations

    ''' <summary>
    ''' The collection that Delete_Click removes Picture from; both fields are set only by the
    ''' constructor.
    ''' </summary>
    Dim BackgroundPictures As BackgroundPictureCollection
    Dim Picture As BackgroundPicture

    ''' <summary>
    ''' Empty: selecting this node changes no state.
    ''' </summary>
    Public Sub Activate() Implements IManagerNodeOperations.Activate
    End Sub

    Public Sub New(ByVal backgroundPictures As BackgroundPictureCollection, ByVal picture As BackgroundPicture)
        Me.BackgroundPictures = backgroundPictures
        Me.Picture = picture
    End Sub

    Public Function GetMenu() As System.Windows.Forms.ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim contextMenu As System.Windows.Forms.ContextMenuStrip = New System.Windows.Forms.ContextMenuStrip
        ' A new menu is built on each call, with Delete_Click wired to its single item.
        contextMenu.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)
        Return contextMenu
    End Function

    Private Sub Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Snapshot first so that undo restores the deleted picture.
        Project.SaveForUndo()
        BackgroundPictures.Delete(Picture)
        ' Redraws every view so the removed picture no longer appears.
        WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' Empty: this node's expanded state is not kept.
    ''' </summary>
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
    End Sub
End Class
