' Represents a distributed force per unit length on line faces of a face named selection, for the
' analysis types listed in ValidityAnalysisType. spLinePressure holds the selection and hands
' loading, rendering, graphing and file output to an ILinePressure strategy. LinePressureXYZ takes
' components in global axes and integrates them over two- or three-node line faces.
' LinePressureUVW takes components in a beam element's local axes and converts them for each LINE2
' element. EditUI switches between the two strategies through radio buttons, and
' ViewChanges.Manager marks an edit until ManagerTreeNode rebuilds the tree node.
Imports System.Xml, System.Xml.XPath, Microsoft.Xna.Framework, Microsoft.Xna.Framework.Graphics

Class spLinePressure
    Implements ISelectionProperty

#Region " Data "
    Structure ViewNotificationType
        Public Manager As Boolean
    End Structure
    Private ViewChanges As ViewNotificationType

    ''' <summary>
    ''' Holds either a LinePressureXYZ or a LinePressureUVW. The concrete type decides how the three
    ''' components are read, and EditUI inspects it to preselect a radio button.
    ''' </summary>
    Private LinePressure As ILinePressure
    Private NamedSelection As INamedSelection
    Private ManagerNodeExpanded As Boolean
#End Region

#Region " Properties "
    Public ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
        Get
            Return DefaultNameShared()
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "line pressure"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "linepressure"
        End Get
    End Property
    Public ReadOnly Property NsName() As String
        Get
            If NamedSelection Is Nothing Then Return ""
            Return NamedSelection.Name
        End Get
    End Property
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Defaults to global X, Y, Z components.
    ''' </summary>
    Public Sub New(ByVal namedSelection As INamedSelection)
        LinePressure = New LinePressureXYZ
        Me.NamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' Reads an element written by WriteLimlFile. A child named u marks the local UVW form and is
    ''' checked first; otherwise a child named x marks the global XYZ form. If neither child exists,
    ''' LinePressure is left Nothing.
    ''' </summary>
    Public Sub New(ByVal xpiter As XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim nsName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(nsName)

        If xpiter.Current.MoveToChild("u", "") Then
            ' MoveToChild moved the navigator onto the child, so it is moved back to the property
            ' element before the component reader takes the iterator.
            xpiter.Current.MoveToParent()
            LinePressure = New LinePressureUVW(xpiter)
        ElseIf xpiter.Current.MoveToChild("x", "") Then
            xpiter.Current.MoveToParent()
            LinePressure = New LinePressureXYZ(xpiter)
        End If
    End Sub

    Public Sub New(ByVal timeStepListX As Dictionary(Of Integer, Double), ByVal timeStepListY As Dictionary(Of Integer, Double), ByVal timeStepListZ As Dictionary(Of Integer, Double), ByVal timeStepSize As Double, ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        LinePressure = New LinePressureXYZ(timeStepListX, timeStepListY, timeStepListZ, timeStepSize)
    End Sub

    ''' <summary>
    ''' The three values are read as U, V, W when uvw is True and as X, Y, Z otherwise.
    ''' </summary>
    Public Sub New(ByVal linePressureX As Double, ByVal linePressureY As Double, ByVal linePressureZ As Double, ByVal namedSelection As INamedSelection, Optional ByVal uvw As Boolean = False)
        Me.NamedSelection = namedSelection
        If uvw Then
            LinePressure = New LinePressureUVW(linePressureX, linePressureY, linePressureZ)
        Else
            LinePressure = New LinePressureXYZ(linePressureX, linePressureY, linePressureZ)
        End If
    End Sub
#End Region

#Region " Solver "
    Public Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable) Implements ISelectionProperty.ApplyConstraints
    End Sub

    Public Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double) Implements ISelectionProperty.ApplyConstraintsAtTime
    End Sub

    Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoads
        LinePressure.ApplyLoads(model, equations, loadCaseId, nodalTemperatures, NamedSelection)
    End Sub

    Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoadsAtTime
        ' Only the time is passed on; the strategy itself chooses the load case used for
        ' time-dependent loading.
        LinePressure.ApplyLoadsAtTime(model, equations, time, NamedSelection)
    End Sub
#End Region

#Region " Misc "
    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        ' Starts from a default XYZ instance and then replaces the strategy with a deep copy of
        ' the current one, so the copy keeps the XYZ or UVW form. The selection is copied through
        ' CopyOfMe only when one is set.
        Dim newThing As New spLinePressure(Nothing)
        newThing.ViewChanges = ViewChanges
        newThing.LinePressure = LinePressure.DeepCopy()
        If NamedSelection IsNot Nothing Then newThing.NamedSelection = NamedSelection.CopyOfMe
        newThing.ManagerNodeExpanded = ManagerNodeExpanded
        Return newThing
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function

    Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode Implements ISelectionProperty.ManagerTreeNode
        Dim TN As New ManagerCustomTreeNode(DefaultName(), New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))
        If NamedSelection IsNot Nothing Then TN.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections))
        CommonCode.SelectionPropertyTypeErrorCheck(TN, AllowedSelectionTypes(), NamedSelection, ValidityAnalysisType(model.AnalysisType))
        If ManagerNodeExpanded Then TN.Expand()

        ' Cleared after building the node, so DoesItNeedToRefreshManager stays False until EditUI
        ' sets it again.
        ViewChanges.Manager = False
        Return TN
    End Function

    Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI
        Using mapdlg As New frmSelectionPropertyEditor

        mapdlg.Text = DefaultName()
        namedSelections.PopulateComboBox(mapdlg.cboNS, NamedSelection, AllowedSelectionTypes)

        'sub type selection buttons
        mapdlg.rdoSubType1.Text = "X, Y, Z (global)"
        mapdlg.rdoSubType2.Text = "U, V, W (beam element)"
        mapdlg.rdoSubType1.Visible = True
        mapdlg.rdoSubType2.Visible = True
        ' The radio button that matches the current strategy type is checked before the handlers
        ' are attached, so this initial choice does not reload the load controls.
        If TypeOf LinePressure Is LinePressureXYZ Then
            mapdlg.rdoSubType1.Checked = True
        ElseIf TypeOf LinePressure Is LinePressureUVW Then
            mapdlg.rdoSubType2.Checked = True
        End If
        ' These handlers are attached to the buttons of this dialog instance, which is disposed
        ' when the Using block ends.
        AddHandler mapdlg.rdoSubType1.CheckedChanged, AddressOf rdoXYZ_CheckedChanged
        AddHandler mapdlg.rdoSubType2.CheckedChanged, AddressOf rdoUVW_CheckedChanged

        mapdlg.SetLoadComponents(LinePressure.UiEditControls(allowTimeDependence), allowTimeDependence)

        If mapdlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            NamedSelection = DirectCast(mapdlg.cboNS.SelectedItem, NamedSelectionProvider).GetIt
            ' The checked radio button decides which class parses the dialog's load controls, not
            ' the original strategy type, so switching the option in the dialog yields a load of
            ' the other form.
            If mapdlg.rdoSubType1.Checked Then LinePressure = New LinePressureXYZ(mapdlg.LoadControls)
            If mapdlg.rdoSubType2.Checked Then LinePressure = New LinePressureUVW(mapdlg.LoadControls)
            Return True
        End If
        End Using
        Return False
    End Function

    ''' <summary>
    ''' When the XYZ option becomes checked, the editor's load controls are replaced with those of a
    ''' new default LinePressureXYZ, so components typed in earlier are not carried over. The radio
    ''' button must sit directly on the editor form, or the DirectCast throws.
    ''' </summary>
    Private Sub rdoXYZ_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        If DirectCast(sender, RadioButton).Checked Then
            Dim newPressure As New LinePressureXYZ
            Dim parentPressureEditor As frmSelectionPropertyEditor = DirectCast(DirectCast(sender, RadioButton).Parent, frmSelectionPropertyEditor)
            parentPressureEditor.SetLoadComponents(newPressure.UiEditControls(parentPressureEditor.AllowTimeDependence), parentPressureEditor.AllowTimeDependence)
        End If
    End Sub
    ''' <summary>
    ''' Works the same way as rdoXYZ_CheckedChanged for the UVW form, building the controls from a
    ''' default LinePressureUVW.
    ''' </summary>
    Private Sub rdoUVW_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        If DirectCast(sender, RadioButton).Checked Then
            Dim newPressure As New LinePressureUVW
            Dim parentPressureEditor As frmSelectionPropertyEditor = DirectCast(DirectCast(sender, RadioButton).Parent, frmSelectionPropertyEditor)
            parentPressureEditor.SetLoadComponents(newPressure.UiEditControls(parentPressureEditor.AllowTimeDependence), parentPressureEditor.AllowTimeDependence)
        End If
    End Sub

    Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
        ' Only the v8 format is written. The strategy writes its own component children, and the
        ' XML constructor later uses those to tell UVW from XYZ.
        If fileFormatVersion <> LimlFormatVersion.v8 Then Exit Sub
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)
        LinePressure.WriteLimlFile(Writer)
        Writer.WriteEndElement()
    End Sub

    Public Sub ShowGraph() Implements ISelectionProperty.ShowGraph
        LinePressure.ShowGraph(DefaultName())
    End Sub

    Public Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return False
    End Function
#End Region

#Region " Named Selection Management "
    Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
        ' The comparison is by reference, so only the exact deleted object detaches this load;
        ' after that, Render draws nothing because the selection is Nothing.
        If NamedSelection Is deletedNamedSelection Then NamedSelection = Nothing
    End Sub

    Public Function HasNamedSelection(ByVal namedSelection As INamedSelection) As Boolean Implements ISelectionProperty.HasNamedSelection
        Return namedSelection Is Me.NamedSelection
    End Function
#End Region

#Region " Graphics "
    Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function

    Public Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
        Return True
    End Function

    Public Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect, ByVal time As Double, ByVal isActive As Boolean) Implements ISelectionProperty.Render
        ' Nothing is drawn when there is no selection or when loads are hidden in the view
        ' settings.
        If NamedSelection IsNot Nothing AndAlso Display.ShowLoads Then
            LinePressure.Render(Display, model, xnaDevice, effect, NamedSelection, time)
        End If
    End Sub
