Partial Friend Class FieldValueCollection
    Implements IFieldValueGroup

    ''' <summary>
    ''' Makes fieldValue the active result and shows it as the given thing: node, element or Gauss
    ''' point values (the FieldValueThingActive numbers the thing nodes of the tree carry).
    ''' </summary>
    Public Sub SetActiveThing(ByVal fieldValue As FieldValueType, ByVal thingId As Integer)
        ActiveFieldValue = fieldValue
        Items(fieldValue).ActiveThing = thingId
    End Sub
End Class
