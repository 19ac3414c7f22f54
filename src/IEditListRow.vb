''' <summary>
''' Editable list row that supplies its ListViewItem and accepts deletion or a new number.
''' </summary>
Friend Interface IEditListRow

    Sub Delete()
    Sub ChangeValue(ByVal newValue As Double)
    Function GetListViewItem() As System.Windows.Forms.ListViewItem
    ReadOnly Property CanEdit() As Boolean

End Interface
