''' <summary>
''' Represents a heat flow rate load: a scalar, constant or time dependent, on a named selection of
''' elements, faces or nodes. ApplyLoads and ApplyLoadsAtTime pass its value to Apply. Apply spreads
''' the total over element volume first, over face area when the selection has no volume, and evenly
''' over nodes when it has neither. As in spForce, EditUI sets the manager refresh flag and
''' ManagerTreeNode clears it. WriteLimlFile and the XML constructor share the "selection" attribute
''' and the "value" name of the scalar.
''' </summary>
Friend Class spHeatFlow
    Implements ISelectionProperty

    ''' <summary>
    ''' Manager is set by an accepted EditUI and cleared by ManagerTreeNode.
    ''' </summary>
    Public Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure
    Private ViewChanges As ViewNotificationType
    ''' <summary>
    ''' Total heat flow rate for the whole selection; Apply divides it up.
    ''' </summary>
    Private ScalarValue As LoadScalar
    Private mNamedSelection As INamedSelection
    Private ManagerNodeExpanded As Boolean

    Public Sub New(ByVal namedSelection As INamedSelection)
        MyBase.New()
        ScalarValue = New LoadScalar
        mNamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' Reads what WriteLimlFile writes; the "value" name must match the one used there.
    ''' </summary>
    Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        MyBase.New()
        Dim name As String = xpiter.Current.GetAttribute("selection", "")
        mNamedSelection = namedSelections.GetByName(name)
        ScalarValue = New LoadScalar(xpiter, "value")
    End Sub

    Public Sub New(ByVal value As Double, ByVal namedSelection As INamedSelection)
        mNamedSelection = namedSelection
        ScalarValue = New LoadScalar(value)
    End Sub


    Public Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable) Implements ISelectionProperty.ApplyConstraints

    End Sub

    Public Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double) Implements ISelectionProperty.ApplyConstraintsAtTime

    End Sub

    Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double) Implements ISelectionProperty.ApplyLoads
        Apply(model, equations, loadCaseId, ScalarValue.getValueTimeless)
    End Sub

    ''' <summary>
    ''' Time-dependent case, always into load case 1; nodalTemperatures is not used.
    ''' </summary>
    Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures() As Double) Implements ISelectionProperty.ApplyLoadsAtTime
        Apply(model, equations, 1, ScalarValue.getValueAtTime(time))
    End Sub

    ''' <summary>
    ''' Picks a single way to distribute the total, in a fixed order of priority. Element volume
    ''' comes first, then face area, then an even split over nodes.
    ''' </summary>
    Private Sub Apply(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal value As Double)
        Dim netElementVolume As Double = 0
        For Each elementNumber As Integer In model.NamedSelections.ElementsInSelection(model, False, False, mNamedSelection)
            netElementVolume = netElementVolume + model.ElementVolume(elementNumber)
        Next
        ' A zero total volume skips this step. Otherwise each element gets value divided by total
        ' volume: 50 over volumes 2 and 3 gives 10 per unit volume.
        If netElementVolume <> 0 Then
            For Each elementNumber As Integer In model.NamedSelections.ElementsInSelection(model, False, False, mNamedSelection)
                ElementMatrices.Apply1DofBodyLoad(model, equations, PointLoadType.HeatFlux, _
                                                  value / netElementVolume, elementNumber)
            Next
        End If

        Dim netFaceArea As Double = 0
        ' Faces are only used when the selection has no element volume.
        If netElementVolume = 0 Then
            For Each face1 As AFace In model.NamedSelections.FacesInSelection(mNamedSelection)
                netFaceArea = netFaceArea + model.element(face1.ElemID).AreaOfFace(face1.faceID, model.IsAxisymmetric)
            Next
            For Each face As AFace In model.NamedSelections.FacesInSelection(mNamedSelection)
                Dim elem As ElementWrapper = model.element(face.ElemID)
                ' Passes zero and the negated rate per unit area: a value of 12 over a total area
                ' of 4 passes -3.
                ElementMatrices.ApplyRobinBoundary(model, equations, PointLoadType.HeatFlux, elem, elem.Material, 0, -value / netFaceArea, face.faceID)
            Next
        End If
        ' Both totals are tested because netFaceArea stays zero whenever the face step was
        ' skipped.
        If (netFaceArea = 0) And (netElementVolume = 0) Then
            ' Nodes are counted first because each gets value divided by the count: 30 over 3
            ' nodes gives 10 each. With no nodes the loop never runs.
            Dim nodeCount As Integer = 0
            For Each n As Integer In model.NamedSelections.NodesInSelection(model, False, False, mNamedSelection)
                nodeCount = nodeCount + 1
            Next
            For Each n As Integer In model.NamedSelections.NodesInSelection(model, False, False, mNamedSelection)
                equations.ApplyLoad(n, PointLoadType.HeatFlux, value / nodeCount, loadCaseId)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Each field is replaced; the scalar and selection are taken through their own DeepCopy and
    ''' CopyOfMe, and a missing selection stays Nothing.
    ''' </summary>
    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        Dim copy As New spHeatFlow(DirectCast(Nothing, INamedSelection))
        copy.ViewChanges = Me.ViewChanges
        copy.ScalarValue = Me.ScalarValue.DeepCopy
        If Me.mNamedSelection IsNot Nothing Then
            copy.mNamedSelection = Me.mNamedSelection.CopyOfMe
        End If
        copy.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return copy
    End Function

    Public ReadOnly Property DefaultName As String Implements ISelectionProperty.DefaultName
        Get
            Return DefaultNameShared
        End Get
    End Property

    ''' <summary>
    ''' Display text, which differs from TypeName, the XML element name.
    ''' </summary>
    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "heat flow rate"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName As String
        Get
            Return "heatflow"
        End Get
    End Property

    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function

    ''' <summary>
    ''' Cancel leaves the selection and value untouched and returns False; OK replaces both, sets
    ''' the refresh flag and returns True.
    ''' </summary>
    Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI
        Using ui As New frmSelectionPropertyEditor

        ui.Text = DefaultName
        namedSelections.PopulateComboBox(ui.cboNS, mNamedSelection, AllowedSelectionTypes())

        ui.SetLoadComponents(ScalarValue.UiEditControls(allowTimeDependence, False, ""), allowTimeDependence)

        If ui.ShowDialog() = DialogResult.OK Then
            ViewChanges.Manager = True
            mNamedSelection = DirectCast(ui.cboNS.SelectedItem, NamedSelectionProvider).GetIt
            ScalarValue = New LoadScalar(ui.LoadControls)
            Return True
        Else
            Return False
        End If
        End Using
    End Function

    Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return False
    End Function

    Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode Implements ISelectionProperty.ManagerTreeNode
        Dim node As New ManagerCustomTreeNode(DefaultName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))
        If mNamedSelection IsNot Nothing Then
            node.Nodes.Add(mNamedSelection.ManagerTreeNode(model, namedSelections))
        End If
        ' Applies the shared check to the node with the allowed types, the selection and whether
        ' ValidityAnalysisType accepts the model's analysis type.
        CommonCode.SelectionPropertyTypeErrorCheck(node, AllowedSelectionTypes(), _
            mNamedSelection, ValidityAnalysisType( _
            model.AnalysisType))
        If ManagerNodeExpanded Then node.Expand()

        ' Clearing the flag completes the refresh cycle started by EditUI.
        ViewChanges.Manager = False
        Return node
    End Function

    ReadOnly Property NsName As String
        Get
            If mNamedSelection Is Nothing Then Return ""
            Return mNamedSelection.Name
        End Get
    End Property

    Public Sub ShowGraph() Implements ISelectionProperty.ShowGraph
        ScalarValue.ShowGraph(DefaultName, 0, Double.PositiveInfinity)
    End Sub

    ''' <summary>
    ''' Writes nothing for any format other than v8; an unset selection gives an empty "selection"
    ''' attribute.
    ''' </summary>
    Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            Writer.WriteAttributeString("selection", "", NsName)
            ScalarValue.WriteLimlFile(Writer, "value")
            Writer.WriteEndElement()
        End If
    End Sub

    ''' <summary>
    ''' Compares by reference, so only the exact instance held here clears the link.
    ''' </summary>
    Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As Lisa8.INamedSelection) Implements Lisa8.ISelectionProperty.NamedSelectionWasDeleted
        If mNamedSelection Is deletedNamedSelection Then mNamedSelection = Nothing
    End Sub

    Public Function HasNamedSelection(ByVal namedSelection As Lisa8.INamedSelection) As Boolean Implements Lisa8.ISelectionProperty.HasNamedSelection
        Return namedSelection Is mNamedSelection
    End Function

    ''' <summary>
    ''' Elements, faces and nodes, matching the three branches of Apply.
    ''' </summary>
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Elements Or SelectionType.Faces Or SelectionType.Nodes
    End Function

    Public Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
        Return True
    End Function

    ''' <summary>
    ''' Draws spheres rather than arrows, since the load has no direction.
    ''' </summary>
    Public Sub Render(ByRef Display As Lisa8.ViewSettings, ByVal model As Lisa8.ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal time As Double, ByVal isActive As Boolean) Implements Lisa8.ISelectionProperty.Render
        If Display.ShowLoads Then
            Direct3D.RenderAVertexBuffer( _
                             xnaDevice, _
                            effect, _
                            CommonCode.VertexBufferSpheres(Display, model, xnaDevice, mNamedSelection), _
                            Microsoft.Xna.Framework.Graphics.PrimitiveType.TriangleList, _
                            False _
                            )
        End If
    End Sub

    Public ReadOnly Property CanWriteLimlLoads As Boolean Implements Lisa8.ISelectionProperty.CanWriteLimlLoads
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Accepted only in steady and transient 3D thermal analyses.
    ''' </summary>
    Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        Return analysisType = ModelDataBase.AnalysisTypeType.ThermalSteady3D Or analysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D
    End Function

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements Lisa8.ISelectionProperty.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub

End Class
