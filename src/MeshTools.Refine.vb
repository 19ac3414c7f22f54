Imports System.Collections.Generic
Imports Microsoft.Xna.Framework.Input
Imports System.Security
Partial Friend Class MeshTools

    'stencil of links for element node 1
    '   A
    '5* * 9 * 
    '*   *   *
    'D * * * B
    '*   *   *
    '7 * * * 11
    '  \ | / 
    '      *
    '      C
    '       \
    '        Nodes
    ' on faces
    '1 (1-3-5-7)
    '2 (1-3-4-2)
    '3 (1-2-6-5)
    '4 (2-4-8-6)
    '5 (5-6-10-9)
    '6 (7-8-12-11)
    'crosses A and B
    'meaning both links from 3 to second face
    'and 4 to first face

    Public Shared Sub Refine(ByVal model As ModelData, ByRef OrigElems As IEnumerable(Of Integer))
        'Using link matrix duplicate elements
        Dim Links As EquationsKuEqualsF = New EquationsKuEqualsF()
        ' Refine works in three passes. It adds nodes between node pairs, then appends copies of
        ' each element and relinks each copy's positions to original and new nodes, then deletes
        ' the originals. Only the pyramid cases assign a new shape, TET4 or TET10, to some of
        ' their copies. With an empty OrigElems, all three passes do nothing.
        Links.Initialize(model.NNGESGlobal, 1, 1)
        ' The matrix is built from ElementListForSolver as it stands before any copy is added.
        Links.AllocateMatrix(model.ElementListForSolver)
        'add 2nd order nodes when needed
        Dim enode As Integer
        ' First pass. For every element to be split, AddBetween is called for each segment whose
        ' midpoint some child will need. All of these calls finish before any copy is made,
        ' because the copies name those nodes by the same pairs. Links is created once and given
        ' to every call, so an edge shared by two elements in OrigElems goes into the same matrix
        ' from both sides.
        For Each e1 As Integer In OrigElems
            ' A shape with no case here gets no new nodes and, in the second pass, no copies. Such
            ' an element is still passed to DeleteElement at the end.
            Select Case model.element(e1).Shape
                ' A two-node line needs only the node between 1 and 2. Both halves made in the
                ' second pass name it as (1,2), so one call serves them both. The two ends plus
                ' this node are the three nodes the halves are built from.
                Case Is = ShapeType.LINE2
                    ' ====1------2====
                    AddBetween(model, e1, 1, 2, Links, 0)
                ' The copies below treat original node 2, not 3, as the point where the halves
                ' meet: the first half runs 1, (1,2), 2 and the second 2, (2,3), 3. So the two
                ' segments split here are 1-2 and 2-3, one for each half, and the two halves hold
                ' five distinct nodes between them.
                Case Is = ShapeType.LINE3
                    ' ====1---3---2===
                    AddBetween(model, e1, 1, 2, Links, 0)
                    AddBetween(model, e1, 2, 3, Links, 0)
                ' Each edge of the triangle gets one midpoint and nothing is added inside. Three
                ' corners plus these three midpoints are all the four copies below use. Each
                ' midpoint appears in two corner copies and in the middle copy, under the same
                ' pair name in all three.
                Case Is = ShapeType.TRI3
                    '              3
                    '
                    '       1------2
                    AddBetween(model, e1, 1, 2, Links, 0)
                    AddBetween(model, e1, 2, 3, Links, 0)
                    AddBetween(model, e1, 3, 1, Links, 0)
                ' The children take their corners at positions 1, 3 and 5 and fill 2, 4 and 6 with
                ' nodes added here; for the first child that is 1, (1,2), 2, (2,6), 6, (6,1). Read
                ' this way, original nodes 1, 3 and 5 are the parent's corners and 2, 4 and 6 lie
                ' between them.
                Case Is = ShapeType.TRI6
                    ' 1------2------3    
                    '  \      |    /
                    '     \   |  /
                    '         \| /
                    '          6
                    AddBetween(model, e1, 1, 2, Links, 0)
                    ' The nine pairs are exactly the edges of the four children below, whose
                    ' corners are original nodes 1-2-6, 2-3-4, 6-4-5 and 6-2-4. Each child takes
                    ' the nodes added on those three edges as its other three positions. 6
                    ' original nodes plus 9 new ones give 15.
                    AddBetween(model, e1, 2, 3, Links, 0)
                    ' (3,4), (4,5), (5,6) and (6,1) continue round the boundary. Together with
                    ' (1,2) and (2,3) they cut each of the six boundary segments once, which gives
                    ' two new nodes on every side of the parent triangle.
                    AddBetween(model, e1, 3, 4, Links, 0)
                    AddBetween(model, e1, 4, 5, Links, 0)
                    AddBetween(model, e1, 5, 6, Links, 0)
                    AddBetween(model, e1, 6, 1, Links, 0)
                    ' (6,2), (2,4) and (4,6) join the three mid-side nodes, so they are the edges
                    ' of the middle child 6-2-4. Each one is also an inner edge of one corner
                    ' child: 2-6 of the child at 1, 2-4 of the child at 3 and 4-6 of the child at
                    ' 5.
                    AddBetween(model, e1, 6, 2, Links, 0)
                    AddBetween(model, e1, 2, 4, Links, 0)
                    AddBetween(model, e1, 4, 6, Links, 0)
                ' The four edge pairs run 1-2, 2-3, 3-4 and 4-1 around the quadrilateral. The
                ' copies later ask for some of them in the other order, such as (2,1) in the
                ' second copy and (1,4) in the first.
                Case Is = ShapeType.QUAD4
                    '              
                    '       4-------3
                    '       | \     |
                    '       |   \   |
                    '       |     \ |
                    '       1-------2
                    '
                    AddBetween(model, e1, 1, 2, Links, 0)
                    AddBetween(model, e1, 2, 3, Links, 0)
                    AddBetween(model, e1, 3, 4, Links, 0)
                    AddBetween(model, e1, 4, 1, Links, 0)
                    'midface
                    enode = AddBetween(model, e1, 1, 3, Links, 0)
                    ' The second diagonal receives the node returned for the first, so the pairs
                    ' (1,3) and (2,4) name one face-centre node instead of two. A 0 in this
                    ' position passes no existing node. The QUAD4 copies reach the centre under
                    ' four names: (1,3), (2,4), (3,1) and (4,2). That gives 4 + 4 + 1 = 9 nodes
                    ' for the four children.
                    AddBetween(model, e1, 2, 4, Links, enode)
                ' The eight boundary pairs join neighbours in the order 1 to 8 and back to 1. Read
                ' with corners at 1, 3, 5 and 7, each new node sits halfway between a corner and
                ' an edge midpoint, so every edge of the parent ends up with three nodes between
                ' its corners.
                Case Is = ShapeType.QUAD8
                    '              3
                    '       4------6------2 
                    '       | \          |
                    '      8   \         5
                    '       |    \       |
                    '       1------7-----3
                    AddBetween(model, e1, 1, 2, Links, 0)
                    AddBetween(model, e1, 2, 3, Links, 0)
                    AddBetween(model, e1, 3, 4, Links, 0)
                    AddBetween(model, e1, 4, 5, Links, 0)
                    AddBetween(model, e1, 5, 6, Links, 0)
                    AddBetween(model, e1, 6, 7, Links, 0)
                    AddBetween(model, e1, 7, 8, Links, 0)
                    AddBetween(model, e1, 8, 1, Links, 0)
                    'midface
                    enode = AddBetween(model, e1, 1, 5, Links, 0)
                    ' Take corners 1, 3, 5, 7 and midpoints 2, 4, 6, 8 in the order of the edge
                    ' pairs above. Then 1-5 and 3-7 meet at the centre, and each later pair meets
                    ' halfway between the centre and one edge midpoint. With 1 at (0,0), 3 at
                    ' (1,0), 5 at (1,1) and 7 at (0,1), both 1-4 and 3-8 have their midpoint at
                    ' (0.5, 0.25). Those four points are the midpoints of the inner edges of the
                    ' four children. That gives 8 + 8 + 1 + 4 = 21 nodes.
                    AddBetween(model, e1, 3, 7, Links, enode)
                    ' (1,6) and (2,7) meet at (0.25, 0.5) under the placement above, since 6 sits
                    ' at (0.5, 1) and 2 at (0.5, 0). That point is halfway between the centre and
                    ' node 8 at (0, 0.5). The first copy uses it as (1,6) and the fourth as (7,2).
                    enode = AddBetween(model, e1, 1, 6, Links, 0)
                    AddBetween(model, e1, 2, 7, Links, enode)
                    ' The first copy takes this node as (1,4) at its position 4 and the second
                    ' copy takes it as (3,8) at its position 8. Both name the midpoint of the
                    ' inner edge from node 2 to the centre, which the two children share, so
                    ' passing enode gives that edge one node instead of two.
                    enode = AddBetween(model, e1, 1, 4, Links, 0)
                    AddBetween(model, e1, 3, 8, Links, enode)
                    ' (3,6) and (5,2) meet at (0.75, 0.5), halfway between the centre and node 4
                    ' at (1, 0.5). The second copy reaches this node as (3,6) and the third as
                    ' (5,2), so the inner edge those two children share also gets a single
                    ' midpoint.
                    enode = AddBetween(model, e1, 3, 6, Links, 0)
                    AddBetween(model, e1, 5, 2, Links, enode)
                    ' (5,8) and (7,4) meet at (0.5, 0.75), halfway between the centre and node 6
                    ' at (0.5, 1). The third copy names it (5,8) and the fourth (7,4). With this
                    ' pair each of the four inner edges has one midpoint, shared by the two
                    ' children beside it.
                    enode = AddBetween(model, e1, 5, 8, Links, 0)
                    AddBetween(model, e1, 7, 4, Links, enode)
                ' In the copies, nodes 2, 4, 6 and 8 act as edge midpoints and 9 as the centre;
                ' the first child has its corners at 1, 2, 9 and 8. Each inner edge of a child
                ' runs from 9 to one of 2, 4, 6 and 8, and is split by the matching pair with 9
                ' below.
                Case Is = ShapeType.QUAD9
                    '              3
                    '       4------6------2 
                    '       | \          |
                    '      8   \         5
                    '       |  9 \       |
                    '       1------7-----3
                    AddBetween(model, e1, 1, 2, Links, 0)
                    AddBetween(model, e1, 2, 3, Links, 0)
                    AddBetween(model, e1, 3, 4, Links, 0)
                    AddBetween(model, e1, 4, 5, Links, 0)
                    AddBetween(model, e1, 5, 6, Links, 0)
                    AddBetween(model, e1, 6, 7, Links, 0)
                    AddBetween(model, e1, 7, 8, Links, 0)
                    AddBetween(model, e1, 8, 1, Links, 0)
                    'midface
                    AddBetween(model, e1, 2, 9, Links, 0)
                    ' Node 9 already exists in QUAD9, so the eight segments to it are split like
                    ' edges and need no shared enode. The children use 9 itself as a corner. 9 + 8
                    ' + 8 = 25 nodes, a 5 x 5 grid.
                    AddBetween(model, e1, 4, 9, Links, 0)
                    AddBetween(model, e1, 6, 9, Links, 0)
                    AddBetween(model, e1, 8, 9, Links, 0)
                    ' The pairs from corners 1, 3, 5 and 7 to node 9 are not edges of any child.
                    ' Each new node becomes position 9, the centre, of the child that keeps that
                    ' corner: (1,9) for the first copy, (3,9) for the second, (5,9) for the third
                    ' and (7,9) for the fourth.
                    AddBetween(model, e1, 1, 9, Links, 0)
                    AddBetween(model, e1, 3, 9, Links, 0)
                    AddBetween(model, e1, 5, 9, Links, 0)
                    AddBetween(model, e1, 7, 9, Links, 0)
                ' A tetrahedron split at its edge midpoints needs no face or body node. The six
                ' edge midpoints and the four corners make ten nodes, and the eight copies below
                ' use nothing else.
                Case Is = ShapeType.TET4
                    '            3
                    '          /|\
                    '         / | \
                    '        /  |  \
                    '       1---|---2
                    '        \  |  /
                    '         \ | /
                    '          \|/
                    '           4
                    AddBetween(model, e1, 1, 2, Links, 0)
                    AddBetween(model, e1, 2, 3, Links, 0)
                    AddBetween(model, e1, 3, 1, Links, 0)
                    ' The first three pairs are the edges of face 1-2-3; these three join each of
                    ' its corners to node 4.
                    AddBetween(model, e1, 1, 4, Links, 0)
                    AddBetween(model, e1, 2, 4, Links, 0)
                    AddBetween(model, e1, 3, 4, Links, 0)
                ' Here the original nodes 5 to 10 become corners of the children, so the pairs
                ' split the children's edges rather than the parent's. Where each midpoint lies
                ' follows from the blocks: 5 belongs to the children at 1 and 2, so it lies on
                ' 1-2, and likewise 7 on 1-3, 8 on 1-4, 6 on 2-3, 9 on 2-4 and 10 on 3-4.
                Case Is = ShapeType.TET10
                    '             3
                    '           /|\
                    '          / | \
                    '         /  |  \
                    '        7   |   6
                    '       / 10-+    \
                    '      /    8  9   \
                    '     /             \
                    '    1-------5-------2
                    AddBetween(model, e1, 1, 5, Links, 0)
                    ' The segments come in blocks of six, each block being the edges of one corner
                    ' child: around 1 they are 1, 5, 7, 8, around 2 they are 2, 5, 6, 9, around 3
                    ' they are 3, 6, 7, 10, and around 4 they are 4, 8, 9, 10.
                    AddBetween(model, e1, 5, 7, Links, 0)
                    AddBetween(model, e1, 7, 1, Links, 0)
                    AddBetween(model, e1, 1, 8, Links, 0)
                    AddBetween(model, e1, 5, 8, Links, 0)
                    AddBetween(model, e1, 7, 8, Links, 0)
                    ' The second block serves the corner child at 2, made of 2, 5, 6 and 9. The
                    ' copy for this child names these segments in the same order as here, for
                    ' example (5,2) and (6,5).
                    AddBetween(model, e1, 2, 6, Links, 0)
                    AddBetween(model, e1, 6, 5, Links, 0)
                    AddBetween(model, e1, 5, 2, Links, 0)
                    AddBetween(model, e1, 2, 9, Links, 0)
                    AddBetween(model, e1, 6, 9, Links, 0)
                    AddBetween(model, e1, 5, 9, Links, 0)
                    ' The third block serves the corner child at 3, made of 3, 6, 7 and 10. Its
                    ' copy lists them as 7, 6, 3, 10, so 3 keeps position 3 as in the parent.
                    AddBetween(model, e1, 3, 7, Links, 0)
                    AddBetween(model, e1, 7, 6, Links, 0)
                    AddBetween(model, e1, 6, 3, Links, 0)
                    AddBetween(model, e1, 3, 10, Links, 0)
                    AddBetween(model, e1, 7, 10, Links, 0)
                    AddBetween(model, e1, 6, 10, Links, 0)
                    ' The fourth block begins here with the three segments among 8, 9 and 10, the
                    ' face of the child at 4 that lies inside the parent. The three pairs after it
                    ' join each of those nodes to 4.
                    AddBetween(model, e1, 8, 9, Links, 0)
                    AddBetween(model, e1, 9, 10, Links, 0)
                    AddBetween(model, e1, 10, 8, Links, 0)
                    AddBetween(model, e1, 8, 4, Links, 0)
                    AddBetween(model, e1, 9, 4, Links, 0)
                    AddBetween(model, e1, 10, 4, Links, 0)
                    ' This is the only segment that is not an edge of one of the four corner
                    ' children built below. Every one of the four inner children contains both 5
                    ' and 10, so this is the line the inner octahedron is cut along. 10 original
                    ' nodes plus these 25 give 35, the number of points when every edge of a
                    ' tetrahedron is cut into four equal parts.
                    AddBetween(model, e1, 5, 10, Links, 0)
                ' The square base and the four slanted edges give eight pairs. With the base
                ' centre added below, the ten copies are built from 5 corners, 8 edge midpoints
                ' and 1 centre, 14 nodes in all.
                Case Is = ShapeType.PYR5
                    '          5
                    '         /|\
                    '        / | \
                    '       /  |  \
                    '      /  _3_  \
                    '     / _/   \_ \
                    '    1-/-------\-2
                    AddBetween(model, e1, 1, 2, Links, 0)
                    ' The base pairs run 1-2, 2-3, 3-4 and 4-1, so the base is the square 1-2-3-4
                    ' and its diagonals, used for the centre below, are 1-3 and 2-4.
                    AddBetween(model, e1, 2, 3, Links, 0)
                    AddBetween(model, e1, 3, 4, Links, 0)
                    AddBetween(model, e1, 4, 1, Links, 0)
                    ' These four pairs split the slanted edges. Their new nodes are corners of two
                    ' copies: the small pyramid under apex 5 uses them as its base, and the
                    ' inverted pyramid below it uses them in the reverse order.
                    AddBetween(model, e1, 1, 5, Links, 0)
                    AddBetween(model, e1, 2, 5, Links, 0)
                    AddBetween(model, e1, 3, 5, Links, 0)
                    AddBetween(model, e1, 4, 5, Links, 0)
                    'midface
                    enode = AddBetween(model, e1, 1, 3, Links, 0)
                    ' Only the square base gets a centre, and the copies refer to it as (2,4).
                    AddBetween(model, e1, 2, 4, Links, enode)
                ' Unlike PYR5, the corners of the children include the original mid-side nodes 6
                ' to 13, so each pair here joins two nodes that are corners of some child, such as
                ' 1-6 and 6-10, which are edges of the first copy below.
                Case Is = ShapeType.PYR13
                    'element 1
                    AddBetween(model, e1, 1, 6, Links, 0)
                    ' If 6 to 9 sit halfway along base edges 1-2, 2-3, 3-4 and 4-1, with 1 at
                    ' (0,0), 2 at (1,0), 3 at (1,1) and 4 at (0,1), then 1-7 and 2-9 both have
                    ' their midpoint at (0.5, 0.25), halfway between 6 and the base centre. The
                    ' first copy uses this node at position 7 as (1,7), and the second at position
                    ' 9 as (2,9).
                    enode = AddBetween(model, e1, 1, 7, Links, 0)
                    AddBetween(model, e1, 2, 9, Links, enode)
                    ' Under the same placement (4,6) and (1,8) meet at (0.25, 0.5), halfway
                    ' between the base centre and 9. The first copy takes it at position 8 as
                    ' (1,8), and the fourth copy at position 6 as (4,6).
                    enode = AddBetween(model, e1, 4, 6, Links, 0)
                    AddBetween(model, e1, 1, 8, Links, enode)
                    ' 1-9, 1-10 and 6-10 are edges of the first copy: corner 1 to its base
                    ' neighbour 9, corner 1 up to 10, and 6 across to 10. Their nodes land at
                    ' positions 9, 10 and 11 of that copy.
                    AddBetween(model, e1, 1, 9, Links, 0)
                    AddBetween(model, e1, 1, 10, Links, 0)
                    AddBetween(model, e1, 6, 10, Links, 0)
                    'element 1 5
                    AddBetween(model, e1, 1, 12, Links, 0)
                    ' (1,12) and (9,10) fill the first copy's positions 12 and 13. (1,12) also
                    ' appears in the inverted copy at position 13 and in the first tetrahedron at
                    ' position 8; all three copies have 10 and the base centre as corners. If 10
                    ' and 12 sit halfway along 1-5 and 3-5, with 5 at (0.5, 0.5, h), the midpoint
                    ' of 1 and 12 is (0.375, 0.375, h/4), which is also the midpoint of 10 and the
                    ' base centre.
                    AddBetween(model, e1, 9, 10, Links, 0)
                    'element 2
                    AddBetween(model, e1, 2, 7, Links, 0)
                    ' (2,8) and (3,6) meet at (0.75, 0.5) under the same placement, halfway
                    ' between the base centre and 7. The second copy takes it at position 8 as
                    ' (2,8) and the third at position 6 as (3,6), so their shared inner edge from
                    ' 7 to the centre has one midpoint.
                    enode = AddBetween(model, e1, 2, 8, Links, 0)
                    AddBetween(model, e1, 3, 6, Links, enode)
                    ' The pair (1,7) with (2,9) was already requested under element 1. Likewise
                    ' (4,6)/(1,8), (2,8)/(3,6) and (3,9)/(4,7) are requested again further down.
                    ' Each repeat again hands the second pair the node returned for the first.
                    enode = AddBetween(model, e1, 1, 7, Links, 0)
                    'element 2 9
                    AddBetween(model, e1, 2, 9, Links, enode)
                    'element 2 5
                    AddBetween(model, e1, 2, 6, Links, 0)
                    ' 2-11, 7-11 and then 2-13 are positions 11, 12 and 13 of the second copy,
                    ' whose corners are 6, 2, 7, the base centre and 11. The 6-11 segment
                    ' requested a little further on is its position 10.
                    AddBetween(model, e1, 2, 11, Links, 0)
                    AddBetween(model, e1, 7, 11, Links, 0)
                    AddBetween(model, e1, 2, 13, Links, 0)
                    'element 11
                    AddBetween(model, e1, 6, 11, Links, 0)
                    'element 3
                    AddBetween(model, e1, 3, 8, Links, 0)
                    ' (3,9) and (4,7) meet at (0.5, 0.75), halfway between the base centre and 8.
                    ' The third copy takes it at position 9 as (3,9) and the fourth at position 7
                    ' as (4,7); the tetrahedron at base edge 3-4 uses it too, as (4,7).
                    enode = AddBetween(model, e1, 3, 9, Links, 0)
                    AddBetween(model, e1, 4, 7, Links, enode)
                    enode = AddBetween(model, e1, 2, 8, Links, 0)
                    'element 3 4
                    AddBetween(model, e1, 3, 6, Links, enode)
                    'element 3 5
                    AddBetween(model, e1, 3, 7, Links, 0)
                    ' 3-12, 8-12, 3-10 and then 7-12 are positions 12, 13, 10 and 11 of the third
                    ' copy, whose corners are the base centre, 7, 3, 8 and 12.
                    AddBetween(model, e1, 3, 12, Links, 0)
                    AddBetween(model, e1, 8, 12, Links, 0)
                    AddBetween(model, e1, 3, 10, Links, 0)
                    'element 12
                    AddBetween(model, e1, 7, 12, Links, 0)
                    'element 4
                    AddBetween(model, e1, 4, 9, Links, 0)
                    enode = AddBetween(model, e1, 4, 6, Links, 0)
                    AddBetween(model, e1, 1, 8, Links, enode)
                    enode = AddBetween(model, e1, 3, 9, Links, 0)
                    AddBetween(model, e1, 4, 7, Links, enode)
                    ' 4-8 and the earlier 4-9 are the base segments next to corner 4 and become
                    ' positions 8 and 9 of the fourth copy. Its corners are 9, the base centre, 8,
                    ' 4 and 13, and it takes 4-13, 9-13, 4-11 and 8-13 at positions 13, 10, 11 and
                    ' 12.
                    AddBetween(model, e1, 4, 8, Links, 0)
                    'element 4 5
                    AddBetween(model, e1, 4, 13, Links, 0)
                    AddBetween(model, e1, 9, 13, Links, 0)
                    AddBetween(model, e1, 4, 11, Links, 0)
                    'element 13
                    AddBetween(model, e1, 8, 13, Links, 0)
                    'element 5
                    AddBetween(model, e1, 10, 11, Links, 0)
                    ' The ring 10-11-12-13 joins the midpoints of the slanted edges. These four
                    ' pairs are the base edges of the apex copy, at its positions 6 to 9, and the
                    ' inverted copy names the same four nodes as (13,12), (12,11), (11,10) and
                    ' (10,13).
                    AddBetween(model, e1, 11, 12, Links, 0)
                    AddBetween(model, e1, 12, 13, Links, 0)
                    AddBetween(model, e1, 13, 10, Links, 0)
                    'centerface
                    AddBetween(model, e1, 10, 5, Links, 0)
                    ' With 10 to 5 just above, these pairs split the upper halves of the slanted
                    ' edges and fill positions 10 to 13 of the apex copy, whose corners are 10 to
                    ' 13 with 5 on top.
                    AddBetween(model, e1, 11, 5, Links, 0)
                    AddBetween(model, e1, 12, 5, Links, 0)
                    AddBetween(model, e1, 13, 5, Links, 0)
                    'midface
                    enode = AddBetween(model, e1, 1, 3, Links, 0)
                    ' The PYR13 copies name this centre (2,4) and never (1,3). All four corner
                    ' copies, the inverted copy and all four tetrahedra have it among their
                    ' corners; the apex copy is the one that does not.
                    AddBetween(model, e1, 2, 4, Links, enode)
                ' Nine edges: three on the triangle 1-2-3, three on 4-5-6 and the three uprights
                ' 1-4, 2-5 and 3-6. The copies name several of them in the other order, such as
                ' (4,1) and (5,2) in the copies that keep 4 and 5.
                Case Is = ShapeType.WEDGE6
                    '                  3
                    '                /   \
                    '              / |   | \
                    '             /  4---5  \
                    '            /  /     \  \
                    '           / /         \ \
                    '         1--------------2
                    AddBetween(model, e1, 1, 2, Links, 0)
                    AddBetween(model, e1, 2, 3, Links, 0)
                    AddBetween(model, e1, 3, 1, Links, 0)
                    AddBetween(model, e1, 4, 5, Links, 0)
                    AddBetween(model, e1, 5, 6, Links, 0)
                    AddBetween(model, e1, 6, 4, Links, 0)
                    ' Because the uprights pair 1 with 4, 2 with 5 and 3 with 6, the quadrilateral
                    ' sides are 1-2-5-4, 2-3-6-5 and 3-1-4-6, and the crossing pairs below are
                    ' their diagonals.
                    AddBetween(model, e1, 1, 4, Links, 0)
                    AddBetween(model, e1, 2, 5, Links, 0)
                    AddBetween(model, e1, 3, 6, Links, 0)
                    'midface
                    enode = AddBetween(model, e1, 1, 5, Links, 0)
                    ' Each of the three quadrilateral sides gets one centre from its two
                    ' diagonals: 1-5/2-4, 2-6/3-5 and 3-4/1-6. The triangles need none, so the
                    ' copies are built from 6 corners, 9 edge midpoints and 3 side centres.
                    AddBetween(model, e1, 2, 4, Links, enode)
                    enode = AddBetween(model, e1, 2, 6, Links, 0)
                    AddBetween(model, e1, 3, 5, Links, enode)
                    enode = AddBetween(model, e1, 3, 4, Links, 0)
                    AddBetween(model, e1, 1, 6, Links, enode)
                ' Each original edge already has its middle node, so it is split on both sides of
                ' it: 1-7-2, 2-8-3 and 3-9-1 on triangle 1-2-3, 4-13-5, 5-14-6 and 6-15-4 on
                ' triangle 4-5-6, and the uprights 1-10-4, 2-11-5 and 3-12-6. That is 18 plain
                ' splits before the crossing pairs.
                Case Is = ShapeType.WEDGE15
                    '                       3
                    '                     /   \
                    '                    13    12  
                    '                   /       \
                    '                  /      9  \
                    '                 /  10/  \11 \
                    '                1 __---*---__ 2
                    '                 \ 7  /8   \  /
                    '                  \  /       \/
                    '                   4----14-----5
                    '                    \    |    /
                    '                     15  |  /
                    '                       \ | /   
                    '                         6
                    AddBetween(model, e1, 1, 7, Links, 0)
                    AddBetween(model, e1, 7, 2, Links, 0)
                    AddBetween(model, e1, 2, 8, Links, 0)
                    AddBetween(model, e1, 8, 3, Links, 0)
                    AddBetween(model, e1, 3, 9, Links, 0)
                    AddBetween(model, e1, 9, 1, Links, 0)
                    AddBetween(model, e1, 4, 13, Links, 0)
                    AddBetween(model, e1, 13, 5, Links, 0)
                    AddBetween(model, e1, 5, 14, Links, 0)
                    AddBetween(model, e1, 14, 6, Links, 0)
                    AddBetween(model, e1, 6, 15, Links, 0)
                    AddBetween(model, e1, 15, 4, Links, 0)
                    AddBetween(model, e1, 1, 10, Links, 0)
                    AddBetween(model, e1, 10, 4, Links, 0)
                    AddBetween(model, e1, 2, 11, Links, 0)
                    AddBetween(model, e1, 11, 5, Links, 0)
                    AddBetween(model, e1, 3, 12, Links, 0)
                    AddBetween(model, e1, 12, 6, Links, 0)
                    'midface
                    enode = AddBetween(model, e1, 7, 3, Links, 0)
                    ' The two triangles get their mid-face nodes from three crossing pairs each,
                    ' passed along as enode. With 7, 8 and 9 halfway along 1-2, 2-3 and 3-1, the
                    ' midpoints of 7-3 and of 8-9 both lie at (P1 + P2 + 2 P3) / 4. So the two
                    ' pairs name one point, and the same holds for the other two pairs.
                    AddBetween(model, e1, 8, 9, Links, enode)
                    ' (8,1) and (7,9) meet at (2 P1 + P2 + P3) / 4, the second of the three
                    ' mid-face nodes on triangle 1-2-3. The third, from (9,2) and (7,8) just
                    ' below, lies at (P1 + 2 P2 + P3) / 4. So each of the three sits halfway
                    ' between a corner and the midpoint of the opposite edge.
                    enode = AddBetween(model, e1, 8, 1, Links, 0)
                    AddBetween(model, e1, 7, 9, Links, enode)
                    enode = AddBetween(model, e1, 9, 2, Links, 0)
                    AddBetween(model, e1, 7, 8, Links, enode)
                    ' The triangle 4-5-6 repeats that pattern with 4, 5, 6 in place of 1, 2, 3 and
                    ' 13, 14, 15 in place of 7, 8, 9: (13,6) goes with (14,15), (14,4) with
                    ' (13,15) and (15,5) with (13,14).
                    enode = AddBetween(model, e1, 13, 6, Links, 0)
                    AddBetween(model, e1, 14, 15, Links, enode)
                    enode = AddBetween(model, e1, 14, 4, Links, 0)
                    AddBetween(model, e1, 13, 15, Links, enode)
                    enode = AddBetween(model, e1, 15, 5, Links, 0)
                    AddBetween(model, e1, 13, 14, Links, enode)
                    ' The three quadrilateral sides get five crossing pairs each: one pair for the
                    ' centre and four for points between the centre and the side's edge nodes. The
                    ' last three groups cross inside the wedge; 1-14 and 4-8 both have their
                    ' midpoint at P1/2 + (P2 + P3)/4 + h/2 when the top lies h above the bottom.
                    enode = AddBetween(model, e1, 1, 5, Links, 0)
                    ' Laid flat as 1 at (0,0), 2 at (1,0), 4 at (0,1) and 5 at (1,1), side 1-2-5-4
                    ' gets its centre at (0.5, 0.5) from this pair. The next four groups,
                    ' (1,11)/(2,10), (1,13)/(4,7), (4,11)/(5,10) and (5,7)/(2,13), meet at (0.5,
                    ' 0.25), (0.25, 0.5), (0.5, 0.75) and (0.75, 0.5), halfway from the centre to
                    ' 7, 10, 13 and 11.
                    AddBetween(model, e1, 2, 4, Links, enode)
                    enode = AddBetween(model, e1, 1, 11, Links, 0)
                    AddBetween(model, e1, 2, 10, Links, enode)
                    enode = AddBetween(model, e1, 1, 13, Links, 0)
                    AddBetween(model, e1, 4, 7, Links, enode)
                    enode = AddBetween(model, e1, 4, 11, Links, 0)
                    AddBetween(model, e1, 5, 10, Links, enode)
                    enode = AddBetween(model, e1, 5, 7, Links, 0)
                    AddBetween(model, e1, 2, 13, Links, enode)
                    ' Side 2-3-6-5 starts here with its centre. The four groups after it are those
                    ' of side 1-2-5-4 with every node moved on by one: 1 to 2, 2 to 3, 4 to 5, 5
                    ' to 6, 7 to 8, 10 to 11, 11 to 12 and 13 to 14.
                    enode = AddBetween(model, e1, 2, 6, Links, 0)
                    AddBetween(model, e1, 3, 5, Links, enode)
                    enode = AddBetween(model, e1, 2, 12, Links, 0)
                    AddBetween(model, e1, 3, 11, Links, enode)
                    enode = AddBetween(model, e1, 2, 14, Links, 0)
                    AddBetween(model, e1, 5, 8, Links, enode)
                    enode = AddBetween(model, e1, 5, 12, Links, 0)
                    AddBetween(model, e1, 6, 11, Links, enode)
                    enode = AddBetween(model, e1, 6, 8, Links, 0)
                    AddBetween(model, e1, 3, 14, Links, enode)
                    ' Side 3-1-4-6 starts here, and its four groups come from those of side
                    ' 2-3-6-5 by the same kind of shift: 2 to 3, 3 to 1, 5 to 6, 6 to 4, 8 to 9,
                    ' 11 to 12, 12 to 10 and 14 to 15.
                    enode = AddBetween(model, e1, 3, 4, Links, 0)
                    AddBetween(model, e1, 1, 6, Links, enode)
                    enode = AddBetween(model, e1, 3, 10, Links, 0)
                    AddBetween(model, e1, 1, 12, Links, enode)
                    enode = AddBetween(model, e1, 3, 15, Links, 0)
                    AddBetween(model, e1, 6, 9, Links, enode)
                    enode = AddBetween(model, e1, 6, 10, Links, 0)
                    AddBetween(model, e1, 4, 12, Links, enode)
                    enode = AddBetween(model, e1, 4, 9, Links, 0)
                    AddBetween(model, e1, 1, 15, Links, enode)
                    ' Each of these three pairs joins a corner to the mid-edge node opposite it on
                    ' the other triangle: 1 to 14, 2 to 15 and 3 to 13. Their nodes are positions
                    ' 15, 13 and 14 of the lower middle copy and positions 9, 7 and 8 of the upper
                    ' one.
                    enode = AddBetween(model, e1, 1, 14, Links, 0)
                    AddBetween(model, e1, 4, 8, Links, enode)
                    enode = AddBetween(model, e1, 2, 15, Links, 0)
                    AddBetween(model, e1, 5, 9, Links, enode)
                    enode = AddBetween(model, e1, 3, 13, Links, 0)
                    AddBetween(model, e1, 6, 7, Links, enode)
                ' Twelve edges are split first: four round face 1-2-3-4, four round face 5-6-7-8
                ' and the four edges joining them. HEX8 has no node on them, so each gets one
                ' plain midpoint.
                Case Is = ShapeType.HEX8
                    '                 4------------3
                    '                 |\           |
                    '                 | \          |
                    '                 |  \         |
                    '                 |   \        |
                    '                 |    \       |
                    '                 |     8----------7 
                    '                 |     |      |   |
                    '                 |     |      |   |
                    '                 1-----|------2   |
                    '                  \    |       \  | 
                    '                   \   |        \ | 
                    '                    \  |         \| 
                    '                      5------------6
                    'face 1
                    AddBetween(model, e1, 1, 2, Links, 0)
                    AddBetween(model, e1, 2, 3, Links, 0)
                    AddBetween(model, e1, 3, 4, Links, 0)
                    AddBetween(model, e1, 4, 1, Links, 0)
                    'face 6
                    AddBetween(model, e1, 5, 6, Links, 0)
                    AddBetween(model, e1, 6, 7, Links, 0)
                    AddBetween(model, e1, 7, 8, Links, 0)
                    AddBetween(model, e1, 8, 5, Links, 0)
                    'sides:
                    AddBetween(model, e1, 1, 5, Links, 0)
                    ' The joining edges pair 1-5, 2-6, 3-7 and 4-8, so the side faces are 1-2-6-5,
                    ' 2-3-7-6, 3-4-8-7 and 4-1-5-8. The diagonal pairs below take those faces in
                    ' that order.
                    AddBetween(model, e1, 2, 6, Links, 0)
                    AddBetween(model, e1, 3, 7, Links, 0)
                    AddBetween(model, e1, 4, 8, Links, 0)
                    'midside faces:
                    enode = AddBetween(model, e1, 1, 6, Links, 0)
                    AddBetween(model, e1, 2, 5, Links, enode)
                    enode = AddBetween(model, e1, 2, 7, Links, 0)
                    AddBetween(model, e1, 3, 6, Links, enode)
                    enode = AddBetween(model, e1, 3, 8, Links, 0)
                    AddBetween(model, e1, 4, 7, Links, enode)
                    enode = AddBetween(model, e1, 4, 5, Links, 0)
                    AddBetween(model, e1, 1, 8, Links, enode)
                    ' 1-3/2-4 and 5-7/6-8 give the centres of the end faces 1-2-3-4 and 5-6-7-8,
                    ' which makes six face centres in all.
                    enode = AddBetween(model, e1, 1, 3, Links, 0)
                    AddBetween(model, e1, 2, 4, Links, enode)
                    enode = AddBetween(model, e1, 5, 7, Links, 0)
                    AddBetween(model, e1, 6, 8, Links, enode)
                    ' The four body diagonals share one node, the centre. 8 corners, 12 edge
                    ' midpoints, 6 face centres and this node give 8 + 12 + 6 + 1 = 27 nodes, from
                    ' which the eight children below are formed.
                    enode = AddBetween(model, e1, 1, 7, Links, 0)
                    ' Passing the same enode three times turns all four body diagonals into one
                    ' node. Each copy below reaches it from its own corner, so the copy at 5 asks
                    ' for (5,3) and the copy at 8 for (8,2).
                    AddBetween(model, e1, 2, 8, Links, enode)
                    AddBetween(model, e1, 3, 5, Links, enode)
                    AddBetween(model, e1, 4, 6, Links, enode)
                Case Is = ShapeType.HEX20
                    ' Nodes 9 to 20 are linked in as the middles of the twelve edges, so each edge
                    ' is split twice, once on each side of its existing middle node.
                    AddBetween(model, e1, 1, 9, Links, 0)
                    ' The segments go round face 1-2-3-4 through 9 to 12, round face 5-6-7-8
                    ' through 17 to 20, and along the joining edges through 13 to 16: 24 plain
                    ' splits. So 9 lies on 1-2, 13 on 1-5 and 17 on 5-6.
                    AddBetween(model, e1, 9, 2, Links, 0)
                    AddBetween(model, e1, 2, 10, Links, 0)
                    AddBetween(model, e1, 10, 3, Links, 0)
                    AddBetween(model, e1, 3, 11, Links, 0)
                    AddBetween(model, e1, 11, 4, Links, 0)
                    AddBetween(model, e1, 4, 12, Links, 0)
                    AddBetween(model, e1, 12, 1, Links, 0)
                    AddBetween(model, e1, 5, 17, Links, 0)
                    AddBetween(model, e1, 17, 6, Links, 0)
                    AddBetween(model, e1, 6, 18, Links, 0)
                    AddBetween(model, e1, 18, 7, Links, 0)
                    AddBetween(model, e1, 7, 19, Links, 0)
                    AddBetween(model, e1, 19, 8, Links, 0)
                    AddBetween(model, e1, 8, 20, Links, 0)
                    AddBetween(model, e1, 20, 5, Links, 0)
                    AddBetween(model, e1, 1, 13, Links, 0)
                    AddBetween(model, e1, 13, 5, Links, 0)
                    AddBetween(model, e1, 2, 14, Links, 0)
                    AddBetween(model, e1, 14, 6, Links, 0)
                    AddBetween(model, e1, 3, 15, Links, 0)
                    AddBetween(model, e1, 15, 7, Links, 0)
                    AddBetween(model, e1, 4, 16, Links, 0)
                    AddBetween(model, e1, 16, 8, Links, 0)
                    'midface
                    enode = AddBetween(model, e1, 1, 3, Links, 0)
                    AddBetween(model, e1, 2, 4, Links, enode)
                    ' Four more pairs per face meet halfway between the face centre and an edge
                    ' node. With 1 at (0,0), 2 at (1,0), 10 halfway along 2-3 and 12 halfway along
                    ' 4-1, both 1-10 and 2-12 have their midpoint at (0.5, 0.25). The same
                    ' five-pair pattern repeats for each of the six faces, giving 30 face nodes.
                    enode = AddBetween(model, e1, 1, 10, Links, 0)
                    AddBetween(model, e1, 2, 12, Links, enode)
                    ' With 1 at (0,0), 2 at (1,0), 3 at (1,1) and 4 at (0,1), 11 sits at (0.5, 1)
                    ' and 9 at (0.5, 0). Then 2-11 and 3-9 both have their midpoint at (0.75,
                    ' 0.5), halfway between the face centre and 10 at (1, 0.5).
                    enode = AddBetween(model, e1, 2, 11, Links, 0)
                    AddBetween(model, e1, 3, 9, Links, enode)
                    ' Under the same layout 3-12 and 4-10 meet at (0.5, 0.75), between the centre
                    ' and 11, and the next group, 4-9 with 1-11, meets at (0.25, 0.5), between the
                    ' centre and 12.
                    enode = AddBetween(model, e1, 3, 12, Links, 0)
                    AddBetween(model, e1, 4, 10, Links, enode)
                    enode = AddBetween(model, e1, 4, 9, Links, 0)
                    AddBetween(model, e1, 1, 11, Links, enode)
                    ' Face 5-6-7-8 repeats the five-pair pattern with 5 to 8 for 1 to 4 and 17 to
                    ' 20 for 9 to 12; for example (6,19) with (7,17) stands for (2,11) with (3,9).
                    enode = AddBetween(model, e1, 5, 7, Links, 0)
                    AddBetween(model, e1, 6, 8, Links, enode)
                    enode = AddBetween(model, e1, 5, 18, Links, 0)
                    AddBetween(model, e1, 6, 20, Links, enode)
                    enode = AddBetween(model, e1, 6, 19, Links, 0)
                    AddBetween(model, e1, 7, 17, Links, enode)
                    enode = AddBetween(model, e1, 7, 20, Links, 0)
                    AddBetween(model, e1, 8, 18, Links, enode)
                    enode = AddBetween(model, e1, 8, 17, Links, 0)
                    AddBetween(model, e1, 5, 19, Links, enode)
                    ' Face 1-2-6-5 has 9, 14, 17 and 13 on its edges. Its centre comes from
                    ' (1,6)/(2,5), and (1,14)/(2,13) meets halfway between that centre and 9: laid
                    ' flat with 1 at (0,0), 2 at (1,0), 6 at (1,1) and 5 at (0,1), both give (0.5,
                    ' 0.25).
                    enode = AddBetween(model, e1, 1, 6, Links, 0)
                    AddBetween(model, e1, 2, 5, Links, enode)
                    enode = AddBetween(model, e1, 1, 14, Links, 0)
                    AddBetween(model, e1, 2, 13, Links, enode)
                    enode = AddBetween(model, e1, 2, 17, Links, 0)
                    AddBetween(model, e1, 6, 9, Links, enode)
                    enode = AddBetween(model, e1, 6, 13, Links, 0)
                    AddBetween(model, e1, 5, 14, Links, enode)
                    enode = AddBetween(model, e1, 5, 9, Links, 0)
                    AddBetween(model, e1, 1, 17, Links, enode)
                    ' Face 2-3-7-6, with 10, 15, 18 and 14 on its edges, follows with the same
                    ' five-pair pattern, its centre first from (2,7)/(3,6).
                    enode = AddBetween(model, e1, 2, 7, Links, 0)
                    AddBetween(model, e1, 3, 6, Links, enode)
                    enode = AddBetween(model, e1, 2, 15, Links, 0)
                    AddBetween(model, e1, 3, 14, Links, enode)
                    enode = AddBetween(model, e1, 3, 18, Links, 0)
                    AddBetween(model, e1, 7, 10, Links, enode)
                    enode = AddBetween(model, e1, 7, 14, Links, 0)
                    AddBetween(model, e1, 6, 15, Links, enode)
                    enode = AddBetween(model, e1, 6, 10, Links, 0)
                    AddBetween(model, e1, 2, 18, Links, enode)
                    ' Face 3-4-8-7 has 11, 16, 19 and 15 on its edges; its centre is (3,8)/(7,4).
                    enode = AddBetween(model, e1, 3, 8, Links, 0)
                    AddBetween(model, e1, 7, 4, Links, enode)
                    enode = AddBetween(model, e1, 3, 16, Links, 0)
                    AddBetween(model, e1, 4, 15, Links, enode)
                    enode = AddBetween(model, e1, 4, 19, Links, 0)
                    AddBetween(model, e1, 8, 11, Links, enode)
                    enode = AddBetween(model, e1, 8, 15, Links, 0)
                    AddBetween(model, e1, 7, 16, Links, enode)
                    enode = AddBetween(model, e1, 7, 11, Links, 0)
                    AddBetween(model, e1, 3, 19, Links, enode)
                    ' Face 4-1-5-8, with 12, 13, 20 and 16 on its edges and its centre from
                    ' (4,5)/(1,8), is the last of the six.
                    enode = AddBetween(model, e1, 4, 5, Links, 0)
                    AddBetween(model, e1, 1, 8, Links, enode)
                    enode = AddBetween(model, e1, 4, 13, Links, 0)
                    AddBetween(model, e1, 1, 16, Links, enode)
                    enode = AddBetween(model, e1, 4, 20, Links, 0)
                    AddBetween(model, e1, 8, 12, Links, enode)
                    enode = AddBetween(model, e1, 8, 13, Links, 0)
                    AddBetween(model, e1, 5, 16, Links, enode)
                    enode = AddBetween(model, e1, 5, 12, Links, 0)
                    AddBetween(model, e1, 1, 20, Links, enode)
                    ' From here the pairs come in fours. The four body diagonals share the centre,
                    ' as in HEX8. Each of the six later groups meets halfway between the centre
                    ' and one face centre: with 1 at (0,0,0) and 7 at (1,1,1), 1-15 and its three
                    ' partners meet at (0.5, 0.5, 0.25). 24 edge segments, 30 face nodes and these
                    ' 7 make 61 new nodes. With the original 20 that gives 81, the nodes of a 3 x
                    ' 3 x 3 block of twenty-node cells.
                    enode = AddBetween(model, e1, 1, 7, Links, 0)
                    AddBetween(model, e1, 2, 8, Links, enode)
                    AddBetween(model, e1, 3, 5, Links, enode)
                    AddBetween(model, e1, 4, 6, Links, enode)
                    ' Place 2 at (1,0,0), 3 at (1,1,0), 4 at (0,1,0), 5 at (0,0,1), 6 at (1,0,1)
                    ' and 8 at (0,1,1) as well. Then 15 lies at (1,1,0.5), and 1-15, 2-16, 3-13
                    ' and 4-14 all meet between the centre and the centre of face 1-2-3-4.
                    enode = AddBetween(model, e1, 1, 15, Links, 0)
                    AddBetween(model, e1, 2, 16, Links, enode)
                    AddBetween(model, e1, 3, 13, Links, enode)
                    AddBetween(model, e1, 4, 14, Links, enode)
                    ' 5-15 and its partners mirror that group: 5 at (0,0,1) and 15 at (1,1,0.5)
                    ' meet at (0.5,0.5,0.75), between the centre and the centre of face 5-6-7-8.
                    enode = AddBetween(model, e1, 5, 15, Links, 0)
                    AddBetween(model, e1, 6, 16, Links, enode)
                    AddBetween(model, e1, 7, 13, Links, enode)
                    AddBetween(model, e1, 8, 14, Links, enode)
                    ' 18 lies halfway along 6-7 at (1,0.5,1), so 1-18 meets at (0.5,0.25,0.5),
                    ' between the centre and the centre of face 1-2-6-5. 2-20, 6-12 and 5-10 give
                    ' the same point.
                    enode = AddBetween(model, e1, 1, 18, Links, 0)
                    AddBetween(model, e1, 2, 20, Links, enode)
                    AddBetween(model, e1, 6, 12, Links, enode)
                    AddBetween(model, e1, 5, 10, Links, enode)
                    ' 19 sits at (0.5,1,1), so 2-19 meets at (0.75,0.5,0.5), between the centre
                    ' and face 2-3-7-6; 3-17, 7-9 and 6-11 give the same point.
                    enode = AddBetween(model, e1, 2, 19, Links, 0)
                    AddBetween(model, e1, 3, 17, Links, enode)
                    AddBetween(model, e1, 7, 9, Links, enode)
                    AddBetween(model, e1, 6, 11, Links, enode)
                    ' 3-20 and its partners meet at (0.5,0.75,0.5), toward face 3-4-8-7. The last
                    ' group, from 4-17, meets at (0.25,0.5,0.5), toward face 4-1-5-8.
                    enode = AddBetween(model, e1, 3, 20, Links, 0)
                    AddBetween(model, e1, 4, 18, Links, enode)
                    AddBetween(model, e1, 8, 10, Links, enode)
                    AddBetween(model, e1, 7, 12, Links, enode)
                    enode = AddBetween(model, e1, 4, 17, Links, 0)
                    AddBetween(model, e1, 1, 19, Links, enode)
                    AddBetween(model, e1, 5, 11, Links, enode)
                    AddBetween(model, e1, 8, 9, Links, enode)
            End Select
        Next
        'create duplicate elements (copy)
        Dim maxnodenumber As Integer
        ' Every pair that any element asked for already exists when this loop starts, so a copy
        ' may name any of them.
        For Each e1 As Integer In OrigElems 'faces to copy
            ' NEGESGlobal + 1 is the number the first copy of e1 will receive, since the copies
            ' are appended; it is read here, before any copy of this element is added.
            maxnodenumber = model.NEGESGlobal + 1
            ' Each case appends copies of e1 and then sets every node position of each copy. The
            ' offsets count back from NEGESGlobal, so they rely on each AddDuplicateElement adding
            ' exactly one element at the end. With four copies, NEGESGlobal - 3 is the first copy
            ' and NEGESGlobal - 0 the last. Adding or dropping one AddDuplicateElement call in a
            ' case shifts every offset in that case. Copies per parent are 2 for lines, 4 for
            ' triangles and quadrilaterals, 8 for TET, WEDGE, HEX8 and HEX20, and 10 for
            ' pyramids.
            Select Case model.element(e1).Shape
                ' The two halves are NEGESGlobal - 1, which keeps node 1, and NEGESGlobal - 0,
                ' which keeps node 2. Their shared middle node is position 2 of the first and
                ' position 1 of the second.
                Case Is = ShapeType.LINE2
                    ' 1------2
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    ' Read the last two arguments as follows: (a, 0) names original node a of e1,
                    ' and (a, b) names the node added between a and b in the first pass. Here the
                    ' first half runs from node 1 to the new middle node, and the second half runs
                    ' from that same node to node 2, so the halves share it.
                    SetLinks(model, Links, model.NEGESGlobal - 1, 1, e1, 1, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 2, e1, 1, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 1, e1, 1, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 2, e1, 2, 0)
                    ' add node rotation equations
                    model.element(model.NEGESGlobal - 1).ReleaseRotUNode2 = False
                    model.element(model.NEGESGlobal - 1).ReleaseRotVNode2 = False
                    model.element(model.NEGESGlobal - 1).ReleaseRotWNode2 = False
                    ' The same three releases are cleared at position 1 of the second half, which
                    ' is that same middle node. The outer ends, position 1 of the first half and
                    ' position 2 of the second, keep whatever release settings the copies already
                    ' have.
                    model.element(model.NEGESGlobal - 0).ReleaseRotUNode1 = False
                    model.element(model.NEGESGlobal - 0).ReleaseRotVNode1 = False
                    model.element(model.NEGESGlobal - 0).ReleaseRotWNode1 = False
                ' In both copies the middle position holds a new node, and original node 2 ends
                ' one half and starts the other: it is position 3 of the first copy and position 1
                ' of the second.
                Case Is = ShapeType.LINE3
                    ' 1---3---2
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    ' Each half gets one of the two pairs added above. No rotation releases are
                    ' touched here, unlike LINE2.
                    SetLinks(model, Links, model.NEGESGlobal - 1, 1, e1, 1, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 2, e1, 1, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 3, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 1, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 2, e1, 2, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 3, e1, 3, 0)
                Case Is = ShapeType.TRI3
                    '              3
                    '
                    '       1------2
                    '
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    ' Copies one to three each keep one original corner and the midpoints of its
                    ' two edges. The fourth is made only of the three midpoints.
                    SetLinks(model, Links, model.NEGESGlobal - 3, 1, e1, 1, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 2, e1, 1, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 3, e1, 1, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 1, e1, 1, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 2, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 3, e1, 2, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 1, e1, 1, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 2, e1, 2, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 3, e1, 3, 0)
                    ' With 1 at (0,0), 2 at (1,0) and 3 at (0,1), the middle copy runs (0, 0.5),
                    ' (0.5, 0), (0.5, 0.5), which turns the same way as 1-2-3. The three corner
                    ' copies keep that turning sense as well.
                    SetLinks(model, Links, model.NEGESGlobal - 0, 1, e1, 1, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 2, e1, 1, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 3, e1, 2, 3)
                Case Is = ShapeType.TRI6
                    ' 1------2------3    
                    '  \      |    /
                    '     \   |  /
                    '         \| /
                    '          6
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 1, e1, 1, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 2, e1, 1, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 3, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 4, e1, 2, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 5, e1, 6, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 6, e1, 6, 1)
                    ' The second child has corners 2, 3 and 4 and is the corner child at 3. Its
                    ' last mid position names its inner segment as (4,2), the pair requested as
                    ' (2,4) in the first pass.
                    SetLinks(model, Links, model.NEGESGlobal - 2, 1, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 2, e1, 2, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 3, e1, 3, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 4, e1, 3, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 5, e1, 4, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 6, e1, 4, 2)
                    ' The third child has corners 6, 4 and 5 and is the corner child at 5; it
                    ' names its inner segment from 6 to 4 as (6,4).
                    SetLinks(model, Links, model.NEGESGlobal - 1, 1, e1, 6, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 2, e1, 6, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 3, e1, 4, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 4, e1, 4, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 5, e1, 5, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 6, e1, 5, 6)
                    ' The fourth child is the middle one, 6-2-4. Each of its mid positions is an
                    ' inner segment shared with one corner child: (6,2) with the child at 1, (2,4)
                    ' with the child at 3 and (4,6) with the child at 5.
                    SetLinks(model, Links, model.NEGESGlobal - 0, 1, e1, 6, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 2, e1, 6, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 3, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 4, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 5, e1, 4, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 6, e1, 4, 6)
                Case Is = ShapeType.QUAD4
                    '              4----------3
                    '              | \        |
                    '              |   \      |
                    '              |     \    |
                    '              1-------2
                    '
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    ' The copies keep corners 1 to 4 in turn at their own position, and take the
                    ' midpoints of the two adjacent edges and the shared centre elsewhere.
                    SetLinks(model, Links, model.NEGESGlobal - 3, 1, e1, 1, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 2, e1, 1, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 3, e1, 1, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 4, e1, 1, 4)
                    ' In the second copy position 1 is (2,1), the edge midpoint requested as
                    ' (1,2), and position 4 is (2,4), the face centre. Its corners run from that
                    ' midpoint to corner 2, then to the midpoint of 2-3 and on to the centre.
                    SetLinks(model, Links, model.NEGESGlobal - 2, 1, e1, 2, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 2, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 3, e1, 2, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 4, e1, 2, 4)
                    ' The third copy starts at the centre, named (3,1), so corner 3 sits at
                    ' position 3, opposite it. The fourth copy then reaches the centre at position
                    ' 2 as (4,2).
                    SetLinks(model, Links, model.NEGESGlobal - 1, 1, e1, 3, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 2, e1, 3, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 3, e1, 3, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 4, e1, 3, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 1, e1, 4, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 2, e1, 4, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 3, e1, 4, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 4, e1, 4, 0)
                Case Is = ShapeType.QUAD8
                    '              3
                    '       4------6------2 
                    '       | \          |
                    '      8   \         5
                    '       |    \       |
                    '       1------7-----3
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    ' The child corners sit at positions 1, 3, 5 and 7. They are original 1, 2 and
                    ' 8 with centre (1,5) for the first copy, then 2, 3, 4 with centre (3,7), and
                    ' so on around.
                    SetLinks(model, Links, model.NEGESGlobal - 3, 1, e1, 1, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 2, e1, 1, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 3, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 4, e1, 1, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 5, e1, 1, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 6, e1, 1, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 7, e1, 8, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 8, e1, 1, 8)
                    ' The second copy keeps 2, 3 and 4 at positions 1, 3 and 5, with the centre as
                    ' (3,7) at position 7. Its position 8, (3,8), is the node made together with
                    ' (1,4), so the inner edge from 2 to the centre has one midpoint, which is
                    ' also position 4 of the first copy.
                    SetLinks(model, Links, model.NEGESGlobal - 2, 1, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 2, e1, 3, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 3, e1, 3, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 4, e1, 3, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 5, e1, 4, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 6, e1, 3, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 7, e1, 3, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 8, e1, 3, 8)
                    ' The third copy starts at the centre, named (5,1). Its position 2, (5,2), is
                    ' the node made together with (3,6), which the second copy holds at position
                    ' 6.
                    SetLinks(model, Links, model.NEGESGlobal - 1, 1, e1, 5, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 2, e1, 5, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 3, e1, 4, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 4, e1, 5, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 5, e1, 5, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 6, e1, 5, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 7, e1, 6, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 8, e1, 5, 8)
                    ' The fourth copy closes the ring: position 2, (7,2), is the node of (1,6),
                    ' held by the first copy at position 6, and position 4, (7,4), is the node of
                    ' (5,8), held by the third copy at position 8.
                    SetLinks(model, Links, model.NEGESGlobal - 0, 1, e1, 8, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 2, e1, 7, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 3, e1, 7, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 4, e1, 7, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 5, e1, 6, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 6, e1, 7, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 7, e1, 7, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 8, e1, 7, 8)
                Case Is = ShapeType.QUAD9
                    '              3
                    '       4------6------2 
                    '       | \          |
                    '      8   \         5
                    '       |  9 \       |
                    '       1------7-----3
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    ' Position 9 of each copy takes the node between its own original corner and
                    ' node 9.
                    SetLinks(model, Links, model.NEGESGlobal - 3, 1, e1, 1, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 2, e1, 1, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 3, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 4, e1, 2, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 5, e1, 9, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 6, e1, 8, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 7, e1, 8, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 8, e1, 1, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 9, e1, 1, 9)
                    ' The second copy has corners 2, 3, 4 and 9 and shares the inner edge 2-9 with
                    ' the first copy: both name its midpoint (2,9), at position 8 here and
                    ' position 4 there.
                    SetLinks(model, Links, model.NEGESGlobal - 2, 1, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 2, e1, 2, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 3, e1, 3, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 4, e1, 3, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 5, e1, 4, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 6, e1, 4, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 7, e1, 9, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 8, e1, 2, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 9, e1, 3, 9)
                    ' The third copy begins at node 9 and shares the edge 9-4 with the second copy
                    ' through (4,9), at position 2 here and position 6 there.
                    SetLinks(model, Links, model.NEGESGlobal - 1, 1, e1, 9, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 2, e1, 4, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 3, e1, 4, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 4, e1, 4, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 5, e1, 5, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 6, e1, 5, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 7, e1, 6, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 8, e1, 6, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 9, e1, 5, 9)
                    ' The fourth copy shares (8,9) with the first copy and (6,9) with the third,
                    ' so each of the four inner edges from 9 has one midpoint used by the two
                    ' children beside it.
                    SetLinks(model, Links, model.NEGESGlobal - 0, 1, e1, 8, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 2, e1, 8, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 3, e1, 9, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 4, e1, 6, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 5, e1, 6, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 6, e1, 6, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 7, e1, 7, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 8, e1, 7, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 9, e1, 7, 9)
                Case Is = ShapeType.TET4
                    '              3
                    '            ,´|\
                    '          ,´  | \
                    '        ,´    |  \
                    '       2------+---1
                    '        \   ,´ \ ,´
                    '         \ ´    \
                    '          4-------5
                    model.AddDuplicateElement(e1)
                    ' Eight copies are appended, so the offsets below run from NEGESGlobal - 7 for
                    ' the first to NEGESGlobal - 0 for the last.
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    ' The first four copies each keep one original corner and the midpoints of its
                    ' three edges. The last four fill the inner octahedron using midpoints only.
                    ' All four contain (1,2) and (3,4), so they split the octahedron along the
                    ' line between those two midpoints.
                    SetLinks(model, Links, model.NEGESGlobal - 7, 1, e1, 1, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 2, e1, 1, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 3, e1, 1, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 4, e1, 1, 4)
                    ' The copy at 2 names its edge midpoints from its own corner, as (2,1), (2,3)
                    ' and (2,4). In each corner copy the original corner keeps the position it has
                    ' in the parent, so here 2 sits at position 2.
                    SetLinks(model, Links, model.NEGESGlobal - 6, 1, e1, 2, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 2, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 3, e1, 2, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 4, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 1, e1, 3, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 2, e1, 3, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 3, e1, 3, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 4, e1, 3, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 1, e1, 4, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 2, e1, 4, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 3, e1, 4, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 4, e1, 4, 0)
                    ' The inner copies each take one side of the square (1,3), (1,4), (2,4), (2,3)
                    ' that circles the line from (1,2) to (3,4). This one takes (1,4) and (2,4);
                    ' the next takes (2,3) and (2,4), named (4,2); the third (1,3) and (1,4),
                    ' named (4,1); and the last (2,3) and (1,3), named (3,1).
                    SetLinks(model, Links, model.NEGESGlobal - 3, 1, e1, 1, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 2, e1, 1, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 3, e1, 3, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 4, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 1, e1, 1, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 2, e1, 2, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 3, e1, 3, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 4, e1, 4, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 1, e1, 1, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 2, e1, 1, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 3, e1, 3, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 4, e1, 4, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 1, e1, 1, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 2, e1, 2, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 3, e1, 3, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 4, e1, 3, 4)
                Case Is = ShapeType.TET10
                    '             3
                    '           ,´|\
                    '          ,´ | \
                    '         ,´  |  \
                    '        7   / |  6
                    '       / 10+   \
                    '      ,     8  9  \
                    '     ,   / |      \
                    '    2------5--\----1
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    '1-2
                    SetLinks(model, Links, model.NEGESGlobal - 7, 1, e1, 1, 0)
                    ' The corners of each child are original vertices or original midpoints 5 to
                    ' 10. Its six mid-edge positions take the nodes added between those corners.
                    ' The corner copies are 1-5-7-8, 5-2-6-9, 7-6-3-10 and 8-9-10-4, and the four
                    ' inner ones all contain both 5 and 10.
                    SetLinks(model, Links, model.NEGESGlobal - 7, 2, e1, 5, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 3, e1, 7, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 4, e1, 8, 0)
                    '2-3
                    SetLinks(model, Links, model.NEGESGlobal - 7, 5, e1, 1, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 6, e1, 5, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 7, e1, 7, 1)
                    '1-4
                    SetLinks(model, Links, model.NEGESGlobal - 7, 8, e1, 1, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 9, e1, 5, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 10, e1, 7, 8)
                    '2-5
                    SetLinks(model, Links, model.NEGESGlobal - 6, 1, e1, 5, 0)
                    ' The copy at 2 lists its corners as 5, 2, 6, 9, so corner 2 keeps position 2.
                    ' Its first mid position, (5,2), is the segment between its positions 1 and 2,
                    ' requested in that order in the first pass.
                    SetLinks(model, Links, model.NEGESGlobal - 6, 2, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 3, e1, 6, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 4, e1, 9, 0)
                    '1-5
                    SetLinks(model, Links, model.NEGESGlobal - 6, 5, e1, 5, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 6, e1, 2, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 7, e1, 6, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 8, e1, 5, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 9, e1, 2, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 10, e1, 6, 9)
                    '3-4
                    SetLinks(model, Links, model.NEGESGlobal - 5, 1, e1, 7, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 2, e1, 6, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 3, e1, 3, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 4, e1, 10, 0)
                    '3-3
                    SetLinks(model, Links, model.NEGESGlobal - 5, 5, e1, 7, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 6, e1, 6, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 7, e1, 3, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 8, e1, 7, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 9, e1, 6, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 10, e1, 3, 10)
                    '4-1
                    SetLinks(model, Links, model.NEGESGlobal - 4, 1, e1, 8, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 2, e1, 9, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 3, e1, 10, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 4, e1, 4, 0)
                    '4-2
                    SetLinks(model, Links, model.NEGESGlobal - 4, 5, e1, 8, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 6, e1, 9, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 7, e1, 10, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 8, e1, 8, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 9, e1, 9, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 10, e1, 10, 4)

                    'centerface , node 1,2,3,4,10
                    SetLinks(model, Links, model.NEGESGlobal - 3, 1, e1, 8, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 2, e1, 5, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 3, e1, 10, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 4, e1, 9, 0)
                    '5-1
                    SetLinks(model, Links, model.NEGESGlobal - 3, 5, e1, 8, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 6, e1, 5, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 7, e1, 10, 8)
                    '5-2
                    SetLinks(model, Links, model.NEGESGlobal - 3, 8, e1, 8, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 9, e1, 5, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 10, e1, 10, 9)
                    '3-10
                    SetLinks(model, Links, model.NEGESGlobal - 2, 1, e1, 5, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 2, e1, 6, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 3, e1, 10, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 4, e1, 9, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 5, e1, 5, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 6, e1, 6, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 7, e1, 10, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 8, e1, 5, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 9, e1, 6, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 10, e1, 10, 9)
                    'add missing four
                    '6-4 1 -3
                    SetLinks(model, Links, model.NEGESGlobal - 1, 1, e1, 7, 0)
                    '6-3 2 -4
                    SetLinks(model, Links, model.NEGESGlobal - 1, 2, e1, 5, 0)
                    '5-4 3 - 8
                    SetLinks(model, Links, model.NEGESGlobal - 1, 3, e1, 10, 0)
                    '5-3 4 - 8
                    SetLinks(model, Links, model.NEGESGlobal - 1, 4, e1, 8, 0)
                    '6-3 1 4
                    SetLinks(model, Links, model.NEGESGlobal - 1, 5, e1, 5, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 6, e1, 5, 10)
                    '6-4 7 10
                    SetLinks(model, Links, model.NEGESGlobal - 1, 7, e1, 7, 10)
                    '5-4 8 10  1-3 9 10  2-3 8 7
                    SetLinks(model, Links, model.NEGESGlobal - 1, 8, e1, 7, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 9, e1, 5, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 10, e1, 10, 8)
                    '5-2 1-3
                    SetLinks(model, Links, model.NEGESGlobal - 0, 1, e1, 5, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 2, e1, 6, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 3, e1, 7, 0)
                    '5-1
                    SetLinks(model, Links, model.NEGESGlobal - 0, 4, e1, 10, 0)
                    '1-6 4-5 2-6
                    SetLinks(model, Links, model.NEGESGlobal - 0, 5, e1, 5, 6)
                    'last
                    '1-6 5-4
                    SetLinks(model, Links, model.NEGESGlobal - 0, 6, e1, 6, 7)
                    ' The six mid positions of each inner copy pair up its own corners; here they
                    ' are 5-6, 6-7, 7-5, 5-10, 6-10 and 7-10. All of them were requested in the
                    ' first pass, some under the reverse order, such as (6,5) for (5,6) and (7,6)
                    ' for (6,7).
                    SetLinks(model, Links, model.NEGESGlobal - 0, 7, e1, 7, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 8, e1, 5, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 9, e1, 6, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 10, e1, 7, 10)
                ' Ten copies are appended, so the offsets run from NEGESGlobal - 9 to NEGESGlobal
                ' - 0. The first five each hold one original node k, at position k.
                Case Is = ShapeType.PYR5
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    'face 1
                    SetLinks(model, Links, model.NEGESGlobal - 9, 1, e1, 1, 0)
                    ' The first five copies keep original node k at position k, with apex 5 going
                    ' to the fifth copy.
                    SetLinks(model, Links, model.NEGESGlobal - 9, 2, e1, 1, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 9, 3, e1, 1, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 9, 4, e1, 1, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 9, 5, e1, 1, 5)
                    'face2
                    SetLinks(model, Links, model.NEGESGlobal - 8, 1, e1, 2, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 8, 2, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 8, 3, e1, 2, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 8, 4, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 8, 5, e1, 2, 5)
                    'face 3
                    SetLinks(model, Links, model.NEGESGlobal - 7, 1, e1, 3, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 2, e1, 3, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 3, e1, 3, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 4, e1, 3, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 5, e1, 3, 5)
                    'face 4
                    SetLinks(model, Links, model.NEGESGlobal - 6, 1, e1, 4, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 2, e1, 4, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 3, e1, 4, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 4, e1, 4, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 5, e1, 4, 5)
                    'face 5
                    SetLinks(model, Links, model.NEGESGlobal - 5, 1, e1, 5, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 2, e1, 5, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 3, e1, 5, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 4, e1, 5, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 5, e1, 5, 0)
                    'center face
                    SetLinks(model, Links, model.NEGESGlobal - 4, 1, e1, 4, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 2, e1, 3, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 3, e1, 2, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 4, e1, 1, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 5, e1, 2, 4)
                    'TET 4
                    'face 1-2-4
                    model.ElementShape(model.NEGESGlobal - 3) = ShapeType.TET4
                    ' Only the last four copies are turned into TET4 and given four node
                    ' positions. The six copies before them stay pyramids with five positions.
                    ' Each tetrahedron uses the base centre (2,4) together with one base-edge
                    ' midpoint and two apex-edge midpoints, filling the gaps between the pyramids.
                    SetLinks(model, Links, model.NEGESGlobal - 3, 1, e1, 1, 5)
                    ' This first tetrahedron sits at base edge 1-2: (2,1) is that edge's midpoint,
                    ' and (1,5) and (5,2) are the midpoints of the slanted edges rising from 1 and
                    ' 2. The next three sit at edges 2-3, 3-4 and 4-1 in the same way.
                    SetLinks(model, Links, model.NEGESGlobal - 3, 2, e1, 5, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 3, e1, 2, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 4, e1, 2, 4)
                    'face 2-3-4
                    model.ElementShape(model.NEGESGlobal - 2) = ShapeType.TET4
                    SetLinks(model, Links, model.NEGESGlobal - 2, 1, e1, 2, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 2, e1, 2, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 3, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 4, e1, 3, 5)
                    'face 2-4-5
                    model.ElementShape(model.NEGESGlobal - 1) = ShapeType.TET4
                    SetLinks(model, Links, model.NEGESGlobal - 1, 1, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 2, e1, 3, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 3, e1, 4, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 4, e1, 5, 3)
                    'face 1-5-4
                    model.ElementShape(model.NEGESGlobal - 0) = ShapeType.TET4
                    SetLinks(model, Links, model.NEGESGlobal - 0, 1, e1, 1, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 2, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 3, e1, 4, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 4, e1, 5, 1)
                Case Is = ShapeType.PYR13
                    ' This is the same split as PYR5: five corner pyramids, then an inverted
                    ' pyramid on midpoints 10 to 13 with the base centre (2,4) as its apex, then
                    ' four TET10.
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    'face 1
                    SetLinks(model, Links, model.NEGESGlobal - 9, 1, e1, 1, 0)
                    ' The corner copies take original mid-side nodes as corners. The copy at 1 has
                    ' corners 1, 6, the base centre, 9 and 10, so its base is one quarter of the
                    ' parent's base and 10 is its top.
                    SetLinks(model, Links, model.NEGESGlobal - 9, 2, e1, 6, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 9, 3, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 9, 4, e1, 9, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 9, 5, e1, 10, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 9, 6, e1, 1, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 9, 7, e1, 1, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 9, 8, e1, 1, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 9, 9, e1, 1, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 9, 10, e1, 1, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 9, 11, e1, 6, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 9, 12, e1, 1, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 9, 13, e1, 9, 10)
                    'face2
                    SetLinks(model, Links, model.NEGESGlobal - 8, 1, e1, 6, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 8, 2, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 8, 3, e1, 7, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 8, 4, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 8, 5, e1, 11, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 8, 6, e1, 2, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 8, 7, e1, 2, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 8, 8, e1, 2, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 8, 9, e1, 2, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 8, 10, e1, 6, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 8, 11, e1, 2, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 8, 12, e1, 7, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 8, 13, e1, 2, 13)
                    'face 3
                    SetLinks(model, Links, model.NEGESGlobal - 7, 1, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 2, e1, 7, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 3, e1, 3, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 4, e1, 8, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 5, e1, 12, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 6, e1, 3, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 7, e1, 3, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 8, e1, 3, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 9, e1, 3, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 10, e1, 3, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 11, e1, 7, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 12, e1, 3, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 13, e1, 8, 12)
                    'face 4
                    SetLinks(model, Links, model.NEGESGlobal - 6, 1, e1, 9, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 2, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 3, e1, 8, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 4, e1, 4, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 5, e1, 13, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 6, e1, 4, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 7, e1, 4, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 8, e1, 4, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 9, e1, 4, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 10, e1, 9, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 11, e1, 4, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 12, e1, 8, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 13, e1, 4, 13)
                    'face 5
                    SetLinks(model, Links, model.NEGESGlobal - 5, 1, e1, 10, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 2, e1, 11, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 3, e1, 12, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 4, e1, 13, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 5, e1, 5, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 6, e1, 10, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 7, e1, 11, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 8, e1, 12, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 9, e1, 13, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 10, e1, 10, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 11, e1, 11, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 12, e1, 12, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 13, e1, 13, 5)
                    'face 6 center , node 10,11,12,13,14
                    SetLinks(model, Links, model.NEGESGlobal - 4, 1, e1, 13, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 2, e1, 12, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 3, e1, 11, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 4, e1, 10, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 5, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 6, e1, 13, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 7, e1, 12, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 8, e1, 11, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 9, e1, 10, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 10, e1, 4, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 11, e1, 3, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 12, e1, 2, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 13, e1, 1, 12)
                    'TETRA 10 1-2-14-13
                    model.ElementShape(model.NEGESGlobal - 3) = ShapeType.TET10
                    ' These four copies become TET10 with ten positions, of which positions 1 to 4
                    ' are corners. All four have the base centre (2,4) among their corners, and
                    ' their other corners are drawn from midpoints 6 to 13.
                    SetLinks(model, Links, model.NEGESGlobal - 3, 1, e1, 10, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 2, e1, 11, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 3, e1, 6, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 4, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 5, e1, 10, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 6, e1, 11, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 7, e1, 6, 10)
                    ' Positions 8 to 10 pair corners 10, 11 and 6 with the base centre, under
                    ' names used elsewhere: (1,12) and (2,13) as in the inverted copy, and (2,9)
                    ' as in the copy at 2.
                    SetLinks(model, Links, model.NEGESGlobal - 3, 8, e1, 1, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 9, e1, 2, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 10, e1, 2, 9)
                    'TETRA 10 2-4-14-13
                    model.ElementShape(model.NEGESGlobal - 2) = ShapeType.TET10
                    ' Like the PYR5 tetrahedra, these four follow the base round: the first has
                    ' corners 10, 11, 6 and the centre, this one 11, 7, the centre and 12, the
                    ' third the centre, 8, 13 and 12, and the last 9, the centre, 13 and 10.
                    SetLinks(model, Links, model.NEGESGlobal - 2, 1, e1, 11, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 2, e1, 7, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 3, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 4, e1, 12, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 5, e1, 11, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 6, e1, 2, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 7, e1, 2, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 8, e1, 11, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 9, e1, 7, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 10, e1, 3, 10)
                    'TETRA 10 2-3-14-13
                    model.ElementShape(model.NEGESGlobal - 1) = ShapeType.TET10
                    SetLinks(model, Links, model.NEGESGlobal - 1, 1, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 2, e1, 8, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 3, e1, 13, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 4, e1, 12, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 5, e1, 4, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 6, e1, 8, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 7, e1, 4, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 8, e1, 3, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 9, e1, 8, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 10, e1, 13, 12)
                    'TETRA 10 1-3-14-13
                    model.ElementShape(model.NEGESGlobal - 0) = ShapeType.TET10
                    SetLinks(model, Links, model.NEGESGlobal - 0, 1, e1, 9, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 2, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 3, e1, 13, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 4, e1, 10, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 5, e1, 4, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 6, e1, 4, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 7, e1, 9, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 8, e1, 9, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 9, e1, 1, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 10, e1, 10, 13)
                Case Is = ShapeType.WEDGE6
                    '                  C
                    '                /   \
                    '              / |   | \
                    '             /  4---5  \
                    '            /  /     \  \
                    '           / /         \ \
                    '          1--------------2
                    model.AddDuplicateElement(e1)
                    ' Eight copies are made. The first two are middle layers: the midpoints of
                    ' 1-2-3 under the three side centres, then the side centres under the
                    ' midpoints of 4-5-6. In the first, position 4 of (1,5) sits above position 1
                    ' of (1,2) on the same side. Copies three to eight each keep original node k
                    ' at position k and take the node between k and j at every other position j.
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    'Tet 4 face 1
                    SetLinks(model, Links, model.NEGESGlobal - 7, 1, e1, 1, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 2, e1, 2, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 3, e1, 3, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 4, e1, 1, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 5, e1, 2, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 6, e1, 3, 4)
                    'Tet 5 face 2
                    SetLinks(model, Links, model.NEGESGlobal - 6, 1, e1, 1, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 2, e1, 2, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 3, e1, 3, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 4, e1, 4, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 5, e1, 5, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 6, e1, 6, 4)
                    ' Tet 1 Face 3
                    SetLinks(model, Links, model.NEGESGlobal - 5, 1, e1, 1, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 2, e1, 1, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 3, e1, 1, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 4, e1, 1, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 5, e1, 1, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 6, e1, 1, 6)
                    ' Tet 2 Face 5
                    SetLinks(model, Links, model.NEGESGlobal - 4, 1, e1, 2, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 2, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 3, e1, 2, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 4, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 5, e1, 2, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 6, e1, 2, 6)
                    ' Tet 3 face 4
                    SetLinks(model, Links, model.NEGESGlobal - 3, 1, e1, 3, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 2, e1, 3, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 3, e1, 3, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 4, e1, 3, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 5, e1, 3, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 6, e1, 3, 6)
                    ' Tet 4 face 4
                    SetLinks(model, Links, model.NEGESGlobal - 2, 1, e1, 4, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 2, e1, 4, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 3, e1, 4, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 4, e1, 4, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 5, e1, 4, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 6, e1, 4, 6)
                    ' Tet 5 face4
                    SetLinks(model, Links, model.NEGESGlobal - 1, 1, e1, 5, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 2, e1, 5, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 3, e1, 5, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 4, e1, 5, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 5, e1, 5, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 6, e1, 5, 6)
                    ' Tet 6 face 4
                    SetLinks(model, Links, model.NEGESGlobal - 0, 1, e1, 6, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 2, e1, 6, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 3, e1, 6, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 4, e1, 6, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 5, e1, 6, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 6, e1, 6, 0)
                Case Is = ShapeType.WEDGE15
                    ' These are eight copies as for WEDGE6, now with fifteen positions each. The
                    ' first two are the middle layers, and copies three to eight keep original
                    ' corner k at position k.
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    'Tet 1 face 1
                    SetLinks(model, Links, model.NEGESGlobal - 7, 1, e1, 7, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 2, e1, 8, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 3, e1, 9, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 4, e1, 1, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 5, e1, 2, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 6, e1, 3, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 7, e1, 7, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 8, e1, 8, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 9, e1, 7, 9)
                    ' Positions 10 to 12 split its uprights from 7, 8 and 9 up to the side
                    ' centres. (1,11) is the node made with (2,10), halfway between 7 and the
                    ' centre of side 1-2-5-4.
                    SetLinks(model, Links, model.NEGESGlobal - 7, 10, e1, 1, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 11, e1, 2, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 12, e1, 3, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 13, e1, 2, 15)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 14, e1, 3, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 15, e1, 1, 14)
                    ' Tet 2 face 2
                    SetLinks(model, Links, model.NEGESGlobal - 6, 1, e1, 1, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 2, e1, 2, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 3, e1, 3, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 4, e1, 13, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 5, e1, 14, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 6, e1, 15, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 7, e1, 2, 15)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 8, e1, 3, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 9, e1, 1, 14)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 10, e1, 4, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 11, e1, 5, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 12, e1, 6, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 13, e1, 13, 14)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 14, e1, 14, 15)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 15, e1, 13, 15)
                    'Tet 3 face 3
                    SetLinks(model, Links, model.NEGESGlobal - 5, 1, e1, 1, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 2, e1, 7, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 3, e1, 9, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 4, e1, 10, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 5, e1, 1, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 6, e1, 1, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 7, e1, 1, 7)
                    ' Position 8, (7,9), is the mid-face node made with (8,1). Positions 9 to 15
                    ' all pair 1 with another node; (1,11) at position 11 is shared with position
                    ' 10 of the lower middle copy.
                    SetLinks(model, Links, model.NEGESGlobal - 5, 8, e1, 7, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 9, e1, 1, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 10, e1, 1, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 11, e1, 1, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 12, e1, 1, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 13, e1, 1, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 14, e1, 1, 14)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 15, e1, 1, 15)
                    'Tet 4 face 4
                    SetLinks(model, Links, model.NEGESGlobal - 4, 1, e1, 7, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 2, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 3, e1, 8, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 4, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 5, e1, 11, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 6, e1, 2, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 7, e1, 2, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 8, e1, 2, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 9, e1, 7, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 10, e1, 2, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 11, e1, 2, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 12, e1, 2, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 13, e1, 2, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 14, e1, 2, 14)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 15, e1, 2, 15)
                    'tet 5 face 4
                    SetLinks(model, Links, model.NEGESGlobal - 3, 1, e1, 9, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 2, e1, 8, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 3, e1, 3, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 4, e1, 3, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 5, e1, 3, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 6, e1, 12, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 7, e1, 8, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 8, e1, 3, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 9, e1, 3, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 10, e1, 3, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 11, e1, 3, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 12, e1, 3, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 13, e1, 3, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 14, e1, 3, 14)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 15, e1, 3, 15)
                    'tet 6 face 4
                    SetLinks(model, Links, model.NEGESGlobal - 2, 1, e1, 10, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 2, e1, 4, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 3, e1, 4, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 4, e1, 4, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 5, e1, 13, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 6, e1, 15, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 7, e1, 4, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 8, e1, 4, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 9, e1, 4, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 10, e1, 4, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 11, e1, 4, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 12, e1, 4, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 13, e1, 4, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 14, e1, 13, 15)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 15, e1, 4, 15)
                    'tet 7 face 4
                    SetLinks(model, Links, model.NEGESGlobal - 1, 1, e1, 5, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 2, e1, 11, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 3, e1, 5, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 4, e1, 13, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 5, e1, 5, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 6, e1, 14, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 7, e1, 5, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 8, e1, 5, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 9, e1, 5, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 10, e1, 5, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 11, e1, 5, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 12, e1, 5, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 13, e1, 5, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 14, e1, 5, 14)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 15, e1, 13, 14)
                    'tet 8 face 4
                    SetLinks(model, Links, model.NEGESGlobal - 0, 1, e1, 6, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 2, e1, 6, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 3, e1, 12, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 4, e1, 15, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 5, e1, 14, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 6, e1, 6, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 7, e1, 6, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 8, e1, 6, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 9, e1, 6, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 10, e1, 6, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 11, e1, 6, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 12, e1, 6, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 13, e1, 14, 15)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 14, e1, 6, 14)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 15, e1, 6, 15)
                Case Is = ShapeType.HEX8
                    '                 4------------3
                    '                 |\           |
                    '                 | \          |
                    '                 |  \         |
                    '                 |   \        |
                    '                 |    \       |
                    '                 |     8----------7 
                    '                 |     |      |   |
                    '                 |     |      |   |
                    '                 1-----|------2   |
                    '                  \    |       \  | 
                    '                   \   |        \ | 
                    '                    \  |         \| 
                    '                      5------------6
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    'Tet 1 face 1
                    SetLinks(model, Links, model.NEGESGlobal - 7, 1, e1, 1, 0)
                    ' Copy k keeps original corner k at position k. At every other position j it
                    ' takes the node between k and j: an edge midpoint, a face centre, or for the
                    ' opposite corner the body centre, as (1,7) does here.
                    SetLinks(model, Links, model.NEGESGlobal - 7, 2, e1, 1, 2)
                    ' For the copy at 1 that means (1,2), (1,4) and (1,5) are edge midpoints,
                    ' (1,3), (1,6) and (1,8) are face centres, and (1,7) is the body centre.
                    SetLinks(model, Links, model.NEGESGlobal - 7, 3, e1, 1, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 4, e1, 1, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 5, e1, 1, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 6, e1, 1, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 7, e1, 1, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 8, e1, 1, 8)
                    'Tet 2 face 1
                    SetLinks(model, Links, model.NEGESGlobal - 6, 1, e1, 2, 1)
                    ' In the copy at 2 the body centre is position 8, as (2,8), and position 5,
                    ' (2,5), is the centre of face 1-2-6-5.
                    SetLinks(model, Links, model.NEGESGlobal - 6, 2, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 3, e1, 2, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 4, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 5, e1, 2, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 6, e1, 2, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 7, e1, 2, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 8, e1, 2, 8)
                    'Tet 3 face 1
                    SetLinks(model, Links, model.NEGESGlobal - 5, 1, e1, 3, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 2, e1, 3, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 3, e1, 3, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 4, e1, 3, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 5, e1, 3, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 6, e1, 3, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 7, e1, 3, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 8, e1, 3, 8)
                    'Tet 4 face 1
                    SetLinks(model, Links, model.NEGESGlobal - 4, 1, e1, 4, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 2, e1, 4, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 3, e1, 4, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 4, e1, 4, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 5, e1, 4, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 6, e1, 4, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 7, e1, 4, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 8, e1, 4, 8)
                    'Tet 5 face 1
                    SetLinks(model, Links, model.NEGESGlobal - 3, 1, e1, 5, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 2, e1, 5, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 3, e1, 5, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 4, e1, 5, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 5, e1, 5, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 6, e1, 5, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 7, e1, 5, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 8, e1, 5, 8)
                    'Tet 6 face 1
                    SetLinks(model, Links, model.NEGESGlobal - 2, 1, e1, 6, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 2, e1, 6, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 3, e1, 6, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 4, e1, 6, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 5, e1, 6, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 6, e1, 6, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 7, e1, 6, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 8, e1, 6, 8)
                    'Tet 7 face 1
                    SetLinks(model, Links, model.NEGESGlobal - 1, 1, e1, 7, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 2, e1, 7, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 3, e1, 7, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 4, e1, 7, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 5, e1, 7, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 6, e1, 7, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 7, e1, 7, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 8, e1, 7, 8)
                    'Tet 8 face 1
                    SetLinks(model, Links, model.NEGESGlobal - 0, 1, e1, 8, 1)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 2, e1, 8, 2)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 3, e1, 8, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 4, e1, 8, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 5, e1, 8, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 6, e1, 8, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 7, e1, 8, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 8, e1, 8, 0)
                Case Is = ShapeType.HEX20
                    ' Copy k keeps original corner k at position k. Each copy reaches the body
                    ' centre under one of its four names: (1,7), (2,8), (3,5) or (4,6). Positions
                    ' 9 to 20 take pairs added in the first pass, some of them under a partner
                    ' name.
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    model.AddDuplicateElement(e1)
                    'Face 1,2
                    SetLinks(model, Links, model.NEGESGlobal - 7, 1, e1, 1, 0)
                    ' The first copy's corners are 1, the edge nodes 9, 12 and 13, the centres of
                    ' faces 1-2-3-4, 1-2-6-5 and 4-1-5-8 as (2,4), (2,5) and (1,8), and the body
                    ' centre as (1,7).
                    SetLinks(model, Links, model.NEGESGlobal - 7, 2, e1, 9, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 3, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 4, e1, 12, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 5, e1, 13, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 6, e1, 2, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 7, e1, 1, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 8, e1, 1, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 9, e1, 1, 9)
                    ' (1,10) at position 10 is the node made with (2,12), halfway between 9 at
                    ' position 2 and the face centre at position 3.
                    SetLinks(model, Links, model.NEGESGlobal - 7, 10, e1, 1, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 11, e1, 1, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 12, e1, 1, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 13, e1, 1, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 14, e1, 1, 14)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 15, e1, 1, 15)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 16, e1, 1, 16)
                    ' (1,17) is the node made with (5,9) on face 1-2-6-5, and (1,19), two
                    ' positions on, is the node made with (4,17) between the body centre and face
                    ' 4-1-5-8.
                    SetLinks(model, Links, model.NEGESGlobal - 7, 17, e1, 1, 17)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 18, e1, 1, 18)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 19, e1, 1, 19)
                    SetLinks(model, Links, model.NEGESGlobal - 7, 20, e1, 1, 20)

                    SetLinks(model, Links, model.NEGESGlobal - 6, 1, e1, 9, 0)
                    ' The copy at 2 keeps 2 at position 2 and reaches the centres of faces
                    ' 1-2-3-4, 1-2-6-5 and 2-3-7-6 as (2,4), (2,5) and (2,7), with the body centre
                    ' as (2,8) at position 8.
                    SetLinks(model, Links, model.NEGESGlobal - 6, 2, e1, 2, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 3, e1, 10, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 4, e1, 2, 4)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 5, e1, 2, 5)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 6, e1, 14, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 7, e1, 2, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 8, e1, 2, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 9, e1, 2, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 10, e1, 2, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 11, e1, 2, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 12, e1, 2, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 13, e1, 2, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 14, e1, 2, 14)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 15, e1, 2, 15)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 16, e1, 2, 16)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 17, e1, 2, 17)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 18, e1, 2, 18)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 19, e1, 2, 19)
                    SetLinks(model, Links, model.NEGESGlobal - 6, 20, e1, 2, 20)

                    'Face 2,3
                    SetLinks(model, Links, model.NEGESGlobal - 5, 1, e1, 1, 3)
                    ' The copy at 3 keeps 3 at position 3. It names the centre of face 1-2-3-4
                    ' (1,3), the body centre (2,8), the same name the copy at 2 used, and the
                    ' centre of face 3-4-8-7 (3,8).
                    SetLinks(model, Links, model.NEGESGlobal - 5, 2, e1, 10, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 3, e1, 3, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 4, e1, 11, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 5, e1, 2, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 6, e1, 2, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 7, e1, 15, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 8, e1, 3, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 9, e1, 3, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 10, e1, 3, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 11, e1, 3, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 12, e1, 3, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 13, e1, 3, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 14, e1, 3, 14)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 15, e1, 3, 15)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 16, e1, 3, 16)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 17, e1, 3, 17)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 18, e1, 3, 18)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 19, e1, 3, 19)
                    SetLinks(model, Links, model.NEGESGlobal - 5, 20, e1, 3, 20)

                    'Face 3,4
                    SetLinks(model, Links, model.NEGESGlobal - 4, 1, e1, 12, 0)
                    ' The copy at 4 keeps 4 at position 4 and 16 at position 8, and reuses names
                    ' from the first and third copies: (1,3), (1,8), (1,7) and (3,8).
                    SetLinks(model, Links, model.NEGESGlobal - 4, 2, e1, 1, 3)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 3, e1, 11, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 4, e1, 4, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 5, e1, 1, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 6, e1, 1, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 7, e1, 3, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 8, e1, 16, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 9, e1, 4, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 10, e1, 4, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 11, e1, 4, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 12, e1, 4, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 13, e1, 4, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 14, e1, 4, 14)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 15, e1, 4, 15)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 16, e1, 4, 16)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 17, e1, 4, 17)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 18, e1, 4, 18)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 19, e1, 4, 19)
                    SetLinks(model, Links, model.NEGESGlobal - 4, 20, e1, 4, 20)

                    'Face 5,6
                    SetLinks(model, Links, model.NEGESGlobal - 3, 1, e1, 13, 0)
                    ' The copy at 5 keeps 5 at position 5 with 17 and 20 beside it; (6,8) at
                    ' position 7 is the centre of face 5-6-7-8, and (1,6) at position 2 that of
                    ' face 1-2-6-5.
                    SetLinks(model, Links, model.NEGESGlobal - 3, 2, e1, 1, 6)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 3, e1, 1, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 4, e1, 1, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 5, e1, 5, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 6, e1, 17, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 7, e1, 6, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 8, e1, 20, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 9, e1, 5, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 10, e1, 5, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 11, e1, 5, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 12, e1, 5, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 13, e1, 5, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 14, e1, 5, 14)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 15, e1, 5, 15)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 16, e1, 5, 16)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 17, e1, 5, 17)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 18, e1, 5, 18)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 19, e1, 5, 19)
                    SetLinks(model, Links, model.NEGESGlobal - 3, 20, e1, 5, 20)
                    'Face 6,7
                    SetLinks(model, Links, model.NEGESGlobal - 2, 1, e1, 1, 6)
                    ' The copy at 6 keeps 6 at position 6 and names the body centre (2,8) at
                    ' position 4, with 14, 17 and 18 as its edge nodes.
                    SetLinks(model, Links, model.NEGESGlobal - 2, 2, e1, 14, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 3, e1, 2, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 4, e1, 2, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 5, e1, 17, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 6, e1, 6, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 7, e1, 18, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 8, e1, 6, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 9, e1, 6, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 10, e1, 6, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 11, e1, 6, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 12, e1, 6, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 13, e1, 6, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 14, e1, 6, 14)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 15, e1, 6, 15)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 16, e1, 6, 16)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 17, e1, 6, 17)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 18, e1, 6, 18)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 19, e1, 6, 19)
                    SetLinks(model, Links, model.NEGESGlobal - 2, 20, e1, 6, 20)

                    'Face 7,8
                    SetLinks(model, Links, model.NEGESGlobal - 1, 1, e1, 2, 8)
                    ' The copy at 7 keeps 7 at position 7 and names the body centre (2,8) at
                    ' position 1. Counting the copies at 2, 3, 6 and 8, five copies name it (2,8),
                    ' while the first, fourth and fifth name it (1,7).
                    SetLinks(model, Links, model.NEGESGlobal - 1, 2, e1, 2, 7)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 3, e1, 15, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 4, e1, 3, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 5, e1, 6, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 6, e1, 18, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 7, e1, 7, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 8, e1, 19, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 9, e1, 7, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 10, e1, 7, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 11, e1, 7, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 12, e1, 7, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 13, e1, 7, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 14, e1, 7, 14)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 15, e1, 7, 15)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 16, e1, 7, 16)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 17, e1, 7, 17)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 18, e1, 7, 18)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 19, e1, 7, 19)
                    SetLinks(model, Links, model.NEGESGlobal - 1, 20, e1, 7, 20)

                    'Face 1,4
                    SetLinks(model, Links, model.NEGESGlobal - 0, 1, e1, 1, 8)
                    ' The copy at 8 keeps 8 at position 8, with 16, 20 and 19 as its edge nodes at
                    ' positions 4, 5 and 7.
                    SetLinks(model, Links, model.NEGESGlobal - 0, 2, e1, 2, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 3, e1, 3, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 4, e1, 16, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 5, e1, 20, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 6, e1, 6, 8)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 7, e1, 19, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 8, e1, 8, 0)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 9, e1, 8, 9)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 10, e1, 8, 10)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 11, e1, 8, 11)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 12, e1, 8, 12)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 13, e1, 8, 13)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 14, e1, 8, 14)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 15, e1, 8, 15)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 16, e1, 8, 16)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 17, e1, 8, 17)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 18, e1, 8, 18)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 19, e1, 8, 19)
                    SetLinks(model, Links, model.NEGESGlobal - 0, 20, e1, 8, 20)
            End Select
            'copy named selections for element faces
            Dim face3 As List(Of AFace) = New List(Of AFace)()
            ' This loop runs once per original element, straight after that element's own copies
            ' are made. RefineFaceList is given NEGESGlobal, which at this point is the number of
            ' this element's last copy. Moved after the next element's copies, or after the
            ' deletions, it would hand over a number that belongs to other elements.
            For Each f As Integer In model.element(e1).FaceIDs
                'create new as many as face1
                ' add newly created elements to current element's list
                face3 = RefineFaceList(model.element(e1).Shape, f, model.NEGESGlobal)
                'put newly created elements from list per face to proper face in model
                For Each eqface As AFace In face3
                    ' When FaceIDs is empty for an element, no selection changes for it.
                    model.NamedSelections.IfHasFaceThenAddFace(New AFace(e1, f), eqface)
                    ' Both selection calls use AFace(e1, f) as the old face, and that still names
                    ' the parent, because the parents are deleted only after this loop ends.
                    model.NamedSelections.IfHasFaceThenAddFaceCurrent(New AFace(e1, f), eqface, False)
                Next
            Next
        Next
        'delete old elements
        'sorted list
        Dim OrigElemsSorted As New List(Of Integer)
        ' This is the third time OrigElems is read, after the two passes above. It has to yield
        ' the same ids each time it is enumerated. A sequence that can be read only once would
        ' leave the later passes with nothing to do.
        OrigElemsSorted.InsertRange(0, OrigElems)
        ' Sorting and then reversing gives descending order; OrigElems {7, 3, 12} becomes 3, 7, 12
        ' and then 12, 7, 3. Equal ids end up next to each other.
        OrigElemsSorted.Sort()
        OrigElemsSorted.Reverse()

        ' Elements are deleted from the highest number down. If DeleteElement closes the gap by
        ' moving later elements down, this order keeps every number still waiting in the list
        ' pointing at the element it named. For {3, 7}, removing 7 first leaves 3 where it was,
        ' while removing 3 first could leave 7 naming another element. An id that appears twice in
        ' OrigElems is split twice above and passed here twice.
        For i As Integer = 0 To OrigElemsSorted.Count - 1
            ' Only the parents listed in OrigElems are removed here. The copies appended in the
            ' second pass stay, because their numbers never enter this list.
            model.DeleteElement(OrigElemsSorted(i))
        Next

    
    End Sub


End Class
