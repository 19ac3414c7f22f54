''' <summary>
''' Property attached to named selections that the manager tree shows and the solver consumes.
''' Constraints and loads are pushed into an ISolvable either statically, loads per load case with
''' nodal temperatures, or at a given time. DoesItNeedToRefreshManager and
''' DoesItNeedToRenderGraphics let callers decide on refreshing the manager tree or redrawing;
''' NamedSelectionWasDeleted and HasNamedSelection keep it in step with the
''' NamedSelectionCollection.
''' </summary>
Friend Interface ISelectionProperty

    Function DeepCopy() As ISelectionProperty
    Function DoesItNeedToRefreshManager() As Boolean
    Function DoesItNeedToRenderGraphics() As Boolean
    Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal time As Double, ByVal isActive As Boolean)
    Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode

    ReadOnly Property DefaultName() As String
    Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean
    ''' <summary>
    ''' Output follows the requested LimlFormatVersion, v7 or v8.
    ''' </summary>
    Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)

    ReadOnly Property CanWriteLimlLoads() As Boolean
    Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable)
    Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double)

    Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)
    Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures() As Double)

    Sub ShowGraph()

    Function IsUnique() As Boolean
    Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection)
    Function HasNamedSelection(ByVal namedSelection As INamedSelection) As Boolean

    Sub StoreExpandedState(ByVal isExpanded As Boolean)

End Interface
