''' <summary>
''' Tree node operations for a load case shown with field values. It has no context menu, and
''' activation runs the same four steps as the plain load case node. The expanded state is stored
''' through the load case's field-value variant rather than its plain one.
''' </summary>
Friend Class LoadCaseWithFieldValuesOperations
    Implements IManagerNodeOperations

    Dim LoadCases As LoadCaseCollection
    Dim Name As String
    Dim lcase As LoadCase
    Dim Model As ModelData

    Friend Sub New(ByVal model As ModelData, ByVal loadCases As LoadCaseCollection, ByVal lcName As String, ByVal loadCase As LoadCase)
        Me.Model = model
        Me.LoadCases = loadCases
        Me.Name = lcName
        Me.lcase = loadCase
    End Sub

    Function GetMenu() As System.Windows.Forms.ContextMenuStrip Implements IManagerNodeOperations.GetMenu
        Return Nothing
    End Function

    Public Sub Activate() Implements IManagerNodeOperations.Activate
        Model.ActivateLoadCasesNode()
        lcase.NodeProperties.Activate(PointLoadType.Invalid)
        lcase.SelectionProperties.Activate(Nothing)
        LoadCases.ActiveLCname = Me.Name
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        lcase.StoreExpandedStateWithFieldValues(isExpanded)
    End Sub
End Class
