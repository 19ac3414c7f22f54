''' <summary>
''' A list-view row that shows and edits one point load on one node. The collection, node id and
''' load type are kept as the key into the collection, with a local copy of the value for display.
''' GetListViewItem rebuilds the cells on every call: the load type name as the text, then the node
''' id, then the value. ChangeValue writes the new value into the collection under that key and
''' updates the copy, so the next GetListViewItem shows it. Delete removes the entry by the same
''' key, and CanEdit is always True.
''' </summary>
Friend Class NodeLoadEditingRow
    Inherits System.Windows.Forms.ListViewItem
    Implements IEditListRow

    Private Container As NodePropertyCollection
    Private nodeID As Integer
    Private loadType As PointLoadType
    Private valueCopy As Double

    Sub New(ByVal theContainer As NodePropertyCollection, ByVal theNodeID As Integer, ByVal theType As PointLoadType, ByVal value As Double)
        Container = theContainer
        nodeID = theNodeID
        loadType = theType
        valueCopy = value
    End Sub

    Public Function GetListViewItem() As System.Windows.Forms.ListViewItem Implements IEditListRow.GetListViewItem
        '==================================================================
        'Clears the items in each column and re-set the values in columns
        'so that the values can be dynamically updated
        '==================================================================

        SubItems.Clear()

        Text = NodePropertyCollection.APointLoad.TypeToTypeName(loadType)
        SubItems.Add(CStr(nodeID))
        SubItems.Add(CStr(valueCopy))

        Return Me
    End Function

    Public Sub Delete() Implements IEditListRow.Delete
        '==================================================================
        'This removes the item from the list as well as its Container
        '==================================================================

        Container.Delete(nodeID, loadType)
    End Sub

    Public Sub ChangeValue(ByVal newValue As Double) Implements IEditListRow.ChangeValue
        Container(nodeID, loadType) = newValue
        valueCopy = newValue
    End Sub

    Public ReadOnly Property CanEdit() As Boolean Implements IEditListRow.CanEdit
        Get
            Return True
        End Get
    End Property

End Class
