' Represents a moment load on a single node of a named selection, stored as a three-component
' LoadVector that may be constant or time-dependent. ApplyLoads and ApplyLoadsAtTime read the
' components and hand them to ApplyToSelection, which applies them only when the selection
' resolves to exactly one node, while ManagerTreeNode reports a fatal error when a node selection
' holds more. Render draws one curved arrow per node, built by MakeCurvedArrow from a fixed
' template and then scaled, rotated and translated by VertexBufferTriangles. EditUI and
' ManagerTreeNode share the ViewChanges flag to request and acknowledge a rebuild of the manager
' tree.
Imports Microsoft.Xna.Framework

''' <summary>
''' Every constructor and EditUI create the LoadVector with the False flag, so the vector is built
''' in the same mode on every path.
''' </summary>
Friend Class spMoment
    Implements ISelectionProperty

#Region " Variables "
    Private ViewChanges As ViewNotificationType
    Private Moment As LoadVector
    Private NamedSelection As INamedSelection
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Starts from a default vector; DeepCopy uses this form with Nothing and overwrites the fields
    ''' afterwards.
    ''' </summary>
    Public Sub New(ByVal namedSelection As INamedSelection)
        Moment = New LoadVector(False)
        Me.NamedSelection = namedSelection
    End Sub
    ''' <summary>
    ''' Builds a constant moment from the three given components on the given selection.
    ''' </summary>
    Public Sub New(ByVal momentX As Double, ByVal momentY As Double, ByVal momentZ As Double, ByVal namedSelection As INamedSelection)
        Moment = New LoadVector(False)
        Me.NamedSelection = namedSelection
        Moment = New LoadVector(momentX, momentY, momentZ, False)
    End Sub
    ''' <summary>
    ''' Reads the selection attribute and resolves it by name, then lets LoadVector read its
    ''' components from the same element that WriteLimlFile produces.
    ''' </summary>
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim nsName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(nsName)
        Moment = New LoadVector(xpiter, False)
    End Sub
    ''' <summary>
    ''' Time-dependent form: each dictionary supplies one component's values keyed by integer step,
    ''' and timeStepSize is passed on with them to LoadVector.
    ''' </summary>
    Public Sub New(ByVal timeStepListX As Generic.Dictionary(Of Integer, Double), ByVal timeStepListY As Generic.Dictionary(Of Integer, Double), ByVal timeStepListZ As Generic.Dictionary(Of Integer, Double), ByVal timeStepSize As Double, ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        Moment = New LoadVector(timeStepListX, timeStepListY, timeStepListZ, timeStepSize, False, False)
    End Sub
#End Region

#Region " ISelectionProperty Members "
    ''' <summary>
    ''' The copy gets its own LoadVector and a CopyOfMe of the selection when one is set, plus the
    ''' pending manager flag and expansion state.
    ''' </summary>
    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        Dim ans As New spMoment(DirectCast(Nothing, INamedSelection))
        ans.ViewChanges = ViewChanges
        ans.Moment = Me.Moment.DeepCopy
        If Not Me.NamedSelection Is Nothing Then ans.NamedSelection = Me.NamedSelection.CopyOfMe
        ans.ManagerNodeExpanded = ManagerNodeExpanded
        Return ans
    End Function
    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function
    ''' <summary>
    ''' Adds the selection as a child when present, runs the shared type and analysis check, adds
    ''' the single-node check, then clears the refresh flag raised by EditUI.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode Implements ISelectionProperty.ManagerTreeNode
        Dim nameNode As New ManagerCustomTreeNode(DefaultName(), New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))
        If NamedSelection IsNot Nothing Then nameNode.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections))

        SelectionPropertyTypeErrorCheck(nameNode, AllowedSelectionTypes(), NamedSelection, ValidityAnalysisType(model.AnalysisType))
        ' Only a NodeSelection is counted here; enumerating it gives integers, and a count above
        ' one is reported as fatal because ApplyToSelection applies nothing to such a selection.
        If TypeOf NamedSelection Is NodeSelection Then
            Dim count As Integer = 0
            For Each node1 As Integer In NamedSelection
                count += 1
                Dim forceNode As Integer = node1
            Next
            If count > 1 Then nameNode.ReportError("The named selection for this moment contains more than one node. A moment can only be applied to a single node.", ErrorType.Fatal)
        End If

        If Me.ManagerNodeExpanded Then nameNode.Expand()

        Me.ViewChanges.Manager = False
        Return nameNode
    End Function
    Public ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
        Get
            Return DefaultNameShared()
        End Get
    End Property
    ''' <summary>
    ''' Assigning to the property name sets its return value, the same as Return.
    ''' </summary>
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            DefaultNameShared = "moment"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            TypeName = "moment"
        End Get
    End Property
    ''' <summary>
    ''' Shows the shared editor with the selection combo limited to node selections and three vector
    ''' controls; only on OK are the selection and moment replaced and the manager flagged, while
    ''' Cancel changes nothing.
    ''' </summary>
    Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI
        Using ans As New frmSelectionPropertyEditor
        ans.Text = DefaultName()
        namedSelections.PopulateComboBox(ans.cboNS, Me.NamedSelection, AllowedSelectionTypes())
        ans.SetLoadComponents(Moment.UiEditControls(allowTimeDependence, False), allowTimeDependence)
        If ans.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            NamedSelection = DirectCast(ans.cboNS.SelectedItem, NamedSelectionProvider).GetIt
            Moment = New LoadVector(ans.LoadControls, False)
            Return True
        Else
            Return False
        End If
        End Using
    End Function
    ''' <summary>
    ''' Only the v8 format gets an element; for other versions the moment is not written at all.
    ''' </summary>
    Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
        If fileFormatVersion <> LimlFormatVersion.v8 Then Exit Sub
        Writer.WriteStartElement(TypeName)
        ' Holds the selection name, or an empty string when none is set, read back by the XML
        ' constructor.
        Writer.WriteAttributeString("selection", "", NsName)
        Moment.WriteLimlFile(Writer)
        Writer.WriteEndElement()
    End Sub
    Public ReadOnly Property NsName() As String
        Get
            If NamedSelection Is Nothing Then Return "" Else Return NamedSelection.Name
        End Get
    End Property
    ''' <summary>
    ''' A moment adds no constraints.
    ''' </summary>
    Public Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable) Implements ISelectionProperty.ApplyConstraints
    End Sub
    ''' <summary>
    ''' Walks the whole node list only to count it and keep the last node; with exactly one node the
    ''' three components go to that node as MomX, MomY and MomZ in the given load case. Zero nodes
    ''' or two or more nodes apply nothing.
    ''' </summary>
    Private Sub ApplyToSelection(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal momentX As Double, ByVal momentY As Double, ByVal momentZ As Double)
        Dim count As Integer = 0
        Dim forceNode As Integer
        For Each node1 As Integer In model.NamedSelections.NodesInSelection(model, False, False, NamedSelection)
            count += 1
            forceNode = node1
        Next
        If count = 1 Then
            equations.ApplyLoad(forceNode, PointLoadType.MomX, momentX, loadCaseId)
            equations.ApplyLoad(forceNode, PointLoadType.MomY, momentY, loadCaseId)
            equations.ApplyLoad(forceNode, PointLoadType.MomZ, momentZ, loadCaseId)
        End If
    End Sub
    ''' <summary>
    ''' Static path uses the timeless components under the caller's load case.
    ''' </summary>
    Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double) Implements ISelectionProperty.ApplyLoads
        ApplyToSelection(model, equations, loadCaseId, Moment.getXtimeless, Moment.getYtimeless, Moment.getZtimeless)
    End Sub
    Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures() As Double) Implements ISelectionProperty.ApplyLoadsAtTime
        ' Time path applies the components evaluated at the given time, always under load case 1.
        ApplyToSelection(model, equations, 1, Moment.getXatTime(time), Moment.getYatTime(time), Moment.getZatTime(time))
    End Sub
    Public Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double) Implements ISelectionProperty.ApplyConstraintsAtTime
    End Sub
    Public Sub ShowGraph() Implements ISelectionProperty.ShowGraph
        ' Plots the moment from zero to positive infinity, passing the default name.
        Moment.ShowGraph(DefaultName, 0, Double.PositiveInfinity)
    End Sub
    Public Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return False
    End Function
    Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
        ' Compared by reference, so only the exact deleted object clears the link.
        If DirectCast(NamedSelection, Object) Is deletedNamedSelection Then NamedSelection = Nothing
    End Sub
    Public Function HasNamedSelection(ByVal namedSelection As INamedSelection) As Boolean Implements ISelectionProperty.HasNamedSelection
        Return DirectCast(namedSelection, Object) Is Me.NamedSelection
    End Function
    Public Shared Function AllowedSelectionTypes() As SelectionType
        ' Only node selections are allowed, since a moment acts at one node.
        AllowedSelectionTypes = SelectionType.Nodes
    End Function
    Public Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
        Return True
    End Function
    ''' <summary>
    ''' Draws arrows only when loads are shown and the selection matches the node type; a missing
    ''' selection draws nothing.
    ''' </summary>
    Public Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal time As Double, ByVal isActive As Boolean) Implements ISelectionProperty.Render
        If NamedSelection IsNot Nothing Then
            If Display.ShowLoads AndAlso NamedSelection.MatchesType(SelectionType.Nodes) Then RenderAVertexBuffer(xnaDevice, effect, VertexBufferTriangles(Display, model, xnaDevice, time), Microsoft.Xna.Framework.Graphics.PrimitiveType.TriangleList, False)
        End If
    End Sub
    Private Function VertexBufferTriangles(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByVal time As Double) As Microsoft.Xna.Framework.Graphics.VertexBuffer
        ' A zero zoom factor returns Nothing before the division by ZoomFactor below.
        If NamedSelection Is Nothing Or Display.ZoomFactor = 0 Then Return Nothing

        Dim ValueDirection As New Vector3
        ' Components are negated, so the arrow direction is the reverse of the moment vector; a
        ' moment (0,0,5) gives (0,0,-5), normalized to (0,0,-1).
        ValueDirection.X = -Moment.getXatTime(time)
        ValueDirection.Y = -Moment.getYatTime(time)
        ValueDirection.Z = -Moment.getZatTime(time)
        ' A zero moment keeps zero length, which later makes both loops skip every node.
        If ValueDirection.Length <> 0 Then ValueDirection.Normalize()
        Dim angle As Double
        Dim transform As Matrix

        'allocate a vertex array large enough to hold all the vertices.
        Dim vertexCount As Integer
        ' 201 elements, enough for the 102 vertices of the first arrow, which is built only to
        ' learn the per-arrow vertex count.
        Dim TriangleVertexArray(200) As VertexPositionNormalColor 'the static array of vertices for 1 arrow
        Dim TriangleCounter As Integer = 0
        'make an arrow
        Dim TempTriangleArrayCount As Integer = MakeCurvedArrow(TriangleVertexArray, TriangleCounter)

        'some of these variables are declared in the for-loop just because it makes the variable-window more manageable.
        For Each node1 As Integer In Model.NamedSelections.NodesInSelection(Model, False, False, NamedSelection)

            ' First pass only sizes the buffer: each node adds the per-arrow count when the
            ' direction is non-zero, so a zero moment leaves vertexCount at zero.
            If ValueDirection.Length = 0 Then
                'do nothing
            Else
                'add the number of vertices needed to define arrows pointing in this direction.
                vertexCount += TempTriangleArrayCount
            End If
        Next

        ' Resized to exactly vertexCount; with zero it becomes an empty array and Nothing is
        ' returned at the end. TriangleCounter is reset because building the sizing arrow moved it
        ' forward.
        ReDim TriangleVertexArray(vertexCount - 1)
        TriangleCounter = 0
        ' Must visit the same nodes as the first pass, since the array was sized from that count
        ' and a larger node list would overrun it.
        For Each node1 As Integer In Model.NamedSelections.NodesInSelection(Model, False, False, NamedSelection)

            If ValueDirection.Length = 0 Then
                'do nothing
            Else
                ' Writes this node's arrow from TriangleCounter onward and moves the counter past
                ' it, so the ranges below from TriangleCounter - TempTriangleArrayCount to
                ' TriangleCounter - 1 cover exactly this arrow.
                TempTriangleArrayCount = MakeCurvedArrow(TriangleVertexArray, TriangleCounter)
                'scale the arrow to fit in a 1x1x1 cube
                For index As Integer = TriangleCounter - TempTriangleArrayCount To TriangleCounter - 1
                    ' Dividing by ZoomFactor shrinks the arrow as zoom grows; a template
                    ' coordinate of 20 at zoom 10 becomes 2.
                    TriangleVertexArray(index).position.X /= Display.ZoomFactor
                    TriangleVertexArray(index).position.Y /= Display.ZoomFactor
                    TriangleVertexArray(index).position.Z /= Display.ZoomFactor
                Next

                'rotate the arrow to point in ValueDirection
                Dim xAxis As Vector3
                Dim cross As Vector3
                xAxis.X = 1
                xAxis.Y = 0
                xAxis.Z = 0
                ' The rotation axis is perpendicular to both the template X axis and the target
                ' direction.
                cross = Vector3.Cross(xAxis, ValueDirection)
                ' When the direction is parallel to X the cross product is zero and cannot be
                ' normalized, so Y is used; for (-1,0,0) the angle is ArcCos(-1), a half turn
                ' about Y.
                If cross.Length = 0 Then cross.Y = 1 'arbitrary direction
                cross.Normalize()
                ' For direction (0,0,1) the cross is (0,-1,0) and the angle ArcCos(0) is a quarter
                ' turn, which turns the template X axis onto +Z; the division by Length is by 1
                ' because the direction was normalized.
                angle = CommonCode.ArcCos(Vector3.Dot(xAxis, ValueDirection) / ValueDirection.Length)
                transform = Matrix.CreateFromAxisAngle(cross, angle)
                For index As Integer = TriangleCounter - TempTriangleArrayCount To TriangleCounter - 1
                    TriangleVertexArray(index).position = Vector3.Transform(TriangleVertexArray(index).position, transform)
                    ' Normals get the same rotation so shading follows the turned faces; the
                    ' translation below is applied to positions only.
                    TriangleVertexArray(index).normal = Vector3.Transform(TriangleVertexArray(index).normal, transform)
                Next

                'translate the arrow
                For index As Integer = TriangleCounter - TempTriangleArrayCount To TriangleCounter - 1
                    ' Moves the rotated arrow from the origin to the node's global position as
                    ' read from the model.
                    TriangleVertexArray(index).position.X += Model(node1, False)
                    TriangleVertexArray(index).position.Y += Model.YGlobal(node1, False)
                    TriangleVertexArray(index).position.Z += Model.ZGlobal(node1, False)
                Next
            End If
        Next

        ' With no vertices, from a zero moment or an empty selection, no buffer is created and
        ' Nothing is returned.
        If vertexCount > 0 Then
            ' The buffer holds exactly vertexCount vertices, matching the resized array passed to
            ' SetData.
            Dim ans As New Microsoft.Xna.Framework.Graphics.VertexBuffer(xnaDevice, GetType(Direct3D.VertexPositionNormalColor), vertexCount, Microsoft.Xna.Framework.Graphics.BufferUsage.None)
            ans.SetData(Of Direct3D.VertexPositionNormalColor)(TriangleVertexArray)
            Return ans
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Builds one arrow template around the origin and appends its triangles to Vertices starting
    ''' at VertexIndex.
    ''' </summary>
    Private Function MakeCurvedArrow(ByRef Vertices() As VertexPositionNormalColor, ByRef VertexIndex As Integer) As Integer
        ' Vertex count of one arrow: 34 triangles times 3 vertices is 102, and
        ' VertexBufferTriangles uses it both to size the buffer and to address each arrow's
        ' vertices.
        MakeCurvedArrow = 102
        Dim VertexPosition(23) As VertexPositionNormalColor 'the number of vertices needed to specify the arrow. Not the number of triangles.

        VertexPosition(1).position.Z = 0.06992169
        VertexPosition(1).position.Y = 22.716913
        VertexPosition(1).position.X = 0.000117492695

        VertexPosition(2).position.Z = 18.01401
        VertexPosition(2).position.Y = 20.04676
        VertexPosition(2).position.X = -4.3998823

        VertexPosition(3).position.Z = 14.646355
        VertexPosition(3).position.Y = 11.916561
        VertexPosition(3).position.X = -4.3998823

        VertexPosition(4).position.Z = 14.646355
        VertexPosition(4).position.Y = 11.916561
        VertexPosition(4).position.X = 4.4001174

        VertexPosition(5).position.Z = 18.01401
        VertexPosition(5).position.Y = 20.04676
        VertexPosition(5).position.X = 4.4001174

        VertexPosition(6).position.Z = 15.909222
        VertexPosition(6).position.Y = 14.96536
        VertexPosition(6).position.X = -1.9050825

        VertexPosition(7).position.Z = 15.909222
        VertexPosition(7).position.Y = 14.96536
        VertexPosition(7).position.X = 1.9053175

        VertexPosition(8).position.Z = 17.172108
        VertexPosition(8).position.Y = 18.014225
        VertexPosition(8).position.X = 0.000117492695

        VertexPosition(9).position.Z = -21.089382
        VertexPosition(9).position.Y = 0.45766976
        VertexPosition(9).position.X = -1.9050825

        VertexPosition(10).position.Z = -21.089382
        VertexPosition(10).position.Y = 0.45766976
        VertexPosition(10).position.X = 1.9053175

        VertexPosition(11).position.Z = -24.138542
        VertexPosition(11).position.Y = -0.80523646
        VertexPosition(11).position.X = 0.000117492695

        VertexPosition(12).position.Z = -15.24293
        VertexPosition(12).position.Y = -14.923183
        VertexPosition(12).position.X = -1.9050825

        VertexPosition(13).position.Z = -15.24293
        VertexPosition(13).position.Y = -14.923183
        VertexPosition(13).position.X = 1.9053175

        VertexPosition(14).position.Z = -16.505928
        VertexPosition(14).position.Y = -17.972229
        VertexPosition(14).position.X = 0.000117492695

        VertexPosition(15).position.Z = -0.03770758
        VertexPosition(15).position.Y = -21.577364
        VertexPosition(15).position.X = -1.9050825

        VertexPosition(16).position.Z = -0.03770758
        VertexPosition(16).position.Y = -21.577364
        VertexPosition(16).position.X = 1.9053175

        VertexPosition(17).position.Z = 1.2251989
        VertexPosition(17).position.Y = -24.626373
        VertexPosition(17).position.X = 0.000117492695

        VertexPosition(18).position.Z = 15.493626
        VertexPosition(18).position.Y = -15.518843
        VertexPosition(18).position.X = -1.9050825

        VertexPosition(19).position.Z = 15.493626
        VertexPosition(19).position.Y = -15.518843
        VertexPosition(19).position.X = 1.9053175

        VertexPosition(20).position.Z = 18.542547
        VertexPosition(20).position.Y = -16.781775
        VertexPosition(20).position.X = 0.000117492695

        VertexPosition(21).position.Z = 22.04902
        VertexPosition(21).position.Y = -0.6996461
        VertexPosition(21).position.X = -1.9050825

        VertexPosition(22).position.Z = 22.04902
        VertexPosition(22).position.Y = -0.6996461
        VertexPosition(22).position.X = 1.9053175

        VertexPosition(23).position.Z = 25.097895
        VertexPosition(23).position.Y = 0.5632229
        VertexPosition(23).position.X = 0.000117492695


        'convert the static vertex positions into dynamic triangle specifications
        Dim Triangle As Integer
        Dim FirstVertex As VertexPositionNormalColor
        Dim SecondVertex As VertexPositionNormalColor
        Dim ThirdVertex As VertexPositionNormalColor
        Dim Edge1 As Vector3 'first triangle edge
        Dim Edge2 As Vector3
        Dim cross As Vector3
        Dim normal As Vector3
        ' Each case picks three template corners for one triangle; the order of the corners
        ' decides which side the computed normal faces.
        For Triangle = 1 To 34
            Select Case Triangle
                Case 1
                    FirstVertex = VertexPosition(1)
                    SecondVertex = VertexPosition(4)
                    ThirdVertex = VertexPosition(5)
                Case 2
                    FirstVertex = VertexPosition(1)
                    SecondVertex = VertexPosition(5)
                    ThirdVertex = VertexPosition(2)
                Case 3
                    FirstVertex = VertexPosition(1)
                    SecondVertex = VertexPosition(2)
                    ThirdVertex = VertexPosition(3)
                Case 4
                    FirstVertex = VertexPosition(1)
                    SecondVertex = VertexPosition(3)
                    ThirdVertex = VertexPosition(4)
                Case 5
                    FirstVertex = VertexPosition(11)
                    SecondVertex = VertexPosition(14)
                    ThirdVertex = VertexPosition(10)
                Case 6
                    FirstVertex = VertexPosition(14)
                    SecondVertex = VertexPosition(13)
                    ThirdVertex = VertexPosition(10)
                Case 7
                    FirstVertex = VertexPosition(13)
                    SecondVertex = VertexPosition(9)
                    ThirdVertex = VertexPosition(10)
                Case 8
                    FirstVertex = VertexPosition(13)
                    SecondVertex = VertexPosition(12)
                    ThirdVertex = VertexPosition(9)
                Case 9
                    FirstVertex = VertexPosition(12)
                    SecondVertex = VertexPosition(11)
                    ThirdVertex = VertexPosition(9)
                Case 10
                    FirstVertex = VertexPosition(14)
                    SecondVertex = VertexPosition(11)
                    ThirdVertex = VertexPosition(12)
                Case 11
                    FirstVertex = VertexPosition(14)
                    SecondVertex = VertexPosition(15)
                    ThirdVertex = VertexPosition(17)
                Case 12
                    FirstVertex = VertexPosition(14)
                    SecondVertex = VertexPosition(12)
                    ThirdVertex = VertexPosition(15)
                Case 13
                    FirstVertex = VertexPosition(13)
                    SecondVertex = VertexPosition(14)
                    ThirdVertex = VertexPosition(17)
                Case 14
                    FirstVertex = VertexPosition(17)
                    SecondVertex = VertexPosition(16)
                    ThirdVertex = VertexPosition(13)
                Case 15
                    FirstVertex = VertexPosition(15)
                    SecondVertex = VertexPosition(12)
                    ThirdVertex = VertexPosition(13)
                Case 16
                    FirstVertex = VertexPosition(15)
                    SecondVertex = VertexPosition(13)
                    ThirdVertex = VertexPosition(16)
                Case 17
                    FirstVertex = VertexPosition(16)
                    SecondVertex = VertexPosition(17)
                    ThirdVertex = VertexPosition(20)
                Case 18
                    FirstVertex = VertexPosition(16)
                    SecondVertex = VertexPosition(20)
                    ThirdVertex = VertexPosition(19)
                Case 19
                    FirstVertex = VertexPosition(15)
                    SecondVertex = VertexPosition(16)
                    ThirdVertex = VertexPosition(19)
                Case 20
                    FirstVertex = VertexPosition(15)
                    SecondVertex = VertexPosition(19)
                    ThirdVertex = VertexPosition(18)
                Case 21
                    FirstVertex = VertexPosition(15)
                    SecondVertex = VertexPosition(18)
                    ThirdVertex = VertexPosition(20)
                Case 22
                    FirstVertex = VertexPosition(17)
                    SecondVertex = VertexPosition(15)
                    ThirdVertex = VertexPosition(20)
                Case 23
                    FirstVertex = VertexPosition(19)
                    SecondVertex = VertexPosition(20)
                    ThirdVertex = VertexPosition(23)
                Case 24
                    FirstVertex = VertexPosition(19)
                    SecondVertex = VertexPosition(23)
                    ThirdVertex = VertexPosition(22)
                Case 25
                    FirstVertex = VertexPosition(18)
                    SecondVertex = VertexPosition(19)
                    ThirdVertex = VertexPosition(22)
                Case 26
                    FirstVertex = VertexPosition(18)
                    SecondVertex = VertexPosition(22)
                    ThirdVertex = VertexPosition(21)
                Case 27
                    FirstVertex = VertexPosition(20)
                    SecondVertex = VertexPosition(18)
                    ThirdVertex = VertexPosition(21)
                Case 28
                    FirstVertex = VertexPosition(20)
                    SecondVertex = VertexPosition(21)
                    ThirdVertex = VertexPosition(23)
                Case 29
                    FirstVertex = VertexPosition(22)
                    SecondVertex = VertexPosition(23)
                    ThirdVertex = VertexPosition(8)
                Case 30
                    FirstVertex = VertexPosition(8)
                    SecondVertex = VertexPosition(7)
                    ThirdVertex = VertexPosition(22)
                Case 31
                    FirstVertex = VertexPosition(23)
                    SecondVertex = VertexPosition(6)
                    ThirdVertex = VertexPosition(8)
                Case 32
                    FirstVertex = VertexPosition(23)
                    SecondVertex = VertexPosition(21)
                    ThirdVertex = VertexPosition(6)
                Case 33
                    FirstVertex = VertexPosition(21)
                    SecondVertex = VertexPosition(7)
                    ThirdVertex = VertexPosition(6)
                Case 34
                    FirstVertex = VertexPosition(21)
                    SecondVertex = VertexPosition(22)
                    ThirdVertex = VertexPosition(7)
            End Select

            ' Both edges start at the first vertex, and their cross product gives the face normal
            ' that all three corners receive, giving flat shading per triangle.
            Edge1 = Vector3.Subtract(FirstVertex.position, SecondVertex.position)
            Edge2 = Vector3.Subtract(FirstVertex.position, ThirdVertex.position)
            cross = Vector3.Cross(Edge1, Edge2) 'pointing away from camera if the vertices are clockwise.
            normal = Vector3.Normalize(cross)
            FirstVertex.normal = normal
            SecondVertex.normal = normal
            ThirdVertex.normal = normal
            FirstVertex.color.PackedValue = 4278255615UI
            SecondVertex.color.PackedValue = 4278255615UI
            ThirdVertex.color.PackedValue = 4278255615UI

            'shrink the triangle so as to not overlap with neighboring triangles
            FirstVertex.position = Vector3.Multiply(FirstVertex.position, 0.8F)
            ' The 0.8 factor scales about the template origin, so the whole arrow shrinks by the
            ' same factor; a Z of 25.097895 becomes about 20.078.
            SecondVertex.position = Vector3.Multiply(SecondVertex.position, 0.8F)
            ThirdVertex.position = Vector3.Multiply(ThirdVertex.position, 0.8F)

            ' Appends the triangle to Vertices at VertexIndex; the caller relies on the index
            ' moving forward past the vertices written.
            MakeLittleTriangle(Vertices, VertexIndex, FirstVertex, SecondVertex, ThirdVertex)
        Next Triangle
    End Function

    Public ReadOnly Property CanWriteLimlLoads() As Boolean Implements ISelectionProperty.CanWriteLimlLoads
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Moments are valid only in the static 2D and 3D, modal beam 2D, modal 3D6 and buckling beam
    ''' 2D analyses; any other type is flagged by the manager check.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean 'do NOT confuse this with IsModeFullyIntegrated
        Return analysisType = ModelDataBase.AnalysisTypeType.Static2D Or analysisType = ModelDataBase.AnalysisTypeType.Static3D Or analysisType = ModelDataBase.AnalysisTypeType.ModalBeam2D Or analysisType = ModelDataBase.AnalysisTypeType.Modal3D6 Or analysisType = ModelDataBase.AnalysisTypeType.BucklingBeam2D
    End Function
#End Region

#Region " Manager Tree Node Expansion "
    ''' <summary>
    ''' Kept from the tree control through StoreExpandedState so a rebuilt manager node reopens as
    ''' the user left it.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements ISelectionProperty.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub
#End Region

    ''' <summary>
    ''' Refresh flags read by the caller; Manager is the only one, raised by EditUI and cleared by
    ''' ManagerTreeNode.
    ''' </summary>
    Public Structure ViewNotificationType
        Public Manager As Boolean
    End Structure
End Class
