''' <summary>
''' Shows a list of IEditListRow entries in a list view and lets the user delete or change the
''' selected ones. Setup must run first: it sets the title and adds one column per header label and
''' one item per row. The delete and edit handlers act on each selected item, calling the row's own
''' Delete or ChangeValue and then removing or refreshing its list entry.
''' </summary>
Friend Class frmSubObjectLoads
    Public Sub Setup(ByVal rows As List(Of IEditListRow), ByVal title As String, ByVal ParamArray headerLabels() As String)
        Me.Text = title
        ' Only the first row's CanEdit decides whether editing is offered for the whole list, and
        ' with no rows the edit button is hidden.
        If rows.Count > 0 Then
            Me.cmdEdit.Visible = rows(0).CanEdit
        Else
            Me.cmdEdit.Visible = False
        End If

        For Each label As String In headerLabels
            lstThings.Columns.Add(label)
        Next
        For Each row As IEditListRow In rows
            lstThings.Items.Add(row.GetListViewItem)
        Next
        ' Columns are sized to their header text, not to the item contents.
        lstThings.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
    End Sub
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        For Each rowItem As ListViewItem In lstThings.SelectedItems
            Dim row As IEditListRow = rowItem
            row.Delete()
            lstThings.Items.Remove(rowItem)
        Next
    End Sub

    Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Dim str As String = InputBox("New value")
        ' An empty answer, which is also what a cancelled InputBox returns, exits before any row
        ' is changed.
        If (str = "") Then Exit Sub
        Dim newValue As Double = valdbl(str)

        For Each rowItem As ListViewItem In lstThings.SelectedItems
            Dim row As IEditListRow = rowItem
            row.ChangeValue(newValue)
            ' Replacing the item at the same index redraws the row with its new value and keeps
            ' its position in the list.
            lstThings.Items(rowItem.Index) = row.GetListViewItem
        Next
    End Sub
End Class
