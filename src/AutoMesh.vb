' Remeshes selected elements by writing their boundary to a text file, running the external
' ngmeshb.exe on it, and merging the resulting elements back into the model in place of the
' originals. Remesh2D builds boundary segments from two sources: free or domain-changing edges of
' flat elements (Mesh2dBoundaryListPlanes), and LINE2 elements chained into closed loops
' (Mesh2dBoundaryListLines, using PointInsideLoop). It then writes a "splinecurves2dv2" file,
' where FindIntersectionPoint supplies the middle control point of curved edges. Remesh3D writes
' the selected elements as an STL shell instead. Both entry points go through MeshFileWithNetgen,
' which writes the parameter file, runs the mesher and reads "ngmeshed.vol", all in
' CommonCode.TempFolder.
Imports System.IO
Imports System.Math

''' <summary>
''' Every member is Shared and nothing is kept between calls; the temp-folder files are overwritten
''' on each run.
''' </summary>
Friend Class AutoMesh
    ''' <summary>
    ''' One boundary edge for the 2D mesher input. Domain numbers are ComponentId + 1, so 0 can mean
    ''' "no domain on this side". LocalNode fields index the element's Links. Point fields are
    ''' 1-based positions in the point list Remesh2D builds. LoopID 0 means the segment has not yet
    ''' been put in a loop.
    ''' </summary>
    Private Structure Mesh2dSegment
        Dim DomainLeft As Integer
        Dim DomainRight As Integer
        Dim NumberOfPoints As Integer
        Dim Node1 As Integer
        Dim Node2 As Integer
        Dim DomainInside As Integer
        Dim LoopID As Integer
        Dim Point1 As Integer
        Dim Point2 As Integer
        Dim Point3 As Integer
        Dim elemID As Integer
        Dim LocalNode1 As Integer
        Dim LocalNode2 As Integer
        Dim LocalNodeMid As Integer
    End Structure
    ''' <summary>
    ''' Orientation stays 0 until measured. It becomes 1 when the test point beside the loop's first
    ''' segment is inside the loop and -1 otherwise. outerLoops lists the IDs of the other loops
    ''' that contain this one.
    ''' </summary>
    Private Structure LoopDefinition
        Dim Orientation As Integer
        Dim DomainInside As Integer
        Dim DomainOutside As Integer
        Dim outerLoops As ArrayList
    End Structure
    Private Structure MeshDomain
        Dim NamedSelectionSubDomainId As Integer
        Dim ComponentId As Integer
    End Structure
    ''' <summary>
    ''' Turns the LINE2 elements into segments, groups them into closed loops, and finds each loop's
    ''' orientation and enclosing loop so every segment gets a left and a right domain. Every line
    ''' node must be shared by exactly two lines; otherwise a message is shown and HasError stays
    ''' True. The segments are returned either way.
    ''' </summary>
    Private Shared Function Mesh2dBoundaryListLines(ByVal model As ModelData, ByVal elemetsToMesh As List(Of Integer), ByRef HasError As Boolean) As ArrayList
        Dim segments As New ArrayList
        Dim outerLoops As New ArrayList
        Dim segment As Mesh2dSegment
        Dim errorCode As Integer
        Dim NSegmentsConnWN As Integer
        Dim SegmentCount As Integer
        Dim CurrentSegment As Integer
        Dim NextSegment As Integer
        Dim currentLoop As Integer
        Dim dummy As Integer
        Dim LoopChecked As Boolean
        Dim LoopDirChanged As Boolean
        Dim StartID As Integer
        Dim CurrentLoopDef As LoopDefinition
        Dim NextLoopDef As LoopDefinition
        Dim dx As Double
        Dim dy As Double
        Dim testX As Double
        Dim testY As Double
        Dim DerivV() As Double
        Dim j1 As Integer
        Dim tempLoopDef As LoopDefinition
        ' Placeholder at index 0, so real loop IDs start at 1 and LoopID 0 can mark unvisited
        ' segments and "no enclosing loop".
        outerLoops.Add(CType(tempLoopDef, LoopDefinition))
        ' Starts as True and is cleared only when every loop closes without error.
        HasError = True
        For Each elem In elemetsToMesh
            If model.element(elem).Shape = ShapeType.LINE2 Then
                With segment
                    .elemID = elem
                    .Node1 = model.element(elem).Links(1)
                    .LocalNode1 = 1
                    ' Adding 1 keeps domain 0 free for "outside everything", matching the -1
                    ' applied to subdomain numbers in Remesh2D.
                    .DomainInside = model.element(elem).ComponentId + 1
                    .Node2 = model.element(elem).Links(2)
                    .NumberOfPoints = 2
                    .LocalNode2 = 2
                End With
                segments.Add(segment)
            End If
        Next
        'Add all elements to the array
        Dim connectedWaterNodes(model.NNGESGlobal) As ArrayList
        For i = 1 To model.NNGESGlobal
            connectedWaterNodes(i) = New ArrayList
        Next
        For i = 0 To segments.Count - 1
            connectedWaterNodes(CType(segments(i), Mesh2dSegment).Node1).Add(i)
            connectedWaterNodes(CType(segments(i), Mesh2dSegment).Node2).Add(i)
        Next
        currentLoop = outerLoops.Count - 1
        ' Each unvisited segment starts a new loop. The walk leaves each segment through Node2
        ' into the only other segment at that node, and stops when it comes back to the start.
        For startID = 0 To segments.Count - 1
            If CType(segments(startID), Mesh2dSegment).LoopID = 0 Then
                currentLoop = currentLoop + 1
                Dim tempMesh2DSegments As New LoopDefinition
                tempMesh2DSegments.DomainInside = CType(segments(startID), Mesh2dSegment).DomainInside
                outerLoops.Add(CType(tempMesh2DSegments, LoopDefinition))
                CurrentSegment = startID
                LoopDirChanged = False
                LoopChecked = False
                Do
                    segment = CType(segments(CurrentSegment), Mesh2dSegment)
                    segment.LoopID = currentLoop
                    ' Swaps the ends (local nodes 1 and 2) so this segment runs head to tail after
                    ' the previous one; its stored copy is replaced on the next line.
                    If LoopDirChanged = True Then
                        dummy = segment.Node1
                        segment.Node1 = segment.Node2
                        segment.Node2 = dummy
                        segment.LocalNode1 = segment.LocalNode2
                        segment.LocalNode2 = 1
                    End If
                    segments(CurrentSegment) = segment
                    ' The current segment is itself in this list, so a count of 2 means exactly
                    ' one neighbour.
                    NSegmentsConnWN = connectedWaterNodes(segment.Node2).Count
                    If NSegmentsConnWN = 2 Then
                        'Find the next segment connected to node 2 of the current segment
                        NextSegment = CType(connectedWaterNodes(segment.Node2).Item(0), Integer)
                        If NextSegment = CurrentSegment Then
                            NextSegment = CType(connectedWaterNodes(segment.Node2).Item(1), Integer)
                        End If
                        ' The walk stops after this step, so the start segment is not visited
                        ' twice.
                        If NextSegment = startID Then
                            LoopChecked = True
                        End If
                        ' If the neighbour already begins at this node it keeps its direction;
                        ' otherwise it is flipped when it becomes current.
                        If CType(segments(NextSegment), Mesh2dSegment).Node1 = segment.Node2 Then
                            LoopDirChanged = False 'Order node 2-3
                        Else
                            LoopDirChanged = True
                        End If
                        CurrentSegment = NextSegment
                    Else
                        'Loop cannot continue
                        If NSegmentsConnWN = 1 Then
                            errorCode = 1
                            LoopChecked = True
                        Else
                            errorCode = 2
                            LoopChecked = True 'More that two lines share a node
                        End If
                    End If
                Loop Until LoopChecked = True
            End If
            ' The first failing loop stops all processing; orientation and domains are then
            ' skipped.
            If errorCode > 0 Then
                Exit For
            End If
        Next
        If errorCode = 0 Then
            'Find the sense (direction) of each loop (Orientation = 1 for counter-clockwise, -1 for clockwise)
            For SegmentCount = 0 To segments.Count - 1
                segment = CType(segments(SegmentCount), Mesh2dSegment)
                CurrentLoopDef = CType(outerLoops(segment.LoopID), LoopDefinition)
                If CurrentLoopDef.Orientation = 0 Then
                    'Check the orientation of the loop and assign left and right sides to segments
                    'First find out if point a little to the nside of the first segment is inside or outside a loop
                    'Second order integration
                    ReDim DerivV(20)
                    ' The tangent is taken from the shape-function derivatives at local coordinate
                    ' 0.5. The test point is the chord midpoint moved by that tangent turned a
                    ' quarter turn and scaled by 1/10000. For example, derivatives summing to tx =
                    ' 2, ty = 0 give dx = 2, dy = 0, so the point moves 0.0002 in +Y.
                    model.element(segment.elemID).ShapeFunctionDerivatives(0.5, 0, 0, DerivV, Nothing, Nothing)
                    dy = 0
                    dx = 0
                    For j1 = 1 To model.element(segment.elemID).EType
                        dx = dx + (DerivV(j1)) * model.element(segment.elemID).GetX(j1)
                        dy = dy - (DerivV(j1)) * model.element(segment.elemID).GetY(j1)
                    Next
                    testX = (model.XGlobal(segment.Node1) + model.XGlobal(segment.Node2)) / 2
                    testY = (model.YGlobal(segment.Node1) + model.YGlobal(segment.Node2)) / 2
                    testX = testX + dy / 10000
                    testY = testY + dx / 10000
                    ' Only the first segment met in each loop is tested; the result then covers
                    ' the whole loop.
                    If PointInsideLoop(model, segments, segment.LoopID, testX, testY) Then
                        CurrentLoopDef.Orientation = 1
                    Else
                        CurrentLoopDef.Orientation = -1
                    End If
                    outerLoops.Item(segment.LoopID) = CType(CurrentLoopDef, LoopDefinition)
                End If
            Next
            For SegmentCount = 0 To segments.Count - 1
                segment = CType(segments(SegmentCount), Mesh2dSegment)
                CurrentLoopDef = CType(outerLoops(segment.LoopID), LoopDefinition)
                ' The side facing the loop interior gets the loop's domain. The other side is left
                ' 0 and filled with DomainOutside below.
                Select Case CurrentLoopDef.Orientation
                    Case -1
                        segment.DomainLeft = 0
                        segment.DomainRight = CurrentLoopDef.DomainInside
                    Case 1
                        segment.DomainLeft = CurrentLoopDef.DomainInside
                        segment.DomainRight = 0
                End Select
                segments(SegmentCount) = CType(segment, Mesh2dSegment)
            Next
            'Find the nesting of the outer loops
            For SegmentCount = 0 To segments.Count - 1
                segment = CType(segments(SegmentCount), Mesh2dSegment)
                CurrentLoopDef = CType(outerLoops(segment.LoopID), LoopDefinition)
                If CurrentLoopDef.outerLoops Is Nothing Then
                    CurrentLoopDef.outerLoops = New ArrayList
                    ' Tests one node of this loop against every other real loop (index 0 skipped).
                    ' Any loop that contains it is recorded as enclosing this one.
                    For SegmentCount3 = 1 To outerLoops.Count - 1
                        If SegmentCount3 <> segment.LoopID Then
                            If PointInsideLoop(model, segments, SegmentCount3, model.XGlobal(segment.Node1), model.YGlobal(segment.Node1)) Then
                                CurrentLoopDef.outerLoops.Add(SegmentCount3)
                            End If
                        End If
                    Next
                    outerLoops.Item(segment.LoopID) = CType(CurrentLoopDef, LoopDefinition)
                End If
            Next
            For SegmentCount2 = 1 To outerLoops.Count - 1
                CurrentLoopDef = CType(outerLoops(SegmentCount2), LoopDefinition)
                Dim MaxNumberOfouterLoops As Integer = 0
                Dim NumberOfouterLoops As Integer
                Dim NumberOfouterLoopsMaxID As Integer = 0
                ' Among the enclosing loops, picks the one that is itself enclosed by the most
                ' loops, which is the nearest enclosing loop. On ties the later ID wins because of
                ' >=. For example, a hole (loop 2) inside a plate boundary (loop 1) gets loop
                ' 2.outerLoops = {1}, so its outside domain is loop 1's DomainInside.
                For Each currentOuterLoop As Integer In CurrentLoopDef.outerLoops
                    NextLoopDef = CType(outerLoops.Item(currentOuterLoop), LoopDefinition)
                    NumberOfouterLoops = NextLoopDef.outerLoops.Count
                    If NumberOfouterLoops >= MaxNumberOfouterLoops Then
                        MaxNumberOfouterLoops = NumberOfouterLoops
                        NumberOfouterLoopsMaxID = currentOuterLoop
                    End If
                Next
                ' An ID of 0 can only mean no enclosing loop was found, since real IDs start at 1.
                If NumberOfouterLoopsMaxID > 0 Then
                    NextLoopDef = CType(outerLoops.Item(NumberOfouterLoopsMaxID), LoopDefinition)
                    CurrentLoopDef.DomainOutside = NextLoopDef.DomainInside
                Else
                    CurrentLoopDef.DomainOutside = 0
                End If
                outerLoops.Item(SegmentCount2) = CType(CurrentLoopDef, LoopDefinition)
            Next
            'Apply domain ID to all segments
            For SegmentCount = 0 To segments.Count - 1
                segment = CType(segments(SegmentCount), Mesh2dSegment)
                CurrentLoopDef = CType(outerLoops(segment.LoopID), LoopDefinition)
                ' Only the side still 0 is filled. A loop with no enclosing loop keeps 0 there, so
                ' that side borders nothing.
                If segment.DomainLeft = 0 Then
                    segment.DomainLeft = CurrentLoopDef.DomainOutside
                ElseIf segment.DomainRight = 0 Then
                    segment.DomainRight = CurrentLoopDef.DomainOutside
                End If
                segments(SegmentCount) = CType(segment, Mesh2dSegment)
            Next
        End If
        Select Case errorCode
            Case 0
                HasError = False
            Case 1
                MsgBox("Error: A line element has a disconnected end")
            Case 2
                MsgBox("Error: More than two line elements share a node")
        End Select
        Return segments
    End Function
    ''' <summary>
    ''' Even-odd ray test. It counts the straight chords (Node1 to Node2) of the given loop that
    ''' cross the horizontal line through the point at X &lt; pX. The curvature of the element is
    ''' ignored.
    ''' </summary>
    Private Shared Function PointInsideLoop(ByVal model As ModelData, ByVal segments As ArrayList, ByVal loopID As Integer, ByVal pX As Double, ByVal pY As Double) As Boolean
        Dim insideIntersections As Integer
        Dim segment As Mesh2dSegment
        Dim Ycoord As Double
        Dim X As Double
        For Each segment In segments
            If segment.LoopID = loopID Then
                ' The half-open test (> on one end, <= on the other) counts a vertex lying exactly
                ' at pY once rather than twice.
                If (model.YGlobal(segment.Node1) > pY) And (model.YGlobal(segment.Node2) <= pY) Or (model.YGlobal(segment.Node2) > pY) And (model.YGlobal(segment.Node1) <= pY) Then
                    If (model.XGlobal(segment.Node1) < pX) And (model.XGlobal(segment.Node2) < pX) Then
                        insideIntersections += 1
                    ElseIf (model.XGlobal(segment.Node1) > pX) And (model.XGlobal(segment.Node2) > pX) Then
                        'No intersection
                    Else
                        ' Parameter along the chord where Y equals pY. For example, the chord
                        ' (0,0)-(2,2) with pY = 1 gives 0.5 and X = 1, so for pX = 1.5 the
                        ' crossing counts.
                        Ycoord = ((pY - model.YGlobal(segment.Node1)) / (model.YGlobal(segment.Node2) - model.YGlobal(segment.Node1)))
                        X = Ycoord * (model.XGlobal(segment.Node2) - model.XGlobal(segment.Node1)) + model.XGlobal(segment.Node1)
                        If X < pX Then
                            insideIntersections += 1
                        Else
                            'No intersection
                        End If
                    End If
                End If
            End If
        Next
        ' An odd number of crossings to the left means the point is inside.
        If insideIntersections Mod 2 = 1 Then
            Return True
            'Loop is inside
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Builds segments from the faces of flat elements. A segment is kept only where a face borders
    ''' no element, an unmeshed element, or a meshed element of another domain. The element's own
    ''' domain goes on DomainLeft.
    ''' </summary>
    Private Shared Function Mesh2dBoundaryListPlanes(ByVal Model As ModelData, ByVal elementstomesh As List(Of Integer)) As ArrayList
        Dim MeshDomains() As Integer
        ' Indexed by element ID: 0 means not meshed, a positive value is ComponentId + 1, and -1
        ' means the element's faces have already been emitted.
        ReDim MeshDomains(Model.NEGESGlobal)
        Dim segments As New ArrayList
        Dim segment As Mesh2dSegment
        For Each element As Integer In elementstomesh
            If Model.element(element).IsFlat Then
                MeshDomains(element) = Model.element(element).ComponentId + 1
            End If
        Next
        For CurrentElem = 1 To Model.NEGESGlobal
            'Go through all elements and find boundaries for each subdomain
            If MeshDomains(CurrentElem) <> 0 Then
                For CurrentFace = 1 To Model.element(CurrentElem).NumFaceCornerNodes(5)
                    Dim NeighbourElemID As Integer = 0

                    ' Takes the last adjacent face that belongs to a different element; 0 remains
                    ' if there is none.
                    For Each face In Model.AdjacentFaces(New AFace(CurrentElem, CurrentFace))
                        If face.ElemID <> CurrentElem Then
                            NeighbourElemID = face.ElemID
                        End If
                    Next

                    ' A neighbour in the same domain makes an interior edge. A neighbour already
                    ' marked -1 emitted this shared edge from its own side. Either way nothing is
                    ' added here.
                    If NeighbourElemID > 0 And (MeshDomains(NeighbourElemID) = MeshDomains(CurrentElem) Or MeshDomains(NeighbourElemID) = -1) Then
                        segment.DomainRight = MeshDomains(NeighbourElemID)
                    Else
                        'Either no adjacent element, or not meshed
                        If NeighbourElemID = 0 Or MeshDomains(NeighbourElemID) = 0 Then
                            'No adjacent element
                            segment.DomainRight = 0
                        Else
                            segment.DomainRight = MeshDomains(NeighbourElemID)
                        End If
                        ' The same structure is reused for every face; only the fields needed for
                        ' plane segments are set. Node1, Node2 and LoopID are not used for these
                        ' segments.
                        segment.DomainLeft = MeshDomains(CurrentElem)
                        segment.elemID = CurrentElem
                        segment.LocalNode1 = Model.element(CurrentElem).FaceCornerNode(1, CurrentFace)
                        segment.LocalNode2 = Model.element(CurrentElem).FaceCornerNode(2, CurrentFace)
                        segment.NumberOfPoints = Model.element(CurrentElem).NumFaceNodes(CurrentFace)
                        ' Quadratic faces carry their midside node so Remesh2D can write a
                        ' three-point curved segment.
                        If segment.NumberOfPoints = 3 Then
                            segment.LocalNodeMid = Model.element(CurrentElem).FaceMidsideNode(1, CurrentFace)
                        End If
                        segments.Add(segment)
                    End If
                Next
                ' Marks the element done so that its neighbours skip the edges shared with it.
                MeshDomains(CurrentElem) = -1 'Already checked
            End If
        Next
        Return segments
    End Function
    ''' <summary>
    ''' Entry point for 2D remeshing. It collects the line and flat elements, builds segments,
    ''' numbers boundary nodes, writes the .in2d file and meshes it. On success the originals are
    ''' replaced and each new element's ComponentId is taken from its subdomain. Nothing is written
    ''' if the line loops fail.
    ''' </summary>
    Public Shared Sub Remesh2D(ByVal Model As ModelData, ByVal elementsToMesh As IEnumerable(Of Integer), ByVal parameters As MesherParameters)
        Dim hasNonTaggedBoundaries As Boolean
        Dim outFileName As String = CommonCode.TempFolder & "lisamesh2d.in2d"

        Dim list2d As New List(Of Integer)

        For Each elemID In elementsToMesh
            Select Case Model.element(elemID).Shape
                Case ShapeType.LINE2, ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                    list2d.Add(elemID)
            End Select
        Next

        'Invert elements if they are rumbling to the left
        For Each elem In list2d
            ' Inverted flat elements are turned first, because Mesh2dBoundaryListPlanes assumes
            ' each face it emits has the element's own domain on its left.
            If Model.element(elem).IsFlat AndAlso Model.element(elem).Inverted() Then
                MeshTools.Invert(Model, elem)
            End If
        Next

        Dim segments As ArrayList = Mesh2dBoundaryListPlanes(Model, list2d)
        ' Plane segments come first and line segments follow. The ByRef flag is the loop-error
        ' result, not a separate tag check.
        segments.AddRange(Mesh2dBoundaryListLines(Model, list2d, hasNonTaggedBoundaries))

        If hasNonTaggedBoundaries = False Then
            ' Indexed by global node ID. Boundary nodes are first marked -1, then renumbered 1..n
            ' in ascending node ID. For example, marks on nodes 4, 7 and 9 give points 1, 2 and 3.
            Dim pointIDtoPointArrayID(Model.NNGESGlobal) As Integer
            For Each segment As Mesh2dSegment In segments
                If segment.NumberOfPoints = 2 Then
                    pointIDtoPointArrayID(Model.element(segment.elemID).Links(segment.LocalNode1)) = -1
                    pointIDtoPointArrayID(Model.element(segment.elemID).Links(segment.LocalNode2)) = -1
                Else
                    pointIDtoPointArrayID(Model.element(segment.elemID).Links(segment.LocalNode1)) = -1
                    pointIDtoPointArrayID(Model.element(segment.elemID).Links(segment.LocalNodeMid)) = -1
                    pointIDtoPointArrayID(Model.element(segment.elemID).Links(segment.LocalNode2)) = -1
                End If
            Next
            Dim points As New ArrayList
            For i = 1 To Model.NNGESGlobal
                If pointIDtoPointArrayID(i) = -1 Then
                    points.Add(i)
                    pointIDtoPointArrayID(i) = points.Count
                End If
            Next

            ' distribute Values in Refinements

            Dim refinements As New Dictionary(Of Integer, Double)
            ' Only node refinements are used here. A node listed twice keeps its last factor.
            For Each refine In parameters.Refinements
                If TypeOf refine Is NodeRefine Then
                    refinements(CType(refine, NodeRefine).NodeId) = CType(refine, NodeRefine).Factor
                End If
            Next

            Dim XNodeCoords As New List(Of Double)
            Dim YNodeCoords As New List(Of Double)
            Dim NodeRefinements As New List(Of Double)
            For Each nodeID As Integer In points
                XNodeCoords.Add(Model.XGlobal(nodeID))
                YNodeCoords.Add(Model.YGlobal(nodeID))
                ' A factor of 0 means "none"; such points are written without a refinement column.
                If refinements.ContainsKey(nodeID) Then
                    NodeRefinements.Add((refinements(nodeID)))
                Else
                    NodeRefinements.Add(0)
                End If
            Next
            'Model is added to so that element numbering does not match node numbering. Therefore it i added and then deleted.
            For SegmentCount = 0 To segments.Count - 1
                Dim segment As Mesh2dSegment = CType(segments(SegmentCount), Mesh2dSegment)
                If segment.NumberOfPoints = 2 Then
                    segment.Point1 = pointIDtoPointArrayID(Model.element(segment.elemID).Links(segment.LocalNode1))
                    segment.Point2 = pointIDtoPointArrayID(Model.element(segment.elemID).Links(segment.LocalNode2))
                Else

                    segment.Point1 = pointIDtoPointArrayID(Model.element(segment.elemID).Links(segment.LocalNode1))
                    segment.Point2 = pointIDtoPointArrayID(Model.element(segment.elemID).Links(segment.LocalNodeMid))
                    segment.Point3 = pointIDtoPointArrayID(Model.element(segment.elemID).Links(segment.LocalNode2))
                End If
                segments(SegmentCount) = CType(segment, Mesh2dSegment)
            Next
            ' A temporary SPLINE3 element is re-linked to each three-point segment's nodes so
            ' FindIntersectionPoint can evaluate its shape functions. It is the last element, so
            ' Model.NEGESGlobal addresses it until it is deleted.
            Model.AddElement(ShapeType.SPLINE3, {1, 1, 1})
            For Each seg2 As Mesh2dSegment In segments
                If seg2.NumberOfPoints = 3 Then
                    Model.ElementNode(Model.NEGESGlobal, 1) = Model.element(seg2.elemID).Links(seg2.LocalNode1)
                    Model.ElementNode(Model.NEGESGlobal, 2) = Model.element(seg2.elemID).Links(seg2.LocalNodeMid)
                    Model.ElementNode(Model.NEGESGlobal, 3) = Model.element(seg2.elemID).Links(seg2.LocalNode2)
                    Dim xIntersect, yIntersect As Double
                    ' The middle point written for a curved segment is the meeting point of the
                    ' end tangents, not the midside node. Since the list is 0-based, Point2 - 1 is
                    ' its slot.
                    FindIntersectionPoint(Model.element(Model.NEGESGlobal), xIntersect, yIntersect)
                    XNodeCoords(seg2.Point2 - 1) = xIntersect
                    YNodeCoords(seg2.Point2 - 1) = yIntersect
                End If
            Next
            Model.DeleteElement(Model.NEGESGlobal)
            ' File layout: a header, the dimension 2, a "points" block of id, x, y and an optional
            ' refinement, then a "segments" block of left domain, right domain, point count, point
            ' IDs and "-bc=1".
            Dim OutFile As Integer = FreeFile()
            FileOpen(OutFile, outFileName, OpenMode.Output)
            PrintLine(OutFile, "splinecurves2dv2")
            PrintLine(OutFile, "2")

            PrintLine(OutFile, "points")
            'Print the points
            For Pointcount = 1 To XNodeCoords.Count
                ' The refinement or an empty PrintLine finishes the line started by Print.
                Print(OutFile, Pointcount.ToString & vbTab & CType(XNodeCoords.Item(Pointcount - 1), String) & vbTab & CType(YNodeCoords.Item(Pointcount - 1), String))
                If NodeRefinements.Item(Pointcount - 1) > 0 Then
                    PrintLine(OutFile, vbTab & CType(NodeRefinements.Item(Pointcount - 1), String))
                Else
                    PrintLine(OutFile, "")
                End If
            Next

            PrintLine(OutFile, "segments")
            For Each seg2 As Mesh2dSegment In segments
                If seg2.NumberOfPoints = 2 Then
                    ' Each segment line holds two or three point IDs, as NumberOfPoints says.
                    PrintLine(OutFile, _
                              seg2.DomainLeft.ToString & vbTab & _
                              seg2.DomainRight.ToString & vbTab & _
                              seg2.NumberOfPoints.ToString & vbTab & _
                              seg2.Point1.ToString & vbTab & _
                              seg2.Point2.ToString & vbTab & "-bc=1")
                Else
                    PrintLine(OutFile, _
                              seg2.DomainLeft.ToString & vbTab & _
                              seg2.DomainRight.ToString & vbTab & _
                              seg2.NumberOfPoints.ToString & vbTab & _
                              seg2.Point1.ToString & vbTab & _
                              seg2.Point2.ToString & vbTab & _
                              seg2.Point3.ToString & vbTab & "-bc=1")
                End If
            Next

            FileClose(OutFile)

            ' These change the caller's parameters object and stay set after this call.
            parameters.ElementsPerEdge = 3
            parameters.ElementsPerCurve = 3

            parameters.VolumeMesh = False
            Dim subDomains2(1) As Integer
            Dim model3 As ModelData = Nothing
            ' model3 receives the new mesh, and subDomains2 is filled by the reader with one
            ' subdomain number per new element.
            If MeshFileWithNetgen(model3, outFileName, subDomains2, False, parameters) = True Then
                Model.DeleteElements(list2d, True)
                MeshTools.MergeMesh(Model, model3)
                For j = 1 To model3.NEGESGlobal
                    ' Merged elements are assumed to be the last model3.NEGESGlobal elements of
                    ' Model. Subtracting 1 undoes the +1 used when the domains were written.
                    Model.element(Model.NEGESGlobal - model3.NEGESGlobal + j).ComponentId = subDomains2(j) - 1
                Next
                Model.ClearSelection()
            Else
                MsgBox("Meshing failed")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Finds where the tangents at local nodes 1 and 3 of a three-node element meet. When they are
    ''' nearly parallel it falls back to node 2's coordinates.
    ''' </summary>
    Private Shared Sub FindIntersectionPoint(ByVal thisElement As ElementWrapper, ByRef xIntersect As Double, ByRef yIntersect As Double)

        'find the normal vector parallel to the plane 
        Dim angle As Double

        'Use second order integration (divided by root det J)
        Dim dvdx(20) As Double


        'calculate the normal
        thisElement.ShapeFunctionDerivatives(thisElement.Node_R(1), 0, 0, dvdx, Nothing, Nothing)
        ' Tangent at node 1: shape-function derivatives at that node's local coordinate, weighted
        ' by the node coordinates.
        Dim sumx1 As Double = 0
        Dim sumy1 As Double = 0
        For i = 1 To thisElement.EType
            sumx1 += dvdx(i) * thisElement.GetX(i)
            sumy1 += dvdx(i) * thisElement.GetY(i)
        Next

        ' The same evaluation is repeated at node 3; dvdx is overwritten.
        thisElement.ShapeFunctionDerivatives(thisElement.Node_R(3), 0, 0, dvdx, Nothing, Nothing)
        Dim sumx3 As Double = 0
        Dim sumy3 As Double = 0
        For i = 1 To thisElement.EType
            sumx3 += dvdx(i) * thisElement.GetX(i)
            sumy3 += dvdx(i) * thisElement.GetY(i)
        Next
        ' The angle between the two directions is folded into 0..PI/2, so tangents pointing either
        ' way along a line count as parallel.
        angle = Abs(Atan2(sumy1, sumx1) - Atan2(sumy3, sumx3)) Mod PI
        angle = Min(angle, PI - angle)
        If angle < 0.00000001 Then 'Almost parallel
            xIntersect = thisElement.GetX(2)
            yIntersect = thisElement.GetY(2)
        Else 'NOT almost parallel
            Dim coeffmat(2, 2) As Double
            Dim invcoeffmat(2, 2) As Double
            Dim loadvect(2) As Double
            ' Each row is the line through an end node along its tangent, written as -ty*x + tx*y
            ' = -ty*X + tx*Y. For example, node 1 at (0,0) with tangent (1,0) and node 3 at (2,2)
            ' with tangent (0,1) give y = 0 and x = 2, so the intersection is (2,0).
            coeffmat(1, 1) = -sumy1
            coeffmat(1, 2) = sumx1
            coeffmat(2, 1) = -sumy3
            coeffmat(2, 2) = sumx3

            loadvect(1) = -sumy1 * thisElement.GetX(1) + sumx1 * thisElement.GetY(1)
            loadvect(2) = -sumy3 * thisElement.GetX(3) + sumx3 * thisElement.GetY(3)
            ' The arrays are used 1-based; index 0 of each dimension is never read.
            CommonCode.InvertAndDet2x2(coeffmat, invcoeffmat)
            xIntersect = invcoeffmat(1, 1) * loadvect(1) + invcoeffmat(1, 2) * loadvect(2)
            yIntersect = invcoeffmat(2, 1) * loadvect(1) + invcoeffmat(2, 2) * loadvect(2)
        End If
    End Sub
    ''' <summary>
    ''' Writes the mesher parameter file, runs ngmeshb.exe on fileName, and on exit code 0 reads
    ''' "ngmeshed.vol" into Model. Model is replaced only when that file exists. Returns True only
    ''' when a model was read.
    ''' </summary>
    Public Shared Function MeshFileWithNetgen(ByRef Model As ModelData, ByVal fileName As String, ByRef SubDomains() As Integer, ByVal isCad As Boolean, ByVal parameters As MesherParameters) As Boolean
        'Start meshing process to create netgenmesh.vol
        If My.Computer.FileSystem.FileExists(CommonCode.TempFolder & "ngmeshed.vol") = True Then
            ' An old result is removed so the existence check after the run can only find this
            ' run's output.
            My.Computer.FileSystem.DeleteFile(CommonCode.TempFolder & "ngmeshed.vol")
        End If

        Dim meshversion As Integer = 1
        Dim globalMinSize As Double = 0
        Dim globalFineness As Double = 0.5
        Dim globalptmaxh As Double = parameters.globalSize ' if globalSize 0, value can not be read into Mesher
        If globalptmaxh = 0 Then
            globalptmaxh = 1.23E+125
        End If
        Dim globalGrading As Double = parameters.Grading
        Dim globalElement2dPerEdge As Double = parameters.ElementsPerEdge
        Dim globalElement2dPerCurve As Double = parameters.ElementsPerCurve
        Dim SecondOrderInt As Integer = parameters.SecondOrderInt
        Dim BlockFill As Integer
        ' Block fill is turned on only for quad-dominated surface meshing.
        If parameters.QuadDominated = True And parameters.VolumeMesh = False Then
            BlockFill = 1
        Else
            BlockFill = 0
        End If
        Dim VolMeshInt As Integer = parameters.volumeMeshInt

        Dim CloseEdgeInt As Integer = 0
        Dim globalStlFactor As Double = 2
        Dim StlFun As Integer = 1
        Dim elementcode As Integer = 3
        Dim secondOrder As Integer = 3
        'netgenparams
        Dim netgenParametersFilepath As String = CommonCode.TempFolder & "LISAmeshparameters.txt"
        ' Write Mesher Parameters according to Dialog

        Dim s As New System.IO.StreamWriter(netgenParametersFilepath)
        ' The values are one per line in a fixed order, so the position of each line carries its
        ' meaning to the mesher.
        s.WriteLine(CStr(meshversion))
        s.WriteLine(CStr(globalptmaxh))
        s.WriteLine(CStr(globalMinSize))
        s.WriteLine(CStr(globalFineness))
        s.WriteLine(CStr(globalGrading))
        s.WriteLine(CStr(globalElement2dPerEdge))
        s.WriteLine(CStr(globalElement2dPerCurve))
        s.WriteLine(CStr(CloseEdgeInt))
        s.WriteLine(CStr(globalStlFactor))
        s.WriteLine(CStr(SecondOrderInt))
        s.WriteLine(CStr(BlockFill))
        s.WriteLine(CStr(StlFun))
        s.WriteLine(CStr(VolMeshInt))
        s.WriteLine(CStr(elementcode))
        s.WriteLine(CStr(secondOrder))

        Dim localRefinePoints As List(Of RefinePoint) = New List(Of RefinePoint)
        ' Write local refinement files
        For Each dlgref In parameters.Refinements
            If TypeOf dlgref Is SphereRefine Then
                ' check quotient
                If CType(dlgref, SphereRefine).Radius > 0 And CType(dlgref, SphereRefine).MaxSize > 0 AndAlso CType(dlgref, SphereRefine).Radius / CType(dlgref, SphereRefine).MaxSize < 80 Then
                    If CType(dlgref, SphereRefine).Radius > 0 And CType(dlgref, SphereRefine).MaxSize > 0 Then
                        ' create boundary box
                        For x = -CType(dlgref, SphereRefine).Radius To CType(dlgref, SphereRefine).Radius Step CType(dlgref, SphereRefine).MaxSize / 1.6
                            For y = -CType(dlgref, SphereRefine).Radius To CType(dlgref, SphereRefine).Radius Step CType(dlgref, SphereRefine).MaxSize / 1.6
                                For z = -CType(dlgref, SphereRefine).Radius To CType(dlgref, SphereRefine).Radius Step CType(dlgref, SphereRefine).MaxSize / 1.6
                                    ' check sphere 
                                    If Math.Sqrt(x ^ 2 + y ^ 2 + z ^ 2) <= CType(dlgref, SphereRefine).Radius Then
                                        ' add points on solid sphere
                                        localRefinePoints.Add(New RefinePoint(x + CType(dlgref, SphereRefine).X, _
                                                               y + CType(dlgref, SphereRefine).Y, _
                                                               z + CType(dlgref, SphereRefine).Z, _
                                                               CType(dlgref, SphereRefine).MaxSize))
                                    End If
                                Next
                            Next
                        Next
                    End If
                Else
                    ' A sphere that fails the check is skipped with a message; the rest are still
                    ' written.
                    MsgBox("Error in local refinement. The ratio of radius to maximum element size must be between 0 and 80.")
                End If
            End If
        Next
        ' Write the number of refinement points
        s.WriteLine(CStr(localRefinePoints.Count))

        ' write the list of refinement points to the file 
        For Each currentRefinePoint As RefinePoint In localRefinePoints

            ' The point count comes first, then four lines (x, y, z, size) per point.
            s.WriteLine(CStr(currentRefinePoint.x))
            s.WriteLine(CStr(currentRefinePoint.y))
            s.WriteLine(CStr(currentRefinePoint.z))
            s.WriteLine(CStr(currentRefinePoint.maxSize))
        Next
        s.Close()


        ' Run exe, check if run sucessfull

        Dim exitcode As Integer
        Dim nm As Process = Nothing

        Try

            nm = New Process
            ' The executable must sit next to the running assembly. The working directory is the
            ' temp folder, where the output file is looked for.
            nm.StartInfo.FileName = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) + "\ngmeshb.exe"

            nm.StartInfo.WorkingDirectory = CommonCode.TempFolder.Replace("\"c, Path.DirectorySeparatorChar)
            nm.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            ' Both paths are quoted so spaces in them survive argument parsing.
            nm.StartInfo.Arguments = Chr(34) & fileName & Chr(34) & " " & Chr(34) & netgenParametersFilepath & Chr(34)

            nm.Start()
            ' Blocks until the mesher exits; no timeout is applied.
            nm.WaitForExit()
            exitcode = nm.ExitCode
            nm.Close()
        Catch
            MessageBox.Show("Could not start mesher " + nm.StartInfo.FileName)
            ' -2 makes the result fall through to the failure branch below.
            exitcode = -2
        End Try

        Try
            ' The parameter file is removed whatever the outcome; errors while deleting are
            ' ignored.
            File.Delete(netgenParametersFilepath)
        Catch

        End Try


        Select Case exitcode
            Case 0 ' Netgen Meshing Finished
                If My.Computer.FileSystem.FileExists(CommonCode.TempFolder & "ngmeshed.vol") = True Then
                    ' The reader may return Nothing, which is reported as failure without a
                    ' message here.
                    Model = ModelData.ReadNetGenVolFile(CommonCode.TempFolder & "ngmeshed.vol", SubDomains, isCad)
                    If Model Is Nothing Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    MsgBox("Could not find mesh file")
                    Return False
                End If


            Case Else

                ' Any non-zero exit code fails silently here; the callers show the failure
                ' message.
                Return False
        End Select


    End Function
    ''' <summary>
    ''' Copies the selected elements into a separate model, writes them as an ASCII STL surface, and
    ''' volume-meshes it. On success the originals are replaced by the new elements. The enclosing
    ''' shells must be closed, as the failure message explains.
    ''' </summary>
    Public Shared Function Remesh3D(ByRef Model As ModelData, ByVal originalElements As IEnumerable(Of Integer), ByVal parameters As MesherParameters) As Boolean


        Dim innerGeo As New ModelData(False)

        Dim originalNodeCount As Integer = Model.NNGESGlobal
        ' All nodes are copied in ID order, so the original Links can be passed unchanged to
        ' AddElement.
        For i = 1 To originalNodeCount
            innerGeo.AddNode(Model.XGlobal(i), Model.YGlobal(i), Model.ZGlobal(i))
        Next
        Dim originalNodeIDs(19) As Integer
        For Each elem As Integer In originalElements
            For j = 1 To Model.element(elem).EType
                originalNodeIDs(j - 1) = Model.element(elem).Links(j)
            Next
            ' The 20-slot buffer is reused for every element; entries past EType keep values from
            ' earlier elements.
            innerGeo.AddElement(Model.element(elem).Shape, originalNodeIDs)
        Next

        Dim filenametostart As String = CommonCode.TempFolder & "LISAshell.stl"
        If My.Computer.FileSystem.FileExists(filenametostart) Then
            My.Computer.FileSystem.DeleteFile(filenametostart)
        End If
        ' Any old STL file is deleted first so a stale shell cannot be meshed.
        innerGeo.WriteSTLasciiFile(filenametostart)

        ' These change the caller's parameters object, as in Remesh2D.
        parameters.ElementsPerEdge = 3
        parameters.ElementsPerCurve = 3


        ' innerGeo is passed ByRef and is replaced by the meshed model. No subdomain array is
        ' requested.
        If MeshFileWithNetgen(innerGeo, filenametostart, Nothing, False, parameters) Then
            ' The originals are removed only after meshing succeeds, so a failed run leaves Model
            ' unchanged.
            Model.DeleteElements(originalElements, True)
            MeshTools.MergeMesh(Model, innerGeo)
            Model.ClearSelection()
            Return True
        Else
            MsgBox("Meshing failed" + vbNewLine + "Ensure that any selected shell elements form closed boundaries of isolated domains. Open boundaries cannot be meshed in 3D." & vbNewLine & "Volume elements cannot be joined at corners or edges.")
            Return False
        End If

    End Function

End Class
