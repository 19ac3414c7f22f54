''' <summary>
''' A tree node that hands its menu, activation and expansion state to an IManagerNodeOperations
''' provider and keeps a list of error messages. Reporting an error turns the node text red and
''' makes ShowContextMenu put a red "What's wrong?" item first, which shows each stored message in
''' its own box. The default action clicks every menu item with a bold font, the mark that
''' SetLastMenuItemToDefault puts on a menu's last item.
''' </summary>
Friend Class ManagerCustomTreeNode
    Inherits TreeNode
    Private Operations As IManagerNodeOperations
    Private ErrorMessages As New List(Of String)

    Public Sub New(ByVal displayName As String, ByVal contextMenuProvider As IManagerNodeOperations)
        Text = displayName
        Operations = contextMenuProvider
    End Sub

    Public Sub New(ByVal displayName As String, ByVal contextMenuProvider As IManagerNodeOperations, ByVal imageIndex As Integer)
        Text = displayName
        Operations = contextMenuProvider
        Me.ImageIndex = imageIndex
        Me.SelectedImageIndex = imageIndex
    End Sub

    Public Sub StoreExpandedState()
        Operations.StoreExpandedState(IsExpanded)
    End Sub

    Public Sub AfterSelect() 'Preferably this would be an override (protected) but that confuses the designer.
        Activate()
        WindowView.RefreshAll()
    End Sub

    Public Sub ShowContextMenu(ByVal location As Point)
        Dim menu As ContextMenuStrip = Operations.GetMenu
        If Not menu Is Nothing Then
            If ErrorMessages.Count > 0 Then
                menu.Items.Insert(0, New ToolStripMenuItem("What's wrong?", My.Resources.error_checker, AddressOf WhatsWrong_Click))
                menu.Items(0).ForeColor = Color.Red
            End If
            menu.Show(TreeView, location)
        End If
    End Sub

    Private Sub WhatsWrong_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        For Each msg As String In ErrorMessages
            MsgBox(msg)
        Next
    End Sub

    ''' <summary>
    ''' Clicks each bold item, so if more than one item is bold, all of them run; with no menu or no
    ''' bold item, nothing happens.
    ''' </summary>
    Public Sub DoDefaultAction()
        Dim menu As ContextMenuStrip = Operations.GetMenu
        If Not menu Is Nothing Then
            For Each item As ToolStripItem In menu.Items
                If item.Font.Style = FontStyle.Bold Then
                    item.PerformClick()
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Activates ancestors first, recursing up to the root, so activation runs from the root down
    ''' to this node. Every parent must be a ManagerCustomTreeNode, or the DirectCast throws.
    ''' </summary>
    Public Sub Activate()
        If Not Parent Is Nothing Then
            DirectCast(Parent, ManagerCustomTreeNode).Activate()
        End If
        Operations.Activate()
    End Sub

    ''' <summary>
    ''' Throws if the menu has no items, because the index would then be -1.
    ''' </summary>
    Public Shared Sub SetLastMenuItemToDefault(ByVal menu As ContextMenuStrip)
        menu.Items(menu.Items.Count - 1).Font = New Font(menu.Items(menu.Items.Count - 1).Font, FontStyle.Bold)
    End Sub

    Public Sub ReportError(ByVal message As String, ByVal seriousness As ErrorType)
        ErrorMessages.Add(message)
        ForeColor = Color.Red
    End Sub
End Class