#End Region

#Region " Validity Checks "
    Public ReadOnly Property CanWriteLimlLoads() As Boolean Implements ISelectionProperty.CanWriteLimlLoads
        Get
            Return True
        End Get
    End Property

    Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        ' Lists the analysis types in which this load is accepted; for any other type,
        ' ManagerTreeNode flags the node.
        Return analysisType = ModelDataBase.AnalysisTypeType.Static2D Or _
           analysisType = ModelDataBase.AnalysisTypeType.Static3D Or _
           analysisType = ModelDataBase.AnalysisTypeType.StaticAxi Or _
           analysisType = ModelDataBase.AnalysisTypeType.Modal2D Or _
           analysisType = ModelDataBase.AnalysisTypeType.ModalBeam2D Or _
           analysisType = ModelDataBase.AnalysisTypeType.Modal3D3 Or _
           analysisType = ModelDataBase.AnalysisTypeType.Modal3D6 Or _
           analysisType = ModelDataBase.AnalysisTypeType.Eigen3D3 Or _
           analysisType = ModelDataBase.AnalysisTypeType.DynResp2D Or _
           analysisType = ModelDataBase.AnalysisTypeType.DynResp3D Or _
           analysisType = ModelDataBase.AnalysisTypeType.DynRespAxi Or _
           analysisType = ModelDataBase.AnalysisTypeType.BucklingBeam2D Or _
           analysisType = ModelDataBase.AnalysisTypeType.MaxCode
    End Function
