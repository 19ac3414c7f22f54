' Represents a convection boundary on the faces of a named selection, set by an ambient
' temperature and a heat transfer coefficient. Both load entry points go through Apply, which adds
' a Robin term on each face. A static solve uses the timeless values, and a transient solve uses
' the values sampled at a given time. Render draws one arrow per visible face, built by
' CreateSymbols from the template in MakeConvectionArrow and moved to each face centre.
' WriteLimlFileV7 writes one element per face, optionally converted from kelvin to celsius.
Option Explicit On

Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics

Friend Class spConvection
    Implements ISelectionProperty

    Public Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure
    ''' <summary>
    ''' Raised by EditUI and cleared by ManagerTreeNode, then reported through
    ''' DoesItNeedToRefreshManager.
    ''' </summary>
    Private ViewChanges As ViewNotificationType
    Private AmbientTemperature As LoadScalar
    Private HeatTransferCoefficient As LoadScalar
    Private NamedSelection As INamedSelection
    Private ManagerNodeExpanded As Boolean

    'Constructors
    Public Sub New(ByVal namedSelection As INamedSelection)
        ' Both values start as default LoadScalar objects, so DeepCopy, Apply and the writers have
        ' an object to call even before any edit.
        AmbientTemperature = New LoadScalar
        HeatTransferCoefficient = New LoadScalar
        Me.NamedSelection = namedSelection
    End Sub
    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        'Read values from the input disk file
        Dim nsName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(nsName)
        ' The element names ambienttemp and coefficient must match those written by WriteLimlFile,
        ' or the values will not be found on reload.
        AmbientTemperature = New LoadScalar(xpiter, "ambienttemp")
        HeatTransferCoefficient = New LoadScalar(xpiter, "coefficient")
    End Sub
    Public Sub New(ByVal ambientTemp As Double, ByVal heatTransferCoeff As Double, ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        Me.AmbientTemperature = New LoadScalar(ambientTemp)
        Me.HeatTransferCoefficient = New LoadScalar(heatTransferCoeff)
    End Sub

    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        ' Built with no selection and then filled field by field. Both scalars are deep copied,
        ' and the selection is whatever CopyOfMe returns.
        Dim retval As New spConvection(Nothing)
        retval.ViewChanges = ViewChanges
        retval.AmbientTemperature = AmbientTemperature.DeepCopy
        retval.HeatTransferCoefficient = HeatTransferCoefficient.DeepCopy
        If Not NamedSelection Is Nothing Then retval.NamedSelection = NamedSelection.CopyOfMe
        retval.ManagerNodeExpanded = ManagerNodeExpanded
        Return retval
    End Function

    Public Sub WriteLimlFile(ByVal Writer As Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
        ' Only v8 produces output. The selection is stored by name and each value under its own
        ' element name, matching what the file-reading constructor expects.
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(Me.TypeName)
            Writer.WriteAttributeString("selection", "", Me.NsName)
            'Write values to LimlDisk file
            AmbientTemperature.WriteLimlFile(Writer, "ambienttemp")
            HeatTransferCoefficient.WriteLimlFile(Writer, "coefficient")
            Writer.WriteEndElement()
        End If
    End Sub

    Public Sub WriteLimlFileV7(ByVal Writer As Xml.XmlWriter, ByVal convertTemperatures As Boolean)
        'Convert temperatures from kelvin to celsius if requested.
        If NamedSelection Is Nothing Then Exit Sub
        ' Iterates the selection's own face list, not model.NamedSelections.FacesInSelection. It
        ' writes one element per face with the element and face ids and the timeless values, and
        ' nothing at all when the selection is unset.
        For Each af As AFace In NamedSelection.Faces
            Writer.WriteStartElement("convection")
            Writer.WriteAttributeString("eid", "", af.ElemID)
            Writer.WriteAttributeString("faceid", "", af.FaceID)
            If convertTemperatures Then
                ' Subtracting 273.15 writes 300 K as 26.85; the coefficient is written unchanged
                ' in both cases.
                Writer.WriteAttributeString("ambienttemp", "", Me.AmbientTemperature.getValueTimeless - 273.15)
            Else
                Writer.WriteAttributeString("ambienttemp", "", Me.AmbientTemperature.getValueTimeless)
            End If

            Writer.WriteAttributeString("coefficient", "", Me.HeatTransferCoefficient.getValueTimeless)
            Writer.WriteEndElement()
        Next
    End Sub

    ''' <summary>
    ''' Shared by the static and transient paths. Each face gets htCoeff as the Robin coefficient
    ''' and -htCoeff*ambientTemp as the source, so h = 10 with an ambient of 300 gives 10 and -3000.
    ''' </summary>
    Private Sub Apply(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal ambientTemp As Double, ByVal htCoeff As Double)
        Dim elem As ElementWrapper
        For Each af As AFace In model.NamedSelections.FacesInSelection(NamedSelection)
            elem = model.element(af.ElemID)
            ElementMatrices.ApplyRobinBoundary(model, equations, PointLoadType.HeatFlux, elem, elem.Material, htCoeff,
                     -htCoeff * ambientTemp, af.FaceID)
        Next
    End Sub
    Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double) Implements ISelectionProperty.ApplyLoads
        'Apply the load to the supplied equations, for the given model.
        'Integrate the heat flux across the element faces on the selection
        Apply(model, equations, loadCaseId, Me.AmbientTemperature.getValueTimeless, Me.HeatTransferCoefficient.getValueTimeless)
    End Sub

    Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures() As Double) Implements ISelectionProperty.ApplyLoadsAtTime
        ' Samples both values at the given time, so a time-dependent ambient or coefficient
        ' changes the boundary at each step; the load case is fixed at 1 here.
        Apply(model, equations, 1, AmbientTemperature.getValueAtTime(time), HeatTransferCoefficient.getValueAtTime(time))
    End Sub

    Public Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable) Implements ISelectionProperty.ApplyConstraints
        'no operations required here
    End Sub
    Public Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double) Implements ISelectionProperty.ApplyConstraintsAtTime
        'no operations required here
    End Sub

    Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As TreeNode Implements ISelectionProperty.ManagerTreeNode
        ' Rebuilds the tree node with the selection as a child when one is set and has it
        ' error-checked against faces and the thermal analysis types. Clearing the refresh flag
        ' here pairs with EditUI raising it.
        Dim retval As ManagerCustomTreeNode = New ManagerCustomTreeNode(DefaultName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))
        If Not NamedSelection Is Nothing Then retval.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections))
        SelectionPropertyTypeErrorCheck(retval, spConvection.AllowedSelectionTypes, NamedSelection, spConvection.ValidityAnalysisType(model.AnalysisType))
        If ManagerNodeExpanded Then retval.Expand()
        ViewChanges.Manager = False
        Return retval
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function

    Public ReadOnly Property NsName() As String
        Get
            If NamedSelection Is Nothing Then Return ""
            Return NamedSelection.Name
        End Get
    End Property

    Public ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
        Get
            Return DefaultNameShared()
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "convection"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "convectionbc"
        End Get
    End Property

    Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI
        Using editBox As New frmSelectionPropertyEditor
        ' Two editors are collected, the first control from each scalar's UiEditControls, with
        ' time dependence switched off in both and in the dialog.
        Dim lec As New List(Of LoadComponentEditor)
        editBox.Text = DefaultName
        namedSelections.PopulateComboBox(editBox.cboNS, NamedSelection, spConvection.AllowedSelectionTypes)
        lec.Add(AmbientTemperature.UiEditControls(False, False, "Ambient temperature")(0))
        lec.Add(HeatTransferCoefficient.UiEditControls(False, False, "Heat transfer coefficient")(0))
        ' Moves the coefficient editor right by the ambient editor's width, so it sits beside the
        ' ambient editor.
        lec(1).Left += lec(0).Width
        editBox.SetLoadComponents(lec, False)
        If editBox.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            NamedSelection = CType(editBox.cboNS.SelectedItem, NamedSelectionProvider).GetIt
            ' LoadControls(0) and LoadControls(1) map back in the order the editors were added:
            ' ambient first, then coefficient.
            AmbientTemperature = New LoadScalar(editBox.LoadControls(0))
            HeatTransferCoefficient = New LoadScalar(editBox.LoadControls(1))
            Return True
        End If
        End Using
        Return False
    End Function

    Public Sub ShowGraph() Implements ISelectionProperty.ShowGraph
        'no operations
    End Sub

    Public Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return False
    End Function

    Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
        'if the named selection was deleted, then set the member variable to Nothing
        If NamedSelection Is deletedNamedSelection Then NamedSelection = Nothing
    End Sub

    Public Function HasNamedSelection(ByVal namedSelection As INamedSelection) As Boolean Implements ISelectionProperty.HasNamedSelection
        Return namedSelection Is Me.NamedSelection
    End Function

    ''' <summary>
    ''' Faces only, since Apply and CreateSymbols both iterate faces.
    ''' </summary>
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function

    Public Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
        Return True
    End Function

    Public Sub Render(ByRef Display As ViewSettings, model As ModelData, ByVal xnaDevice As Graphics.GraphicsDevice, ByRef effect As BasicEffect, time As Double,
         ByVal isActive As Boolean) Implements ISelectionProperty.Render
        If Not Display.ShowLoads Then Exit Sub
        ' Lighting is switched back on unconditionally after the draw.
        effect.LightingEnabled = False 'Don't light our convection arrows
        ' CreateSymbols returns Nothing when there is no selection, the zoom is zero or no face is
        ' visible, and that value goes straight to RenderAVertexBuffer.
        RenderAVertexBuffer(xnaDevice, effect, Me.CreateSymbols(Display, model, xnaDevice), PrimitiveType.LineList, False)
        effect.LightingEnabled = True 'Set lights back on
    End Sub

    ''' <summary>
    ''' Builds a line-list buffer with one 14-vertex arrow per visible face. The template is offset
    ''' around the projected origin, unprojected, and then shifted to each face centre in model
    ''' coordinates. Its size is therefore set in projected coordinates rather than in model units.
    ''' </summary>
    Private Function CreateSymbols(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal xnaDevice As Graphics.GraphicsDevice) As Graphics.VertexBuffer
        'This function creates a normalized representation of arrows, then translates and zooms into place according to the 
        'values of the load and direction components in the bc.
        Dim centerX, centerY, centerZ As Single

        ' With no selection or a zero zoom nothing can be placed, so no buffer is made.
        If NamedSelection Is Nothing Or Display.ZoomFactor = 0 Then Return Nothing

        'count the number of visible elements (nodes are always visible)
        Dim visElements As Integer = 0
        ' Counting only faces on visible elements sizes the array exactly; the placement loop
        ' below applies the same test.
        For Each af As AFace In NamedSelection.Faces
            If Model.element(af.ElemID).Visible Then visElements += 1
        Next

        ' The initial size only needs room for one arrow, so that MakeConvectionArrow can be
        ' called once to learn the vertex count.
        Dim Vertices(100) As Graphics.VertexPositionColor
        'Create the symbols for each face in selection
        Dim arrowTriangles As Integer = 0
        ' The sizing call writes a throwaway arrow at index 0 and returns 14. Three visible faces
        ' give ReDim Vertices(41), which is 42 vertices; none gives ReDim Vertices(-1), an empty
        ' array.
        ReDim Vertices(visElements * MakeConvectionArrow(Vertices, arrowTriangles) - 1)
        Dim i As Integer
        ' Reset because the sizing call advanced it to 14; from here on it marks the next free
        ' slot.
        arrowTriangles = 0  'use this as an index to the Vertices array
        ' The zero vector is projected so that the arrow offsets can be added around where the
        ' origin lands.
        Dim tempVert As Vector3 = Nothing
        Display.ProjectPoint(tempVert, tempVert)
        For Each af As AFace In NamedSelection.Faces
            If Model.element(af.ElemID).Visible Then
                Dim numPts As Integer = MakeConvectionArrow(Vertices, arrowTriangles)
                ' After the call, arrowTriangles points just past the new arrow, so this range
                ' covers exactly its 14 vertices.
                For i = arrowTriangles - numPts To arrowTriangles - 1
                    Vertices(i).Position.X += tempVert.X
                    Vertices(i).Position.Y += tempVert.Y
                    ' Every vertex of an arrow takes the projected origin's depth.
                    Vertices(i).Position.Z = tempVert.Z 'Z values constant for nodal points
                    Display.UnProject(Vertices(i).Position, Vertices(i).Position)
                Next
                'We need to translate the arrows onto the face centroid
                Model.element(af.ElemID).ElementFaceCenter(af.FaceID, centerX, centerY, centerZ)
                'Now translate to node location and zoom
                For i = arrowTriangles - numPts To arrowTriangles - 1
                    ' The face centre is added after unprojection, so every arrow keeps the same
                    ' shape and only moves to its face.
                    Vertices(i).Position.X += centerX
                    Vertices(i).Position.Y += centerY
                    Vertices(i).Position.Z += centerZ
                Next
            End If
        Next

        'Need to convert vertices to room coordinates here
        'Then, display them in the 3D rendering procedure
        If UBound(Vertices) >= 0 Then
            ' The buffer holds exactly UBound + 1 vertices, matching the array handed to SetData.
            CreateSymbols = New Graphics.VertexBuffer(xnaDevice, GetType(Graphics.VertexPositionColor),
                                                      UBound(Vertices) + 1, BufferUsage.None)
            CreateSymbols.SetData(Vertices)
        Else
            CreateSymbols = Nothing
        End If
    End Function

    Private Function MakeConvectionArrow(ByRef Vertices() As Graphics.VertexPositionColor, ByRef VertexIndex As Integer) As Integer
        'MakeConvectionArrow adds the vertices necessary for one convection arrow to the supplied array 
        'starting at index VertexIndex.
        'It returns the total number of points added to the list.
        'We want to start with a template arrow, pointing in the positive direction, then translate it into place
        Dim temp(8) As Graphics.VertexPositionColor

        'Establish template here
        temp(1).Position.X = -2.0369792F : temp(1).Position.Y = 2.6443179F : temp(1).Color.PackedValue = 4294936576
        temp(2).Position.X = -0.021429295F : temp(2).Position.Y = 7.511068F : temp(2).Color.PackedValue = 4294936576
        temp(3).Position.X = 3.7032206F : temp(3).Position.Y = -11.214782F : temp(3).Color.PackedValue = 4294936576
        temp(4).Position.X = -2.0369792F : temp(4).Position.Y = -2.6233823F : temp(4).Color.PackedValue = 4294936576
        temp(5).Position.X = 3.7032206F : temp(5).Position.Y = 11.235718F : temp(5).Color.PackedValue = 4294936576
        temp(6).Position.X = -0.021429295F : temp(6).Position.Y = -7.4901323F : temp(6).Color.PackedValue = 4294936576
        temp(7).Position.X = -2.3791265F : temp(7).Position.Y = -9.69759F : temp(7).Color.PackedValue = 4294936576
        temp(8).Position.X = 2.870724F : temp(8).Position.Y = -5.5310416F : temp(8).Color.PackedValue = 4294936576

        ' Vertices are written in pairs because the buffer is drawn as a line list. The pairs 5-2,
        ' 2-1, 1-4, 4-6 and 6-3 chain through the template, and 3-8 and 3-7 both start at point 3,
        ' seven segments in all.
        Vertices(VertexIndex + 0) = temp(5)
        Vertices(VertexIndex + 1) = temp(2)
        Vertices(VertexIndex + 2) = temp(2)
        Vertices(VertexIndex + 3) = temp(1)
        Vertices(VertexIndex + 4) = temp(1)
        Vertices(VertexIndex + 5) = temp(4)
        Vertices(VertexIndex + 6) = temp(4)
        Vertices(VertexIndex + 7) = temp(6)
        Vertices(VertexIndex + 8) = temp(6)
        Vertices(VertexIndex + 9) = temp(3)
        Vertices(VertexIndex + 10) = temp(3)
        Vertices(VertexIndex + 11) = temp(8)
        Vertices(VertexIndex + 12) = temp(3)
        Vertices(VertexIndex + 13) = temp(7)

        'Increment the index passd by the total number of nodes added, in this case, 14
        VertexIndex += 14
        Return 14
    End Function

    Public ReadOnly Property CanWriteLimlLoads() As Boolean Implements ISelectionProperty.CanWriteLimlLoads
        Get
            ' Unlike the charge and current properties, this one reports False.
            Return False
        End Get
    End Property

    Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        ' Only the steady and transient 3D thermal analyses accept this boundary; ManagerTreeNode
        ' feeds the result to the error check.
        Return analysisType = ModelDataBase.AnalysisTypeType.ThermalSteady3D Or analysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D
    End Function

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements ISelectionProperty.StoreExpandedState
        ' Recorded from the tree so that the next ManagerTreeNode call can expand the node again.
        ManagerNodeExpanded = isExpanded
    End Sub
End Class
