''' <summary>
''' Connects a manager tree node to one thing under a field value, identified by ThingId. Activating
''' the node records that field value and thing id as the collection's active thing. The single menu
''' item loads the thing's MaxAndMin settings into a form and shows it modally. Expanded state is
''' not stored.
''' </summary>
Friend Class FieldValueThingOperations
    Implements IManagerNodeOperations

    Dim FieldValues As FieldValueCollection
    Dim FieldValue As FieldValueType
    Dim FieldValueObject As FieldValueClass
    Dim ThingId As Integer
    Dim Thing As IFieldValueThing

    Public Sub New(ByVal fieldValueObject As FieldValueClass, ByVal thingId As Integer, ByVal thing As IFieldValueThing, ByVal fieldValues As FieldValueCollection, ByVal fieldValue As FieldValueType)
        Me.FieldValues = fieldValues
        Me.FieldValueObject = fieldValueObject
        Me.ThingId = thingId
        Me.Thing = thing
        Me.FieldValue = fieldValue
    End Sub

    Function GetMenu() As System.Windows.Forms.ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Dim contextMenu As ContextMenuStrip = New ContextMenuStrip
        contextMenu.Items.Add("User defined maximum and minimum", Nothing, AddressOf UserMaxAndMin_Click)
        Return contextMenu
    End Function

    Public Sub Activate() Implements IManagerNodeOperations.Activate
        FieldValues.SetActiveThing(Me.FieldValue, Me.ThingId)
    End Sub

    Private Sub UserMaxAndMin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The settings are loaded before ShowDialog, so the modal form opens on this thing's
        ' maximum and minimum values.
        frmViewE.LoadSettings(Thing.MaxAndMin)
        frmViewE.ShowDialog()
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
    End Sub
End Class