#End Region

#Region " Ui "
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements ISelectionProperty.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub
#End Region

End Class

Class LinePressureXYZ
    Implements ILinePressure

    ''' <summary>
    ''' The vector is built with False as its flag, whereas LinePressureUVW passes True. Its
    ''' components are global X, Y, Z force per length.
    ''' </summary>
    Dim VectorValue As LoadVector

    Public Sub New()
        VectorValue = New LoadVector(False)
    End Sub
    Public Sub New(ByVal timeStepListX As Dictionary(Of Integer, Double), ByVal timeStepListY As Dictionary(Of Integer, Double), ByVal timeStepListZ As Dictionary(Of Integer, Double), ByVal timeStepSize As Double)
        VectorValue = New LoadVector(timeStepListX, timeStepListY, timeStepListZ, timeStepSize, False, False)
    End Sub
    Public Sub New(ByVal linePressureX As Double, ByVal linePressureY As Double, ByVal linePressureZ As Double)
        VectorValue = New LoadVector(linePressureX, linePressureY, linePressureZ, False)
    End Sub
    Public Sub New(ByVal xpiter As XPathNodeIterator)
        VectorValue = New LoadVector(xpiter, False)
    End Sub
    Public Sub New(ByVal UiEditData As IList(Of LoadComponentEditor))
        VectorValue = New LoadVector(UiEditData, False)
    End Sub
    Public Function DeepCopy() As ILinePressure Implements ILinePressure.DeepCopy
        Dim newThing As New LinePressureXYZ
        newThing.VectorValue = VectorValue.DeepCopy
        Return newThing
    End Function

    Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter) Implements ILinePressure.WriteLimlFile
        VectorValue.WriteLimlFile(Writer)
    End Sub

    Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures As Double(), ByVal namedselection As INamedSelection) Implements ILinePressure.ApplyLoads
        ApplyToFaces(model, equations, loadCaseId, VectorValue.getXtimeless(), VectorValue.getYtimeless(), VectorValue.getZtimeless(), namedselection)
    End Sub

    Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal namedSelection As INamedSelection) Implements ILinePressure.ApplyLoadsAtTime
        ' Time-dependent loading always goes to load case 1, whatever case the static path
        ' receives.
        ApplyToFaces(model, equations, 1, VectorValue.getXatTime(time), VectorValue.getYatTime(time), VectorValue.getZatTime(time), namedSelection)
    End Sub

    ''' <summary>
    ''' Only faces whose shape is Line2 or Line3 receive load; any other face in the selection is
    ''' skipped.
    ''' </summary>
    Private Sub ApplyToFaces(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal pressureX As Double, ByVal pressureY As Double, ByVal pressureZ As Double, ByVal namedSelection As INamedSelection)
        Dim detJ As Double
        Dim tempload As Double()
        Dim element As ElementWrapper
        'Face Loop
        For Each face As AFace In model.NamedSelections.FacesInSelection(namedSelection)
            element = model.Element(face.ElemID)
            If element.FaceShape(face.FaceID) = FaceShapeType.Line2 Or element.FaceShape(face.FaceID) = FaceShapeType.Line3 Then

                'find Jacobean evaluate at arbitray point.
                Dim N = New Double(element.EType) {}
                ' N has EType + 1 entries, indices 0 to EType. RobinBoundaryGeneral is evaluated
                ' at a single point to give detJ, and that one value then scales all three
                ' pressure components before LoadVectorGeneralForce spreads them over the face's
                ' nodes.
                ElementMatrices.RobinBoundaryGeneral(element, face.FaceID, N, 1.0, 0.0, 0.0, 1.0, 1.0, 0.0, 0.0, model.Is2D, detJ)

                'set Tempload for a specified face
                tempload = ElementMatrices.LoadVectorGeneralForce(element, face.FaceID, detJ * pressureX, detJ * pressureY, detJ * pressureZ)

                'apply load, element by element
                For node As Integer = 1 To element.EType
                    ' tempload holds three entries per node starting at index 1, so node n's X, Y,
                    ' Z forces sit at 1+3(n-1), 2+3(n-1) and 3+3(n-1). For example, node 2 reads
                    ' indices 4, 5 and 6, and index 0 is never read.
                    equations.ApplyLoad(element(node), PointLoadType.ForceX, tempload(1 + (node - 1) * 3), loadCaseId)
                    equations.ApplyLoad(element(node), PointLoadType.ForceY, tempload(2 + (node - 1) * 3), loadCaseId)
                    equations.ApplyLoad(element(node), PointLoadType.ForceZ, tempload(3 + (node - 1) * 3), loadCaseId)
                Next
            End If
        Next
    End Sub

    Public Sub ShowGraph(ByVal label As String) Implements ILinePressure.ShowGraph
        VectorValue.ShowGraph(label, 0, Double.PositiveInfinity)
    End Sub

    Public Function UiEditControls(ByVal allowTimeDependence As Boolean) As IList(Of LoadComponentEditor) Implements ILinePressure.UiEditControls
        Return VectorValue.UiEditControls(allowTimeDependence, False)

    End Function

    Public Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect, ByVal namedSelection As INamedSelection, ByVal time As Double) Implements ILinePressure.Render
        ' Arrows are drawn only for a face-type selection, one arrow per line face.
        If namedSelection.MatchesType(SelectionType.Faces) Then

            'Create Line Lists
            Dim selectedFaceList As New List(Of AFace)
            Dim forceVectors As New List(Of Vector3)

            'condense list of faces to those actually on surface of the model
            For Each face As AFace In namedSelection.Faces
                If model.Element(face.ElemID).FaceShape(face.FaceID) = FaceShapeType.Line2 Or model.Element(face.ElemID).FaceShape(face.FaceID) = FaceShapeType.Line3 Then
                    selectedFaceList.Add(face)
                    ' Every arrow gets the same global vector evaluated at the given time, because
                    ' XYZ components do not depend on the face.
                    forceVectors.Add(New Vector3(VectorValue.getXatTime(time), VectorValue.getYatTime(time), VectorValue.getZatTime(time)))
                End If
            Next

            'Create Arrows
            effect.LightingEnabled = False
            ' Lighting is switched off around this wireframe line-list draw and back on
            ' afterwards, so later drawing with the shared effect is lit again.
            Direct3D.RenderAVertexBuffer(xnaDevice, effect, Direct3D.CreateWireframeArrows(Display, model, xnaDevice, selectedFaceList, forceVectors), PrimitiveType.LineList, False)
            effect.LightingEnabled = True
        End If
    End Sub

