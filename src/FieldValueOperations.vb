''' <summary>
''' Links a manager tree node to one field value. Activating the node makes that field value the
''' collection's active one and, when exactly one node is selected in the model, shows that node's
''' time graph. The node has no context menu, and its expanded state is passed on to the field value
''' object.
''' </summary>
Friend Class FieldValueOperations
    Implements IManagerNodeOperations

    Dim FieldValues As FieldValueCollection
    Dim FieldValue As FieldValueType
    Dim FieldValueObject As FieldValueClass
    Dim Model As ModelData

    Public Sub New(ByVal fieldValues As FieldValueCollection, ByVal fieldValue As FieldValueType, ByVal fieldValueObject As FieldValueClass, ByVal model As ModelData)
        Me.FieldValues = fieldValues
        Me.FieldValue = fieldValue
        Me.FieldValueObject = fieldValueObject
        Me.Model = model
    End Sub

    Function GetMenu() As System.Windows.Forms.ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Return Nothing
    End Function

    Public Sub Activate() Implements IManagerNodeOperations.Activate
        FieldValues.ActiveFieldValue = Me.FieldValue
        ' The Nothing check comes first, and AndAlso skips the selection query when there is no
        ' model.
        If Not Model Is Nothing AndAlso Model.SelectedNodes(False, False).Count = 1 Then
            Model.ShowTimeGraph(Model.SelectedNodes(False, False)(0))
        End If
    End Sub


    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        FieldValueObject.StoreExpandedState(isExpanded)
    End Sub
End Class
