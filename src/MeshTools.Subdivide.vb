' Splits one finite-element element of a line, quad, wedge or hex shape into a graded grid of
' smaller elements of the same shape, and moves, rotates or mirrors nodes held in a ModelData.
' Subdivision first builds a half-step grid of node IDs. It then creates the missing nodes by
' evaluating the parent's shape functions, writes the children as duplicates of the parent, and
' carries the parent's faces in named selections over to the children. Only after that does it
' delete the parent and those of its mid-edge nodes no other element uses. GraduatedMeshFunction
' supplies the spacing along each direction. Both mirror routines change coordinates first and
' then pass each affected element once to Invert.
Partial Friend Class MeshTools
    ''' <summary>
    ''' Splits the element into NR by NS by NT children along its r, s and t directions. GradR,
    ''' GradS and GradT are steepness values passed to GraduatedMeshFunction, and zero gives even
    ''' spacing.
    ''' </summary>
    Private Shared Sub SubdivideOneElement(ByVal Model As ModelData, ByVal ElemID As Integer, ByVal NR As Integer, ByVal NS As Integer, ByVal NT As Integer, ByVal GradR As Double, ByVal GradS As Double, ByVal GradT As Double)

        ' An out-of-range ID makes the call a no-op before any node or element is added.
        If (ElemID <= 0 Or ElemID > Model.NEGESGlobal) Then Exit Sub

        ' Directions the shape lacks are collapsed to one division, so the grid loops run once
        ' along them. Wedges are split only along t, between the two triangles, so NR and NS are
        ' forced to 1 and their grading to 0.
        If (Model.Element(ElemID).Shape = ShapeType.LINE2 Or Model.Element(ElemID).Shape = ShapeType.LINE3) Then
            NS = 1
            NT = 1
        ElseIf (Model.Element(ElemID).Shape = ShapeType.QUAD4 Or Model.Element(ElemID).Shape = ShapeType.QUAD8) Then
            NT = 1
        ElseIf (Model.Element(ElemID).Shape = ShapeType.WEDGE6 Or Model.Element(ElemID).Shape = ShapeType.WEDGE15) Then
            NR = 1
            NS = 1
            GradR = 0
            GradS = 0
        End If

        ' Node-ID grid at half-step spacing: even indices are child corners and odd indices are
        ' midpoints between them. For example, NR=2 gives r indices 0..4, with corners at 0, 2 and
        ' 4 and midpoints at 1 and 3. A cell holds an existing node ID, 0 for a node still to be
        ' created, or -1 where the shape needs no node.
        Dim N(2 * NR, 2 * NS, 2 * NT) As Integer
        ' Only the parent's corner nodes go to the grid's outer corners. A second-order parent's
        ' own mid-edge links are not reused, so its children get fresh mid-edge nodes. For a
        ' wedge, the triangle corners sit at (0,0), (2NR,0) and (0,2NS) of each t layer.
        Select Case Model.Element(ElemID).Shape
            Case ShapeType.LINE2
                N(0, 0, 0) = Model.Element(ElemID).Links(1)
                N(2 * NR, 0, 0) = Model.Element(ElemID).Links(2)
            Case ShapeType.LINE3
                N(0, 0, 0) = Model.Element(ElemID).Links(1)
                N(2 * NR, 0, 0) = Model.Element(ElemID).Links(3)
            Case ShapeType.QUAD4
                N(0, 0, 0) = Model.Element(ElemID).Links(1)
                N(2 * NR, 0, 0) = Model.Element(ElemID).Links(2)
                N(2 * NR, 2 * NS, 0) = Model.Element(ElemID).Links(3)
                N(0, 2 * NS, 0) = Model.Element(ElemID).Links(4)
            Case ShapeType.QUAD8
                N(0, 0, 0) = Model.Element(ElemID).Links(1)
                N(2 * NR, 0, 0) = Model.Element(ElemID).Links(3)
                N(2 * NR, 2 * NS, 0) = Model.Element(ElemID).Links(5)
                N(0, 2 * NS, 0) = Model.Element(ElemID).Links(7)
            Case ShapeType.WEDGE6, ShapeType.WEDGE15
                N(0, 0, 0) = Model.Element(ElemID).Links(1)
                N(2 * NR, 0, 0) = Model.Element(ElemID).Links(2)
                N(0, 2 * NS, 0) = Model.Element(ElemID).Links(3)
                N(0, 0, 2 * NT) = Model.Element(ElemID).Links(4)
                N(2 * NR, 0, 2 * NT) = Model.Element(ElemID).Links(5)
                N(0, 2 * NS, 2 * NT) = Model.Element(ElemID).Links(6)
            Case ShapeType.HEX8, ShapeType.HEX20
                N(0, 0, 0) = Model.Element(ElemID).Links(1)
                N(2 * NR, 0, 0) = Model.Element(ElemID).Links(2)
                N(2 * NR, 2 * NS, 0) = Model.Element(ElemID).Links(3)
                N(0, 2 * NS, 0) = Model.Element(ElemID).Links(4)
                N(0, 0, 2 * NT) = Model.Element(ElemID).Links(5)
                N(2 * NR, 0, 2 * NT) = Model.Element(ElemID).Links(6)
                N(2 * NR, 2 * NS, 2 * NT) = Model.Element(ElemID).Links(7)
                N(0, 2 * NS, 2 * NT) = Model.Element(ElemID).Links(8)
        End Select

        Dim i = 0
        ' Marks with -1 every grid position the shape does not use. The corners placed above
        ' survive, because each rule only hits odd indices or positions off the parent's corners.
        For r As Integer = 0 To 2 * NR
            For s As Integer = 0 To 2 * NS
                For t As Integer = 0 To 2 * NT
                    Select Case Model.Element(ElemID).Shape
                        Case ShapeType.LINE2
                            ' First-order lines keep even r only, while LINE3 below also keeps odd
                            ' r as mid-edge nodes.
                            If (r Mod 2 = 1 Or s > 0 Or t > 0) Then N(r, s, t) = -1
                        Case ShapeType.LINE3
                            If (s > 0 Or t > 0) Then N(r, s, t) = -1
                        Case ShapeType.QUAD4
                            If (r Mod 2 = 1 Or s Mod 2 = 1 Or t > 0) Then N(r, s, t) = -1
                        Case ShapeType.QUAD8
                            ' Quadratic quads keep edge midpoints, where exactly one of r and s is
                            ' odd, and drop cell centres, where both are.
                            If ((r Mod 2 = 1 And s Mod 2 = 1) Or t > 0) Then N(r, s, t) = -1
                        Case ShapeType.WEDGE6
                            ' With NR=NS=1, index (2,2) is the fourth corner of the r-s square,
                            ' which lies outside the triangle, so it is dropped too.
                            If (r Mod 2 = 1 Or s Mod 2 = 1 Or t Mod 2 = 1) Then N(r, s, t) = -1
                            If (r = 2 And s = 2) Then N(r, s, t) = -1
                        Case ShapeType.WEDGE15
                            ' At mid-height only the three vertical edges keep a node. The second
                            ' rule then removes (2,1), (1,2) and (2,2), which lie beyond the
                            ' hypotenuse, leaving (1,1) as the hypotenuse midpoint on the top and
                            ' bottom triangle layers.
                            If ((r Mod 2 = 1 Or s Mod 2 = 1) And t Mod 2 = 1) Then N(r, s, t) = -1
                            If ((r = 2 And s > 0) Or (r > 0 And s = 2)) Then N(r, s, t) = -1
                        Case ShapeType.HEX8
                            If (r Mod 2 = 1 Or s Mod 2 = 1 Or t Mod 2 = 1) Then N(r, s, t) = -1
                        Case ShapeType.HEX20
                            ' For Second-Order Elements, Create Only Mid-Edge-Nodes,
                            ' Not Mid-Face- and Center-Nodes
                            If ((r Mod 2 = 1 And s Mod 2 = 1) Or (s Mod 2 = 1 And t Mod 2 = 1) Or (t Mod 2 = 1 And r Mod 2 = 1)) Then N(r, s, t) = -1
                    End Select
                Next t
            Next s
        Next r

        ' Second pass: every cell still 0 gets a new node, whose ID is read from NNGESGlobal right
        ' after AddNode. phi has 21 slots, enough for shape functions indexed 1 to 20.
        Dim rs, st, tr As Integer
        Dim phi(20) As Double
        Dim gr, gs, gt As Double
        For rs = 0 To 2 * NR
            For st = 0 To 2 * NS
                For tr = 0 To 2 * NT
                    If (N(rs, st, tr) = 0) Then
                        Model.AddNode(0, 0, 0)
                        N(rs, st, tr) = Model.NNGESGlobal
                        '  Get Global Coordinates of New Node
                        gr = rs / (2 * NR) : gs = st / (2 * NS) : gt = tr / (2 * NT)
                        ' Grading warps the fraction rs/(2NR) but keeps 0 and 1 fixed, so the
                        ' outer children stay on the parent's boundary. Midpoints are graded too.
                        ' Example: NR=2, rs=1 and GradR=1 turn 0.25 into (e^0.25-1)/(e-1), about
                        ' 0.165.
                        gr = GraduatedMeshFunction(gr, GradR)
                        gs = GraduatedMeshFunction(gs, GradS)
                        gt = GraduatedMeshFunction(gt, GradT)
                        ' Hex parameters and the wedge's t parameter are moved from 0..1 to -1..1
                        ' before the shape functions are evaluated. Line and quad parameters, and
                        ' the wedge's r and s, stay in 0..1.
                        If (Model.Element(ElemID).Shape = ShapeType.HEX8 Or Model.Element(ElemID).Shape = ShapeType.HEX20) Then
                            gr = 2 * gr - 1
                            gs = 2 * gs - 1
                            gt = 2 * gt - 1
                        End If
                        If (Model.Element(ElemID).Shape = ShapeType.WEDGE6 Or Model.Element(ElemID).Shape = ShapeType.WEDGE15) Then
                            gt = 2 * gt - 1
                        End If
                        ' The new position is the sum, over the parent's EType nodes, of each
                        ' shape function value times that node's coordinate. EType serves as the
                        ' parent's node count here, so the sum starts from zero.
                        Model.XGlobal(Model.NNGESGlobal) = 0 : Model.YGlobal(Model.NNGESGlobal) = 0 : Model.ZGlobal(Model.NNGESGlobal) = 0
                        Model.Element(ElemID).ShapeFunctions(gr, gs, gt, phi, 0)
                        For i = 1 To Model.Element(ElemID).EType
                            Model.XGlobal(Model.NNGESGlobal) = Model.XGlobal(Model.NNGESGlobal) + phi(i) * Model.Element(ElemID).GetX(i)
                            Model.YGlobal(Model.NNGESGlobal) = Model.YGlobal(Model.NNGESGlobal) + phi(i) * Model.Element(ElemID).GetY(i)
                            Model.ZGlobal(Model.NNGESGlobal) = Model.ZGlobal(Model.NNGESGlobal) + phi(i) * Model.Element(ElemID).GetZ(i)
                        Next i
                    End If
                Next tr
            Next st
        Next rs

        ' i keeps the element count from before any child is added, so the children get IDs i+1,
        ' i+2 and so on in r, s, t loop order. The named-selection pass below recreates those IDs
        ' by replaying the same loops.
        i = Model.NEGESGlobal
        ' One child is made per block of two grid steps, NR*NS*NT children in all. Each starts as
        ' a duplicate of the parent, and only its node list is rewritten, from the grid block
        ' whose lowest corner is (r,s,t).
        For r = 0 To 2 * NR - 2 Step 2
            For s = 0 To 2 * NS - 2 Step 2
                For t = 0 To 2 * NT - 2 Step 2
                    Model.AddDuplicateElement(ElemID)
                    Select Case Model.Element(ElemID).Shape
                        Case ShapeType.LINE2
                            Model.ElementNode(Model.NEGESGlobal, 1) = N(r + 0, s + 0, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 2) = N(r + 2, s + 0, t + 0)
                        Case ShapeType.LINE3
                            Model.ElementNode(Model.NEGESGlobal, 1) = N(r + 0, s + 0, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 2) = N(r + 1, s + 0, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 3) = N(r + 2, s + 0, t + 0)
                        Case ShapeType.QUAD4
                            Model.ElementNode(Model.NEGESGlobal, 1) = N(r + 0, s + 0, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 2) = N(r + 2, s + 0, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 3) = N(r + 2, s + 2, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 4) = N(r + 0, s + 2, t + 0)
                        Case ShapeType.QUAD8
                            ' Node numbering matches the parent's, with corners at 1, 3, 5 and 7
                            ' and edge midpoints at 2, 4, 6 and 8, as in the corner links read
                            ' earlier.
                            Model.ElementNode(Model.NEGESGlobal, 1) = N(r + 0, s + 0, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 3) = N(r + 2, s + 0, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 5) = N(r + 2, s + 2, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 7) = N(r + 0, s + 2, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 2) = N(r + 1, s + 0, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 4) = N(r + 2, s + 1, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 6) = N(r + 1, s + 2, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 8) = N(r + 0, s + 1, t + 0)
                        Case ShapeType.WEDGE6
                            Model.ElementNode(Model.NEGESGlobal, 1) = N(r + 0, s + 0, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 2) = N(r + 2, s + 0, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 3) = N(r + 0, s + 2, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 4) = N(r + 0, s + 0, t + 2)
                            Model.ElementNode(Model.NEGESGlobal, 5) = N(r + 2, s + 0, t + 2)
                            Model.ElementNode(Model.NEGESGlobal, 6) = N(r + 0, s + 2, t + 2)
                        Case ShapeType.WEDGE15
                            Model.ElementNode(Model.NEGESGlobal, 1) = N(r + 0, s + 0, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 2) = N(r + 2, s + 0, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 3) = N(r + 0, s + 2, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 4) = N(r + 0, s + 0, t + 2)
                            Model.ElementNode(Model.NEGESGlobal, 5) = N(r + 2, s + 0, t + 2)
                            Model.ElementNode(Model.NEGESGlobal, 6) = N(r + 0, s + 2, t + 2)
                            ' Links 7 to 9 and 13 to 15 are the triangle edge midpoints at the
                            ' bottom and top layers, and 10 to 12 are the vertical edge midpoints.
                            Model.ElementNode(Model.NEGESGlobal, 7) = N(r + 1, s + 0, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 8) = N(r + 1, s + 1, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 9) = N(r + 0, s + 1, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 10) = N(r + 0, s + 0, t + 1)
                            Model.ElementNode(Model.NEGESGlobal, 11) = N(r + 2, s + 0, t + 1)
                            Model.ElementNode(Model.NEGESGlobal, 12) = N(r + 0, s + 2, t + 1)
                            Model.ElementNode(Model.NEGESGlobal, 13) = N(r + 1, s + 0, t + 2)
                            Model.ElementNode(Model.NEGESGlobal, 14) = N(r + 1, s + 1, t + 2)
                            Model.ElementNode(Model.NEGESGlobal, 15) = N(r + 0, s + 1, t + 2)
                        Case ShapeType.HEX8
                            Model.ElementNode(Model.NEGESGlobal, 1) = N(r + 0, s + 0, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 2) = N(r + 2, s + 0, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 3) = N(r + 2, s + 2, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 4) = N(r + 0, s + 2, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 5) = N(r + 0, s + 0, t + 2)
                            Model.ElementNode(Model.NEGESGlobal, 6) = N(r + 2, s + 0, t + 2)
                            Model.ElementNode(Model.NEGESGlobal, 7) = N(r + 2, s + 2, t + 2)
                            Model.ElementNode(Model.NEGESGlobal, 8) = N(r + 0, s + 2, t + 2)
                        Case ShapeType.HEX20
                            ' First-Order Nodes
                            Model.ElementNode(Model.NEGESGlobal, 1) = N(r + 0, s + 0, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 2) = N(r + 2, s + 0, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 3) = N(r + 2, s + 2, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 4) = N(r + 0, s + 2, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 5) = N(r + 0, s + 0, t + 2)
                            Model.ElementNode(Model.NEGESGlobal, 6) = N(r + 2, s + 0, t + 2)
                            Model.ElementNode(Model.NEGESGlobal, 7) = N(r + 2, s + 2, t + 2)
                            Model.ElementNode(Model.NEGESGlobal, 8) = N(r + 0, s + 2, t + 2)
                            ' Mid-Edge-Nodes
                            Model.ElementNode(Model.NEGESGlobal, 9) = N(r + 1, s + 0, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 10) = N(r + 2, s + 1, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 11) = N(r + 1, s + 2, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 12) = N(r + 0, s + 1, t + 0)
                            Model.ElementNode(Model.NEGESGlobal, 13) = N(r + 0, s + 0, t + 1)
                            Model.ElementNode(Model.NEGESGlobal, 14) = N(r + 2, s + 0, t + 1)
                            Model.ElementNode(Model.NEGESGlobal, 15) = N(r + 2, s + 2, t + 1)
                            Model.ElementNode(Model.NEGESGlobal, 16) = N(r + 0, s + 2, t + 1)
                            Model.ElementNode(Model.NEGESGlobal, 17) = N(r + 1, s + 0, t + 2)
                            Model.ElementNode(Model.NEGESGlobal, 18) = N(r + 2, s + 1, t + 2)
                            Model.ElementNode(Model.NEGESGlobal, 19) = N(r + 1, s + 2, t + 2)
                            Model.ElementNode(Model.NEGESGlobal, 20) = N(r + 0, s + 1, t + 2)
                    End Select
                Next t
            Next s
        Next r

        ' Update Named Selections
        Dim tmp = New List(Of AFace)

        ' For each face of the parent, this collects the child faces lying on it. j restarts from
        ' i for every face, so it equals each child's ID as the loops replay the creation order.
        For Each FaceID In Model.Element(ElemID).FaceIDs()
            tmp.Clear()
            Dim j = i
            For r = 0 To 2 * NR - 2 Step 2
                For s = 0 To 2 * NS - 2 Step 2
                    For t = 0 To 2 * NT - 2 Step 2
                        j = j + 1
                        Select Case Model.Element(ElemID).Shape
                            Case ShapeType.LINE2, ShapeType.LINE3
                                If ((FaceID = 1 Or FaceID = 2 And r = 0) Or
                                   (FaceID = 3 And r = 2 * NR - 2)) Then tmp.Add(New AFace(j, FaceID))
                            Case ShapeType.QUAD4, ShapeType.QUAD8
                                ' Faces 5 and 6 belong to every child. Faces 1 to 4 belong only to
                                ' children on the matching side of the grid; for example, face 2
                                ' goes only to children with r = 2NR-2.
                                If ((FaceID = 1 And s = 0) Or
                                       (FaceID = 2 And r = 2 * NR - 2) Or
                                       (FaceID = 3 And s = 2 * NS - 2) Or
                                       (FaceID = 4 And r = 0) Or
                                       (FaceID = 5) Or
                                       (FaceID = 6)) Then tmp.Add(New AFace(j, FaceID))
                            Case ShapeType.WEDGE6, ShapeType.WEDGE15
                                ' Because wedges are split only along t, faces 3 to 5 cover every
                                ' child, face 1 only the first layer and face 2 only the last.
                                If ((FaceID = 1 And t = 0) Or
                                    (FaceID = 2 And t = 2 * NT - 2) Or
                                    (FaceID = 3) Or
                                    (FaceID = 4) Or
                                    (FaceID = 5)) Then tmp.Add(New AFace(j, FaceID))

                            Case ShapeType.HEX8, ShapeType.HEX20
                                ' A hex face carries over only to children touching it: faces 1
                                ' and 2 at the lowest and highest t block, 3 and 5 at the s ends,
                                ' and 6 and 4 at the r ends.
                                If ((FaceID = 1 And t = 0) Or
                                    (FaceID = 2 And t = 2 * NT - 2) Or
                                    (FaceID = 3 And s = 0) Or
                                    (FaceID = 4 And r = 2 * NR - 2) Or
                                    (FaceID = 5 And s = 2 * NS - 2) Or
                                    (FaceID = 6 And r = 0)) Then tmp.Add(New AFace(j, FaceID))
                        End Select
                    Next t
                Next s
            Next r

            ' Each parent face is paired with every child face on it and passed to both
            ' named-selection calls, the second with False. This runs while the parent still
            ' exists under ElemID.
            For Each Face In tmp
                Model.NamedSelections.IfHasFaceThenAddFace(New AFace(ElemID, FaceID), Face)
                Model.NamedSelections.IfHasFaceThenAddFaceCurrent(New AFace(ElemID, FaceID), Face, False)
            Next Face
        Next FaceID

        ' UsedElsewhere is sized after the new nodes exist, so any ID linked by any element,
        ' children included, fits in it. It is filled only for second-order parents, whose
        ' mid-edge nodes the children do not reuse.
        Dim NodesToDelete As New SortedList, UsedElsewhere(Model.NNGESGlobal) As Boolean
        If (Model.Element(ElemID).Shape = ShapeType.LINE3 Or
            Model.Element(ElemID).Shape = ShapeType.QUAD8 Or
            Model.Element(ElemID).Shape = ShapeType.WEDGE15 Or
            Model.Element(ElemID).Shape = ShapeType.HEX20) Then
            ' For Second-OrderElements
            ' Determine, whether Nodes are in use in Other Elements
            For r = 1 To Model.NEGESGlobal
                ' Every other element is scanned, children included. Children link only corner and
                ' new grid nodes, so a parent mid-edge node is marked only if some neighbour
                ' shares it.
                If (r <> ElemID) Then
                    For i = 1 To Model.Element(r).EType
                        UsedElsewhere(Model.Element(r).Links(i)) = True
                    Next i
                End If
            Next r
            ' Select Nodes to Delete, If Not Used Elsewhere
            Select Case Model.Element(ElemID).Shape
                Case ShapeType.LINE3
                    ' Keying the SortedList by node ID drops duplicates and keeps the candidate
                    ' IDs in ascending order.
                    NodesToDelete(Model.Element(ElemID).Links(2)) = Model.Element(ElemID).Links(2)
                Case ShapeType.QUAD8
                    For edge = 2 To 8 Step 2
                        NodesToDelete(Model.Element(ElemID).Links(edge)) = Model.Element(ElemID).Links(edge)
                    Next edge
                Case ShapeType.WEDGE15
                    For edge = 7 To 15
                        NodesToDelete(Model.Element(ElemID).Links(edge)) = Model.Element(ElemID).Links(edge)
                    Next edge
                Case ShapeType.HEX20
                    For edge = 9 To 20
                        NodesToDelete(Model.Element(ElemID).Links(edge)) = Model.Element(ElemID).Links(edge)
                    Next edge
            End Select
        End If

        ' The parent is removed only after its children and its selection faces are in place. The
        ' usage scan above already left it out.
        Model.DeleteElement(ElemID)
        ' Candidates are deleted from the largest ID down, so if DeleteNode renumbers the nodes
        ' above the one it removes, the IDs still pending are unaffected.
        For i = NodesToDelete.Count - 1 To 0 Step -1
            If Not UsedElsewhere(NodesToDelete.GetByIndex(i)) Then Model.DeleteNode(NodesToDelete.GetByIndex(i))
        Next i

    End Sub

    ''' <summary>
    ''' Maps x in 0..1 onto 0..1 with f(0)=0 and f(1)=1, using (e^(kx)-1)/(e^k-1) for steepness k. A
    ''' positive k bunches points toward 0 and a negative k toward 1. Example: k=1 and x=0.5 give
    ''' 0.6487/1.7183, about 0.378.
    ''' </summary>
    Private Shared Function GraduatedMeshFunction(ByVal x As Double, ByVal Steepness As Double) As Double

        ' Zero steepness returns x unchanged, which avoids 0/0 in the exponential form.
        If (Steepness = 0) Then Return x

        ' Series Approximation - Only Correct for Small Steepness Values
        If Math.Abs(Steepness) < 0.00001 Then
            ' Near zero, e^k-1 loses precision. Here a series in k*x is divided by the same series
            ' in k, and since nu equals de when x is 1, f(1) stays exactly 1.
            Dim nu, de As Double
            nu = x * (1 + Math.Pow(Steepness * x, 1) / 2 + Math.Pow(Steepness * x, 2) / 3 + Math.Pow(Steepness * x, 3) / 4 + _
                      Math.Pow(Steepness * x, 4) / 5 + Math.Pow(Steepness * x, 5) / 6 + Math.Pow(Steepness * x, 6) / 7)
            de = (1 + Math.Pow(Steepness, 1) / 2 + Math.Pow(Steepness, 2) / 3 + Math.Pow(Steepness, 3) / 4 + _
                    Math.Pow(Steepness, 4) / 5 + Math.Pow(Steepness, 5) / 6 + Math.Pow(Steepness, 6) / 7)
            Return (nu / de)
        Else
            ' Steepness > 0.00001:  Analytical Solution
            Return ((Math.Exp(x * Steepness) - 1) / (Math.Exp(Steepness) - 1))
        End If

    End Function

    ''' <summary>
    ''' Adds the translation to the node's coordinates in place. Unlike RotateNode, it does no range
    ''' check on NodeID, and its ByRef arguments are only read.
    ''' </summary>
    Public Shared Sub MoveNode(ByRef Model As ModelData, ByRef NodeID As Integer, ByRef Transl_X As Double, ByRef Transl_Y As Double, ByRef Transl_Z As Double)

        Model.XGlobal(NodeID) = Model.XGlobal(NodeID) + Transl_X
        Model.YGlobal(NodeID) = Model.YGlobal(NodeID) + Transl_Y
        Model.ZGlobal(NodeID) = Model.ZGlobal(NodeID) + Transl_Z

    End Sub
    ''' <summary>
    ''' Rotates one node about the pivot (X_X1, Y_Y1, Z_Z1) by angles given in degrees, first about
    ''' Z, then Y, then X, each through the pivot. The order matters because each step acts on the
    ''' coordinates the previous step produced.
    ''' </summary>
    Public Shared Sub RotateNode(ByVal model As ModelData, ByRef nodeID As Integer, ByRef Angle_X As Double, ByRef Angle_Y As Double, ByRef Angle_Z As Double, ByRef X_X1 As Double, ByRef Y_Y1 As Double, ByRef Z_Z1 As Double)

        ' Node IDs outside 1..NNGESGlobal are ignored.
        If (nodeID <= 0 Or nodeID > model.NNGESGlobal) Then Exit Sub

        ' Each step turns the node within one coordinate plane: it converts to a radius and an
        ' angle, adds the rotation angle and converts back.
        Dim alphaX As Double = Angle_X * Math.PI / 180.0
        Dim alphaY As Double = Angle_Y * Math.PI / 180.0
        Dim alphaZ As Double = Angle_Z * Math.PI / 180.0
        Dim theta As Double

        ' Move to Origin
        model.XGlobal(nodeID) = model.XGlobal(nodeID) - X_X1
        model.YGlobal(nodeID) = model.YGlobal(nodeID) - Y_Y1
        model.ZGlobal(nodeID) = model.ZGlobal(nodeID) - Z_Z1

        ' Calculate New Coordinates

        ' Angle Z-Axis
        Dim rxy = Math.Sqrt(model.XGlobal(nodeID) ^ 2 + model.YGlobal(nodeID) ^ 2)
        theta = Math.Atan2(model.YGlobal(nodeID), model.XGlobal(nodeID))
        ' Example: a node at (1,0,0) relative to the pivot with Angle_Z=90 has rxy=1 and theta=0,
        ' so x becomes cos 90°, about 0, and y becomes 1.
        model.XGlobal(nodeID) = rxy * Math.Cos(alphaZ + theta)
        model.YGlobal(nodeID) = rxy * Math.Sin(alphaZ + theta)

        ' Angle Y-Axis
        Dim rxz = Math.Sqrt(model.XGlobal(nodeID) ^ 2 + model.ZGlobal(nodeID) ^ 2)
        ' The angle here is measured from Z toward X, since Atan2 takes x over z, so a positive
        ' Angle_Y turns Z toward X.
        theta = Math.Atan2(model.XGlobal(nodeID), model.ZGlobal(nodeID))
        model.ZGlobal(nodeID) = rxz * Math.Cos(alphaY + theta)
        model.XGlobal(nodeID) = rxz * Math.Sin(alphaY + theta)

        ' Angle X-Axis
        Dim ryz = Math.Sqrt(model.YGlobal(nodeID) ^ 2 + model.ZGlobal(nodeID) ^ 2)
        ' The angle here is measured from Y toward Z, so a positive Angle_X turns Y toward Z.
        theta = Math.Atan2(model.ZGlobal(nodeID), model.YGlobal(nodeID))
        model.YGlobal(nodeID) = ryz * Math.Cos(alphaX + theta)
        model.ZGlobal(nodeID) = ryz * Math.Sin(alphaX + theta)

        ' Move from Origin
        model.XGlobal(nodeID) = model.XGlobal(nodeID) + X_X1
        model.YGlobal(nodeID) = model.YGlobal(nodeID) + Y_Y1
        model.ZGlobal(nodeID) = model.ZGlobal(nodeID) + Z_Z1

    End Sub

    ''' <summary>
    ''' Reflects each listed node through the position of axisNodeID as p' = 2a - p. Example: pivot
    ''' (1,0,0) and node (3,2,0) give deltas (-2,-2,0) and the new position (-1,-2,0). A node listed
    ''' twice is reflected twice and ends where it began, and the pivot node itself stays put.
    ''' </summary>
    Public Shared Sub MirrorAboutPoint(ByVal model As ModelData, ByRef axisNodeID As Integer, ByRef nodes As List(Of Integer))

        ' An out-of-range pivot ID makes the call a no-op, but the IDs in the list are not
        ' checked.
        If (axisNodeID <= 0 Or axisNodeID > model.NNGESGlobal) Then Exit Sub

        ' PROCESS:
        ' 1. Mirror Nodes About Point
        Dim DeltaX, DeltaY, DeltaZ As Double
        For Each nodeID In nodes
            DeltaX = model.XGlobal(axisNodeID) - model.XGlobal(nodeID)
            DeltaY = model.YGlobal(axisNodeID) - model.YGlobal(nodeID)
            DeltaZ = model.ZGlobal(axisNodeID) - model.ZGlobal(nodeID)
            model.XGlobal(nodeID) = model.XGlobal(axisNodeID) + DeltaX
            model.YGlobal(nodeID) = model.YGlobal(axisNodeID) + DeltaY
            model.ZGlobal(nodeID) = model.ZGlobal(axisNodeID) + DeltaZ
        Next nodeID

        ' 2. Invert Elements
        Dim elements = New Dictionary(Of Integer, Integer)
        ' The dictionary serves as a set, so an element is collected once even when several of its
        ' nodes moved. Only volume elements are kept, and each reaches Invert exactly once.
        For Each nodeID In nodes
            For Each elemID As Integer In model.ElementsConnectedToNode(nodeID)
                If model.Element(elemID).IsVolume Then elements(elemID) = 0
            Next elemID
        Next nodeID

        For Each elemID In elements.Keys
            Invert(model, elemID)
        Next elemID

    End Sub

    ''' <summary>
    ''' Mirrors the listed nodes in the coordinate plane through the origin that is normal to axis
    ''' planeNormal (1 for X, 2 for Y, 3 for Z), by negating that coordinate. Unlike
    ''' MirrorAboutPoint, it passes flat elements as well as volume elements to Invert.
    ''' </summary>
    Public Shared Sub MirrorAboutPlane(ByVal model As ModelData, ByRef planeNormal As Integer, ByRef nodes As List(Of Integer))

        ' PROCESS:
        ' 1. Mirror Node About Plane
        For Each nodeID In nodes
            ' Example: planeNormal=2 turns (1,3,0) into (1,-3,0).
            Select Case planeNormal
                Case 1 : model.XGlobal(nodeID) = -model.XGlobal(nodeID)
                Case 2 : model.YGlobal(nodeID) = -model.YGlobal(nodeID)
                Case 3 : model.ZGlobal(nodeID) = -model.ZGlobal(nodeID)
            End Select
        Next nodeID

        ' 2. Invert Elements
        Dim elements = New Dictionary(Of Integer, Integer)
        ' Elements are collected after all nodes have moved, in the same set-based way as
        ' MirrorAboutPoint, so each reaches Invert once.
        For Each nodeID In nodes
            For Each elemID As Integer In model.ElementsConnectedToNode(nodeID)
                If (model.Element(elemID).IsVolume Or model.Element(elemID).IsFlat()) Then elements(elemID) = 0
            Next elemID
        Next nodeID

        For Each elemID In elements.Keys
            Invert(model, elemID)
        Next elemID

    End Sub

End Class
