''' <summary>
''' Holds one load case's loads, selections, field values and reaction forces. The Manager tree node
''' shows the loads and selections for a model and the field values for a solution.
''' </summary>
Friend Class LoadCase
    ' this class is the beginning of an attempt to track all of the attributes of a  
    ' load case in a single class.  So far, Node and Element Property Bundles as well
    ' as FieldValue collections are handled here.  Although this makes sense, there has
    ' not been a lot of job security in pushing the LisaCode classes toward ever improved
    ' efficiency of coding and simplicity of modification.
    ' probably needs a LoadCaseOperations class (not a BaseNamedCustomTreeNodeOperations)
    ' to compliment this class

    ' this class doesn't do much b/c it will always be in the scope of another class
    ' (ModelData) that does more.

    ' for a solution there will be many LoadCases.  The linear static solution will
    ' always have load case 1 which acts as the model load case.  In that way it acts
    ' just like a solution load case in the other domains and in all cases.
    ' modal also has the modes as load cases and transient also has the Timesteps.


    ' see PropagateSelectionToLCs() for use of NodeProperties for propagating
    ' selection changes to load cases

    Private Structure ViewNotificationType 'use for interface notification
        Dim Manager As Boolean
    End Structure
    Private ViewChanges As ViewNotificationType     'use for interface notification

    ' if info is inappropriate for file output control lists below.
    Public NodeProperties As NodePropertyCollection
    Private ManagerNodeExpanded As Boolean
    Public SelectionProperties As SelectionPropertyCollection  ' need output methods for these
    Private ManagerNodeWithFieldValuesExpanded As Boolean
    Private FieldValues As FieldValueCollection
    Private ReactionForces As ReactionForcesClass  ' can just store reaction forces (programmed) in nodeprop

    Sub New()
        NodeProperties = New NodePropertyCollection
        SelectionProperties = New SelectionPropertyCollection
        FieldValues = New FieldValueCollection
        ReactionForces = New ReactionForcesClass

        ManagerNodeExpanded = True
        ManagerNodeWithFieldValuesExpanded = False

        ' Starts True so the first refresh check reports a change and the tree node gets built.
        ViewChanges.Manager = True
    End Sub

    Public Function DeepCopy() As LoadCase
        ' The new instance makes fresh collections, which the copies below then replace.
        DeepCopy = New LoadCase
        With DeepCopy
            .NodeProperties = NodeProperties.DeepCopy
            .SelectionProperties = SelectionProperties.DeepCopy
            .FieldValues = FieldValues.DeepCopy
            .ReactionForces = ReactionForces.DeepCopy
            ' ViewNotificationType is a Structure, so this assignment copies the flag rather than
            ' sharing it.
            .ViewChanges = ViewChanges
            .ManagerNodeExpanded = ManagerNodeExpanded
            .ManagerNodeWithFieldValuesExpanded = ManagerNodeWithFieldValuesExpanded
        End With
    End Function

    Default Public Property NodeFieldValue(ByVal fieldValue As FieldValueType, ByVal NodeID As Integer) As Double
        Get
            NodeFieldValue = FieldValues(fieldValue, NodeID)
        End Get
        Set(ByVal value As Double)
            FieldValues(fieldValue, NodeID) = value
        End Set
    End Property
    Public Property ElementFieldValue(ByVal fieldValue As FieldValueType, ByVal elemID As Integer, ByVal localNode As Integer) As Double
        Get
            ElementFieldValue = FieldValues.ElementValue(fieldValue, elemID, localNode)
        End Get
        Set(ByVal value As Double)
            FieldValues.ElementValue(fieldValue, elemID, localNode) = value
        End Set
    End Property
    Public Property GaussPointFieldValue(ByVal fieldValue As FieldValueType, ByVal elemID As Integer, ByVal gpNo As Integer) As Double
        Get
            GaussPointFieldValue = FieldValues.GaussPointValue(fieldValue, elemID, gpNo)
        End Get
        Set(ByVal value As Double)
            FieldValues.GaussPointValue(fieldValue, elemID, gpNo) = value
        End Set
    End Property
    Public Sub SetGaussPointCoordinates(ByVal elemID As Integer, ByVal gpNo As Integer, ByVal x As Double, ByVal y As Double, ByVal z As Double)
        FieldValues.SetGaussPointCoordinates(elemID, gpNo, x, y, z)
    End Sub

    Public Function DoesItNeedToRefreshManager(ByVal isSolution As Boolean) As Boolean
        ' Or and And evaluate every operand, so each collection is queried on every call. Field
        ' value changes count only for a solution, because only solution nodes show field values.
        DoesItNeedToRefreshManager = ViewChanges.Manager Or _
            NodeProperties.DoesItNeedToRefreshManager() Or _
            SelectionProperties.DoesItNeedToRefreshManager() Or _
            (FieldValues.DoesItNeedToRefreshManager() And isSolution)
    End Function

    Public Function ManagerTreeNode(ByVal model As ModelData, ByVal loadCases As LoadCaseCollection, ByVal lcName As String, ByVal isSolution As Boolean, _
    ByVal solutionModel As ModelData, ByVal namedSelections As NamedSelectionCollection) As Windows.Forms.TreeNode
        Dim loadCaseNode As ManagerCustomTreeNode

        If isSolution Then
            loadCaseNode = New ManagerCustomTreeNode(lcName, New LoadCaseWithFieldValuesOperations(model, loadCases, lcName, Me), CustomImageExes.LoadCase)
            For Each newNode As Windows.Forms.TreeNode In FieldValues.ManagerTreeNodes()
                loadCaseNode.Nodes.Add(newNode)
            Next
            ' The reaction forces node is added only when forces exist. This is why the reader and
            ' the setter raise the Manager flag when forces appear.
            If Not ReactionForces.IsEmpty Then
                loadCaseNode.Nodes.Add(ReactionForces.ManagerTreeNode)
            End If
            ' Solution and model nodes keep separate expanded states, so each view restores its
            ' own.
            If ManagerNodeWithFieldValuesExpanded Then loadCaseNode.Expand()
        Else
            loadCaseNode = New ManagerCustomTreeNode(lcName, New LoadCaseOperations(loadCases, lcName, Me, model, solutionModel), CustomImageExes.LoadCase)
            loadCaseNode.Nodes.AddRange(NodeProperties.ManagerTreeNodes(model).ToArray)
            loadCaseNode.Nodes.AddRange(SelectionProperties.ManagerTreeNodes(model, False, namedSelections).ToArray)
            If ManagerNodeExpanded Then loadCaseNode.Expand()
        End If
        ' Cleared once the node is rebuilt, so later checks report only new changes.
        ViewChanges.Manager = False
        Return loadCaseNode
    End Function

    Public Sub WriteLimlFileWithFieldValues(ByRef Writer As System.Xml.XmlWriter, ByVal LCname As String, ByVal legacyID As Integer, ByVal model As ModelData, ByVal fileFormatVersion As LimlFormatVersion)
        ' LCName needs legacyID ID
        Writer.WriteStartElement("loadcase")
        ' The numeric id attribute is written only for the v7 format. Other formats identify the
        ' load case by name alone.
        If fileFormatVersion = LimlFormatVersion.v7 Then
            Writer.WriteAttributeString("id", CStr(legacyID))
        End If
        Writer.WriteAttributeString("name", "", LCname)
        ' FieldValueCollection uses XCoordinate & YCoordinate instead of X & Y
        ' when it gers Field Value output
        FieldValues.WriteLimlFile(Writer, model)
        ReactionForces.WriteLimlFile(Writer)

        ' end tag for loadcase
        Writer.WriteEndElement()
    End Sub

    Public Sub WriteLimlFileWithoutFieldValues(ByRef Writer As System.Xml.XmlWriter, ByVal LCname As String, ByVal model As ModelData, ByVal fileFormatVersion As LimlFormatVersion)
        Writer.WriteStartElement("loadcase")
        ' No id attribute is written here for any format.
        Writer.WriteAttributeString("name", "", LCname)

        SelectionProperties.WriteLimlFile(Writer, model, fileFormatVersion, True, False)
        NodeProperties.WriteLimlFile(Writer, False, fileFormatVersion, True, False)

        ' end tag for loadcase
        Writer.WriteEndElement()

    End Sub

    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData, ByVal fileFormatVersion As Integer)
        ' no more read item stuff
        NodeProperties.ReadLimlFile(xpiter, False, False, False, fileFormatVersion)
        SelectionProperties.ReadLimlFile(xpiter, 0R, namedSelections, model, False, fileFormatVersion)
        FieldValues.ReadLimlFile(xpiter)
        ReactionForces.ReadLimlFile(xpiter)
        ' A file that brings reaction forces changes the tree, so the Manager node must be
        ' rebuilt.
        If Not ReactionForces.IsEmpty Then ViewChanges.Manager = True
    End Sub

    Public Property ReactionForce(ByVal nodeID As Integer, ByVal Type As PointLoadType) As Double
        Get
            ReactionForce = ReactionForces(nodeID, Type)
        End Get
        Set(ByVal Value As Double)
            ' Checked before the assignment, so only the change from empty to non-empty raises the
            ' flag.
            If ReactionForces.IsEmpty Then ViewChanges.Manager = True
            ReactionForces(nodeID, Type) = Value
        End Set
    End Property

    Public Sub GenerateNodalAveragedFieldValues(ByVal model As ModelData)
        FieldValues.GenerateNodalAveragedFieldValues(model)
    End Sub
    Public Sub GenerateVectorMagnitudes()
        FieldValues.GenerateVectorMagnitudes()
    End Sub
    Public Sub GenerateElementValues(ByVal Model As ModelData, ByVal thermalStrainTemperatures As ThermalStrain)
        ' Loads are applied into the thermal strain object as load case 1 before element values
        ' are generated from it.
        ApplyLoads(Model, thermalStrainTemperatures, 1)
        FieldValues.GenerateElementValues(Model, thermalStrainTemperatures)
    End Sub
    Public Sub DeleteElementValues()
        FieldValues.DeleteElementValues()
    End Sub
    Public Function DoesItNeedToRenderGraphics() As Boolean
        DoesItNeedToRenderGraphics = FieldValues.DoesItNeedToRenderGraphics() Or _
            NodeProperties.DoesItNeedToRenderGraphics() Or _
            SelectionProperties.DoesItNeedToRenderGraphics()
    End Function

    Public Sub RenderGraphics(ByVal model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal groupIsActive As Boolean)
        ' Loads and selections are drawn only for the active group; field values are drawn
        ' separately through RenderFieldValues.
        If groupIsActive Then
            NodeProperties.Render(model.DisplayInfo, model, xnaDevice, effect)
            SelectionProperties.Render(model.DisplayInfo, model, xnaDevice, effect, True)
        End If
    End Sub
    Public Sub RenderFieldValues(ByVal model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal forceTextureRebuild As Boolean)
        FieldValues.RenderGraphics(model, xnaDevice, effect, forceTextureRebuild)
    End Sub
    Public Sub RenderColorKey(ByRef Display As ViewSettings, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect)
        FieldValues.RenderColorKey(Display, xnaDevice, effect)
    End Sub
    Public Function CompareSolution(ByVal trialLoadCase As LoadCase, ByVal numberOfNodes As Integer, ByVal leadingText As String) As String
        ' The result is the field value comparison text followed by the reaction force comparison
        ' text, each starting with leadingText.
        CompareSolution = FieldValues.CompareSolution(trialLoadCase.FieldValues, leadingText)
        CompareSolution = CompareSolution & ReactionForces.CompareSolution(trialLoadCase.ReactionForces, numberOfNodes, leadingText)
    End Function

    ' apply load to equations; used for individual load case solve
    Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseID As Integer)
        ' Node loads are applied before selection loads, both under the given load case ID.
        NodeProperties.ApplyLoads(equations, loadCaseID)
        SelectionProperties.ApplyLoads(model, equations, loadCaseID)
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean)
        ManagerNodeExpanded = isExpanded
    End Sub
    Public Sub StoreExpandedStateWithFieldValues(ByVal isExpanded As Boolean)
        ManagerNodeWithFieldValuesExpanded = isExpanded
    End Sub

    Public ReadOnly Property FieldValueTypes() As System.Collections.Generic.IEnumerable(Of FieldValueType)
        Get
            Return FieldValues.FieldValueTypes
        End Get
    End Property

    Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection)
        SelectionProperties.NamedSelectionWasDeleted(deletedNamedSelection)
    End Sub

    Public Sub FillTable(ByVal table As TableData, ByVal columnOffset As Integer)
        FieldValues.FillTable(table, columnOffset)
    End Sub

    Public Function MaximumDisplacement(ByVal XFieldValue As FieldValueType, ByVal YFieldValue As FieldValueType, ByVal ZFieldValue As FieldValueType) As Double
        MaximumDisplacement = FieldValues.MaximumDisplacement(XFieldValue, YFieldValue, ZFieldValue)
    End Function
    Public Function ActiveFieldValueType() As FieldValueType
        Return FieldValues.ActiveFieldValueType()
    End Function

End Class
