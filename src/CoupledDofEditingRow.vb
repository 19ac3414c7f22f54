' A list-view row for one coupled-DOF pair. It holds the owning collection and the pair's
' slave-node/slave-DOF key, so deleting the row deletes that pair. The row reports that it cannot
' be edited.
Option Explicit On
Option Strict On
Option Compare Binary

Friend Class CoupledDofEditingRow
    Inherits ListViewItem
    Implements IEditListRow
    Private Container As CoupledDofCollection
    Private key As CoupledDofKey
    Public Sub New(theContainer As CoupledDofCollection, theCoupleKey As CoupledDofKey)
        Container = theContainer
        key = theCoupleKey
    End Sub
    Public Function GetListViewItem() As ListViewItem Implements IEditListRow.GetListViewItem
        Return Me
    End Function
    Public Sub Delete() Implements IEditListRow.Delete
        Container.Delete(key)
    End Sub
    Public ReadOnly Property CanEdit As Boolean Implements IEditListRow.CanEdit
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Does nothing, in line with CanEdit being False.
    ''' </summary>
    Public Sub ChangeValue(newValue As Double) Implements IEditListRow.ChangeValue
    End Sub
End Class
