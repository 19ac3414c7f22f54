''' <summary>
''' Named selection of nodes, faces or elements in a model. It reads and sets membership by node id,
''' face or element id, converts itself into node, face or element selections, picks by screen
''' point, rectangle or circle, renders, and saves to or loads from LIML XML. DeepCopy takes node
''' and element id offsets, and ChangeEID renumbers one element. LinkedGeomId and LinkedSurfaceId
''' tie the selection to geometry ids, and Name and StoreExpandedState serve the manager tree.
''' </summary>
Friend Interface INamedSelection
    Function DeepCopy(ByVal nodeOffset As Integer, ByVal elementOffset As Integer) As INamedSelection
    Sub ChangeEID(ByVal oldElemID As Integer, ByVal newElemID As Integer)

    ''' <summary>
    ''' Default property, so selection(nodeId) reads or sets whether that node is included.
    ''' </summary>
    Default Property ContainsNode(ByVal nodeID As Integer) As Boolean
    Property ContainsFace(ByVal theFace As AFace) As Boolean
    Property ContainsElement(ByVal elemID As Integer) As Boolean
    ''' <summary>
    ''' SelectionType is a Flags enum, so the tested value may combine Nodes, Faces and Elements.
    ''' </summary>
    ReadOnly Property MatchesType(ByVal testSelectionType As SelectionType) As Boolean
    Function Faces() As System.Collections.Generic.IEnumerable(Of AFace)

    ''' <summary>
    ''' Non-generic enumerator, so a For Each over the selection yields Object items.
    ''' </summary>
    Overloads Function GetEnumerator() As System.Collections.IEnumerator

    Sub Render(ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal model As ModelData, ByVal editingStyle As Boolean)
    Function ClickOnPoint(ByVal model As ModelData, ByVal X As Single, ByVal Y As Single) As String
    Sub PickByPointForContextMenu(ByVal model As ModelData, ByVal X As Single, ByVal Y As Single)
    Sub PickByRectangle(ByVal model As ModelData, ByVal display As ViewSettings, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)
    Sub PickByCircle(ByVal model As ModelData, ByVal display As ViewSettings, ByVal X As Single, ByVal Y As Single, ByVal radius As Single)
    Function ContextMenu(ByVal model As ModelData) As System.Windows.Forms.ContextMenuStrip

    Sub Clear()
    ''' <summary>
    ''' Add and Remove take Object, so the interface fixes no item type for callers.
    ''' </summary>
    Sub Add(ByVal newItem As Object)
    Sub Remove(ByVal item As Object)
    Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter)
    Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)

    Function ManagerTreeNode(ByVal model As ModelData, ByVal theNamedSelections As NamedSelectionCollection) As System.Windows.Forms.TreeNode
    Function DoesItNeedToRefreshManager() As Boolean

    Function ToNodeSelection(ByVal model As ModelData) As NodeSelection
    Function ToFaceSelection(ByVal model As ModelData) As FaceSelection
    Function ToElementSelection(ByVal model As ModelData) As ElementSelection

    Sub Invert(ByVal model As ModelData)
    Sub CopyFaceSelectionsFromPlaneToVolume(ByVal Model As ModelData)

    Property LinkedGeomId() As Integer
    Property LinkedSurfaceId() As Integer

    Property Name() As String
    ReadOnly Property CopyOfMe() As INamedSelection
    Sub StoreExpandedState(ByVal isExpanded As Boolean)

End Interface
