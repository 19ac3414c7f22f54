''' <summary>
''' Contract for a model property attached to named selections. It edits itself through a dialog,
''' copies itself, builds its entry in the manager tree and writes LIML output. It applies loads and
''' constraints to an ISolvable, either for a load case or at a given time. Implementers also track
''' which named selections they use, drop a reference when that selection is deleted, and report
''' whether the manager tree needs refreshing.
''' </summary>
Friend Interface ISelectionProperty : Inherits ISelectable
    Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean
    Function DeepCopy() As ISelectionProperty
    Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode
    Sub ShowGraph()
    ReadOnly Property CanWriteLimlLoads() As Boolean
    Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures() As Double)
    Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)
    Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable)
    Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double)
    Function HasNamedSelection(ByVal namedSelection As INamedSelection) As Boolean
    Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection)
    ReadOnly Property DefaultName() As String
    Function IsUnique() As Boolean
    Function DoesItNeedToRefreshManager() As Boolean
    Sub StoreExpandedState(ByVal isExpanded As Boolean)
    Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
End Interface
