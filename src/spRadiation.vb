' Defines a radiation boundary condition on a named face selection. It stores an ambient
' temperature and an emissivity as load scalars, saves them to LIML files, edits them in a dialog
' and draws an arrow on each visible selected face. During solving, ApplyLoads or ApplyLoadsAtTime
' resolves the two scalars and hands them to Apply. Apply linearises the radiation term around
' each face's current average temperature and passes the resulting coefficients to the shared
' Robin boundary routine. EditUI raises a refresh flag, DoesItNeedToRefreshManager reports it, and
' ManagerTreeNode clears it when it rebuilds the node.
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.XPath
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Content
Imports Microsoft.Xna.Framework.GamerServices
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Input
Imports Microsoft.Xna.Framework.Net
Imports Microsoft.Xna.Framework.Storage

Class spRadiation
    Implements ISelectionProperty

    ''' <summary>
    ''' Refresh flag for the manager tree. EditUI sets it when the dialog is accepted,
    ''' ManagerTreeNode resets it, and DeepCopy carries it over.
    ''' </summary>
    Dim ViewChanges As ViewNotificationType
    Structure ViewNotificationType
        Dim Manager As Boolean 'Whether the ISelectionProperty should update the manager if it has to be updated
    End Structure


    ''' <summary>
    ''' Expected on an absolute scale: Apply raises it to powers, and the v7 writer subtracts 273.15
    ''' from it.
    ''' </summary>
    Dim AmbientTemperature As LoadScalar
    Dim Emissivity As LoadScalar
    ''' <summary>
    ''' May be Nothing after DeepCopy of an unassigned property or after NamedSelectionWasDeleted.
    ''' WriteLimlFile and CreateSymbols check for that before walking faces.
    ''' </summary>
    Dim NamedSelection As INamedSelection
    Dim ManagerNodeExpanded As Boolean 'Controls whether the treenode is expanded in the manager

    Sub New(ByVal namedSelection As INamedSelection)
        AmbientTemperature = New LoadScalar()
        Emissivity = New LoadScalar()
        Me.NamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' Reads the selection by name and the two scalars under the same tag names that the v8 branch
    ''' of WriteLimlFile writes.
    ''' </summary>
    Public Sub New(ByVal xpiter As XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        'constructor used during file loading

        Dim NamedSelectionAttributeValue As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(NamedSelectionAttributeValue)

        AmbientTemperature = New LoadScalar(xpiter, "ambienttemp")
        Emissivity = New LoadScalar(xpiter, "emissivity")
    End Sub

    Public Sub New(ByVal ambientTemp As Double, ByVal emissivity As Double, ByVal namedSelection As INamedSelection)
        'Constructor used when a command line argument is passed in

        Me.NamedSelection = namedSelection
        AmbientTemperature = New LoadScalar(ambientTemp)
        Me.Emissivity = New LoadScalar(emissivity)
    End Sub

    ''' <summary>
    ''' The constructor call only gives a blank shell, and every field is then overwritten. The
    ''' scalars go through their own DeepCopy. The selection is taken from CopyOfMe only when one is
    ''' set; otherwise it stays Nothing.
    ''' </summary>
    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        Dim newSelectionProperty As New spRadiation(DirectCast(Nothing, INamedSelection))
        newSelectionProperty.ViewChanges = ViewChanges
        newSelectionProperty.AmbientTemperature = AmbientTemperature.DeepCopy
        newSelectionProperty.Emissivity = Emissivity.DeepCopy
        If NamedSelection IsNot Nothing Then newSelectionProperty.NamedSelection = NamedSelection.CopyOfMe
        newSelectionProperty.ManagerNodeExpanded = ManagerNodeExpanded
        Return newSelectionProperty
    End Function

    Public Sub WriteLimlFile(ByVal Writer As XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile

        ' v8 keeps one element per property, holding the selection name and both scalars. Any
        ' version other than v7 or v8 writes nothing.
        If fileFormatVersion = LimlFormatVersion.v8 Then 'Liml version 8 file
            Writer.WriteStartElement(TypeName)
            Writer.WriteAttributeString("selection", "", NsName)

            AmbientTemperature.WriteLimlFile(Writer, "ambienttemp")
            Emissivity.WriteLimlFile(Writer, "emissivity")

            Writer.WriteEndElement()
            Exit Sub
        End If

        'Backwards compatible; liml version 7 file
        If fileFormatVersion = LimlFormatVersion.v7 AndAlso NamedSelection IsNot Nothing Then
            ' v7 has no named selections, so one radiation record is written per face with
            ' timeless values. The temperature is offset by 273.15, so 300 is written as 26.85. A
            ' property without a selection writes nothing.
            For Each aface As AFace In NamedSelection.Faces
                Writer.WriteStartElement("radiation")
                Writer.WriteAttributeString("eid", "", aface.ElemID)
                Writer.WriteAttributeString("faceid", "", aface.FaceID)
                Writer.WriteAttributeString("ambienttemp", "", AmbientTemperature.getValueTimeless - 273.15)
                Writer.WriteAttributeString("emissivity", "", Emissivity.getValueTimeless)
                Writer.WriteEndElement()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Because the coefficients depend on the face temperature, this needs the nodal temperatures
    ''' of an earlier solution; without them it adds nothing. loadCaseId is not used.
    ''' </summary>
    Private Sub Apply(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures As Double(), ByVal ambientTemp As Double, ByVal emissivity2 As Double)
        ' Q = [sigma absolute(T^4-Tambient^4)]
        ' f = [sigma absolute(T^4-Tambient^4)] Tambient
        If nodalTemperatures Is Nothing Then Exit Sub

        Dim c, i As Integer

        For Each face As AFace In model.NamedSelections.FacesInSelection(NamedSelection)
            Dim element As ElementWrapper = model.Element(face.ElemID)
            Dim faceTemp As Double

            Select Case model.AnalysisType
                Case ModelDataBase.AnalysisTypeType.ThermalSteady3D, _
                    ModelDataBase.AnalysisTypeType.ThermalTransient3D
                    'average the nodal temperatures at the face nodes to get the average face temperature
                    faceTemp = 0
                    ' Face nodes are counted from 1. For example, four face nodes at 300, 310, 320
                    ' and 330 average to 315.
                    For i = 1 To element.NumFaceNodes(face.FaceID)
                        faceTemp += nodalTemperatures(element.FaceAnyNode(i, face.FaceID))
                    Next i
                    faceTemp /= element.NumFaceNodes(face.FaceID)
            End Select

            'Radiation factors (taken from CFEA)
            Dim c1 As Double = model.StefanBoltzmann * emissivity2 * (faceTemp ^ 2 + ambientTemp ^ 2) * (faceTemp + ambientTemp)
            ' Since (T^2+Ta^2)(T+Ta)(T-Ta) = T^4-Ta^4, c1*(T-Ta) reproduces sigma*eps*(T^4-Ta^4)
            ' exactly at the current face temperature, and with c0 = -c1*Ta the term becomes c1*T
            ' + c0. For example, T = 400 and Ta = 300 give (160000+90000)*700 = 1.75e8, so c1 =
            ' sigma*eps*1.75e8 and c0 = -300*c1.
            Dim c0 As Double = -c1 * ambientTemp

            ' c1 and c0 are passed in that order, with the heat-flux point type.
            ElementMatrices.ApplyRobinBoundary(model, equations, PointLoadType.HeatFlux, element, element.Material, c1, c0, face.FaceID)
        Next
    End Sub

    Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoads
        Apply(model, equations, loadCaseId, nodalTemperatures, AmbientTemperature.getValueTimeless, Emissivity.getValueTimeless)
    End Sub

    ''' <summary>
    ''' Evaluates both scalars at the given time and passes load case 1, which Apply does not read.
    ''' </summary>
    Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoadsAtTime
        Apply(model, equations, 1, nodalTemperatures, AmbientTemperature.getValueAtTime(time), Emissivity.getValueAtTime(time))
    End Sub

    Public Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable) Implements ISelectionProperty.ApplyConstraints
    End Sub

    Public Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double) Implements ISelectionProperty.ApplyConstraintsAtTime

    End Sub

    ''' <summary>
    ''' Rebuilds the node on every call. The selection is added as a child, and the allowed face
    ''' type, the current selection and the thermal-only validity result go to the shared error
    ''' check. The stored expanded state is then restored.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode Implements ISelectionProperty.ManagerTreeNode
        Dim MyTreeNode As New ManagerCustomTreeNode(DefaultName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))

        'Add the named selection
        If NamedSelection IsNot Nothing Then MyTreeNode.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections))

        'Error checking
        CommonCode.SelectionPropertyTypeErrorCheck(MyTreeNode, AllowedSelectionTypes(), NamedSelection, ValidityAnalysisType(model.AnalysisType))

        If ManagerNodeExpanded Then MyTreeNode.Expand()

        ' After a rebuild the manager sees no pending change until EditUI accepts another edit.
        ViewChanges.Manager = False
        Return MyTreeNode
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function

    ReadOnly Property NsName() As String
        Get
            If NamedSelection Is Nothing Then Return ""
            Return NamedSelection.Name
        End Get
    End Property

    ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "radiation"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "radiationbc"
        End Get
    End Property

    ''' <summary>
    ''' On OK it flags a refresh, replaces the selection and rebuilds both scalars from the dialog,
    ''' then returns True. On cancel nothing changes and it returns False. The Using block disposes
    ''' the form on both paths.
    ''' </summary>
    Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI
        Using frmEditor As New frmSelectionPropertyEditor
        frmEditor.Text = DefaultName
        namedSelections.PopulateComboBox(frmEditor.cboNS, NamedSelection, AllowedSelectionTypes)

        'Build the dialog controls used to set scalar value
        Dim Components As New List(Of LoadComponentEditor)
        Components.Add(AmbientTemperature.UiEditControls(False, False, "Ambient temperature")(0))
        Components.Add(Emissivity.UiEditControls(False, False, "Emissivity")(0))
        ' Places the emissivity editor to the right of the first editor. LoadControls(0) and (1)
        ' follow the same order in which the editors were added.
        Components(1).Left += Components(0).Width
        frmEditor.SetLoadComponents(Components, False)

        If frmEditor.ShowDialog = DialogResult.OK Then
            ViewChanges.Manager = True

            'Update the values in this object with the dialog values
            NamedSelection = DirectCast(frmEditor.cboNS.SelectedItem, NamedSelectionProvider).GetIt
            AmbientTemperature = New LoadScalar(frmEditor.LoadControls(0))
            Emissivity = New LoadScalar(frmEditor.LoadControls(1))
            Return True
        End If
        End Using

        Return False
    End Function

    Public Sub ShowGraph() Implements ISelectionProperty.ShowGraph
    End Sub

    Public Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return False
    End Function

    ''' <summary>
    ''' Matched by reference identity. Clearing the selection leaves the property with none.
    ''' </summary>
    Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
        If NamedSelection Is deletedNamedSelection Then NamedSelection = Nothing
    End Sub

    Public Function HasNamedSelection(ByVal namedSelection As INamedSelection) As Boolean Implements ISelectionProperty.HasNamedSelection
        Return namedSelection Is Me.NamedSelection
    End Function


    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function

    Public Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
        Return True
    End Function

    ''' <summary>
    ''' Lighting is switched off only while the coloured line list is drawn.
    ''' </summary>
    Public Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal time As Double, ByVal isActive As Boolean) Implements ISelectionProperty.Render
        If Display.ShowLoads = False Then Exit Sub
        effect.LightingEnabled = False
        Direct3D.RenderAVertexBuffer(xnaDevice, effect, CreateSymbols(Display, model, xnaDevice), PrimitiveType.LineList, False)
        effect.LightingEnabled = True
    End Sub

    ''' <summary>
    ''' Builds one 22-vertex arrow per visible selected face, laid out in screen units. Returns
    ''' Nothing when there is no selection, the zoom factor is zero, or no face is visible.
    ''' </summary>
    Private Function CreateSymbols(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal xnaDevice As GraphicsDevice) As VertexBuffer
        If NamedSelection Is Nothing Or Display.ZoomFactor = 0 Then Return Nothing

        Dim XCenter, YCenter, ZCenter As Single


        'Count the number of visible faces, and 
        'Calculate the number of vertices needed to allocate the vertex array
        Dim NumVisibleFaces As Integer
        ' This count must use the same visibility test as the fill loop, or the array size would
        ' not match the vertices written.
        For Each face As aFace In NamedSelection.Faces
            If Model.Element(face.ElemID).Visible Then NumVisibleFaces += 1
        Next
        ' The dummy array only lets MakeRadiationArrow report its vertex count (22) before the
        ' real array is sized. For example, 3 visible faces need 66 entries; 0 faces gives an
        ' empty array, which ends as Nothing.
        Dim DummyArray(100) As VertexPositionColor
        Dim SingleArrowVertexCount As Integer = MakeRadiationArrow(DummyArray, 0)
        Dim Vertices(NumVisibleFaces * SingleArrowVertexCount - 1) As VertexPositionColor
        Dim VertexIndex As Integer = 0

        'Now fill the array with all the vertex values
        Dim SinglePressureVertexCount As Integer
        Dim i As Integer
        Dim ArrowPosition As Vector3
        ' ArrowPosition starts as the zero vector, so this projects the world origin to the
        ' screen. Every arrow is laid out around that point.
        Display.ProjectPoint(ArrowPosition, ArrowPosition)

        For Each face As AFace In NamedSelection.Faces
            If Model.Element(face.ElemID).Visible Then
                SinglePressureVertexCount = MakeRadiationArrow(Vertices, VertexIndex)

                'Move the arrow to the screen position
                For i = VertexIndex - SinglePressureVertexCount To VertexIndex - 1
                    ' Offsets are added in screen space around the projected origin, placed at its
                    ' depth and unprojected. The tip at (21.64, -21.64) therefore lies that far
                    ' from the origin's screen point before it is turned back into world space.
                    Vertices(i).Position.X += ArrowPosition.X
                    Vertices(i).Position.Y += ArrowPosition.Y
                    Vertices(i).Position.Z = ArrowPosition.Z
                    Display.UnProject(Vertices(i).Position, Vertices(i).Position)
                Next

                'Move the arrow to the point specified by the face
                Model.Element(face.ElemID).ElementFaceCenter(face.FaceID, XCenter, YCenter, ZCenter)
                ' The shape built near the origin is then moved by the face centre.
                For i = VertexIndex - SinglePressureVertexCount To VertexIndex - 1
                    Vertices(i).Position.X += XCenter
                    Vertices(i).Position.Y += YCenter
                    Vertices(i).Position.Z += ZCenter
                Next

            End If
        Next

        'Fill the returned vertex buffer with data, and return it
        If UBound(Vertices) >= 0 Then
            CreateSymbols = New VertexBuffer(xnaDevice, GetType(VertexPositionColor), UBound(Vertices) + 1, BufferUsage.None)
            CreateSymbols.SetData(Vertices)
        Else
            CreateSymbols = Nothing
        End If
    End Function

    ''' <summary>
    ''' Writes 11 line segments starting at VertexIndex and advances VertexIndex past them, so the
    ''' caller must leave room for 22 entries. Points 1 to 10 form a bent line, with each inner
    ''' point written twice to close one segment and open the next. The last two pairs draw the head
    ''' from point 10 to points 11 and 12. Points(0) is unused and Z stays zero.
    ''' </summary>
    Private Function MakeRadiationArrow(ByRef Vertices() As VertexPositionColor, ByRef VertexIndex As Integer) As Integer

        'Local vertices array used to calculate the arrow
        Dim Points(12) As VertexPositionColor

        Const ArrowColor As UInteger = 4278190335UI

        Points(1).Position.X = 0.0F : Points(1).Position.Y = 0.0F : Points(1).Color.PackedValue = ArrowColor
        Points(2).Position.X = -1.0181041F : Points(2).Position.Y = -3.5639462F : Points(2).Color.PackedValue = ArrowColor
        Points(3).Position.X = 1.527482F : Points(3).Position.Y = -6.109529F : Points(3).Color.PackedValue = ArrowColor
        Points(4).Position.X = 8.655138F : Points(4).Position.Y = -4.073017F : Points(4).Color.PackedValue = ArrowColor
        Points(5).Position.X = 11.200734F : Points(5).Position.Y = -6.61859F : Points(5).Color.PackedValue = ArrowColor

        Points(6).Position.X = 9.16424F : Points(6).Position.Y = -13.746277F : Points(6).Color.PackedValue = ArrowColor
        Points(7).Position.X = 11.709826F : Points(7).Position.Y = -16.29186F : Points(7).Color.PackedValue = ArrowColor
        Points(8).Position.X = 13.994598F : Points(8).Position.Y = -15.686805F : Points(8).Color.PackedValue = ArrowColor
        Points(9).Position.X = 16.13639F : Points(9).Position.Y = -16.13637F : Points(9).Color.PackedValue = ArrowColor

        Points(10).Position.X = 21.63761F : Points(10).Position.Y = -21.63758F : Points(10).Color.PackedValue = ArrowColor
        Points(11).Position.X = 14.266412F : Points(11).Position.Y = -20.302883F : Points(11).Color.PackedValue = ArrowColor
        Points(12).Position.X = 20.479584F : Points(12).Position.Y = -14.089678F : Points(12).Color.PackedValue = ArrowColor

        'Assign the arrow to the vertex array
        Vertices(VertexIndex + 0) = Points(1)

        Vertices(VertexIndex + 1) = Points(2)
        Vertices(VertexIndex + 2) = Points(2)
        Vertices(VertexIndex + 3) = Points(3)
        Vertices(VertexIndex + 4) = Points(3)
        Vertices(VertexIndex + 5) = Points(4)
        Vertices(VertexIndex + 6) = Points(4)
        Vertices(VertexIndex + 7) = Points(5)
        Vertices(VertexIndex + 8) = Points(5)
        Vertices(VertexIndex + 9) = Points(6)
        Vertices(VertexIndex + 10) = Points(6)
        Vertices(VertexIndex + 11) = Points(7)
        Vertices(VertexIndex + 12) = Points(7)
        Vertices(VertexIndex + 13) = Points(8)
        Vertices(VertexIndex + 14) = Points(8)
        Vertices(VertexIndex + 15) = Points(9)
        Vertices(VertexIndex + 16) = Points(9)
        Vertices(VertexIndex + 17) = Points(10)
        Vertices(VertexIndex + 18) = Points(10)
        Vertices(VertexIndex + 19) = Points(11)
        Vertices(VertexIndex + 20) = Points(10)
        Vertices(VertexIndex + 21) = Points(12)

        ' The advance and the return value must both equal the number of entries written, because
        ' CreateSymbols sizes its array from the return value.
        VertexIndex += 22
        Return 22
    End Function

    Public ReadOnly Property CanWriteLimlLoads() As Boolean Implements ISelectionProperty.CanWriteLimlLoads
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Only steady and transient thermal 3D analyses are accepted, the same two types for which
    ''' Apply averages face temperatures.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        Return analysisType = ModelDataBase.AnalysisTypeType.ThermalSteady3D Or analysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D
    End Function

    ''' <summary>
    ''' Kept so the next ManagerTreeNode rebuild can restore the node's expanded state.
    ''' </summary>
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements ISelectionProperty.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub

End Class
