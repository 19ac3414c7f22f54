Friend Interface IFieldValueThing

    ''' <summary>
    ''' Exposes the field's extremes as a single MaxAndMinClass.
    ''' </summary>
    ReadOnly Property MaxAndMin() As MaxAndMinClass

End Interface
