' Converts one element of the mesh to a different element shape by raising its order (adding
' midside, face or centroid nodes), lowering it (dropping its higher-order nodes), or splitting it
' into several elements of another type. Each branch first appends copies of the old element with
' AddDuplicateElement and new nodes with AddNode. It then rewrites the shape and node slots of
' those copies, addressing them by offsets from the element and node counts captured before
' anything was added. After the branch, every face of the old element that sits in a named
' selection is mapped onto the matching faces of the new elements. Only then is the old element
' deleted, and any dropped node that no element still uses is removed. This order matters: the old
' element's slots are read throughout the branches, and the selection remap needs the old element
' to still exist.
Partial Friend Class MeshTools
    ''' <summary>
    ''' Handled pairs (new from old): TRI3 from QUAD4 or TRI6; TRI6 from TRI3 or QUAD9; QUAD4 from
    ''' TRI3 or QUAD8; QUAD8 from QUAD4 or QUAD9; QUAD9 from QUAD8; TET4 from TET10 or HEX8; TET10
    ''' from TET4; PYR5 from PYR13 or HEX8; PYR13 from PYR5; WEDGE6 from WEDGE15 or HEX8; WEDGE15
    ''' from WEDGE6; HEX8 from TET4 or HEX20; HEX20 from HEX8. Any other target shape throws. A
    ''' listed target whose old shape is not paired with it, including a target equal to the old
    ''' shape, leaves the model unchanged.
    ''' </summary>
    Public Shared Sub ChangeShape(ByRef model As ModelData, ByVal ElemID As Integer, ByVal NewShape As ShapeType)

        ' i, j and k hold the first three node IDs read from the old element in whichever branch
        ' runs. i is also reused as the loop counter in the QUAD8 to QUAD9 branch and in the final
        ' node-deletion loop.
        Dim i, j, k As Integer

        ' v2 and v1 hold the fourth and fifth node IDs of the old element in the branches that
        ' need them.
        Dim v1, v2 As Integer
        Dim oldShape As ShapeType

        ' Holds the nodes that a lower-order replacement no longer needs, keyed and valued by node
        ' ID. Assigning by key means a node marked twice is stored only once, and the list keeps
        ' its keys in ascending ID order. The list stays empty in every branch that only adds
        ' nodes.
        Dim NodesToDelete As New System.Collections.SortedList

        ' The old shape is read once, before any copy is made, and it selects the branch inside
        ' each target case.
        oldShape = model.element(ElemID).Shape

        ' DupStartID is the element count before any copy is added. Every branch relies on each
        ' AddDuplicateElement call appending exactly one element, so the k-th copy is element
        ' DupStartID + k. The same value is checked after the Select to see whether any branch
        ' ran.
        Dim DupStartID As Integer
        ' DupEndID plays the same role for nodes: it is set to the node count just before a run of
        ' AddNode calls, so the n-th node added in that run is DupEndID + n.
        Dim DupEndID As Integer
        DupStartID = model.NEGESGlobal

        '-------------------------------------------------------------------------------------------
        'CONVERT TO ALLOWABLE SHAPES - Add additional cases to transform to new shape from old shape
        '-------------------------------------------------------------------------------------------
        Select Case NewShape

            '-------------------------------------------------------------------------------------------

            Case ShapeType.TRI3

                ' QUAD4 to TRI3 splits the quad along the diagonal from slot 1 to slot 3, giving
                ' triangles (1,2,3) and (1,3,4). For example, corners 10,11,12,13 become
                ' (10,11,12) and (10,12,13). No nodes are added or dropped.
                If oldShape = ShapeType.QUAD4 Then

                    ' The corner IDs are copied into locals before any duplicate is made, so the
                    ' rewrites below always use the old element's own IDs.
                    i = model.element(ElemID)(1)
                    j = model.element(ElemID)(2)
                    k = model.element(ElemID)(3)
                    v2 = model.element(ElemID)(4)

                    ' Each copy starts as a full duplicate of the quad. Only its shape and first
                    ' three slots are rewritten, so the fourth corner is no longer used under the
                    ' TRI3 shape.
                    model.AddDuplicateElement(ElemID)
                    model.ElementShape(DupStartID + 1) = ShapeType.TRI3
                    model.ElementNode(DupStartID + 1, 1) = i
                    model.ElementNode(DupStartID + 1, 2) = j
                    model.ElementNode(DupStartID + 1, 3) = k

                    model.AddDuplicateElement(ElemID)
                    model.ElementShape(DupStartID + 2) = ShapeType.TRI3
                    model.ElementNode(DupStartID + 2, 1) = i
                    model.ElementNode(DupStartID + 2, 2) = k
                    model.ElementNode(DupStartID + 2, 3) = v2

                End If

                ' TRI6 keeps its corners in the odd slots 1, 3 and 5 and its midside nodes in 2, 4
                ' and 6, which is the same layout the TRI3 to TRI6 branch writes. The midside
                ' nodes are marked, and the copy's corners are packed into slots 1 to 3.
                If oldShape = ShapeType.TRI6 Then

                    NodesToDelete(model.element(ElemID)(2)) = model.element(ElemID)(2)
                    NodesToDelete(model.element(ElemID)(4)) = model.element(ElemID)(4)
                    NodesToDelete(model.element(ElemID)(6)) = model.element(ElemID)(6)

                    model.AddDuplicateElement(ElemID)
                    model.ElementShape(DupStartID + 1) = ShapeType.TRI3

                    ' Slot 1 is not rewritten because the copy already holds the first corner
                    ' there. Old slots 3 and 5 move down to slots 2 and 3.
                    model.ElementNode(DupStartID + 1, 2) = model.element(ElemID)(3)
                    model.ElementNode(DupStartID + 1, 3) = model.element(ElemID)(5)

                End If

            Case ShapeType.TRI6

                ' TRI3 to TRI6 adds one node at the midpoint of each edge. For example, with i at
                ' (0,0,0), j at (2,0,0) and k at (0,2,0), the new nodes are (1,0,0), (1,1,0) and
                ' (0,1,0).
                If oldShape = ShapeType.TRI3 Then

                    i = model.element(ElemID)(1)
                    j = model.element(ElemID)(2)
                    k = model.element(ElemID)(3)

                    Dim ox1, ox2, ox3, oy1, oy2, oy3, oz1, oz2, oz3, ox12, ox23, ox31, oy12, oy23, oy31, oz12, oz23, oz31 As Double

                    ' The model's default indexed property supplies the first coordinate, next to
                    ' YGlobal and ZGlobal. The same False argument is passed to all three.
                    ox1 = model(i, False)
                    oy1 = model.YGlobal(i, False)
                    oz1 = model.ZGlobal(i, False)

                    ox2 = model(j, False)
                    oy2 = model.YGlobal(j, False)
                    oz2 = model.ZGlobal(j, False)

                    ox3 = model(k, False)
                    oy3 = model.YGlobal(k, False)
                    oz3 = model.ZGlobal(k, False)

                    ' Each midpoint is the plain average of two corners: ox12 pairs i and j, ox23
                    ' pairs j and k, and ox31 pairs k and i.
                    ox12 = 0.5 * (ox1 + ox2)
                    ox23 = 0.5 * (ox2 + ox3)
                    ox31 = 0.5 * (ox3 + ox1)

                    oy12 = 0.5 * (oy1 + oy2)
                    oy23 = 0.5 * (oy2 + oy3)
                    oy31 = 0.5 * (oy3 + oy1)

                    oz12 = 0.5 * (oz1 + oz2)
                    oz23 = 0.5 * (oz2 + oz3)
                    oz31 = 0.5 * (oz3 + oz1)

                    'Add new nodes
                    DupEndID = model.NNGESGlobal
                    ' These nodes become DupEndID + 1, + 2 and + 3 in call order, which is what
                    ' the slot assignments below depend on.
                    model.AddNode(ox12, oy12, oz12)
                    model.AddNode(ox23, oy23, oz23)
                    model.AddNode(ox31, oy31, oz31)

                    model.AddDuplicateElement(ElemID)

                    ' The copy's slots are laid out as corner, midside, corner, midside, corner,
                    ' midside. With a node count of 100 before AddNode, the slots become i, 101,
                    ' j, 102, k, 103.
                    model.ElementShape(DupStartID + 1) = ShapeType.TRI6
                    model.ElementNode(DupStartID + 1, 1) = i
                    model.ElementNode(DupStartID + 1, 2) = DupEndID + 1
                    model.ElementNode(DupStartID + 1, 3) = j
                    model.ElementNode(DupStartID + 1, 4) = DupEndID + 2
                    model.ElementNode(DupStartID + 1, 5) = k
                    model.ElementNode(DupStartID + 1, 6) = DupEndID + 3

                End If

                ' QUAD9 to TRI6 cuts along the diagonal from slot 1 to slot 5, which passes
                ' through the center node in slot 9. That center node becomes the midside node of
                ' the shared diagonal, so no nodes are added or dropped.
                If oldShape = ShapeType.QUAD9 Then

                    'break quad9 into two TRI6s

                    'DupStartID is first quadratic triangle
                    model.AddDuplicateElement(ElemID)
                    model.ElementShape(DupStartID + 1) = ShapeType.TRI6
                    ' First triangle: corners from old slots 1, 3 and 5, with midsides from slots
                    ' 2 and 4 and the center node 9 on the diagonal edge from 5 back to 1.
                    model.ElementNode(DupStartID + 1, 1) = model.element(ElemID)(1)
                    model.ElementNode(DupStartID + 1, 2) = model.element(ElemID)(2)
                    model.ElementNode(DupStartID + 1, 3) = model.element(ElemID)(3)
                    model.ElementNode(DupStartID + 1, 4) = model.element(ElemID)(4)
                    model.ElementNode(DupStartID + 1, 5) = model.element(ElemID)(5)
                    model.ElementNode(DupStartID + 1, 6) = model.element(ElemID)(9)

                    'DupStartID+2 is second quadratic triangle
                    model.AddDuplicateElement(ElemID)
                    model.ElementShape(DupStartID + 2) = ShapeType.TRI6
                    ' Second triangle: corners from old slots 1, 5 and 7, with the center node 9
                    ' as the midside between 1 and 5, and old slots 6 and 8 as the other midsides.
                    ' Both triangles list the diagonal 1–9–5, so they share that edge.
                    model.ElementNode(DupStartID + 2, 1) = model.element(ElemID)(1)
                    model.ElementNode(DupStartID + 2, 2) = model.element(ElemID)(9)
                    model.ElementNode(DupStartID + 2, 3) = model.element(ElemID)(5)
                    model.ElementNode(DupStartID + 2, 4) = model.element(ElemID)(6)
                    model.ElementNode(DupStartID + 2, 5) = model.element(ElemID)(7)
                    model.ElementNode(DupStartID + 2, 6) = model.element(ElemID)(8)

                End If

                '-------------------------------------------------------------------------------------------

            Case ShapeType.QUAD4

                ' TRI3 to QUAD4 splits the triangle into three quads that meet at its centroid.
                ' Each quad uses one original corner, the midpoints of the two edges at that
                ' corner, and the centroid. For example, corners (0,0), (3,0) and (0,3) give
                ' midpoints (1.5,0), (1.5,1.5) and (0,1.5) and the centroid (1,1).
                If oldShape = ShapeType.TRI3 Then

                    i = model.element(ElemID)(1)
                    j = model.element(ElemID)(2)
                    k = model.element(ElemID)(3)

                    Dim ox1, ox2, ox3, oy1, oy2, oy3, oz1, oz2, oz3, ox12, ox23, ox31, oy12, oy23, oy31, oz12, oz23, oz31, ox123, oy123, oz123 As Double

                    ox1 = model(i, False)
                    oy1 = model.YGlobal(i, False)
                    oz1 = model.ZGlobal(i, False)

                    ox2 = model(j, False)
                    oy2 = model.YGlobal(j, False)
                    oz2 = model.ZGlobal(j, False)

                    ox3 = model(k, False)
                    oy3 = model.YGlobal(k, False)
                    oz3 = model.ZGlobal(k, False)

                    ox12 = 0.5 * (ox1 + ox2)
                    ox23 = 0.5 * (ox2 + ox3)
                    ox31 = 0.5 * (ox3 + ox1)

                    oy12 = 0.5 * (oy1 + oy2)
                    oy23 = 0.5 * (oy2 + oy3)
                    oy31 = 0.5 * (oy3 + oy1)

                    oz12 = 0.5 * (oz1 + oz2)
                    oz23 = 0.5 * (oz2 + oz3)
                    oz31 = 0.5 * (oz3 + oz1)

                    ' The centroid is the mean of the three corners. With the example above,
                    ' (0+3+0)/3 = 1 in x and (0+0+3)/3 = 1 in y.
                    ox123 = (ox1 + ox2 + ox3) / 3.0
                    oy123 = (oy1 + oy2 + oy3) / 3.0
                    oz123 = (oz1 + oz2 + oz3) / 3.0

                    'Add new nodes
                    DupEndID = model.NNGESGlobal
                    ' New node order: DupEndID+1 is the midpoint of i–j, +2 of j–k, +3 of k–i, and
                    ' +4 is the centroid. The quad slot tables below index this order directly.
                    model.AddNode(ox12, oy12, oz12)
                    model.AddNode(ox23, oy23, oz23)
                    model.AddNode(ox31, oy31, oz31)
                    model.AddNode(ox123, oy123, oz123)

                    ' Three copies are made first and then reshaped, so the new quads are elements
                    ' DupStartID + 1 to DupStartID + 3.
                    model.AddDuplicateElement(ElemID)
                    model.AddDuplicateElement(ElemID)
                    model.AddDuplicateElement(ElemID)

                    model.ElementShape(DupStartID + 1) = ShapeType.QUAD4
                    model.ElementShape(DupStartID + 2) = ShapeType.QUAD4
                    model.ElementShape(DupStartID + 3) = ShapeType.QUAD4

                    ' The quad at corner i is i, mid(i,j), centroid, mid(k,i). The next two follow
                    ' the same pattern at j and k, and neighbouring quads share the segment from
                    ' an edge midpoint to the centroid.
                    model.ElementNode(DupStartID + 1, 1) = i
                    model.ElementNode(DupStartID + 1, 2) = DupEndID + 1
                    model.ElementNode(DupStartID + 1, 3) = DupEndID + 4
                    model.ElementNode(DupStartID + 1, 4) = DupEndID + 3

                    model.ElementNode(DupStartID + 2, 1) = DupEndID + 1
                    model.ElementNode(DupStartID + 2, 2) = j
                    model.ElementNode(DupStartID + 2, 3) = DupEndID + 2
                    model.ElementNode(DupStartID + 2, 4) = DupEndID + 4

                    model.ElementNode(DupStartID + 3, 1) = DupEndID + 4
                    model.ElementNode(DupStartID + 3, 2) = DupEndID + 2
                    model.ElementNode(DupStartID + 3, 3) = k
                    model.ElementNode(DupStartID + 3, 4) = DupEndID + 3

                End If

                ' QUAD8 keeps corners in the odd slots 1, 3, 5 and 7 and midsides in the even
                ' slots, matching the QUAD4 to QUAD8 layout. The even-slot nodes are marked for
                ' deletion.
                If oldShape = ShapeType.QUAD8 Then

                    NodesToDelete(model.element(ElemID)(2)) = model.element(ElemID)(2)
                    NodesToDelete(model.element(ElemID)(4)) = model.element(ElemID)(4)
                    NodesToDelete(model.element(ElemID)(6)) = model.element(ElemID)(6)
                    NodesToDelete(model.element(ElemID)(8)) = model.element(ElemID)(8)

                    model.AddDuplicateElement(ElemID)
                    model.ElementShape(DupStartID + 1) = ShapeType.QUAD4

                    ' Slot 1 already holds the first corner in the copy. The other corners move
                    ' from old slots 3, 5 and 7 into slots 2 to 4.
                    model.ElementNode(DupStartID + 1, 2) = model.element(ElemID)(3)
                    model.ElementNode(DupStartID + 1, 3) = model.element(ElemID)(5)
                    model.ElementNode(DupStartID + 1, 4) = model.element(ElemID)(7)

                End If

            Case ShapeType.QUAD8
                ' QUAD4 to QUAD8 adds a midpoint on each of the four edges 1–2, 2–3, 3–4 and 4–1.
                If oldShape = ShapeType.QUAD4 Then

                    i = model.element(ElemID)(1)
                    j = model.element(ElemID)(2)
                    k = model.element(ElemID)(3)
                    v2 = model.element(ElemID)(4)

                    Dim ox1, ox2, ox3, ox4 As Double
                    Dim oy1, oy2, oy3, oy4 As Double
                    Dim oz1, oz2, oz3, oz4 As Double
                    Dim ox12, ox13, ox24, ox34 As Double
                    Dim oy12, oy13, oy24, oy34 As Double
                    Dim oz12, oz13, oz24, oz34 As Double

                    ox1 = model(i, False)
                    oy1 = model.YGlobal(i, False)
                    oz1 = model.ZGlobal(i, False)

                    ox2 = model(j, False)
                    oy2 = model.YGlobal(j, False)
                    oz2 = model.ZGlobal(j, False)

                    ox3 = model(k, False)
                    oy3 = model.YGlobal(k, False)
                    oz3 = model.ZGlobal(k, False)

                    ox4 = model(v2, False)
                    oy4 = model.YGlobal(v2, False)
                    oz4 = model.ZGlobal(v2, False)

                    ' The names do not follow the corner pairs: ox12 averages corners 1 and 2,
                    ' ox13 averages 2 and 3, ox24 averages 3 and 4, and ox34 averages 4 and 1. The
                    ' same holds for y and z.
                    ox12 = 0.5 * (ox1 + ox2)
                    ox13 = 0.5 * (ox2 + ox3)
                    ox24 = 0.5 * (ox3 + ox4)
                    ox34 = 0.5 * (ox4 + ox1)

                    oy12 = 0.5 * (oy1 + oy2)
                    oy13 = 0.5 * (oy2 + oy3)
                    oy24 = 0.5 * (oy3 + oy4)
                    oy34 = 0.5 * (oy4 + oy1)

                    oz12 = 0.5 * (oz1 + oz2)
                    oz13 = 0.5 * (oz2 + oz3)
                    oz24 = 0.5 * (oz3 + oz4)
                    oz34 = 0.5 * (oz4 + oz1)

                    'Add new nodes
                    DupEndID = model.NNGESGlobal
                    ' Nodes are added in edge order 1–2, 2–3, 3–4, 4–1, becoming DupEndID + 1 to +
                    ' 4.
                    model.AddNode(ox12, oy12, oz12)
                    model.AddNode(ox13, oy13, oz13)
                    model.AddNode(ox24, oy24, oz24)
                    model.AddNode(ox34, oy34, oz34)

                    model.AddDuplicateElement(ElemID)

                    model.ElementShape(DupStartID + 1) = ShapeType.QUAD8
                    ' The QUAD8 slots alternate corner and midside: i, mid(1,2), j, mid(2,3), k,
                    ' mid(3,4), v2, mid(4,1). With a node count of 200 before AddNode, that is i,
                    ' 201, j, 202, k, 203, v2, 204.
                    model.ElementNode(DupStartID + 1, 1) = i
                    model.ElementNode(DupStartID + 1, 2) = DupEndID + 1
                    model.ElementNode(DupStartID + 1, 3) = j
                    model.ElementNode(DupStartID + 1, 4) = DupEndID + 2
                    model.ElementNode(DupStartID + 1, 5) = k
                    model.ElementNode(DupStartID + 1, 6) = DupEndID + 3
                    model.ElementNode(DupStartID + 1, 7) = v2
                    model.ElementNode(DupStartID + 1, 8) = DupEndID + 4

                End If

                ' QUAD9 to QUAD8 only drops the center node in slot 9. Slots 1 to 8 already have
                ' the QUAD8 layout, so the copy needs only its shape changed.
                If oldShape = ShapeType.QUAD9 Then

                    NodesToDelete(model.element(ElemID)(9)) = model.element(ElemID)(9)

                    model.AddDuplicateElement(ElemID)
                    model.ElementShape(DupStartID + 1) = ShapeType.QUAD8

                End If

            Case ShapeType.QUAD9
                ' QUAD8 to QUAD9 adds a ninth node, placed by interpolating the old element's node
                ' coordinates with its shape functions.
                If oldShape = ShapeType.QUAD8 Then

                    DupEndID = model.NNGESGlobal

                    'node 9 at centroid
                    model.AddNode(0.0, 0.0, 0.0)

                    ' cx has indices 0 to 8. ShapeFunctions fills it with the old element's
                    ' weights at the parametric point passed in, and the loop reads cx(1) up to
                    ' cx(EType), so EType must not exceed 8 here. The new node was added at the
                    ' origin, so each pass adds weight times node coordinate onto a running sum
                    ' that starts at zero.
                    Dim cx(8) As Double
                    model.element(ElemID).ShapeFunctions(0.5, 0.5, 0.5, cx)

                    For i = 1 To model.element(ElemID).EType

                        ' Each coordinate of the new node becomes the sum over slots 1 to EType of
                        ' cx(slot) times that slot's node coordinate. This runs separately for the
                        ' first coordinate, then y, then z.
                        model(DupEndID + 1, False) = model(DupEndID + 1, False) + _
                            cx(i) * model(model.element(ElemID)(i), False)
                        model.YGlobal(DupEndID + 1, False) = model.YGlobal(DupEndID + 1, False) + _
                            cx(i) * model.YGlobal(model.element(ElemID)(i), False)
                        model.ZGlobal(DupEndID + 1, False) = model.ZGlobal(DupEndID + 1, False) + _
                            cx(i) * model.ZGlobal(model.element(ElemID)(i), False)

                    Next i

                    ' The copy keeps the eight QUAD8 nodes in slots 1 to 8, and the interpolated
                    ' node goes into slot 9.
                    model.AddDuplicateElement(ElemID)
                    model.ElementShape(DupStartID + 1) = ShapeType.QUAD9
                    model.ElementNode(DupStartID + 1, 9) = DupEndID + 1
                End If

                '-------------------------------------------------------------------------------------------

            Case ShapeType.TET4

                ' TET10 keeps its four corners in slots 1 to 4, and slots 5 to 10 hold the edge
                ' nodes, which are marked for deletion.
                If oldShape = ShapeType.TET10 Then

                    NodesToDelete(model.element(ElemID)(5)) = model.element(ElemID)(5)
                    NodesToDelete(model.element(ElemID)(6)) = model.element(ElemID)(6)
                    NodesToDelete(model.element(ElemID)(7)) = model.element(ElemID)(7)
                    NodesToDelete(model.element(ElemID)(8)) = model.element(ElemID)(8)
                    NodesToDelete(model.element(ElemID)(9)) = model.element(ElemID)(9)
                    NodesToDelete(model.element(ElemID)(10)) = model.element(ElemID)(10)

                    ' The copy already has its corners in slots 1 to 4, so only its shape changes.
                    model.AddDuplicateElement(ElemID)
                    model.ElementShape(DupStartID + 1) = ShapeType.TET4

                End If

                ' HEX8 to TET4 splits the hex into five tetrahedra without adding nodes. In the
                ' locals, slots 1 to 8 map to i, j, k, v2, v1, v2B, v1B, v2C.
                If oldShape = ShapeType.HEX8 Then

                    i = model.element(ElemID)(1)
                    j = model.element(ElemID)(2)
                    k = model.element(ElemID)(3)
                    v2 = model.element(ElemID)(4)
                    v1 = model.element(ElemID)(5)
                    Dim v1B, v2B As Integer
                    v2B = model.element(ElemID)(6)
                    v1B = model.element(ElemID)(7)
                    Dim v2C As Integer
                    v2C = model.element(ElemID)(8)

                    ' Five copies are made, becoming elements DupStartID + 1 to + 5.
                    model.AddDuplicateElement(ElemID)
                    model.AddDuplicateElement(ElemID)
                    model.AddDuplicateElement(ElemID)
                    model.AddDuplicateElement(ElemID)
                    model.AddDuplicateElement(ElemID)

                    model.ElementShape(DupStartID + 1) = ShapeType.TET4
                    model.ElementShape(DupStartID + 2) = ShapeType.TET4
                    model.ElementShape(DupStartID + 3) = ShapeType.TET4
                    model.ElementShape(DupStartID + 4) = ShapeType.TET4
                    model.ElementShape(DupStartID + 5) = ShapeType.TET4

                    ' In slot numbers, the tets are (1,6,8,5), (1,3,4,8), (1,6,3,8), (1,2,3,6) and
                    ' (6,7,3,8). The third tet, on slots 1, 3, 6 and 8, sits in the middle. Each
                    ' of the other four cuts off one of the hex corners 5, 4, 2 and 7.
                    model.ElementNode(DupStartID + 1, 1) = i
                    model.ElementNode(DupStartID + 1, 2) = v2B
                    model.ElementNode(DupStartID + 1, 3) = v2C
                    model.ElementNode(DupStartID + 1, 4) = v1
                    model.ElementNode(DupStartID + 2, 1) = i
                    model.ElementNode(DupStartID + 2, 2) = k
                    model.ElementNode(DupStartID + 2, 3) = v2
                    model.ElementNode(DupStartID + 2, 4) = v2C
                    model.ElementNode(DupStartID + 3, 1) = i
                    model.ElementNode(DupStartID + 3, 2) = v2B
                    model.ElementNode(DupStartID + 3, 3) = k
                    model.ElementNode(DupStartID + 3, 4) = v2C
                    model.ElementNode(DupStartID + 4, 1) = i
                    model.ElementNode(DupStartID + 4, 2) = j
                    model.ElementNode(DupStartID + 4, 3) = k
                    model.ElementNode(DupStartID + 4, 4) = v2B
                    model.ElementNode(DupStartID + 5, 1) = v2B
                    model.ElementNode(DupStartID + 5, 2) = v1B
                    model.ElementNode(DupStartID + 5, 3) = k
                    model.ElementNode(DupStartID + 5, 4) = v2C

                End If

            Case ShapeType.TET10

                ' TET4 to TET10 adds one node on each of the six edges.
                If oldShape = ShapeType.TET4 Then

                    i = model.element(ElemID)(1)
                    j = model.element(ElemID)(2)
                    k = model.element(ElemID)(3)
                    v2 = model.element(ElemID)(4)

                    Dim ox1, ox2, ox3, ox4 As Double
                    Dim oy1, oy2, oy3, oy4 As Double
                    Dim oz1, oz2, oz3, oz4 As Double
                    Dim ox12, ox13, ox14, ox24, ox34, ox23 As Double
                    Dim oy12, oy13, oy14, oy24, oy34, oy23 As Double
                    Dim oz12, oz13, oz14, oz24, oz34, oz23 As Double

                    ox1 = model(i, False)
                    oy1 = model.YGlobal(i, False)
                    oz1 = model.ZGlobal(i, False)

                    ox2 = model(j, False)
                    oy2 = model.YGlobal(j, False)
                    oz2 = model.ZGlobal(j, False)

                    ox3 = model(k, False)
                    oy3 = model.YGlobal(k, False)
                    oz3 = model.ZGlobal(k, False)

                    ox4 = model(v2, False)
                    oy4 = model.YGlobal(v2, False)
                    oz4 = model.ZGlobal(v2, False)

                    ' The names do not match the corner pairs: ox12 pairs corners 1 and 2, ox13
                    ' pairs 2 and 3, ox14 pairs 3 and 1, ox24 pairs 4 and 1, ox34 pairs 2 and 4,
                    ' and ox23 pairs 3 and 4. The same holds for y and z.
                    ox12 = 0.5 * (ox1 + ox2)
                    ox13 = 0.5 * (ox2 + ox3)
                    ox14 = 0.5 * (ox3 + ox1)
                    ox24 = 0.5 * (ox4 + ox1)
                    ox34 = 0.5 * (ox2 + ox4)
                    ox23 = 0.5 * (ox3 + ox4)

                    oy12 = 0.5 * (oy1 + oy2)
                    oy13 = 0.5 * (oy2 + oy3)
                    oy14 = 0.5 * (oy3 + oy1)
                    oy24 = 0.5 * (oy4 + oy1)
                    oy34 = 0.5 * (oy2 + oy4)
                    oy23 = 0.5 * (oy3 + oy4)

                    oz12 = 0.5 * (oz1 + oz2)
                    oz13 = 0.5 * (oz2 + oz3)
                    oz14 = 0.5 * (oz3 + oz1)
                    oz24 = 0.5 * (oz4 + oz1)
                    oz34 = 0.5 * (oz2 + oz4)
                    oz23 = 0.5 * (oz3 + oz4)

                    ' The six AddNode calls that follow create DupEndID + 1 to + 6 in the order of
                    ' the edges above.
                    DupEndID = model.NNGESGlobal

                    'Add new nodes
                    model.AddNode(ox12, oy12, oz12)
                    model.AddNode(ox13, oy13, oz13)
                    model.AddNode(ox14, oy14, oz14)
                    model.AddNode(ox24, oy24, oz24)
                    model.AddNode(ox34, oy34, oz34)
                    model.AddNode(ox23, oy23, oz23)

                    model.AddDuplicateElement(ElemID)

                    model.ElementShape(DupStartID + 1) = ShapeType.TET10
                    ' Slots 1 to 4 keep the corners. Slots 5 to 10 take the edge nodes for edges
                    ' 1–2, 2–3, 3–1, 1–4, 2–4 and 3–4, which is the range that the TET10 to TET4
                    ' branch marks.
                    model.ElementNode(DupStartID + 1, 1) = i
                    model.ElementNode(DupStartID + 1, 2) = j
                    model.ElementNode(DupStartID + 1, 3) = k
                    model.ElementNode(DupStartID + 1, 4) = v2
                    model.ElementNode(DupStartID + 1, 5) = DupEndID + 1
                    model.ElementNode(DupStartID + 1, 6) = DupEndID + 2
                    model.ElementNode(DupStartID + 1, 7) = DupEndID + 3
                    model.ElementNode(DupStartID + 1, 8) = DupEndID + 4
                    model.ElementNode(DupStartID + 1, 9) = DupEndID + 5
                    model.ElementNode(DupStartID + 1, 10) = DupEndID + 6

                End If

                '-------------------------------------------------------------------------------------------

            Case ShapeType.PYR5

                ' PYR13 keeps the five corners in slots 1 to 5. The eight edge nodes in slots 6 to
                ' 13 are marked, and the copy only changes shape.
                If oldShape = ShapeType.PYR13 Then

                    NodesToDelete(model.element(ElemID)(6)) = model.element(ElemID)(6)
                    NodesToDelete(model.element(ElemID)(7)) = model.element(ElemID)(7)
                    NodesToDelete(model.element(ElemID)(8)) = model.element(ElemID)(8)
                    NodesToDelete(model.element(ElemID)(9)) = model.element(ElemID)(9)
                    NodesToDelete(model.element(ElemID)(10)) = model.element(ElemID)(10)
                    NodesToDelete(model.element(ElemID)(11)) = model.element(ElemID)(11)
                    NodesToDelete(model.element(ElemID)(12)) = model.element(ElemID)(12)
                    NodesToDelete(model.element(ElemID)(13)) = model.element(ElemID)(13)

                    model.AddDuplicateElement(ElemID)
                    model.ElementShape(DupStartID + 1) = ShapeType.PYR5

                End If

                ' HEX8 to PYR5 adds one node at the hex centroid and builds six pyramids, one on
                ' each hex face, all sharing that node as apex.
                If oldShape = ShapeType.HEX8 Then

                    i = model.element(ElemID)(1)
                    j = model.element(ElemID)(2)
                    k = model.element(ElemID)(3)
                    v2 = model.element(ElemID)(4)
                    v1 = model.element(ElemID)(5)
                    Dim v1B, v2B As Integer
                    v2B = model.element(ElemID)(6)
                    v1B = model.element(ElemID)(7)
                    Dim v2C As Integer
                    v2C = model.element(ElemID)(8)

                    'Add new nodes
                    DupEndID = model.NNGESGlobal
                    ' The node is created at the origin and its three coordinates are overwritten
                    ' right after. This works only because the new node's ID is known to be
                    ' DupEndID + 1.
                    model.AddNode(0.0, 0.0, 0.0)

                    ' The centroid is one eighth of the sum of the eight corners. For a unit cube
                    ' with corners at 0 and 1, each coordinate sums to 4, and 0.125 × 4 gives 0.5.
                    model(DupEndID + 1, False) = 0.125 * (model(i, False) + model(j, False) + model(k, False) + model(v2, False) _
                    + model(v1, False) + model(v2B, False) + model(v1B, False) + model(v2C, False))

                    model.YGlobal(DupEndID + 1, False) = 0.125 * (model.YGlobal(i, False) + model.YGlobal(j, False) + model.YGlobal(k, False) + model.YGlobal(v2, False) _
                    + model.YGlobal(v1, False) + model.YGlobal(v2B, False) + model.YGlobal(v1B, False) + model.YGlobal(v2C, False))

                    model.ZGlobal(DupEndID + 1, False) = 0.125 * (model.ZGlobal(i, False) + model.ZGlobal(j, False) + model.ZGlobal(k, False) + model.ZGlobal(v2, False) _
                    + model.ZGlobal(v1, False) + model.ZGlobal(v2B, False) + model.ZGlobal(v1B, False) + model.ZGlobal(v2C, False))

                    ' Six copies, one per hex face, become elements DupStartID + 1 to + 6.
                    model.AddDuplicateElement(ElemID)
                    model.AddDuplicateElement(ElemID)
                    model.AddDuplicateElement(ElemID)
                    model.AddDuplicateElement(ElemID)
                    model.AddDuplicateElement(ElemID)
                    model.AddDuplicateElement(ElemID)

                    model.ElementShape(DupStartID + 1) = ShapeType.PYR5
                    model.ElementShape(DupStartID + 2) = ShapeType.PYR5
                    model.ElementShape(DupStartID + 3) = ShapeType.PYR5
                    model.ElementShape(DupStartID + 4) = ShapeType.PYR5
                    model.ElementShape(DupStartID + 5) = ShapeType.PYR5
                    model.ElementShape(DupStartID + 6) = ShapeType.PYR5

                    ' Slot 5 of each pyramid reads NNGESGlobal after the apex node was added.
                    ' Under the numbering the other branches rely on, that value equals DupEndID +
                    ' 1.
                    model.ElementNode(DupStartID + 1, 1) = i
                    model.ElementNode(DupStartID + 1, 2) = j
                    model.ElementNode(DupStartID + 1, 3) = k
                    model.ElementNode(DupStartID + 1, 4) = v2
                    model.ElementNode(DupStartID + 1, 5) = model.NNGESGlobal

                    ' In slot numbers, the six bases are (1,2,3,4), (6,5,8,7), (2,1,5,6),
                    ' (3,2,6,7), (4,3,7,8) and (1,4,8,5). These are the bottom face, the top face
                    ' in reversed order, and the four side faces.
                    model.ElementNode(DupStartID + 2, 1) = v2B
                    model.ElementNode(DupStartID + 2, 2) = v1
                    model.ElementNode(DupStartID + 2, 3) = v2C
                    model.ElementNode(DupStartID + 2, 4) = v1B
                    model.ElementNode(DupStartID + 2, 5) = model.NNGESGlobal

                    model.ElementNode(DupStartID + 3, 1) = j
                    model.ElementNode(DupStartID + 3, 2) = i
                    model.ElementNode(DupStartID + 3, 3) = v1
                    model.ElementNode(DupStartID + 3, 4) = v2B
                    model.ElementNode(DupStartID + 3, 5) = model.NNGESGlobal

                    model.ElementNode(DupStartID + 4, 1) = k
                    model.ElementNode(DupStartID + 4, 2) = j
                    model.ElementNode(DupStartID + 4, 3) = v2B
                    model.ElementNode(DupStartID + 4, 4) = v1B
                    model.ElementNode(DupStartID + 4, 5) = model.NNGESGlobal


                    model.ElementNode(DupStartID + 5, 1) = v2
                    model.ElementNode(DupStartID + 5, 2) = k
                    model.ElementNode(DupStartID + 5, 3) = v1B
                    model.ElementNode(DupStartID + 5, 4) = v2C
                    model.ElementNode(DupStartID + 5, 5) = model.NNGESGlobal

                    model.ElementNode(DupStartID + 6, 1) = i
                    model.ElementNode(DupStartID + 6, 2) = v2
                    model.ElementNode(DupStartID + 6, 3) = v2C
                    model.ElementNode(DupStartID + 6, 4) = v1
                    model.ElementNode(DupStartID + 6, 5) = model.NNGESGlobal

                End If

            Case ShapeType.PYR13

                ' PYR5 to PYR13 adds a node on each of the eight edges: the four base edges and
                ' the four edges that run to the apex.
                If oldShape = ShapeType.PYR5 Then

                    i = model.element(ElemID)(1)
                    j = model.element(ElemID)(2)
                    k = model.element(ElemID)(3)
                    v2 = model.element(ElemID)(4)
                    v1 = model.element(ElemID)(5)

                    Dim ox1, ox2, ox3, ox4, ox5 As Double
                    Dim oy1, oy2, oy3, oy4, oy5 As Double
                    Dim oz1, oz2, oz3, oz4, oz5 As Double
                    Dim ox12, ox23, ox34, ox41, ox15, ox25, ox35, ox45 As Double
                    Dim oy12, oy23, oy34, oy41, oy15, oy25, oy35, oy45 As Double
                    Dim oz12, oz23, oz34, oz41, oz15, oz25, oz35, oz45 As Double

                    ox1 = model(i, False)
                    oy1 = model.YGlobal(i, False)
                    oz1 = model.ZGlobal(i, False)

                    ox2 = model(j, False)
                    oy2 = model.YGlobal(j, False)
                    oz2 = model.ZGlobal(j, False)

                    ox3 = model(k, False)
                    oy3 = model.YGlobal(k, False)
                    oz3 = model.ZGlobal(k, False)

                    ox4 = model(v2, False)
                    oy4 = model.YGlobal(v2, False)
                    oz4 = model.ZGlobal(v2, False)

                    ox5 = model(v1, False)
                    oy5 = model.YGlobal(v1, False)
                    oz5 = model.ZGlobal(v1, False)

                    ' The base edges pair corners 1–2, 2–3, 3–4 and 4–1, and the apex edges pair
                    ' each base corner with corner 5. The variable names match these pairs.
                    ox12 = 0.5 * (ox1 + ox2)
                    ox23 = 0.5 * (ox2 + ox3)
                    ox34 = 0.5 * (ox3 + ox4)
                    ox41 = 0.5 * (ox4 + ox1)
                    ox15 = 0.5 * (ox1 + ox5)
                    ox25 = 0.5 * (ox2 + ox5)
                    ox35 = 0.5 * (ox3 + ox5)
                    ox45 = 0.5 * (ox4 + ox5)

                    oy12 = 0.5 * (oy1 + oy2)
                    oy23 = 0.5 * (oy2 + oy3)
                    oy34 = 0.5 * (oy3 + oy4)
                    oy41 = 0.5 * (oy4 + oy1)
                    oy15 = 0.5 * (oy1 + oy5)
                    oy25 = 0.5 * (oy2 + oy5)
                    oy35 = 0.5 * (oy3 + oy5)
                    oy45 = 0.5 * (oy4 + oy5)

                    oz12 = 0.5 * (oz1 + oz2)
                    oz23 = 0.5 * (oz2 + oz3)
                    oz34 = 0.5 * (oz3 + oz4)
                    oz41 = 0.5 * (oz4 + oz1)
                    oz15 = 0.5 * (oz1 + oz5)
                    oz25 = 0.5 * (oz2 + oz5)
                    oz35 = 0.5 * (oz3 + oz5)
                    oz45 = 0.5 * (oz4 + oz5)

                    ' The eight nodes added next become DupEndID + 1 to + 8 in the order of the
                    ' edges above.
                    DupEndID = model.NNGESGlobal

                    'Add new nodes
                    model.AddNode(ox12, oy12, oz12)
                    model.AddNode(ox23, oy23, oz23)
                    model.AddNode(ox34, oy34, oz34)
                    model.AddNode(ox41, oy41, oz41)
                    model.AddNode(ox15, oy15, oz15)
                    model.AddNode(ox25, oy25, oz25)
                    model.AddNode(ox35, oy35, oz35)
                    model.AddNode(ox45, oy45, oz45)

                    model.AddDuplicateElement(ElemID)

                    model.ElementShape(DupStartID + 1) = ShapeType.PYR13

                    ' The copy keeps the five corners in slots 1 to 5. Slots 6 to 13 receive the
                    ' new edge nodes, which is the range the PYR13 to PYR5 branch marks.
                    model.ElementNode(DupStartID + 1, 6) = DupEndID + 1
                    model.ElementNode(DupStartID + 1, 7) = DupEndID + 2
                    model.ElementNode(DupStartID + 1, 8) = DupEndID + 3
                    model.ElementNode(DupStartID + 1, 9) = DupEndID + 4
                    model.ElementNode(DupStartID + 1, 10) = DupEndID + 5
                    model.ElementNode(DupStartID + 1, 11) = DupEndID + 6
                    model.ElementNode(DupStartID + 1, 12) = DupEndID + 7
                    model.ElementNode(DupStartID + 1, 13) = DupEndID + 8

                End If

                '-------------------------------------------------------------------------------------------
            Case ShapeType.WEDGE6

                ' WEDGE15 keeps its six corners in slots 1 to 6. The nine edge nodes in slots 7 to
                ' 15 are marked, and the copy only changes shape.
                If oldShape = ShapeType.WEDGE15 Then

                    NodesToDelete(model.element(ElemID)(7)) = model.element(ElemID)(7)
                    NodesToDelete(model.element(ElemID)(8)) = model.element(ElemID)(8)
                    NodesToDelete(model.element(ElemID)(9)) = model.element(ElemID)(9)
                    NodesToDelete(model.element(ElemID)(10)) = model.element(ElemID)(10)
                    NodesToDelete(model.element(ElemID)(11)) = model.element(ElemID)(11)
                    NodesToDelete(model.element(ElemID)(12)) = model.element(ElemID)(12)
                    NodesToDelete(model.element(ElemID)(13)) = model.element(ElemID)(13)
                    NodesToDelete(model.element(ElemID)(14)) = model.element(ElemID)(14)
                    NodesToDelete(model.element(ElemID)(15)) = model.element(ElemID)(15)

                    model.AddDuplicateElement(ElemID)
                    model.ElementShape(DupStartID + 1) = ShapeType.WEDGE6

                End If

                ' HEX8 to WEDGE6 cuts the hex into two prisms along the plane through slots 1, 3,
                ' 7 and 5, with no new nodes.
                If oldShape = ShapeType.HEX8 Then

                    i = model.element(ElemID)(1)
                    j = model.element(ElemID)(2)
                    k = model.element(ElemID)(3)
                    v2 = model.element(ElemID)(4)
                    v1 = model.element(ElemID)(5)
                    Dim v1B, v2B As Integer
                    v2B = model.element(ElemID)(6)
                    v1B = model.element(ElemID)(7)
                    Dim v2C As Integer
                    v2C = model.element(ElemID)(8)

                    model.AddDuplicateElement(ElemID)
                    model.ElementShape(DupStartID + 1) = ShapeType.WEDGE6

                    ' The first wedge has triangle (1,2,3) in slots 1 to 3 and the matching
                    ' triangle (5,6,7) in slots 4 to 6, so slot n and slot n+3 lie on the same hex
                    ' vertical edge.
                    model.ElementNode(DupStartID + 1, 1) = i
                    model.ElementNode(DupStartID + 1, 2) = j
                    model.ElementNode(DupStartID + 1, 3) = k
                    model.ElementNode(DupStartID + 1, 4) = v1
                    model.ElementNode(DupStartID + 1, 5) = v2B
                    model.ElementNode(DupStartID + 1, 6) = v1B

                    model.AddDuplicateElement(ElemID)
                    model.ElementShape(DupStartID + 2) = ShapeType.WEDGE6
                    ' The second wedge has triangle (3,4,1) over (7,8,5), with the same slot
                    ' pairing as the first. The two wedges share the quad face 1–3–7–5.
                    model.ElementNode(DupStartID + 2, 1) = k
                    model.ElementNode(DupStartID + 2, 2) = v2
                    model.ElementNode(DupStartID + 2, 3) = i
                    model.ElementNode(DupStartID + 2, 4) = v1B
                    model.ElementNode(DupStartID + 2, 5) = v2C
                    model.ElementNode(DupStartID + 2, 6) = v1

                End If

            Case ShapeType.WEDGE15

                ' WEDGE6 to WEDGE15 adds nodes on the nine edges: three on the triangle in slots 1
                ' to 3, three on the vertical edges, and three on the triangle in slots 4 to 6.
                If oldShape = ShapeType.WEDGE6 Then

                    i = model.element(ElemID)(1)
                    j = model.element(ElemID)(2)
                    k = model.element(ElemID)(3)
                    v2 = model.element(ElemID)(4)
                    v1 = model.element(ElemID)(5)
                    Dim v1B As Integer
                    v1B = model.element(ElemID)(6)

                    Dim ox1, ox2, ox3, ox4, ox5, v1Bx As Double
                    Dim oy1, oy2, oy3, oy4, oy5, v1By As Double
                    Dim oz1, oz2, oz3, oz4, oz5, v1Bz As Double
                    Dim ox12, ox23, ox31, ox14, ox25, ox35, ox45, ox2b, ox3b As Double
                    Dim oy12, oy23, oy31, oy14, oy25, oy35, oy45, oy2b, oy3b As Double
                    Dim oz12, oz23, oz31, oz14, oz25, oz35, oz45, oz2b, oz3b As Double

                    ox1 = model(i, False)
                    oy1 = model.YGlobal(i, False)
                    oz1 = model.ZGlobal(i, False)

                    ox2 = model(j, False)
                    oy2 = model.YGlobal(j, False)
                    oz2 = model.ZGlobal(j, False)

                    ox3 = model(k, False)
                    oy3 = model.YGlobal(k, False)
                    oz3 = model.ZGlobal(k, False)

                    ox4 = model(v2, False)
                    oy4 = model.YGlobal(v2, False)
                    oz4 = model.ZGlobal(v2, False)

                    ox5 = model(v1, False)
                    oy5 = model.YGlobal(v1, False)
                    oz5 = model.ZGlobal(v1, False)

                    v1Bx = model(v1B, False)
                    v1By = model.YGlobal(v1B, False)
                    v1Bz = model.ZGlobal(v1B, False)

                    ' The corner pairs are ox12 = 1–2, ox23 = 2–3, ox31 = 3–1, ox14 = 4–1, ox25 =
                    ' 2–5, ox35 = 3–6, ox45 = 4–5, ox2b = 5–6 and ox3b = 6–4. Here v1Bx is the
                    ' first coordinate of corner 6.
                    ox12 = 0.5 * (ox1 + ox2)
                    ox23 = 0.5 * (ox2 + ox3)
                    ox31 = 0.5 * (ox3 + ox1)
                    ox14 = 0.5 * (ox4 + ox1)
                    ox25 = 0.5 * (ox2 + ox5)
                    ox35 = 0.5 * (ox3 + v1Bx)
                    ox45 = 0.5 * (ox4 + ox5)
                    ox2b = 0.5 * (ox5 + v1Bx)
                    ox3b = 0.5 * (v1Bx + ox4)

                    oy12 = 0.5 * (oy1 + oy2)
                    oy23 = 0.5 * (oy2 + oy3)
                    oy31 = 0.5 * (oy3 + oy1)
                    oy14 = 0.5 * (oy4 + oy1)
                    oy25 = 0.5 * (oy2 + oy5)
                    oy35 = 0.5 * (oy3 + v1By)
                    oy45 = 0.5 * (oy4 + oy5)
                    oy2b = 0.5 * (oy5 + v1By)
                    oy3b = 0.5 * (v1By + oy4)

                    oz12 = 0.5 * (oz1 + oz2)
                    oz23 = 0.5 * (oz2 + oz3)
                    oz31 = 0.5 * (oz3 + oz1)
                    oz14 = 0.5 * (oz4 + oz1)
                    oz25 = 0.5 * (oz2 + oz5)
                    oz35 = 0.5 * (oz3 + v1Bz)
                    oz45 = 0.5 * (oz4 + oz5)
                    oz2b = 0.5 * (oz5 + v1Bz)
                    oz3b = 0.5 * (v1Bz + oz4)

                    ' The nine nodes added next become DupEndID + 1 to + 9 in the order of the
                    ' edges above.
                    DupEndID = model.NNGESGlobal

                    'Add new nodes
                    model.AddNode(ox12, oy12, oz12)
                    model.AddNode(ox23, oy23, oz23)
                    model.AddNode(ox31, oy31, oz31)
                    model.AddNode(ox14, oy14, oz14)
                    model.AddNode(ox25, oy25, oz25)
                    model.AddNode(ox35, oy35, oz35)
                    model.AddNode(ox45, oy45, oz45)
                    model.AddNode(ox2b, oy2b, oz2b)
                    model.AddNode(ox3b, oy3b, oz3b)

                    model.AddDuplicateElement(ElemID)

                    model.ElementShape(DupStartID + 1) = ShapeType.WEDGE15

                    ' Slots 7 to 15 take the new nodes in that order. Slots 1 to 6 keep the copied
                    ' corners, and slots 7 to 15 are the range that the WEDGE15 to WEDGE6 branch
                    ' marks.
                    model.ElementNode(DupStartID + 1, 7) = DupEndID + 1
                    model.ElementNode(DupStartID + 1, 8) = DupEndID + 2
                    model.ElementNode(DupStartID + 1, 9) = DupEndID + 3
                    model.ElementNode(DupStartID + 1, 10) = DupEndID + 4
                    model.ElementNode(DupStartID + 1, 11) = DupEndID + 5
                    model.ElementNode(DupStartID + 1, 12) = DupEndID + 6
                    model.ElementNode(DupStartID + 1, 13) = DupEndID + 7
                    model.ElementNode(DupStartID + 1, 14) = DupEndID + 8
                    model.ElementNode(DupStartID + 1, 15) = DupEndID + 9

                End If

                '-------------------------------------------------------------------------------------------

            Case ShapeType.HEX8
                ' TET4 to HEX8 splits the tetrahedron into four hexes, one at each corner. It adds
                ' six edge midpoints, four face centroids and one body centroid, 11 nodes in all.
                If oldShape = ShapeType.TET4 Then

                    i = model.element(ElemID)(1)
                    j = model.element(ElemID)(2)
                    k = model.element(ElemID)(3)
                    v2 = model.element(ElemID)(4)

                    Dim ox1, ox2, ox3, ox4 As Double
                    Dim oy1, oy2, oy3, oy4 As Double
                    Dim oz1, oz2, oz3, oz4 As Double
                    Dim ox12, ox13, ox14, ox24, ox34, ox23, ox123, ox124, ox134, ox234, oxc As Double
                    Dim oy12, oy13, oy14, oy24, oy34, oy23, oy123, oy124, oy134, oy234, oyc As Double
                    Dim oz12, oz13, oz14, oz24, oz34, oz23, oz123, oz124, oz134, oz234, ozc As Double

                    ox1 = model(i, False)
                    oy1 = model.YGlobal(i, False)
                    oz1 = model.ZGlobal(i, False)

                    ox2 = model(j, False)
                    oy2 = model.YGlobal(j, False)
                    oz2 = model.ZGlobal(j, False)

                    ox3 = model(k, False)
                    oy3 = model.YGlobal(k, False)
                    oz3 = model.ZGlobal(k, False)

                    ox4 = model(v2, False)
                    oy4 = model.YGlobal(v2, False)
                    oz4 = model.ZGlobal(v2, False)

                    ' The edge pairs are ox12 = 1–2, ox13 = 3–1, ox14 = 4–1, ox24 = 2–4, ox34 =
                    ' 4–3 and ox23 = 2–3.
                    ox12 = 0.5 * (ox1 + ox2)
                    ox13 = 0.5 * (ox3 + ox1)
                    ox14 = 0.5 * (ox4 + ox1)
                    ox24 = 0.5 * (ox2 + ox4)
                    ox34 = 0.5 * (ox4 + ox3)
                    ox23 = 0.5 * (ox2 + ox3)

                    oy12 = 0.5 * (oy1 + oy2)
                    oy13 = 0.5 * (oy3 + oy1)
                    oy14 = 0.5 * (oy4 + oy1)
                    oy24 = 0.5 * (oy2 + oy4)
                    oy34 = 0.5 * (oy4 + oy3)
                    oy23 = 0.5 * (oy2 + oy3)

                    oz12 = 0.5 * (oz1 + oz2)
                    oz13 = 0.5 * (oz3 + oz1)
                    oz14 = 0.5 * (oz4 + oz1)
                    oz24 = 0.5 * (oz2 + oz4)
                    oz34 = 0.5 * (oz4 + oz3)
                    oz23 = 0.5 * (oz2 + oz3)

                    ' The face centroids average three corners, and the body centroid averages all
                    ' four. For corners (0,0,0), (4,0,0), (0,4,0) and (0,0,4), face 1–2–3 gives
                    ' (4/3, 4/3, 0) and the body centroid is (1,1,1).
                    ox123 = (ox1 + ox2 + ox3) / 3.0
                    ox124 = (ox1 + ox2 + ox4) / 3.0
                    ox134 = (ox1 + ox3 + ox4) / 3.0
                    ox234 = (ox2 + ox3 + ox4) / 3.0
                    oxc = (1.0 / 4.0) * (ox1 + ox2 + ox3 + ox4)

                    oy123 = (oy1 + oy2 + oy3) / 3.0
                    oy124 = (oy1 + oy2 + oy4) / 3.0
                    oy134 = (oy1 + oy3 + oy4) / 3.0
                    oy234 = (oy2 + oy3 + oy4) / 3.0
                    oyc = (1.0 / 4.0) * (oy1 + oy2 + oy3 + oy4)

                    oz123 = (oz1 + oz2 + oz3) / 3.0
                    oz124 = (oz1 + oz2 + oz4) / 3.0
                    oz134 = (oz1 + oz3 + oz4) / 3.0
                    oz234 = (oz2 + oz3 + oz4) / 3.0
                    ozc = (1.0 / 4.0) * (oz1 + oz2 + oz3 + oz4)

                    'Add new nodes
                    DupEndID = model.NNGESGlobal
                    ' Node order is +1 = mid(1,2), +2 = mid(2,3), +3 = mid(1,3), +4 = mid(1,4), +5
                    ' = mid(2,4), +6 = mid(3,4), +7 = face 124, +8 = face 234, +9 = face 134, +10
                    ' = face 123 and +11 = the body centroid. The hex slot tables below index this
                    ' order.
                    model.AddNode(ox12, oy12, oz12)
                    model.AddNode(ox23, oy23, oz23)
                    model.AddNode(ox13, oy13, oz13)
                    model.AddNode(ox14, oy14, oz14)
                    model.AddNode(ox24, oy24, oz24)
                    model.AddNode(ox34, oy34, oz34)

                    model.AddNode(ox124, oy124, oz124)
                    model.AddNode(ox234, oy234, oz234)
                    model.AddNode(ox134, oy134, oz134)
                    model.AddNode(ox123, oy123, oz123)

                    model.AddNode(oxc, oyc, ozc)

                    ' Four copies become elements DupStartID + 1 to + 4, one hex per tet corner.
                    model.AddDuplicateElement(ElemID)
                    model.AddDuplicateElement(ElemID)
                    model.AddDuplicateElement(ElemID)
                    model.AddDuplicateElement(ElemID)

                    model.ElementShape(DupStartID + 1) = ShapeType.HEX8
                    model.ElementShape(DupStartID + 2) = ShapeType.HEX8
                    model.ElementShape(DupStartID + 3) = ShapeType.HEX8
                    model.ElementShape(DupStartID + 4) = ShapeType.HEX8

                    ' The hex at corner i has bottom i, mid(1,2), face 123, mid(1,3) and top
                    ' mid(1,4), face 124, centroid, face 134. Each top slot lies above the bottom
                    ' slot four places earlier.
                    model.ElementNode(DupStartID + 1, 1) = i
                    model.ElementNode(DupStartID + 1, 2) = DupEndID + 1
                    model.ElementNode(DupStartID + 1, 3) = DupEndID + 10
                    model.ElementNode(DupStartID + 1, 4) = DupEndID + 3
                    model.ElementNode(DupStartID + 1, 5) = DupEndID + 4
                    model.ElementNode(DupStartID + 1, 6) = DupEndID + 7
                    model.ElementNode(DupStartID + 1, 7) = DupEndID + 11
                    model.ElementNode(DupStartID + 1, 8) = DupEndID + 9

                    ' The hex at corner k uses the three edge midpoints and three face centroids
                    ' around k, together with the body centroid. Because the centroid is shared,
                    ' all four hexes meet there.
                    model.ElementNode(DupStartID + 2, 1) = DupEndID + 3
                    model.ElementNode(DupStartID + 2, 2) = DupEndID + 10
                    model.ElementNode(DupStartID + 2, 3) = DupEndID + 2
                    model.ElementNode(DupStartID + 2, 4) = k
                    model.ElementNode(DupStartID + 2, 5) = DupEndID + 9
                    model.ElementNode(DupStartID + 2, 6) = DupEndID + 11
                    model.ElementNode(DupStartID + 2, 7) = DupEndID + 8
                    model.ElementNode(DupStartID + 2, 8) = DupEndID + 6

                    ' The hex at corner j is built on mid(1,2), j, mid(2,3) and face 123, topped
                    ' by face 124, mid(2,4), face 234 and the centroid.
                    model.ElementNode(DupStartID + 3, 1) = DupEndID + 1
                    model.ElementNode(DupStartID + 3, 2) = j
                    model.ElementNode(DupStartID + 3, 3) = DupEndID + 2
                    model.ElementNode(DupStartID + 3, 4) = DupEndID + 10
                    model.ElementNode(DupStartID + 3, 5) = DupEndID + 7
                    model.ElementNode(DupStartID + 3, 6) = DupEndID + 5
                    model.ElementNode(DupStartID + 3, 7) = DupEndID + 8
                    model.ElementNode(DupStartID + 3, 8) = DupEndID + 11

                    ' The hex at corner v2 has its corner in slot 5 and the tet corner's three
                    ' edge midpoints and face centroids around it.
                    model.ElementNode(DupStartID + 4, 1) = DupEndID + 4
                    model.ElementNode(DupStartID + 4, 2) = DupEndID + 7
                    model.ElementNode(DupStartID + 4, 3) = DupEndID + 11
                    model.ElementNode(DupStartID + 4, 4) = DupEndID + 9
                    model.ElementNode(DupStartID + 4, 5) = v2
                    model.ElementNode(DupStartID + 4, 6) = DupEndID + 5
                    model.ElementNode(DupStartID + 4, 7) = DupEndID + 8
                    model.ElementNode(DupStartID + 4, 8) = DupEndID + 6

                End If

                ' The HEX20 element keeps corners in slots 1 to 8. Midside slots 9 to 20 are
                ' marked.
                If oldShape = ShapeType.HEX20 Then

                    NodesToDelete(model.element(ElemID)(9)) = model.element(ElemID)(9)
                    NodesToDelete(model.element(ElemID)(10)) = model.element(ElemID)(10)
                    NodesToDelete(model.element(ElemID)(11)) = model.element(ElemID)(11)
                    NodesToDelete(model.element(ElemID)(12)) = model.element(ElemID)(12)
                    NodesToDelete(model.element(ElemID)(13)) = model.element(ElemID)(13)
                    NodesToDelete(model.element(ElemID)(14)) = model.element(ElemID)(14)
                    NodesToDelete(model.element(ElemID)(15)) = model.element(ElemID)(15)
                    NodesToDelete(model.element(ElemID)(16)) = model.element(ElemID)(16)
                    NodesToDelete(model.element(ElemID)(17)) = model.element(ElemID)(17)
                    NodesToDelete(model.element(ElemID)(18)) = model.element(ElemID)(18)
                    NodesToDelete(model.element(ElemID)(19)) = model.element(ElemID)(19)
                    NodesToDelete(model.element(ElemID)(20)) = model.element(ElemID)(20)

                    ' Slots 1 to 8 of the copy already hold the corners in the HEX8 order, so only
                    ' the shape changes.
                    model.AddDuplicateElement(ElemID)
                    model.ElementShape(DupStartID + 1) = ShapeType.HEX8

                End If

            Case ShapeType.HEX20

                ' HEX8 to HEX20 adds a midpoint on each of the 12 hex edges.
                If oldShape = ShapeType.HEX8 Then

                    i = model.element(ElemID)(1)
                    j = model.element(ElemID)(2)
                    k = model.element(ElemID)(3)
                    v2 = model.element(ElemID)(4)
                    v1 = model.element(ElemID)(5)
                    Dim v1B, v2B As Integer
                    v2B = model.element(ElemID)(6)
                    v1B = model.element(ElemID)(7)
                    Dim v2C As Integer
                    v2C = model.element(ElemID)(8)

                    Dim ox1ab, ox1ad, ox2bc, ox5ab, ox5ad, ox6bc, ox3bc, ox3cd, ox4ad, ox7bc, ox7cd, ox8ad As Double
                    Dim oy1ab, oy1ad, oy2bc, oy5ab, oy5ad, oy6bc, oy3bc, oy3cd, oy4ad, oy7bc, oy7cd, oy8ad As Double
                    Dim oz1ab, oz1ad, oz2bc, oz5ab, oz5ad, oz6bc, oz3bc, oz3cd, oz4ad, oz7bc, oz7cd, oz8ad As Double

                    'Add new nodes
                    ox1ab = 0.5 * (model(i, False) + model(j, False))
                    oy1ab = 0.5 * (model.YGlobal(i, False) + model.YGlobal(j, False))
                    oz1ab = 0.5 * (model.ZGlobal(i, False) + model.ZGlobal(j, False))

                    ox2bc = 0.5 * (model(k, False) + model(j, False))
                    oy2bc = 0.5 * (model.YGlobal(k, False) + model.YGlobal(j, False))
                    oz2bc = 0.5 * (model.ZGlobal(k, False) + model.ZGlobal(j, False))

                    ox3cd = 0.5 * (model(k, False) + model(v2, False))
                    oy3cd = 0.5 * (model.YGlobal(k, False) + model.YGlobal(v2, False))
                    oz3cd = 0.5 * (model.ZGlobal(k, False) + model.ZGlobal(v2, False))

                    ox4ad = 0.5 * (model(i, False) + model(v2, False))
                    oy4ad = 0.5 * (model.YGlobal(i, False) + model.YGlobal(v2, False))
                    oz4ad = 0.5 * (model.ZGlobal(i, False) + model.ZGlobal(v2, False))

                    ox5ad = 0.5 * (model(i, False) + model(v1, False))
                    oy5ad = 0.5 * (model.YGlobal(i, False) + model.YGlobal(v1, False))
                    oz5ad = 0.5 * (model.ZGlobal(i, False) + model.ZGlobal(v1, False))

                    ox6bc = 0.5 * (model(j, False) + model(v2B, False))
                    oy6bc = 0.5 * (model.YGlobal(j, False) + model.YGlobal(v2B, False))
                    oz6bc = 0.5 * (model.ZGlobal(j, False) + model.ZGlobal(v2B, False))

                    ox7cd = 0.5 * (model(k, False) + model(v1B, False))
                    oy7cd = 0.5 * (model.YGlobal(k, False) + model.YGlobal(v1B, False))
                    oz7cd = 0.5 * (model.ZGlobal(k, False) + model.ZGlobal(v1B, False))

                    ox8ad = 0.5 * (model(v2, False) + model(v2C, False))
                    oy8ad = 0.5 * (model.YGlobal(v2, False) + model.YGlobal(v2C, False))
                    oz8ad = 0.5 * (model.ZGlobal(v2, False) + model.ZGlobal(v2C, False))

                    ox3bc = 0.5 * (model(v2B, False) + model(v1, False))
                    oy3bc = 0.5 * (model.YGlobal(v2B, False) + model.YGlobal(v1, False))
                    oz3bc = 0.5 * (model.ZGlobal(v2B, False) + model.ZGlobal(v1, False))

                    ox5ab = 0.5 * (model(v2B, False) + model(v1B, False))
                    oy5ab = 0.5 * (model.YGlobal(v2B, False) + model.YGlobal(v1B, False))
                    oz5ab = 0.5 * (model.ZGlobal(v2B, False) + model.ZGlobal(v1B, False))

                    ox7bc = 0.5 * (model(v2C, False) + model(v1B, False))
                    oy7bc = 0.5 * (model.YGlobal(v2C, False) + model.YGlobal(v1B, False))
                    oz7bc = 0.5 * (model.ZGlobal(v2C, False) + model.ZGlobal(v1B, False))

                    ox1ad = 0.5 * (model(v2C, False) + model(v1, False))
                    oy1ad = 0.5 * (model.YGlobal(v2C, False) + model.YGlobal(v1, False))
                    oz1ad = 0.5 * (model.ZGlobal(v2C, False) + model.ZGlobal(v1, False))

                    ' The 12 nodes added next become DupEndID + 1 to + 12. That gives the four
                    ' bottom edges first, then the four vertical edges, then the four top edges.
                    DupEndID = model.NNGESGlobal

                    model.AddNode(ox1ab, oy1ab, oz1ab)
                    model.AddNode(ox2bc, oy2bc, oz2bc)
                    model.AddNode(ox3cd, oy3cd, oz3cd)
                    model.AddNode(ox4ad, oy4ad, oz4ad)
                    model.AddNode(ox5ad, oy5ad, oz5ad)
                    model.AddNode(ox6bc, oy6bc, oz6bc)
                    model.AddNode(ox7cd, oy7cd, oz7cd)
                    model.AddNode(ox8ad, oy8ad, oz8ad)
                    model.AddNode(ox3bc, oy3bc, oz3bc)
                    model.AddNode(ox5ab, oy5ab, oz5ab)
                    model.AddNode(ox7bc, oy7bc, oz7bc)
                    model.AddNode(ox1ad, oy1ad, oz1ad)

                    model.AddDuplicateElement(ElemID)

                    model.ElementShape(DupStartID + 1) = ShapeType.HEX20

                    ' The corners are written back into slots 1 to 8 in their original order,
                    ' matching the range the HEX20 to HEX8 branch keeps.
                    model.ElementNode(DupStartID + 1, 1) = i
                    model.ElementNode(DupStartID + 1, 2) = j
                    model.ElementNode(DupStartID + 1, 3) = k
                    model.ElementNode(DupStartID + 1, 4) = v2
                    model.ElementNode(DupStartID + 1, 5) = v1
                    model.ElementNode(DupStartID + 1, 6) = v2B
                    model.ElementNode(DupStartID + 1, 7) = v1B
                    model.ElementNode(DupStartID + 1, 8) = v2C

                    ' Slots 9 to 12 get the bottom edges, 13 to 16 the vertical edges, and 17 to
                    ' 20 the top edges. With a node count of 500 before AddNode, slot 9 is 501 and
                    ' slot 20 is 512.
                    model.ElementNode(DupStartID + 1, 9) = DupEndID + 1
                    model.ElementNode(DupStartID + 1, 10) = DupEndID + 2
                    model.ElementNode(DupStartID + 1, 11) = DupEndID + 3
                    model.ElementNode(DupStartID + 1, 12) = DupEndID + 4
                    model.ElementNode(DupStartID + 1, 13) = DupEndID + 5
                    model.ElementNode(DupStartID + 1, 14) = DupEndID + 6
                    model.ElementNode(DupStartID + 1, 15) = DupEndID + 7
                    model.ElementNode(DupStartID + 1, 16) = DupEndID + 8
                    model.ElementNode(DupStartID + 1, 17) = DupEndID + 9
                    model.ElementNode(DupStartID + 1, 18) = DupEndID + 10
                    model.ElementNode(DupStartID + 1, 19) = DupEndID + 11
                    model.ElementNode(DupStartID + 1, 20) = DupEndID + 12

                End If

                '-------------------------------------------------------------------------------------------

            Case Else

                ' Throws for any target shape without a case, before anything is added, so the
                ' model is left as it was.
                Throw New System.Exception("E581534")

        End Select

        ' No branch matched the old shape, so no replacement exists and the element is kept.
        If model.NEGESGlobal = DupStartID Then Exit Sub

        ' FaceList is replaced on every pass of the loop below by the list that
        ' ChangeShapeFaceList returns.
        Dim FaceList As New System.Collections.Generic.List(Of AFace)

        ' Each face of the old element is mapped to the faces of the new elements that cover it.
        ' ChangeShapeFaceList receives both shapes and DupStartID, so its result refers to the
        ' copies numbered from DupStartID + 1.
        For Each ff As Integer In model.element(ElemID).FaceIDs()

            ' A face that spans several new elements, such as one side of a hex split into tets,
            ' can map to more than one AFace. Each of those faces is processed below.
            FaceList = MeshTools.ChangeShapeFaceList(oldShape, NewShape, DupStartID, ff)

            For Each aface As AFace In FaceList

                'If Face in any named selection, add in Faces
                model.NamedSelections.IfHasFaceThenAddFace(New AFace(ElemID, ff), aface)
                ' Both selection sets are updated: the first call and this one each add the new
                ' face wherever the old face (ElemID, ff) is present. Both calls still need ElemID
                ' to exist, which is why the deletion comes after this loop.
                model.NamedSelections.IfHasFaceThenAddFaceCurrent(New AFace(ElemID, ff), aface, False)

            Next

        Next

        'Delete old element last to avoid removing Named Selections before they can be updated above.
        model.DeleteElement(ElemID)


        ' The loop runs after the old element is deleted, so that element's slots no longer count
        ' as a use of its dropped nodes. Because the list is sorted by ID, going from the last
        ' index down visits node IDs from highest to lowest. A marked node that another element
        ' still references, such as a midside node shared with a neighbour, passes the NodeInUse
        ' check and is kept.
        For i = NodesToDelete.Count - 1 To 0 Step -1
            If Not (model.NodeInUse(CInt(NodesToDelete.GetByIndex(i)))) Then
                model.DeleteNode(CInt(NodesToDelete.GetByIndex(i)))
            End If
        Next


    End Sub

End Class
