' Holds a model's initial conditions in two parts, selection-based properties and per-node values,
' and forwards each operation to both parts or to the relevant one. The operations are copying,
' merging, applying constraints, renumbering, rendering and file input and output.
' ManagerTreeNodes builds a single Initial Conditions branch, and the branch's expanded flag is
' kept here between rebuilds. Reading also handles format version 7 files, whose initial
' temperatures sit in the timestep with id 0. Writing always uses the version 8 layout.
Imports System.Xml
Imports Microsoft.Xna.Framework.Graphics

Friend Class InitialConditionsCollection
    Public SelectionProperties As SelectionPropertyCollection
    Public NodeProperties As NodePropertyCollection
    ''' <summary>
    ''' Kept between tree rebuilds; it starts expanded and is updated through StoreExpandedState.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean = True

    Public Sub New()
        SelectionProperties = New SelectionPropertyCollection(True)
        NodeProperties = New NodePropertyCollection
    End Sub

    Public Function DeepCopy() As InitialConditionsCollection
        Dim output As New InitialConditionsCollection
        output.SelectionProperties = Me.SelectionProperties.DeepCopy
        output.NodeProperties = Me.NodeProperties.DeepCopy
        output.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return output
    End Function

    Public Sub MergeFrom(ByVal incomingConstraints As InitialConditionsCollection, ByVal nodeOffset As Integer)
        SelectionProperties.MergeFrom(incomingConstraints.SelectionProperties)
        NodeProperties.MergeFrom(incomingConstraints.NodeProperties, nodeOffset)
    End Sub

    Public Sub Clear()
        SelectionProperties.Clear()
        ' Node values are replaced by a fresh collection, while selection properties are cleared
        ' in place.
        NodeProperties = New NodePropertyCollection
    End Sub

    Public Function ManagerTreeNodes(ByVal model As ModelData) As List(Of TreeNode)
        Dim output As New List(Of TreeNode)
        output.Add(New ManagerCustomTreeNode("Initial Conditions", New InitialConditionsOperations(Project, model, Me), 20))
        output(0).Nodes.AddRange(Me.SelectionProperties.ManagerTreeNodes(model, False, model.NamedSelections, True, Nothing).ToArray)
        output(0).Nodes.AddRange(Me.NodeProperties.ManagerTreeNodes(model).ToArray)
        For Each tNode As TreeNode In output(0).Nodes
            ' Children whose builders set no image (index -1) fall back to image 19.
            If tNode.ImageIndex = -1 Then
                tNode.ImageIndex = 19
                tNode.SelectedImageIndex = 19
            End If
        Next
        If Me.ManagerNodeExpanded Then output(0).Expand()
        ' The branch is dropped when it has no children, unless model.ValidityInitialConditions is
        ' True; an empty list means no tree node is shown at all.
        If output(0).Nodes.Count > 0 Or model.ValidityInitialConditions Then
            Return output
        Else
            Return New List(Of TreeNode)
        End If
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean
        ' Or rather than OrElse, so both collections are always queried.
        Return SelectionProperties.DoesItNeedToRefreshManager Or NodeProperties.DoesItNeedToRefreshManager()
    End Function

    Default Public WriteOnly Property NodePropertyValue(ByVal NID As Integer, ByVal Type As PointLoadType) As Double
        Set(ByVal value As Double)
            NodeProperties.Value(NID, Type) = value
        End Set
    End Property

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean)
        ManagerNodeExpanded = isExpanded
    End Sub

    Public Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable)
        NodeProperties.ApplyConstraints(equations)
        SelectionProperties.ApplyConstraints(model, equations)
    End Sub

    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal convertTemperatures As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal numberOfNodes As Integer, ByVal fileFormatVersion As Integer)
        ' Reads the initialconditions element if it is present, then moves back to the parent so
        ' the timestep search below starts from the same position.
        If xpiter.Current.MoveToChild("initialconditions", "") Then
            Me.NodeProperties.ReadLimlFile(xpiter, Nothing, Nothing, Nothing, fileFormatVersion)
            SelectionProperties.ReadLimlFile(xpiter, 0, namedSelections, New ModelData, False, fileFormatVersion)
            xpiter.Current.MoveToParent()
        End If
        If fileFormatVersion = 7 Then
            ' VB array bounds are inclusive, so this holds numberOfNodes+1 flags; node ids 1 to
            ' numberOfNodes fit, and a larger id in the file would throw.
            Dim nodeDone(numberOfNodes) As Boolean
            If xpiter.Current.MoveToChild("timestep", "") Then
                Do
                    Dim timestepId As Integer = valint(xpiter.Current.GetAttribute("id", ""))
                    ' Only the first timestep with id 0 is read; Exit Do ends the search there,
                    ' and the MoveToParent after the loop still runs.
                    If timestepId = 0 Then
                        If xpiter.Current.MoveToChild("temperature", "") Then
                            Do
                                Dim tnid As Integer = valint(xpiter.Current.GetAttribute("nid", ""))
                                Dim temp As Double = valdbl(xpiter.Current.GetAttribute("value", ""))
                                ' Adding 273.15 converts Celsius to Kelvin; for example, 20
                                ' becomes 293.15.
                                If convertTemperatures Then temp += 273.15

                                NodeProperties.Value(tnid, PointLoadType.Temperature) = temp
                                nodeDone(tnid) = True
                            Loop While xpiter.Current.MoveToNext("temperature", "")
                            xpiter.Current.MoveToParent()
                        End If
                        Exit Do
                    End If
                Loop While xpiter.Current.MoveToNext("timestep", "")
                xpiter.Current.MoveToParent()
            End If
            ' When converting, every node without a stored temperature is gathered into a new node
            ' selection that gets a 273.15 temperature. If the file covered all nodes, no
            ' selection is added.
            If convertTemperatures Then
                Dim tempSelectionToDo As Boolean = False
                For i As Integer = 1 To numberOfNodes
                    If Not nodeDone(i) Then tempSelectionToDo = True
                Next
                If tempSelectionToDo Then
                    Dim tSel As INamedSelection = namedSelections.AddNodeSelection("")
                    For i As Integer = 1 To numberOfNodes
                        If Not nodeDone(i) Then tSel.ContainsNode(i) = True
                    Next
                    SelectionProperties.Add(New spTemperature(273.15, tSel))
                End If
            End If
        End If
    End Sub

    Public Sub WriteLimlFile(ByVal Writer As XmlWriter)
        ' The element is written only when something is stored; Or evaluates both checks.
        If Not Me.SelectionProperties.IsEmpty Or Me.NodeProperties.Count > 0 Then
            Writer.WriteStartElement("initialconditions") ': start initialconditions
            SelectionProperties.WriteLimlFile(Writer, Nothing, LimlFormatVersion.v8, False, False)
            NodeProperties.WriteLimlFile(Writer, False, LimlFormatVersion.v8, False, False, False)
            Writer.WriteEndElement() ': end initialconditions
        End If
    End Sub

    Public Sub ReNumber(ByVal OrigNID As Integer, ByVal NewNID As Integer)
        NodeProperties.ReNumber(OrigNID, NewNID)
    End Sub

    Public Sub DeleteNode(ByVal NID As Integer)
        NodeProperties.DeleteNode(NID)
    End Sub

    Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection)
        SelectionProperties.NamedSelectionWasDeleted(deletedNamedSelection)
    End Sub

    Public Sub RenderGraphics(ByVal model As ModelData, ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect)
        NodeProperties.Render(model.DisplayInfo, model, xnaDevice, effect)
        SelectionProperties.Render(model.DisplayInfo, model, xnaDevice, effect, True, 1.0633823966279327E+37)
    End Sub
End Class
