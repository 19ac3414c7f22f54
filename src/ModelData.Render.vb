Option Strict Off
Option Explicit On

Imports System.Diagnostics.Debug
Imports ZedGraph
Imports System.Windows.Forms
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework
Imports System.Collections.Generic
Imports System.Math

Partial Friend Class ModelData
	Inherits ModelDataBase
    ''' <summary>
    ''' Signed tetrahedron volume from the 4x4 determinant whose columns are each node's (X, Y, Z,
    ''' 1). The sign follows node order, and the leading minus makes the element's node order come
    ''' out positive. Example: nodes (0,0,0), (1,0,0), (0,1,0), (0,0,1) give a determinant of -1, so
    ''' the result is 1/6.
    ''' </summary>
    Private Function VolumeOfTet(ByVal ElemID As Integer, ByVal Node1 As Integer, ByVal Node2 As Integer, ByVal Node3 As Integer, ByVal Node4 As Integer) As Double
        'Shepherd prb 36

        Dim SignedVolume As Matrix
        ' Matrix holds Single values, so coordinates are rounded to single precision before the
        ' determinant is taken.
        With SignedVolume
            .M11 = Me(Element(ElemID)(Node1), False)
            .M21 = Me.YGlobal(Element(ElemID)(Node1), False)
            .M31 = Me.ZGlobal(Element(ElemID)(Node1), False)
            .M41 = 1
            .M12 = Me(Element(ElemID)(Node2), False)
            .M22 = Me.YGlobal(Element(ElemID)(Node2), False)
            .M32 = Me.ZGlobal(Element(ElemID)(Node2), False)
            .M42 = 1
            .M13 = Me(Element(ElemID)(Node3), False)
            .M23 = Me.YGlobal(Element(ElemID)(Node3), False)
            .M33 = Me.ZGlobal(Element(ElemID)(Node3), False)
            .M43 = 1
            .M14 = Me(Element(ElemID)(Node4), False)
            .M24 = Me.YGlobal(Element(ElemID)(Node4), False)
            .M34 = Me.ZGlobal(Element(ElemID)(Node4), False)
            .M44 = 1
        End With

        Return -SignedVolume.Determinant / 6

    End Function

    ''' <summary>
    ''' Axisymmetric elements are revolved about the axis. Plane elements use area times thickness,
    ''' line elements use length times cross-section, and solids use their own volume. An element
    ''' that is not flat, line or volume throws.
    ''' </summary>
    Public Function ElementVolume(ByVal ElemID As Integer) As Double
        'Returns the volume of the element whose number is ElemID

        With Element(ElemID)
            Dim Mat As MaterialWrapper = .Material

            If .IsFlat Then
                ' Volume of revolution: area x 2 x PI x the mean node X. Example: a unit square
                ' spanning X = 1..2 gives 1 x 2 x PI x 1.5 = 3 PI. Shapes not listed fall through,
                ' and the function returns its default of 0.
                If IsAxisymmetric() Then
                    Select Case .Shape
                        Case ShapeType.TRI3
                            Dim XAVG As Double = ((.GetX(1) + .GetX(2) + .GetX(3)) / 3)
                            Return .Area2D * 2 * XAVG * PI
                        Case ShapeType.QUAD4
                            Dim XAVG As Double = ((.GetX(1) + .GetX(2) + .GetX(3) + .GetX(4)) / 4)
                            Return .Area2D * 2 * XAVG * PI
                        Case ShapeType.TRI6
                            Dim XAVG As Double = ((.GetX(1) + .GetX(2) + .GetX(3) + .GetX(4) + .GetX(5) + .GetX(6)) / 6)
                            Return .Area2D * 2 * XAVG * PI
                        Case ShapeType.QUAD8, ShapeType.QUAD9
                            Dim XAVG As Double = ((.GetX(1) + .GetX(2) + .GetX(3) + .GetX(4) + .GetX(5) + .GetX(6) + .GetX(7) + .GetX(8)) / 8)
                            Return .Area2D * 2 * XAVG * PI
                    End Select
                Else
                    If Is2D() Then
                        ' Thickness applies only when plate properties are useful for this
                        ' analysis and shape. Otherwise the plain area is returned.
                        If MaterialCollection.ValidityGeometricType(Me.AnalysisType, .Shape, GeometricPropertiesType.Plate) = VALID.USEFUL Then
                            Return .Area2D * Mat.CalcThickNess
                        Else
                            Return .Area2D
                        End If
                    ElseIf Is3D() Then
                        Return .Area3D * Mat.CalcThickNess
                    End If
                End If
            ElseIf .IsLine Then
                If (Me.AnalysisType = AnalysisTypeType.DCCurrent3D) And (Mat.EMType = ElectromagneticPropertiesType.Extensive) Then
                    'filamentary conductor
                    Return 0
                ElseIf (Mat.MechanicalType = MechanicalPropertiesType.Spring) And _
                       ((Me.AnalysisType = AnalysisTypeType.Static2D) Or _
                        (Me.AnalysisType = AnalysisTypeType.Static3D) Or _
                        (Me.AnalysisType = AnalysisTypeType.Eigen2D) Or _
                        (Me.AnalysisType = AnalysisTypeType.Eigen3D3) Or _
                        (Me.AnalysisType = AnalysisTypeType.Modal2D) Or _
                        (Me.AnalysisType = AnalysisTypeType.Modal3D3) Or _
                        (Me.AnalysisType = AnalysisTypeType.DynResp2D) Or _
                        (Me.AnalysisType = AnalysisTypeType.DynResp3D) Or _
                        (Me.AnalysisType = AnalysisTypeType.MaxCode)) Then
                    'Nonlinear Springs do not appear as elements
                    Return 0
                Else
                    If .Shape = ShapeType.LINE2 Then
                        ' 2D analyses use Area1 only. Other cases average the end areas. Example:
                        ' length 10 with areas 2 and 4 gives 30.
                        If (Me.AnalysisType = AnalysisTypeType.Static2D) Or _
                           (Me.AnalysisType = AnalysisTypeType.DynResp2D) Or _
                           (Me.AnalysisType = AnalysisTypeType.Modal2D) Or (Me.AnalysisType = AnalysisTypeType.Eigen2D) Then

                            Return .Length2D * Mat.CalcArea1
                        Else
                            Return .Length3D * (Mat.CalcArea1 + Mat.CalcArea2) / 2
                        End If
                    ElseIf .Shape = ShapeType.LINE3 Then
                        Return .Length3D * Mat.CalcArea1
                    End If
                End If

            ElseIf .IsVolume Then
                Return .Volume3D
            Else
                Throw New Exception("E121412")
            End If
        End With
    End Function

    ''' <summary>
    ''' Casts a ray from the mouse point along the view direction and keeps the face with the
    ''' largest hit ZValue among triangles whose winding passes the dot test. If nothing is hit,
    ''' TheFace keeps its default value.
    ''' </summary>
    Public Function PickFaceByPoint(ByVal X As Single, ByVal Y As Single) As AFace
        'Finds the appropriate face to be shown in face highlight mode
        'It is very slow for large models due to numerous linear searches
        'Returns the face selected

        Dim TheFace As AFace
        Dim tempface As AFace
        Dim MaxDistance As Single
        ' A fixed buffer of 1001 vertices that MakeAnElementFace fills. NrOfVerts must be reset to
        ' 0 before each face.
        Dim Verts(1000) As Direct3D.VertexPositionNormalColorTexture
        Dim NrOfVerts As Integer
        Dim ZValue As Single
        Dim Outside As ArrayList

        Outside = OutsideFaces()

        'Viewing angle
        Dim n As New Microsoft.Xna.Framework.Vector3
        Dim E As New Microsoft.Xna.Framework.Vector3
        DisplayInfo.UnProject(X, Y, 0.0, E) 'Location of the mouse
        ' Only the direction of this unprojected point is used, as the ray direction.
        DisplayInfo.UnProject(0, 0, -1000, n) 'In front of screen a bit, so only pointing in the right direction has an effect

        ' Starting at Single.MinValue means the first hit always wins.
        MaxDistance = Single.MinValue
        Dim i, j As Integer
        For Each tempface In Outside

            If Element(tempface.ElemID).Visible Then
                NrOfVerts = 0
                ' Line elements produce triangles only in hidden-line mode. In wireframe, only
                ' FaceID 1 produces geometry, so each line element is tried once.
                If Element(tempface.ElemID).Shape = ShapeType.LINE2 Or Element(tempface.ElemID).Shape = ShapeType.LINE3 Then
                    If DisplayInfo.HiddenLine Then
                        ElementFacesForRendering.MakeAnElementFace(Me, tempface.ElemID, NrOfVerts, 0, Nothing, Nothing, 0, tempface.FaceID, Verts, False)
                    End If
                    If DisplayInfo.WireFrame Then
                        If tempface.FaceID = 1 Then
                            ElementFacesForRendering.MakeWireFrameLineElement(Me, Verts, NrOfVerts, tempface.ElemID, 0)
                        End If
                    End If
                Else
                    ElementFacesForRendering.MakeAnElementFace(Me, tempface.ElemID, NrOfVerts, 0, Nothing, Nothing, 0, tempface.FaceID, Verts, False)
                End If

                Dim Betterface As Boolean = False
                ' Vertices are taken as consecutive triples. Any remainder below 3 is ignored.
                For j = 0 To NrOfVerts \ 3 - 1
                    If CommonCode.RayTriangleIntersect(E, n, Verts(j * 3 + 0).Position, Verts(j * 3 + 1).Position, Verts(j * 3 + 2).Position, Nothing, Nothing, ZValue) Then

                        Dim v1 As Vector3 = Vector3.Subtract(Verts(j * 3 + 1).Position, Verts(j * 3 + 0).Position)
                        Dim v2 As Vector3 = Vector3.Subtract(Verts(j * 3 + 2).Position, Verts(j * 3 + 0).Position)
                        Dim cross As Vector3 = Vector3.Cross(v1, v2)

                        If Vector3.Dot(cross, n) > 0 Then
                            If (ZValue) > MaxDistance Then
                                MaxDistance = ZValue
                                TheFace = tempface
                            End If
                        End If
                    End If
                Next
            End If
        Next

        Return TheFace

    End Function

    ''' <summary>
    ''' Built on first access and reused for as long as _FaceTree stays set.
    ''' </summary>
    Private ReadOnly Property FaceTree() As Octree
        Get
            If _FaceTree Is Nothing Then
                BuildFaceOctree()
            End If
            Return _FaceTree
        End Get
    End Property

    ''' <summary>
    ''' Takes two passes over the outside faces because the octree needs its centre and size when it
    ''' is built. The first pass finds the bounding box and the second inserts the faces. Element
    ''' visibility is not checked here, so hidden faces are stored as well.
    ''' </summary>
    Private Sub BuildFaceOctree()
        Dim MinX As Double, MinY As Double, MinZ As Double
        Dim MaxX As Double, MaxY As Double, MaxZ As Double
        Dim Verts(1000) As Direct3D.VertexPositionNormalColorTexture
        Dim VertexCount As Integer
        Dim FaceList As ArrayList = OutsideFaces()

        'Get bounding box containing all triangles
        MinX = Single.MaxValue
        MinY = Single.MaxValue
        MinZ = Single.MaxValue
        MaxX = Single.MinValue
        MaxY = Single.MinValue
        MaxZ = Single.MinValue

        Dim tempface As AFace
        For Each tempface In FaceList

            VertexCount = 0
            If Element(tempface.ElemID).Shape = ShapeType.LINE2 Or Element(tempface.ElemID).Shape = ShapeType.LINE3 Then
                If DisplayInfo.HiddenLine Then
                    ElementFacesForRendering.MakeAnElementFace(Me, tempface.ElemID, VertexCount, 0, Nothing, Nothing, 0, tempface.FaceID, Verts, False)
                End If
            Else
                ElementFacesForRendering.MakeAnElementFace(Me, tempface.ElemID, VertexCount, 0, Nothing, Nothing, 0, tempface.FaceID, Verts, False)
            End If
            For I As Integer = 0 To VertexCount - 1
                With Verts(I)
                    MinX = Min(MinX, .Position.X)
                    MinY = Min(MinY, .Position.Y)
                    MinZ = Min(MinZ, .Position.Z)

                    MaxX = Max(MaxX, .Position.X)
                    MaxY = Max(MaxY, .Position.Y)
                    MaxZ = Max(MaxZ, .Position.Z)
                End With
            Next
        Next

        'Define octree bounding-box based on above results
        Dim sizeMax As Double = Max(Max(MaxX - MinX, MaxY - MinY), MaxZ - MinZ)
        Dim center As New Vector3((MaxX + MinX) / 2, (MaxY + MinY) / 2, (MaxZ + MinZ) / 2)
        _FaceTree = New Octree(center, CSng(sizeMax))

        For Each tempface In FaceList

            VertexCount = 0
            If Element(tempface.ElemID).Shape = ShapeType.LINE2 Or Element(tempface.ElemID).Shape = ShapeType.LINE3 Then
                If DisplayInfo.HiddenLine Then
                    ElementFacesForRendering.MakeAnElementFace(Me, tempface.ElemID, VertexCount, 0, Nothing, Nothing, 0, tempface.FaceID, Verts, False)
                End If
            Else
                ElementFacesForRendering.MakeAnElementFace(Me, tempface.ElemID, VertexCount, 0, Nothing, Nothing, 0, tempface.FaceID, Verts, False)
            End If

            _FaceTree.TestAndAdd(New FaceForOctree(tempface, Verts, VertexCount))
        Next
        ' Called once, after every face has been added.
        _FaceTree.TrySplit()

    End Sub

    ''' <summary>
    ''' In rectangle mode, X1/Y1 and X2/Y2 are the screen corners and need X1 &lt;= X2 and Y1 &lt;=
    ''' Y2, or nothing is selected. In circle mode, X1/Y1 is the centre, X2 is the radius and Y2 is
    ''' ignored. A face is kept only if every front-facing vertex lies inside the shape and passes
    ''' the occlusion rules.
    ''' </summary>
    Public Function PickFacesByShape(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal isCircle As Boolean) As List(Of AFace)
        Dim Verts(1000) As Direct3D.VertexPositionNormalColorTexture
        Dim ShownNormal As Vector3

        Dim VertexList(1000) As Direct3D.VertexPositionNormalColorTexture
        Dim NrOfVerts As Integer
        Dim Outside As ArrayList

        Dim RejectFace As Boolean
        Dim CenterOfScreen As Vector3
        Dim ListOfFaces As New List(Of AFace)

        DisplayInfo.UnProject(0, 0, -1000, CenterOfScreen) 'In front of screen a bit, so only pointing in the right direction has an effect

        'This is all for Selecting a face of an element.
        Outside = OutsideFaces()

        Dim tempface As AFace
        For Each tempface In Outside
            If Element(tempface.ElemID).Visible Then
                NrOfVerts = 0
                RejectFace = False
                If Element(tempface.ElemID).Shape = ShapeType.LINE2 Or Element(tempface.ElemID).Shape = ShapeType.LINE3 Then
                    If DisplayInfo.HiddenLine Then
                        ElementFacesForRendering.MakeAnElementFace(Me, tempface.ElemID, NrOfVerts, 0, Nothing, Nothing, 0, tempface.FaceID, Verts, False)
                    End If

                    If DisplayInfo.WireFrame Then
                        If tempface.FaceID = 1 Then
                            ElementFacesForRendering.MakeWireFrameLineElement(Me, Verts, NrOfVerts, tempface.ElemID, 0)
                        End If
                    End If
                Else
                    ElementFacesForRendering.MakeAnElementFace(Me, tempface.ElemID, NrOfVerts, 0, Nothing, Nothing, 0, tempface.FaceID, Verts, False)
                End If

                Dim LastVertex As Integer = 0

                Dim j As Integer
                For j = 0 To NrOfVerts \ 3 - 1

                    Dim v1 As Vector3 = Vector3.Subtract(Verts(j * 3 + 1).Position, Verts(j * 3 + 0).Position)
                    Dim v2 As Vector3 = Vector3.Subtract(Verts(j * 3 + 2).Position, Verts(j * 3 + 0).Position)
                    ShownNormal = Vector3.Cross(v1, v2)

                    ShownNormal.Normalize()
                    ' Triangles with normalized normal dotted with the view direction at or below
                    ' 0.001 are treated as back- or edge-facing. A face with none left is
                    ' rejected.
                    If Vector3.Dot(ShownNormal, Vector3.Normalize(CenterOfScreen)) > 0.001 Then
                        VertexList(LastVertex + 0) = Verts(j * 3 + 0)
                        VertexList(LastVertex + 1) = Verts(j * 3 + 1)
                        VertexList(LastVertex + 2) = Verts(j * 3 + 2)

                        LastVertex += 3
                    End If
                Next
                If LastVertex = 0 Then
                    RejectFace = True
                End If

                'First digression... what is the element "seen"
                If Not RejectFace Then
                    For j = 0 To LastVertex - 1
                        Dim vect As Vector3
                        DisplayInfo.ProjectPoint(VertexList(j).Position, vect)
                        If isCircle Then
                            If Sqrt(Pow(vect.X - X1, 2) + Pow(vect.Y - Y1, 2)) > X2 Then
                                RejectFace = True
                                Exit For
                            End If
                        Else
                            If vect.X < X1 Or vect.X > X2 Or vect.Y < Y1 Or vect.Y > Y2 Then
                                RejectFace = True
                                Exit For
                            End If
                        End If
                    Next
                End If

                If Not RejectFace Then
                    ' A line element is kept once five consecutive vertices are unoccluded. Any
                    ' occluded vertex resets the count. Other faces are rejected if even one
                    ' vertex is occluded.
                    If Element(tempface.ElemID).Shape = ShapeType.LINE2 Then
                        'Select the line only if five of its nodes in a row are not obstructed
                        Dim visibleCount As Integer = 0
                        RejectFace = True
                        For j = 0 To LastVertex - 1
                            ' assumeFacesAreOpaque is True, so occlusion is tested even when
                            ' HiddenLine is off.
                            If (Not IsPointOccluded(VertexList(j).Position.X, VertexList(j).Position.Y, VertexList(j).Position.Z, True)) Then
                                visibleCount += 1
                            Else
                                visibleCount = 0
                            End If
                            If visibleCount >= 5 Then
                                RejectFace = False
                                Exit For
                            End If
                        Next
                    Else
                        For j = 0 To LastVertex - 1
                            'Second digression... is the element occluded if none of its nodes are obstructed
                            If (IsPointOccluded(VertexList(j).Position.X, VertexList(j).Position.Y, VertexList(j).Position.Z, True) = True) Then
                                'Actually at least one of its nodes is obstructed -- so reject it
                                RejectFace = True
                                Exit For
                            End If
                        Next
                    End If
                End If

                If Not RejectFace Then
                    ListOfFaces.Add(tempface)
                End If
            End If
        Next
        Return ListOfFaces
    End Function
    Public Function IsNodeOccluded(ByVal nodeId As Integer, ByVal assumeFacesAreOpaque As Boolean) As Boolean
        Return IsPointOccluded(Me(nodeId, False), YGlobal(nodeId, False), ZGlobal(nodeId, False), assumeFacesAreOpaque)
    End Function
    ''' <summary>
    ''' Returns True when a visible face is hit along the view direction from UnProject, farther
    ''' than TOO_CLOSE from the point. Without HiddenLine or assumeFacesAreOpaque nothing counts as
    ''' occluding, so the result is always False.
    ''' </summary>
    Private Function IsPointOccluded(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal assumeFacesAreOpaque As Boolean) As Boolean
        'Directional vector that would project the point onto the screen
        Const TOO_CLOSE = 0.00000000002

        If DisplayInfo.HiddenLine Or assumeFacesAreOpaque Then

            Dim vertices() As Direct3D.VertexPositionNormalColorTexture
            Dim verticesCount As Integer
            Dim ClosestZ As Single

            'Get normalized vector into screen
            Dim CenterOfScreen As Vector3
            Dim raystart As New Vector3(x, y, z)
            DisplayInfo.UnProject(0, 0, -1000, CenterOfScreen) 'In front of screen a bit, so only pointing in the right direction has an effect
            Dim raydirection As Vector3 = Vector3.Normalize(CenterOfScreen)

            Dim uninterestingFaces As New List(Of FaceForOctree)
            ' The octree only narrows the candidates. Each one still gets a box test and exact
            ' triangle tests below.
            For Each Face As FaceForOctree In FaceTree.RayIntersection(raystart, raydirection)
                uninterestingFaces.Add(Face)
            Next

            'Ray intersect each face
            Dim IsOcc As Boolean = False
            For Each Face As FaceForOctree In uninterestingFaces
                'Make sure face is on screen
                If Me.Element(Face.FaceId.ElemID).Visible Then

                    If (Face.RayAabbIntersection(raystart, raydirection)) Then

                        'Find z of collision point
                        vertices = Face.Vertices
                        verticesCount = vertices.Length

                        For j As Integer = 0 To verticesCount \ 3 - 1
                            If CommonCode.RayTriangleIntersect(raystart, CenterOfScreen, vertices(j * 3 + 0).Position, vertices(j * 3 + 1).Position, vertices(j * 3 + 2).Position, Nothing, Nothing, ClosestZ) AndAlso ClosestZ > TOO_CLOSE Then
                                IsOcc = True
                                Exit For
                            End If
                        Next
                    End If
                    If IsOcc Then Exit For
                End If
            Next
            Return IsOcc
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the visible node nearest the viewer (smallest projected Z) whose projection lies
    ''' within 5 units of (X, Y) on both axes, or 0 if none does. Nodes are numbered from 1 to
    ''' NNGESGlobal.
    ''' </summary>
    Public Function PickNodeByPoint(ByVal X As Single, ByVal Y As Single) As Integer
        'Finds the appropriate node...  Returns the number of the node selected

        Const SizeOfPickCursor As Double = 5
        Dim PickedNode As Integer = 0
        Dim MinZValue As Single = Single.MaxValue
        Dim tempvect As Vector3

        For i As Integer = 1 To NNGESGlobal
            If NodeVisible(i) Then
                'Check size of pick region
                DisplayInfo.ProjectPoint(Me(i, True), YGlobal(i, True), ZGlobal(i, True), tempvect.X, tempvect.Y, tempvect.Z)
                If (tempvect.X - SizeOfPickCursor <= X And tempvect.X + SizeOfPickCursor >= X) AndAlso _
                            (tempvect.Y - SizeOfPickCursor <= Y And tempvect.Y + SizeOfPickCursor >= Y) Then

                    ' The occlusion test is costly, so it runs only for nodes that would beat the
                    ' current best Z.
                    If tempvect.Z < MinZValue Then
                        ' False here means occlusion is considered only in hidden-line mode.
                        If Not IsNodeOccluded(i, False) Then
                            MinZValue = tempvect.Z
                            PickedNode = i

                        End If
                    End If
                End If
            End If
        Next i

        Return PickedNode

    End Function
    ''' <summary>
    ''' For a solution, the single root node is returned. For a model, the root's children are
    ''' returned so they sit directly under the caller's Model node.
    ''' </summary>
    Public Function ManagerTreeNodes(ByVal theProject As ProjectClass) As List(Of TreeNode)
        Dim OutlineNode As ManagerCustomTreeNode
        Dim managerItem As ManagerCustomTreeNode
        Dim SupaNode As ManagerCustomTreeNode

        Dim returnList As List(Of TreeNode)

        'The mother of all nodes
        OutlineNode = New ManagerCustomTreeNode("", New ModelOperations(Me, theProject))
        If IsSolution Then
            OutlineNode.Text = "Solution"
            OutlineNode.ImageIndex = 14
            OutlineNode.SelectedImageIndex = 14
        Else
            OutlineNode.Text = "Model"
            OutlineNode.ImageIndex = 2
            OutlineNode.SelectedImageIndex = 2
        End If

        'Analysis settings (Analysis type)
        managerItem = New ManagerCustomTreeNode("Analysis <" & AnalysisTypeName(AnalysisType) & ">", New AnalysisSettingsOperations(Me, theProject), 17)
        ' Analysis settings are shown and checked only for models, not solutions.
        If IsSolution = False Then
            OutlineNode.Nodes.Add(managerItem)
            ErrorCheckAnalysisSettings(managerItem)
        End If

        'Components
        managerItem = Components.ManagerNode(theProject, Me)
        OutlineNode.Nodes.Add(managerItem)

        managerItem = NamedSelections.ManagerTreeNode(theProject, Me)
        If IsSolution = False Then
            OutlineNode.Nodes.Add(managerItem)
        End If

        'Tables
        OutlineNode.Nodes.AddRange(Tables.ManagerTreeNodes(Me).ToArray)

        'Initial Conditions
        If Not IsSolution Then
            OutlineNode.Nodes.AddRange(InitialConditions.ManagerTreeNodes(Me).ToArray)
        Else
            'Dont add but do something so it will fail if model
            InitialConditions.ManagerTreeNodes(Me)
        End If

        'Loads and Constraints
        SupaNode = New ManagerCustomTreeNode("Loads & Constraints", New LoadsAndConstraintsOperations(theProject, Me, LoadCases, NodeProperties), 16)

        If ManagerLoadsNodeExpanded Then SupaNode.Expand()

        ''Coupled DOFs
        SupaNode.Nodes.AddRange(CoupledDOFs.ManagerTreeNodes(Me).ToArray)

        ''Gravity
        If Me.Gravity IsNot Nothing Then
            SupaNode.Nodes.Add(Gravity.ManagerTreeNode(Me))
        End If

        ''Centrifugal Force
        If Me.CentrifugalForce IsNot Nothing Then
            SupaNode.Nodes.Add(CentrifugalForce.ManagerTreeNode(Me))
        End If

        ''Nodes (Selection properties)
        SupaNode.Nodes.AddRange(SelectionProperties.ManagerTreeNodes(Me, HasTime(), NamedSelections, False, Nothing).ToArray)

        ''Node properties
        SupaNode.Nodes.AddRange(Me.NodeProperties.ManagerTreeNodes(Me).ToArray)

        ''Load cases
        SupaNode.Nodes.AddRange(Me.LoadCases.ManagerTreeNodes(Me, False, theProject.GPHModel, NamedSelections).ToArray)

        If IsSolution = False Then OutlineNode.Nodes.Add(SupaNode)

        'Fields
        OutlineNode.Nodes.AddRange(Me.FieldValues.ManagerTreeNodes(Nothing).ToArray)

        'Reaction Forces
        If Not Me.ReactionForces.IsEmpty() Then
            OutlineNode.Nodes.Add(Me.ReactionForces.ManagerTreeNode())
        End If

        'Time steps
        OutlineNode.Nodes.AddRange(Me.TimeSteps.ManagerTreeNodes(Me).ToArray)

        'Modes
        OutlineNode.Nodes.AddRange(Modes.ManagerTreeNodes().ToArray)

        'Solutions
        If IsSolution Then
            'The only node under the Solutions node is Load Cases
            OutlineNode.Nodes.AddRange(Me.LoadCases.ManagerTreeNodes(Me, True, theProject.GPHModel, NamedSelections).ToArray)
        End If

        If ManagerNodeExpanded Then OutlineNode.Expand()

        'Return just outlinenode
        returnList = New List(Of TreeNode)
        If IsSolution Then
            returnList.Add(OutlineNode)
        Else
            'Return the subnodes of outlinenode so that Model appears on tree
            For Each subNode As TreeNode In OutlineNode.Nodes
                returnList.Add(subNode)
            Next
        End If

        ' Cleared once the tree has been rebuilt.
        ViewChanges.Manager = False

        Return returnList
    End Function

    ''' <summary>
    ''' Each check runs only when the property is required for the current analysis. A zero value,
    ''' or a count below 1, counts as unspecified. Stefan-Boltzmann is checked when useful and the
    ''' model has radiation.
    ''' </summary>
    Private Sub ErrorCheckAnalysisSettings(ByVal outlineNode As ManagerCustomTreeNode)
        If ValidityGlobal(PropID.NumberOfTimeSteps, Nothing) = VALID.REQD AndAlso NumberOfTimeSteps < 1 Then
            outlineNode.ReportError("Number of time steps is not specified.", ErrorType.Fatal)
        End If
        If ValidityGlobal(PropID.NumberOfModes, Nothing) = VALID.REQD AndAlso NumberOfModes < 1 Then
            outlineNode.ReportError("Number of modes is not specified.", ErrorType.Fatal)
        End If
        If ValidityGlobal(PropID.PermitivityOfFreeSpace, Nothing) = VALID.REQD AndAlso PermittivityOfFreeSpace = 0 Then
            outlineNode.ReportError("Permittivity of free space is not specified.", ErrorType.Fatal)
        End If
        If ValidityGlobal(PropID.PermeabilityOfFreeSpace, Nothing) = VALID.REQD AndAlso PermeabilityOfFreeSpace = 0 Then
            outlineNode.ReportError("Permeability of free space is not specified.", ErrorType.Fatal)
        End If
        If ValidityGlobal(PropID.StefanBoltzmann, Nothing) = VALID.USEFUL AndAlso (StefanBoltzmann = 0 And Me.HasRadiations()) Then
            outlineNode.ReportError("Stefan-Boltzmann constant is not specified.", ErrorType.Fatal)
        End If
        If ValidityGlobal(PropID.TimeStep, Nothing) = VALID.REQD AndAlso TimeStepSize = 0 Then
            outlineNode.ReportError("Time step size is not specified.", ErrorType.Fatal)
        End If
        If Me.ValidityGlobal(PropID.MAX, Nothing) = VALID.REQD AndAlso Me.EigenShiftPoint = 0 Then
            outlineNode.ReportError("Solver shift point is zero. It must be set to a value between zero and the lowest buckling factor.", ErrorType.Fatal)
        End If

    End Sub

    ''' <summary>
    ''' Measures the view-space X/Y extent of all nodes, zooms so the larger of the width and height
    ''' ratios fits with a 20% margin, and pans to the centre.
    ''' </summary>
    Public Sub FindFittedSize() 'Fits window according to scale 
        Dim TestVector As Vector3
        Dim i As Integer

        'Finds the max and min for X and Y in view coordinates
        DisplayInfo.PanToPoint(0, 0)

        Dim maxX, minX, maxY, minY As Single

        For i = 1 To Me.NNGESGlobal
            TestVector = Vector3.Transform(New Vector3(Me(i, False), Me.YGlobal(i, False), Me.ZGlobal(i, False)), DisplayInfo.GetMatWorld)
            TestVector = Vector3.Transform(TestVector, DisplayInfo.GetMatView)
            If i = 1 Then
                maxX = TestVector.X
                minX = TestVector.X
                maxY = TestVector.Y
                minY = TestVector.Y
            Else
                If TestVector.X < minX Then
                    minX = TestVector.X
                End If
                If TestVector.X > maxX Then
                    maxX = TestVector.X
                End If
                If TestVector.Y < minY Then
                    minY = TestVector.Y
                End If
                If TestVector.Y > maxY Then
                    maxY = TestVector.Y
                End If
            End If
        Next
        ' Fires when there are no nodes or all nodes coincide in view X/Y. A fixed zoom avoids a
        ' zero zoom.
        If maxX = minX And maxY = minY Then
            DisplayInfo.ZoomSet(0.01)

        ElseIf (maxX - minX) / CommonCode.GraphicsWidth > (maxY - minY) / CommonCode.GraphicsHeight Then
            DisplayInfo.ZoomSet(1.2 * (maxX - minX) / CommonCode.GraphicsWidth)
        Else
            DisplayInfo.ZoomSet(1.2 * (maxY - minY) / CommonCode.GraphicsHeight)
        End If

        DisplayInfo.PanToPoint((maxX + minX) / 2.0, (maxY + minY) / 2.0)

    End Sub

    ''' <summary>
    ''' Draws three black axis lines as a six-vertex line list, two vertices per axis. The
    ''' half-length is 40 / ZoomFactor.
    ''' </summary>
    Private Sub RenderAxes(ByVal display As ViewSettings, ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect)
        If Not display.ShowAxes Then
            Exit Sub
        End If
        Dim axesVerts(5) As VertexPositionColor
        Dim axesBuffer As VertexBuffer
        'NAME:                  RenderAxes
        'PURPOSE:               To render the axes on screen
        'CONDITIONS ON EXIT:    Black lines drawn for viewing

        If Is2D() Then
            'Assume top view.  Let Z be center point
            axesVerts(0).Position.X = CType(-40 / display.ZoomFactor, Single)
            axesVerts(1).Position.X = CType(40 / display.ZoomFactor, Single)
            axesVerts(2).Position.Y = CType(-40 / display.ZoomFactor, Single)
            axesVerts(3).Position.Y = CType(40 / display.ZoomFactor, Single)
            axesVerts(4).Position.Z = CType(-40 / display.ZoomFactor / 4, Single)
            axesVerts(5).Position.Z = CType(40 / display.ZoomFactor / 4, Single)
        ElseIf IsAxisymmetric() Then
            'Assume top view.  Let Z be center point
            axesVerts(0).Position.X = CType(-40 / display.ZoomFactor / 4, Single)
            axesVerts(1).Position.X = CType(40 / display.ZoomFactor, Single)
            axesVerts(2).Position.Y = CType(-40 / display.ZoomFactor, Single)
            axesVerts(3).Position.Y = CType(40 / display.ZoomFactor, Single)
            axesVerts(4).Position.Z = CType(-40 / display.ZoomFactor / 4, Single)
            axesVerts(5).Position.Z = CType(40 / display.ZoomFactor / 4, Single)
        Else
            'For 3D models
            axesVerts(0).Position.X = CType(-40 / display.ZoomFactor, Single)
            axesVerts(1).Position.X = CType(40 / display.ZoomFactor, Single)
            axesVerts(2).Position.Y = CType(-40 / display.ZoomFactor, Single)
            axesVerts(3).Position.Y = CType(40 / display.ZoomFactor, Single)
            axesVerts(4).Position.Z = CType(-40 / display.ZoomFactor, Single)
            axesVerts(5).Position.Z = CType(40 / display.ZoomFactor, Single)
        End If
        'Always showing black axes
        axesVerts(0).Color = Color.Black
        axesVerts(1).Color = Color.Black
        axesVerts(2).Color = Color.Black
        axesVerts(3).Color = Color.Black
        axesVerts(4).Color = Color.Black
        axesVerts(5).Color = Color.Black

        axesBuffer = New VertexBuffer(xnaDevice, GetType(VertexPositionColor), 6, BufferUsage.None)
        axesBuffer.SetData(axesVerts)

        ' Lighting is turned off for the axis lines and turned back on afterwards, so the shared
        ' effect is left with lighting enabled.
        effect.LightingEnabled = False
        Direct3D.RenderAVertexBuffer(xnaDevice, effect, axesBuffer, Microsoft.Xna.Framework.Graphics.PrimitiveType.LineList, False)
        effect.LightingEnabled = True
        axesBuffer.Dispose()

    End Sub

End Class
