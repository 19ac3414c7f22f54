''' <summary>
''' Represents a force load on a named selection of faces or nodes, with its x, y and z components
''' held in a LoadVector that may be constant or time dependent. For the solver, ApplyLoads or
''' ApplyLoadsAtTime pass the total components to ApplyToSelection. That method spreads the total
''' over the selection's faces by area or, when there are no faces, evenly over its nodes. Editing
''' runs through EditUI, which sets the manager refresh flag, and ManagerTreeNode, which rebuilds
''' the tree node and clears the flag. Render draws solid arrows at nodes and wireframe arrows on
''' faces, and the XML constructor reads back what WriteLimlFile writes.
''' </summary>
Friend Class spForce
    Implements ISelectionProperty

    ''' <summary>
    ''' Instance form of DefaultNameShared, used as the tree node caption, the editor title and the
    ''' graph title.
    ''' </summary>
    Public ReadOnly Property DefaultName As String Implements ISelectionProperty.DefaultName
        Get
            Return DefaultNameShared
        End Get
    End Property

    ''' <summary>
    ''' Change flags for views: Manager is set by an accepted EditUI and cleared by ManagerTreeNode
    ''' once the node has been rebuilt.
    ''' </summary>
    Public Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure

    Public Shared ReadOnly Property DefaultNameShared As String
        Get
            Return "force"
        End Get
    End Property

    ''' <summary>
    ''' Element name used by WriteLimlFile, kept apart from DefaultNameShared, which is display
    ''' text.
    ''' </summary>
    Public Shared ReadOnly Property TypeName As String
        Get
            Return "force"
        End Get
    End Property

    Private ViewChanges As ViewNotificationType
    ''' <summary>
    ''' Holds the total force for the whole selection, not per node or per unit area;
    ''' ApplyToSelection divides it up.
    ''' </summary>
    Private Force As LoadVector
    ''' <summary>
    ''' Nothing when built with Nothing or after the selection is deleted; NsName then yields an
    ''' empty string and Render draws nothing.
    ''' </summary>
    Private mNamedSelection As INamedSelection
    ''' <summary>
    ''' Expanded state recorded by StoreExpandedState and restored by ManagerTreeNode, so rebuilding
    ''' the tree keeps the node open or closed.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean

    Public Sub New(ByVal namedSelection As INamedSelection)
        MyBase.New()
        Force = New LoadVector(False)
        mNamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' Reads the form WriteLimlFile produces: the "selection" attribute is resolved by name through
    ''' the collection, and the load vector reads its components from the same iterator position.
    ''' </summary>
    Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        MyBase.New()
        Dim name As String = xpiter.Current.GetAttribute("selection", "")
        mNamedSelection = namedSelections.GetByName(name)
        Force = New LoadVector(xpiter, False)
    End Sub

    ''' <summary>
    ''' Builds a time-dependent force from per-component time step tables that share one step size.
    ''' </summary>
    Public Sub New(ByVal timeStepListX As Dictionary(Of Integer, Double), _
                   ByVal timeStepListY As Dictionary(Of Integer, Double), _
                   ByVal timeStepListZ As Dictionary(Of Integer, Double), _
           ByVal timeStepSize As Double, ByVal namedSelection As INamedSelection)
        mNamedSelection = namedSelection
        Force = New LoadVector(timeStepListX, timeStepListY, timeStepListZ, timeStepSize, False, False)
    End Sub

    ''' <summary>
    ''' Builds a constant force from three components.
    ''' </summary>
    Public Sub New(ByVal forceX As Double, ByVal forcey As Double, ByVal forcez As Double, ByVal namedSelection As INamedSelection)
        mNamedSelection = namedSelection
        Force = New LoadVector(forceX, forcey, forcez, False)
    End Sub

    ''' <summary>
    ''' Each field is replaced after construction; the load vector and selection are taken through
    ''' their own DeepCopy and CopyOfMe, and a missing selection stays Nothing.
    ''' </summary>
    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        Dim copy As New spForce(DirectCast(Nothing, INamedSelection))
        copy.ViewChanges = Me.ViewChanges
        copy.Force = Me.Force.DeepCopy()
        If Me.mNamedSelection IsNot Nothing Then
            copy.mNamedSelection = Me.mNamedSelection.CopyOfMe
        End If
        copy.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return copy
    End Function

    ''' <summary>
    ''' True from an accepted edit until the next ManagerTreeNode call.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function

    Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, _
                                    ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode Implements ISelectionProperty.ManagerTreeNode
        Dim node As New ManagerCustomTreeNode(DefaultName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))
        If mNamedSelection IsNot Nothing Then
            node.Nodes.Add(mNamedSelection.ManagerTreeNode(model, namedSelections))
        End If
        ' Hands the allowed selection types, the current selection and whether
        ' ValidityAnalysisType accepts the model's analysis type to the shared check applied to
        ' this node.
        CommonCode.SelectionPropertyTypeErrorCheck(node, AllowedSelectionTypes(), _
            mNamedSelection, ValidityAnalysisType( _
            model.AnalysisType))
        If ManagerNodeExpanded Then node.Expand()

        ' Clearing the flag here completes the refresh cycle started by EditUI.
        ViewChanges.Manager = False
        Return node
    End Function

    ''' <summary>
    ''' Cancel leaves the selection and force untouched and returns False; OK replaces both, sets
    ''' the refresh flag and returns True.
    ''' </summary>
    Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI
        Using ui As New frmSelectionPropertyEditor

        ui.Text = DefaultName
        namedSelections.PopulateComboBox(ui.cboNS, mNamedSelection, AllowedSelectionTypes())

        ui.SetLoadComponents(Force.UiEditControls(allowTimeDependence, False), allowTimeDependence)

        If ui.ShowDialog() = DialogResult.OK Then
            ViewChanges.Manager = True
            mNamedSelection = DirectCast(ui.cboNS.SelectedItem, NamedSelectionProvider).GetIt
            ' Builds a new force from the dialog's load controls rather than changing the old one.
            Force = New LoadVector(ui.LoadControls, False)
            Return True
        Else
            Return False
        End If
        End Using
    End Function

    ''' <summary>
    ''' Writes nothing for any format other than v8; otherwise writes a force element whose
    ''' "selection" attribute is empty when no selection is set, with the load vector's own content
    ''' inside.
    ''' </summary>
    Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            Writer.WriteAttributeString("selection", "", NsName)
            Force.WriteLimlFile(Writer)
            Writer.WriteEndElement()
        End If
    End Sub

    ReadOnly Property NsName As String
        Get
            If mNamedSelection Is Nothing Then Return ""
            Return mNamedSelection.Name
        End Get
    End Property

    ''' <summary>
    ''' The components are totals for the selection. If it holds at least one face, each face gets a
    ''' share in proportion to its area. With forceX 100 on faces of area 1 and 3, the faces get 25
    ''' and 75. Otherwise the total is split evenly over the nodes.
    ''' </summary>
    Private Sub ApplyToSelection(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, _
                                 ByVal forceX As Double, ByVal forceY As Double, ByVal forceZ As Double)
        ' The loop exits after the first face, so it only tests whether any face exists.
        Dim FaceCount As Integer
        For Each face1 As AFace In model.NamedSelections.FacesInSelection(mNamedSelection)
            FaceCount = FaceCount + 1
            Exit For
        Next
        If FaceCount > 0 Then
            Dim faceArea As Double
            ' The total area must be known before any share can be computed, so it is summed in
            ' its own pass; the axisymmetric flag reaches every area call.
            For Each face In model.NamedSelections.FacesInSelection(mNamedSelection)
                faceArea += model.element(face.ElemID).AreaOfFace(face.faceID, model.IsAxisymmetric)
            Next
            For Each face In model.NamedSelections.FacesInSelection(mNamedSelection)
                Dim elem = model.element(face.ElemID)
                Dim faceAreaFraction As Double = elem.AreaOfFace(face.faceID, model.IsAxisymmetric) / faceArea
                ' Turns this face's share into an element load array p with three 1-based entries
                ' per node: node n uses p(3n-2), p(3n-1) and p(3n) for x, y and z.
                Dim p() As Double = ElementMatrices.LoadVectorGeneralForce(elem, face.faceID, faceAreaFraction * forceX, faceAreaFraction * forceY, faceAreaFraction * forceZ)
                ' Runs n from 1 to EType, pairing elem(n), the node number passed to ApplyLoad,
                ' with its three entries in p.
                For n As Integer = 1 To elem.EType
                    equations.ApplyLoad(elem(n), PointLoadType.forceX, p((n - 1) * 3 + 1), loadCaseId)
                    equations.ApplyLoad(elem(n), PointLoadType.ForceY, p((n - 1) * 3 + 2), loadCaseId)
                    equations.ApplyLoad(elem(n), PointLoadType.forceZ, p((n - 1) * 3 + 3), loadCaseId)
                Next
            Next
        Else
            ' Nodes are counted before any load is applied because each one receives the total
            ' divided by the count: 3 nodes with forceX 30 get 10 each. With no nodes the second
            ' loop never runs, so the division by zero is never evaluated.
            Dim nodeCount As Integer
            For Each n As Integer In model.NamedSelections.NodesInSelection(model, False, False, mNamedSelection)
                nodeCount = nodeCount + 1
            Next
            For Each n As Integer In model.NamedSelections.NodesInSelection(model, _
                            False, False, mNamedSelection)
                equations.ApplyLoad(n, PointLoadType.forceX, forceX / nodeCount, loadCaseId)
                equations.ApplyLoad(n, PointLoadType.ForceY, forceY / nodeCount, loadCaseId)
                equations.ApplyLoad(n, PointLoadType.forceZ, forceZ / nodeCount, loadCaseId)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Static case: time-independent components go into the caller's load case; nodalTemperatures
    ''' is not used.
    ''' </summary>
    Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, _
            ByVal loadCaseId As Integer, _
            ByVal nodalTemperatures() As Double) Implements ISelectionProperty.ApplyLoads
        ApplyToSelection(model, equations, loadCaseId, Force.getXtimeless, Force.getYtimeless, Force.getZtimeless)
    End Sub
    ''' <summary>
    ''' Time-dependent case: components at the given time, always into load case 1.
    ''' </summary>
    Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, _
            ByVal time As Double, nodalTemperatures() As Double) Implements ISelectionProperty.ApplyLoadsAtTime
        ApplyToSelection(model, equations, 1, Force.getXatTime(time), Force.getYatTime(time), Force.getZatTime(time))
    End Sub
    ''' <summary>
    ''' A force adds no constraints, so both constraint methods do nothing.
    ''' </summary>
    Public Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable) Implements ISelectionProperty.ApplyConstraints
    End Sub
    Public Sub ApplyConstraintsAtTime(ByVal model As ModelData, _
            ByVal equations As ISolvable, ByVal time As Double) _
            Implements ISelectionProperty.ApplyConstraintsAtTime
    End Sub

    ''' <summary>
    ''' Plots the force history from time 0 with no upper limit.
    ''' </summary>
    Sub ShowGraph() Implements ISelectionProperty.ShowGraph
        Force.ShowGraph(DefaultName, 0, Double.PositiveInfinity)
    End Sub

    Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return False
    End Function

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
    ''' Faces and nodes combined as flags, matching the two branches of ApplyToSelection; elements
    ''' are not allowed.
    ''' </summary>
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces Or SelectionType.Nodes
    End Function

    Public Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
        Return True
    End Function
    ''' <summary>
    ''' Draws nothing without a selection or when loads are hidden. A selection matching both types
    ''' gets both kinds of arrows.
    ''' </summary>
    Public Sub Render(ByRef Display As Lisa8.ViewSettings, ByVal model As Lisa8.ModelData, _
                  ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, _
                  ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, _
                  ByVal time As Double, ByVal isActive As Boolean) _
                  Implements Lisa8.ISelectionProperty.Render
        If mNamedSelection Is Nothing Then Exit Sub
        If Not Display.ShowLoads Then Exit Sub

        If mNamedSelection.MatchesType(SelectionType.Nodes) Then
            Direct3D.RenderAVertexBuffer(xnaDevice, effect, _
                    VertexBufferTriangles(Display, model, xnaDevice, time), _
                    Microsoft.Xna.Framework.Graphics.PrimitiveType.TriangleList, False)
        End If

        If mNamedSelection.MatchesType(SelectionType.Faces) Then
            Dim Faces As New List(Of AFace)
            Dim Direction As New List(Of Microsoft.Xna.Framework.Vector3)
            For Each face As Lisa8.AFace In mNamedSelection.Faces
                Faces.Add(face)
                ' Each face gets the same direction, the force at the given time, not negated as
                ' in VertexBufferTriangles.
                Direction.Add(New Microsoft.Xna.Framework.Vector3(CSng(Force.getXatTime(time)), _
                                                                  CSng(Force.getYatTime(time)), CSng(Force.getZatTime(time))))
            Next
            ' Lighting is turned off for the line list and then turned back on, so later solid
            ' drawing with the shared effect is still lit.
            effect.LightingEnabled = False
            Direct3D.RenderAVertexBuffer(xnaDevice, effect, _
                    Direct3D.CreateWireframeArrows(Display, model, xnaDevice, Faces, Direction), _
                    Microsoft.Xna.Framework.Graphics.PrimitiveType.LineList, False)
            effect.LightingEnabled = True
        End If

    End Sub
    ''' <summary>
    ''' Builds one solid arrow per selected node, tip on the node and pointing along the force.
    ''' Returns Nothing when there is no selection, when the zoom factor is zero (which would divide
    ''' by zero when scaling) or when the force is zero and no vertices result.
    ''' </summary>
    Private Function VertexBufferTriangles(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, _
                                           ByVal time As Double) As Microsoft.Xna.Framework.Graphics.VertexBuffer
        If mNamedSelection Is Nothing Or Display.ZoomFactor = 0 Then Return Nothing
        Dim vForce As Microsoft.Xna.Framework.Vector3
        ' Negated because the arrow model has its tip at the origin and its shaft along +X;
        ' turning +X onto minus the force puts the shaft behind the node, so the arrow points
        ' along the force.
        vForce.X = -CSng(Force.getXatTime(time))
        vForce.Y = -CSng(Force.getYatTime(time))
        vForce.Z = -CSng(Force.getZatTime(time))
        If vForce.Length <> 0F Then
            vForce.Normalize()
        End If
        Dim TotalVertices As Integer
        ' Scratch array used only by the first MakeArrow call, which reports the vertices per
        ' arrow; 101 slots hold its 30.
        Dim Vertices(100) As Direct3D.VertexPositionNormalColor
        Dim VertexIndex As Integer = 0
        Dim NumberOfVerticesInEachArrow As Integer = MakeArrow(Vertices, VertexIndex)
        ' First pass sizes the buffer at 30 vertices per node when the force is nonzero: 4 nodes
        ' give 120, and a zero force gives 0.
        For Each node As Integer In Model.NamedSelections.NodesInSelection(Model, False, False, mNamedSelection)
            If vForce.Length <> 0F Then
                TotalVertices += NumberOfVerticesInEachArrow
            End If
        Next
        ' Resizing discards the scratch contents and VertexIndex restarts at 0. MakeArrow advances
        ' VertexIndex past what it wrote, so each range below, from VertexIndex minus the count to
        ' VertexIndex minus 1, is the arrow just written.
        ReDim Vertices(TotalVertices - 1)
        VertexIndex = 0
        For Each node As Integer In Model.NamedSelections.NodesInSelection(Model, False, False, mNamedSelection)
            If vForce.Length <> 0F Then
                NumberOfVerticesInEachArrow = MakeArrow(Vertices, VertexIndex)
                For n As Integer = VertexIndex - NumberOfVerticesInEachArrow To VertexIndex - 1
                    ' Divides by half the zoom factor: with ZoomFactor 4 the 24-unit model arrow
                    ' becomes 12 units long.
                    Vertices(n).position.X /= CSng(Display.ZoomFactor / 2)
                    Vertices(n).position.Y /= CSng(Display.ZoomFactor / 2)
                    Vertices(n).position.Z /= CSng(Display.ZoomFactor / 2)
                Next
                Dim origFace As Microsoft.Xna.Framework.Vector3
                origFace.X = 1F
                origFace.Y = 0F
                origFace.Z = 0F
                Dim RotateAxis As Microsoft.Xna.Framework.Vector3 = _
                    Microsoft.Xna.Framework.Vector3.Cross(origFace, vForce)
                ' The cross product is zero when the force lies along the X axis either way; Y
                ' then serves as the axis, giving angle 0 or pi. For a force (-3,0,0), vForce is
                ' (1,0,0), the angle is arccos(1) = 0, the shaft stays on +X and the tip points
                ' toward -X.
                If RotateAxis.Length = 0F Then RotateAxis.Y = 1F
                RotateAxis.Normalize()
                ' vForce is already unit length, so the division changes nothing beyond rounding.
                Dim rotAngle As Double = CommonCode.ArcCos(Microsoft.Xna.Framework.Vector3.Dot(origFace, vForce) / (vForce.Length))
                Dim Rot As Microsoft.Xna.Framework.Matrix = Microsoft.Xna.Framework.Matrix.CreateFromAxisAngle(RotateAxis, CSng(rotAngle))
                ' Normals are rotated along with the positions so that shading follows the turned
                ' faces.
                For n As Integer = VertexIndex - NumberOfVerticesInEachArrow To VertexIndex - 1
                    Vertices(n).position = Microsoft.Xna.Framework.Vector3.Transform(Vertices(n).position, Rot)
                    Vertices(n).normal = Microsoft.Xna.Framework.Vector3.Transform(Vertices(n).normal, Rot)
                Next
                ' Translation comes after scaling and rotation about the tip at the origin, so the
                ' tip lands exactly on the node.
                For n As Integer = VertexIndex - NumberOfVerticesInEachArrow To VertexIndex - 1
                    Vertices(n).position.X += CSng(Model(node, False))
                    Vertices(n).position.Y += CSng(Model.YGlobal(node, False))
                    Vertices(n).position.Z += CSng(Model.ZGlobal(node, False))
                Next
            End If
        Next
        If TotalVertices > 0 Then
            Dim result As New Microsoft.Xna.Framework.Graphics.VertexBuffer(xnaDevice, GetType(Direct3D.VertexPositionNormalColor), TotalVertices, Microsoft.Xna.Framework.Graphics.BufferUsage.None)
            result.SetData(Of Direct3D.VertexPositionNormalColor)(Vertices)
            Return result
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Writes ten triangles. Four form a pyramid head with its point at the origin and a square
    ''' base at x=12. Six form a three-sided shaft from x=12 to x=24. The fixed return of 30 is used
    ''' by callers as the vertex count and the range to transform, so it must equal three vertices
    ''' per triangle written.
    ''' </summary>
    Private Function MakeArrow(ByRef Vertices() As Direct3D.VertexPositionNormalColor, ByRef VertexIndex As Integer) As Integer
        Dim Vertex1, Vertex2, Vertex3 As Direct3D.VertexPositionNormalColor
        For n As Integer = 1 To 10
            Select Case n
                Case 1
                    Vertex1.position.X = 0F
                    Vertex1.position.Y = 0F
                    Vertex1.position.Z = 0F
                    Vertex2.position.X = 12F
                    Vertex2.position.Y = 2F
                    Vertex2.position.Z = 2F
                    Vertex3.position.X = 12F
                    Vertex3.position.Y = -2F
                    Vertex3.position.Z = 2F
                Case 2
                    Vertex1.position.X = 0F
                    Vertex1.position.Y = 0F
                    Vertex1.position.Z = 0F
                    Vertex2.position.X = 12F
                    Vertex2.position.Y = 2F
                    Vertex2.position.Z = -2F
                    Vertex3.position.X = 12F
                    Vertex3.position.Y = 2F
                    Vertex3.position.Z = 2F
                Case 3
                    Vertex1.position.X = 0F
                    Vertex1.position.Y = 0F
                    Vertex1.position.Z = 0F
                    Vertex2.position.X = 12F
                    Vertex2.position.Y = -2F
                    Vertex2.position.Z = -2F
                    Vertex3.position.X = 12F
                    Vertex3.position.Y = 2F
                    Vertex3.position.Z = -2F
                Case 4
                    Vertex1.position.X = 0F
                    Vertex1.position.Y = 0F
                    Vertex1.position.Z = 0F
                    Vertex2.position.X = 12F
                    Vertex2.position.Y = -2F
                    Vertex2.position.Z = 2F
                    Vertex3.position.X = 12F
                    Vertex3.position.Y = -2F
                    Vertex3.position.Z = -2F
                Case 5
                    Vertex1.position.X = 12F
                    Vertex1.position.Y = -0.5F
                    Vertex1.position.Z = 0.866F
                    Vertex2.position.X = 24F
                    Vertex2.position.Y = -0.5F
                    Vertex2.position.Z = 0.866F
                    Vertex3.position.X = 12F
                    Vertex3.position.Y = -0.5F
                    Vertex3.position.Z = -0.866F
                Case 6
                    Vertex1.position.X = 12F
                    Vertex1.position.Y = -0.5F
                    Vertex1.position.Z = -0.866F
                    Vertex2.position.X = 24F
                    Vertex2.position.Y = -0.5F
                    Vertex2.position.Z = 0.866F
                    Vertex3.position.X = 24F
                    Vertex3.position.Y = -0.5F
                    Vertex3.position.Z = -0.866F
                Case 7
                    Vertex1.position.X = 12F
                    Vertex1.position.Y = 1F
                    Vertex1.position.Z = 0F
                    Vertex2.position.X = 24F
                    Vertex2.position.Y = 1F
                    Vertex2.position.Z = 0F
                    Vertex3.position.X = 24F
                    Vertex3.position.Y = -0.5F
                    Vertex3.position.Z = 0.866F
                Case 8
                    Vertex1.position.X = 24F
                    Vertex1.position.Y = -0.5F
                    Vertex1.position.Z = 0.866F
                    Vertex2.position.X = 12F
                    Vertex2.position.Y = -0.5F
                    Vertex2.position.Z = 0.866F
                    Vertex3.position.X = 12F
                    Vertex3.position.Y = 1F
                    Vertex3.position.Z = 0F
                Case 9
                    Vertex1.position.X = 12F
                    Vertex1.position.Y = -0.5F
                    Vertex1.position.Z = -0.866F
                    Vertex2.position.X = 24F
                    Vertex2.position.Y = -0.5F
                    Vertex2.position.Z = -0.866F
                    Vertex3.position.X = 24F
                    Vertex3.position.Y = 1F
                    Vertex3.position.Z = 0F
                Case 10
                    Vertex1.position.X = 24F
                    Vertex1.position.Y = 1F
                    Vertex1.position.Z = 0F
                    Vertex2.position.X = 12F
                    Vertex2.position.Y = 1F
                    Vertex2.position.Z = 0F
                    Vertex3.position.X = 12F
                    Vertex3.position.Y = -0.5F
                    Vertex3.position.Z = -0.866F
            End Select
            ' Normal from the cross product of two edges leaving Vertex1, so the vertex order
            ' decides which side it faces; all three vertices share it, giving flat shading.
            Dim Face1 As Microsoft.Xna.Framework.Vector3 = Microsoft.Xna.Framework.Vector3.Subtract(Vertex1.position, Vertex2.position)
            Dim Face2 As Microsoft.Xna.Framework.Vector3 = Microsoft.Xna.Framework.Vector3.Subtract(Vertex1.position, Vertex3.position)
            Dim Norm As Microsoft.Xna.Framework.Vector3 = Microsoft.Xna.Framework.Vector3.Cross(Face1, Face2)
            Dim nNorm As Microsoft.Xna.Framework.Vector3 = Microsoft.Xna.Framework.Vector3.Normalize(Norm)
            Vertex1.normal = nNorm
            Vertex2.normal = nNorm
            Vertex3.normal = nNorm
            ' Every vertex of the arrow gets the same packed colour.
            Vertex1.color.PackedValue = &HFF00FF00UI
            Vertex2.color.PackedValue = &HFF00FF00UI
            Vertex3.color.PackedValue = &HFF00FF00UI
            Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Vertex1, Vertex2, Vertex3)
        Next
        Return 30
    End Function

    Public ReadOnly Property CanWriteLimlLoads As Boolean Implements Lisa8.ISelectionProperty.CanWriteLimlLoads
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Analysis types in which this force is accepted, used by the check in ManagerTreeNode.
    ''' </summary>
    Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        Return analysisType = ModelDataBase.AnalysisTypeType.Static2D _
Or analysisType = ModelDataBase.AnalysisTypeType.Static3D Or analysisType = _
ModelDataBase.AnalysisTypeType.StaticAxi Or analysisType = _
ModelDataBase.AnalysisTypeType.Modal2D Or analysisType = _
ModelDataBase.AnalysisTypeType.ModalBeam2D Or analysisType = _
ModelDataBase.AnalysisTypeType.Modal3D3 Or analysisType = _
ModelDataBase.AnalysisTypeType.Modal3D6 Or analysisType = _
ModelDataBase.AnalysisTypeType.Eigen3D3 Or analysisType = _
ModelDataBase.AnalysisTypeType.DynResp2D Or analysisType = _
ModelDataBase.AnalysisTypeType.DynResp3D Or analysisType = _
ModelDataBase.AnalysisTypeType.DynRespAxi Or analysisType = _
ModelDataBase.AnalysisTypeType.MaxCode Or analysisType = _
ModelDataBase.AnalysisTypeType.BucklingBeam2D
    End Function

    ''' <summary>
    ''' Records the tree's expansion so the next ManagerTreeNode call restores it.
    ''' </summary>
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements Lisa8.ISelectionProperty.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub
End Class
