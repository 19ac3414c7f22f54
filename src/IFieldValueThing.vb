''' <summary>
''' Field-value item exposing its MaxAndMin range, a count, and a manager TreeNode built for one
''' FieldValueType.
''' </summary>
Friend Interface IFieldValueThing

    ReadOnly Property MaxAndMin() As MaxAndMinClass
    Function Count() As Integer
    Function ManagerTreeNode(ByVal theFieldValue As FieldValueClass, ByVal fieldValues As FieldValueCollection, ByVal fieldValue As FieldValueType) As System.Windows.Forms.TreeNode

End Interface