End Class

Class LinePressureUVW
    Implements ILinePressure

    ''' <summary>
    ''' The vector is built with True as its flag. Its components are U, V, W in the beam element's
    ''' local axes.
    ''' </summary>
    Dim VectorValue As LoadVector

    Public Sub New()
        VectorValue = New LoadVector(True)
    End Sub
    Public Sub New(ByVal timeStepListX As Dictionary(Of Integer, Double), ByVal timeStepListY As Dictionary(Of Integer, Double), ByVal timeStepListZ As Dictionary(Of Integer, Double), ByVal timeStepSize As Double)
        VectorValue = New LoadVector(timeStepListX, timeStepListY, timeStepListZ, timeStepSize, False, True)
    End Sub
    Public Sub New(ByVal linePressureU As Double, ByVal linePressureV As Double, ByVal linePressureW As Double)
        VectorValue = New LoadVector(linePressureU, linePressureV, linePressureW, True)
    End Sub
    Public Sub New(ByVal xpiter As XPathNodeIterator)
        VectorValue = New LoadVector(xpiter, True)
    End Sub
    Public Sub New(ByVal UiEditData As IList(Of LoadComponentEditor))
        VectorValue = New LoadVector(UiEditData, True)
    End Sub
    Public Function DeepCopy() As ILinePressure Implements ILinePressure.DeepCopy
        Dim newThing As New LinePressureUVW
        newThing.VectorValue = VectorValue.DeepCopy
        Return newThing
    End Function

    Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter) Implements ILinePressure.WriteLimlFile
        VectorValue.WriteLimlFile(Writer)
    End Sub

    Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures As Double(), ByVal namedselection As INamedSelection) Implements ILinePressure.ApplyLoads
        ApplyToFaces(model, equations, loadCaseId, VectorValue.getXtimeless(), VectorValue.getYtimeless(), VectorValue.getZtimeless(), namedselection)
    End Sub

    Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal namedselection As INamedSelection) Implements ILinePressure.ApplyLoadsAtTime
        ApplyToFaces(model, equations, 1, VectorValue.getXatTime(time), VectorValue.getYatTime(time), VectorValue.getZatTime(time), namedselection)
    End Sub

    Private Sub ApplyToFaces(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal pressureX As Double, ByVal pressureY As Double, ByVal pressureZ As Double, ByVal namedSelection As INamedSelection)
        Dim tempload As Double()
        Dim element As ElementWrapper
        For Each face As AFace In model.NamedSelections.FacesInSelection(namedSelection)
            element = model.Element(face.ElemID)
            ' Only face 1 of LINE2 elements is loaded, so other element shapes and other faces in
            ' the selection are skipped. LoadVectorForcePerLengthLocal takes the element ID and
            ' the local components and returns three entries per node from index 1, which are
            ' applied the same way as in LinePressureXYZ.
            If element.Shape = ShapeType.LINE2 And face.FaceID = 1 Then 'calculate local pressure on line load
                tempload = ElementMatrices.LoadVectorForcePerLengthLocal(model, face.ElemID, pressureX, pressureY, pressureZ)

                'apply load element by element
                For node As Integer = 1 To element.EType
                    equations.ApplyLoad(element(node), PointLoadType.ForceX, tempload(1 + (node - 1) * 3), loadCaseId)
                    equations.ApplyLoad(element(node), PointLoadType.ForceY, tempload(2 + (node - 1) * 3), loadCaseId)
                    equations.ApplyLoad(element(node), PointLoadType.ForceZ, tempload(3 + (node - 1) * 3), loadCaseId)
                Next
            End If
        Next
    End Sub

    Public Sub ShowGraph(ByVal label As String) Implements ILinePressure.ShowGraph
        VectorValue.ShowGraph(label, 0, Double.PositiveInfinity)
    End Sub

    Public Function UiEditControls(ByVal allowTimeDependence As Boolean) As IList(Of LoadComponentEditor) Implements ILinePressure.UiEditControls
        Return VectorValue.UiEditControls(allowTimeDependence, False)
    End Function

    Public Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect, ByVal namedSelection As INamedSelection, ByVal time As Double) Implements ILinePressure.Render
        If namedSelection.MatchesType(SelectionType.Faces) Then

            'Create Line Lists
            Dim selectedFaceList As New List(Of AFace)
            Dim forceVectors As New List(Of Vector3)

            'condense list of faces to those actually on surface of the model
            Dim localForce As Double()
            For Each face As AFace In namedSelection.Faces
                ' Uses the same filter as ApplyToFaces, so arrows appear only where load would be
                ' applied.
                If model.Element(face.ElemID).Shape = ShapeType.LINE2 And face.FaceID = 1 Then
                    selectedFaceList.Add(face)
                    localForce = ElementMatrices.LoadVectorForcePerLengthLocal(model, face.ElemID, VectorValue.getXatTime(time), VectorValue.getYatTime(time), VectorValue.getZatTime(time))
                    ' The arrow direction is taken from the first three entries of the converted
                    ' load vector, which are the components at node 1, narrowed to Single for
                    ' Vector3.
                    forceVectors.Add(New Vector3(CType(localForce(1), Single), CType(localForce(2), Single), CType(localForce(3), Single)))
                End If
            Next

            'Create Arrows
            effect.LightingEnabled = False
            Direct3D.RenderAVertexBuffer(xnaDevice, effect, Direct3D.CreateWireframeArrows(Display, model, xnaDevice, selectedFaceList, forceVectors), PrimitiveType.LineList, False)
            effect.LightingEnabled = True
        End If


    End Sub

End Class
