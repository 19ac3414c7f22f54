Partial Friend Class Templates

    ''' <summary>
    ''' A Const with no access modifier is Private, so only this class can use it.
    ''' </summary>
    Const NA As Integer = 0

    ''' <summary>
    ''' These fields are Shared, so every instance reads the same copy of each table. None of them
    ''' has an initializer, so each stays Nothing until it is assigned, and its bounds come from the
    ''' array assigned to it.
    ''' </summary>
    Shared TemplateData1(,) As Integer
    ''' <summary>
    ''' The number in each name is that table's index in TemplateData. The constructor puts Nothing
    ''' at index 0 and TemplateData1 at index 1, so TemplateDataN sits at index N and a template
    ''' number indexes the array with no offset.
    ''' </summary>
    Shared TemplateData2(,) As Integer
    Shared TemplateData3(,) As Integer
    Shared TemplateData4(,) As Integer
    Shared TemplateData5(,) As Integer
    ''' <summary>
    ''' TemplateData6 is the TwoRef quad split with every corner marked. Its row 0 reads 5, 5, 4: a
    ''' shape-5 original, five new nodes and four new elements. Rows 1 to 5 are therefore nodes,
    ''' rows 6 to 9 are elements and rows 10 to 15 are the six face rows. The constructor sets
    ''' TemplateData16 to TemplateData21 to this same array.
    ''' </summary>
    Shared TemplateData6(,) As Integer
    Shared TemplateData7(,) As Integer
    ''' <summary>
    ''' TemplateData8 to TemplateData11 are the TwoRef cases with one corner marked, one table per
    ''' corner. Each adds two edge midpoints and the centre and makes three quads, so row 0 reads 5,
    ''' 3, 3.
    ''' </summary>
    Shared TemplateData8(,) As Integer
    Shared TemplateData9(,) As Integer
    Shared TemplateData10(,) As Integer
    Shared TemplateData11(,) As Integer
    ''' <summary>
    ''' TemplateData12 to TemplateData15 are the TwoRef cases with two adjacent corners marked. Each
    ''' adds three edge midpoints and the centre and makes three quads and one TRI3, so row 0 reads
    ''' 5, 4, 4, and the TRI3 row leaves its last column NA.
    ''' </summary>
    Shared TemplateData12(,) As Integer
    Shared TemplateData13(,) As Integer
    Shared TemplateData14(,) As Integer
    Shared TemplateData15(,) As Integer
    ''' <summary>
    ''' TemplateData16 to TemplateData21 get no tables of their own; the constructor points each of
    ''' them at TemplateData6.
    ''' </summary>
    Shared TemplateData16(,) As Integer
    Shared TemplateData17(,) As Integer
    Shared TemplateData18(,) As Integer
    Shared TemplateData19(,) As Integer
    Shared TemplateData20(,) As Integer
    Shared TemplateData21(,) As Integer
    ''' <summary>
    ''' TemplateData22 to TemplateData25 are the ThreeRef cases with one corner marked. Each has six
    ''' new nodes, all given by R and S in thousandths with no midpoint rows, and five quads, so row
    ''' 0 reads 5, 6, 5.
    ''' </summary>
    Shared TemplateData22(,) As Integer
    Shared TemplateData23(,) As Integer
    Shared TemplateData24(,) As Integer
    Shared TemplateData25(,) As Integer
    ''' <summary>
    ''' TemplateData26 is the ThreeRef split with every corner marked: twelve new nodes on a 3 by 3
    ''' grid and nine quads. Its face rows need one column per new element, nine in all, so every
    ''' row of this table is padded with NA to nine columns. TemplateData31 to TemplateData36 point
    ''' at it.
    ''' </summary>
    Shared TemplateData26(,) As Integer
    ''' <summary>
    ''' TemplateData27 to TemplateData30 are the ThreeRef cases with two adjacent corners marked:
    ''' ten new nodes and eight quads. Each includes one interior node at 500 thousandths on one
    ''' axis, between the third points.
    ''' </summary>
    Shared TemplateData27(,) As Integer
    Shared TemplateData28(,) As Integer
    Shared TemplateData29(,) As Integer
    Shared TemplateData30(,) As Integer
    Shared TemplateData31(,) As Integer
    Shared TemplateData32(,) As Integer
    Shared TemplateData33(,) As Integer
    Shared TemplateData34(,) As Integer
    Shared TemplateData35(,) As Integer
    Shared TemplateData36(,) As Integer
    Shared TemplateData37(,) As Integer
    Shared TemplateData38(,) As Integer
    Shared TemplateData39(,) As Integer
    Shared TemplateData40(,) As Integer
    Shared TemplateData41(,) As Integer
    Shared TemplateData42(,) As Integer
    Shared TemplateData43(,) As Integer
    Shared TemplateData44(,) As Integer
    Shared TemplateData45(,) As Integer
    Shared TemplateData46(,) As Integer
    Shared TemplateData47(,) As Integer
    Shared TemplateData48(,) As Integer
    Shared TemplateData49(,) As Integer
    Shared TemplateData50(,) As Integer
    Shared TemplateData51(,) As Integer
    Shared TemplateData52(,) As Integer
    Shared TemplateData53(,) As Integer
    Shared TemplateData54(,) As Integer
    Shared TemplateData55(,) As Integer
    Shared TemplateData56(,) As Integer
    Shared TemplateData57(,) As Integer
    Shared TemplateData58(,) As Integer
    Shared TemplateData59(,) As Integer
    ''' <summary>
    ''' From here on, each table's name carries the element type after its number.
    ''' </summary>
    Shared TemplateData60_InvertLine2(,) As Integer
    ''' <summary>
    ''' Together with TemplateData60_InvertLine2, these fifteen tables fill indices 60 to 74. The
    ''' shape number in each one's row 0 is its index minus 59: 1 for Line2, rising in the order of
    ''' the names, to 15 for Hex20.
    ''' </summary>
    Shared TemplateData61_InvertLine3(,) As Integer
    Shared TemplateData62_InvertTri3(,) As Integer
    Shared TemplateData63_InvertTri6(,) As Integer
    Shared TemplateData64_InvertQuad4(,) As Integer
    Shared TemplateData65_InvertQuad8(,) As Integer
    Shared TemplateData66_InvertQuad9(,) As Integer
    Shared TemplateData67_InvertTet4(,) As Integer
    Shared TemplateData68_InvertTet10(,) As Integer
    Shared TemplateData69_InvertPyr5(,) As Integer
    Shared TemplateData70_InvertPyr13(,) As Integer
    Shared TemplateData71_InvertWedge6(,) As Integer
    Shared TemplateData72_InvertWedge15(,) As Integer
    Shared TemplateData73_InvertHex8(,) As Integer
    ''' <summary>
    ''' Index 74, the table that MaxshapeFaceIDtoTemplate returns.
    ''' </summary>
    Shared TemplateData74_InvertHex20(,) As Integer

    ''' <summary>
    ''' Indices 75 and 76 are the last entries in TemplateData, so that array's upper bound is 76.
    ''' </summary>
    Shared TemplateData75_Hole(,) As Integer
    Shared TemplateData76_Hole(,) As Integer

    ''' <summary>
    ''' Each entry is a separate two-dimensional table, so every entry keeps its own row and column
    ''' counts. This array is Nothing until it is assigned, and indexing it before then throws a
    ''' NullReferenceException.
    ''' </summary>
    Shared TemplateData()(,) As Integer

    ''' <summary>
    ''' Fills the tables once, before the first template is applied. Row 0 holds the original shape,
    ''' the number of new nodes and the number of new elements. Each new node row holds the two
    ''' original local nodes whose midpoint it is, or 0 and then R, S and T in thousandths. Each new
    ''' element row holds its shape and local nodes: positive is a new node, negative a local node of
    ''' the original. Then comes one row per original face ID, holding for each new element the face
    ''' that lies on it. NA marks a cell that is not read. Tables that no caller applies stay Nothing.
    ''' </summary>
    Shared Sub New()
        ' TwoRef, QUAD4: an edge with a marked corner is halved, so neighbours meet at its midpoint.
        ' All corners marked: the whole quad split 2 by 2.
        TemplateData6 = {
            {5, 5, 4, NA, NA},
            {1, 2, NA, NA, NA},
            {2, 3, NA, NA, NA},
            {3, 4, NA, NA, NA},
            {4, 1, NA, NA, NA},
            {0, NA, 500, 500, 0},
            {5, -1, 1, 5, 4},
            {5, 1, -2, 2, 5},
            {5, 5, 2, -3, 3},
            {5, 4, 5, 3, -4},
            {1, 1, NA, NA, NA},
            {NA, 2, 2, NA, NA},
            {NA, NA, 3, 3, NA},
            {4, NA, NA, 4, NA},
            {5, 5, 5, 5, NA},
            {6, 6, 6, 6, NA}}
        ' Corner 2 marked.
        TemplateData8 = {
            {5, 3, 3, NA, NA},
            {2, 3, NA, NA, NA},
            {1, 2, NA, NA, NA},
            {0, NA, 500, 500, 0},
            {5, -2, 1, 3, 2},
            {5, 1, -3, -4, 3},
            {5, 2, 3, -4, -1},
            {4, NA, 4, NA, NA},
            {1, 1, NA, NA, NA},
            {NA, 2, NA, NA, NA},
            {NA, NA, 3, NA, NA},
            {5, 5, 5, NA, NA},
            {6, 6, 6, NA, NA}}
        ' Corner 1 marked.
        TemplateData9 = {
            {5, 3, 3, NA, NA},
            {1, 2, NA, NA, NA},
            {4, 1, NA, NA, NA},
            {0, NA, 500, 500, 0},
            {5, -1, 1, 3, 2},
            {5, 1, -2, -3, 3},
            {5, 2, 3, -3, -4},
            {1, 1, NA, NA, NA},
            {NA, 2, NA, NA, NA},
            {NA, NA, 3, NA, NA},
            {4, NA, 4, NA, NA},
            {5, 5, 5, NA, NA},
            {6, 6, 6, NA, NA}}
        ' Corner 3 marked.
        TemplateData10 = {
            {5, 3, 3, NA, NA},
            {3, 4, NA, NA, NA},
            {2, 3, NA, NA, NA},
            {0, NA, 500, 500, 0},
            {5, -3, 1, 3, 2},
            {5, 1, -4, -1, 3},
            {5, 2, 3, -1, -2},
            {NA, NA, 3, NA, NA},
            {4, NA, 4, NA, NA},
            {1, 1, NA, NA, NA},
            {NA, 2, NA, NA, NA},
            {5, 5, 5, NA, NA},
            {6, 6, 6, NA, NA}}
        ' Corner 4 marked.
        TemplateData11 = {
            {5, 3, 3, NA, NA},
            {4, 1, NA, NA, NA},
            {3, 4, NA, NA, NA},
            {0, NA, 500, 500, 0},
            {5, -4, 1, 3, 2},
            {5, 1, -1, -2, 3},
            {5, 2, 3, -2, -3},
            {NA, 2, NA, NA, NA},
            {NA, NA, 3, NA, NA},
            {4, NA, 4, NA, NA},
            {1, 1, NA, NA, NA},
            {5, 5, 5, NA, NA},
            {6, 6, 6, NA, NA}}
        ' Corners 1 and 2 marked.
        ' Seven edge segments cannot close with quads alone, so one child is a TRI3.
        TemplateData12 = {
            {5, 4, 4, NA, NA},
            {1, 2, NA, NA, NA},
            {2, 3, NA, NA, NA},
            {4, 1, NA, NA, NA},
            {0, NA, 500, 500, 0},
            {5, -1, 1, 4, 3},
            {5, 1, -2, 2, 4},
            {5, 4, 2, -3, -4},
            {3, 3, 4, -4, NA},
            {1, 1, NA, NA, NA},
            {NA, 2, 2, NA, NA},
            {NA, NA, 3, NA, NA},
            {4, NA, NA, 3, NA},
            {5, 5, 5, 5, NA},
            {6, 6, 6, 6, NA}}
        ' Corners 2 and 3 marked.
        TemplateData13 = {
            {5, 4, 4, NA, NA},
            {2, 3, NA, NA, NA},
            {3, 4, NA, NA, NA},
            {1, 2, NA, NA, NA},
            {0, NA, 500, 500, 0},
            {5, -2, 1, 4, 3},
            {5, 1, -3, 2, 4},
            {5, 4, 2, -4, -1},
            {3, 3, 4, -1, NA},
            {4, NA, NA, 3, NA},
            {1, 1, NA, NA, NA},
            {NA, 2, 2, NA, NA},
            {NA, NA, 3, NA, NA},
            {5, 5, 5, 5, NA},
            {6, 6, 6, 6, NA}}
        ' Corners 3 and 4 marked.
        TemplateData14 = {
            {5, 4, 4, NA, NA},
            {3, 4, NA, NA, NA},
            {4, 1, NA, NA, NA},
            {2, 3, NA, NA, NA},
            {0, NA, 500, 500, 0},
            {5, -3, 1, 4, 3},
            {5, 1, -4, 2, 4},
            {5, 4, 2, -1, -2},
            {3, 3, 4, -2, NA},
            {NA, NA, 3, NA, NA},
            {4, NA, NA, 3, NA},
            {1, 1, NA, NA, NA},
            {NA, 2, 2, NA, NA},
            {5, 5, 5, 5, NA},
            {6, 6, 6, 6, NA}}
        ' Corners 4 and 1 marked.
        TemplateData15 = {
            {5, 4, 4, NA, NA},
            {4, 1, NA, NA, NA},
            {1, 2, NA, NA, NA},
            {3, 4, NA, NA, NA},
            {0, NA, 500, 500, 0},
            {5, -4, 1, 4, 3},
            {5, 1, -1, 2, 4},
            {5, 4, 2, -2, -3},
            {3, 3, 4, -3, NA},
            {NA, 2, 2, NA, NA},
            {NA, NA, 3, NA, NA},
            {4, NA, NA, 3, NA},
            {1, 1, NA, NA, NA},
            {5, 5, 5, 5, NA},
            {6, 6, 6, 6, NA}}
        ' Opposite corners and three corners mark every edge too, so they split the same way.
        TemplateData16 = TemplateData6
        ' Assigning an array copies only its reference, so TemplateData6 and TemplateData16 to
        ' TemplateData21 are one shared array. A cell written through any of these seven names
        ' changes for all of them.
        TemplateData17 = TemplateData6
        ' A trace through TemplateData6: node row 1 reads 1, 2, so new node 1 is the midpoint of
        ' local nodes 1 and 2. Node row 5 reads 0, NA, 500, 500, 0, so new node 5 sits at R = 0.5,
        ' S = 0.5, T = 0. Element row 5, -1, 1, 5, 4 is a quad through original node 1 and new
        ' nodes 1, 5 and 4.
        TemplateData18 = TemplateData6
        ' In a face row, column k - 1 stands for new element k. Face row 4 of TemplateData6 reads
        ' 4, NA, NA, 4, so elements 1 and 4 put their face 4 on original face 4. For example,
        ' element 1's last edge runs from new node 4, the midpoint of edge 4-1, back to original
        ' node 1. Face rows 5 and 6 read 5 and 6 for all four quads.
        TemplateData19 = TemplateData6
        ' In TemplateData8, with corner 2 marked, new nodes 1 and 2 are the midpoints of edges 2-3
        ' and 1-2, and new node 3 is the centre. Element 5, -2, 1, 3, 2 is the corner quad at node
        ' 2. The other two quads each reach two unmarked corners, so edges 3-4 and 4-1 stay whole.
        TemplateData20 = TemplateData6
        ' In TemplateData12, with corners 1 and 2 marked, edges 1-2, 2-3 and 4-1 are halved and
        ' edge 3-4 stays whole. The TRI3 row 3, 3, 4, -4 closes the gap between the midpoint of
        ' 4-1, the centre and original node 4.
        TemplateData21 = TemplateData6

        ' ThreeRef, QUAD4: an edge with a marked corner is cut in thirds (codes 333 and 666).
        ' Corner 2 marked.
        TemplateData22 = {
            {5, 6, 5, NA, NA},
            {0, NA, 1000, 333, 0},
            {0, NA, 1000, 666, 0},
            {0, NA, 666, 0, 0},
            {0, NA, 333, 0, 0},
            {0, NA, 666, 333, 0},
            {0, NA, 333, 666, 0},
            {5, -2, 1, 5, 3},
            {5, 1, 2, 6, 5},
            {5, 2, -3, -4, 6},
            {5, 3, 5, 6, 4},
            {5, 4, 6, -4, -1},
            {4, NA, NA, 4, 4},
            {1, 1, 1, NA, NA},
            {NA, NA, 2, NA, NA},
            {NA, NA, NA, NA, 3},
            {5, 5, 5, 5, 5},
            {6, 6, 6, 6, 6}}
        ' Corner 1 marked.
        TemplateData23 = {
            {5, 6, 5, NA, NA},
            {0, NA, 333, 0, 0},
            {0, NA, 666, 0, 0},
            {0, NA, 0, 333, 0},
            {0, NA, 0, 666, 0},
            {0, NA, 333, 333, 0},
            {0, NA, 666, 666, 0},
            {5, -1, 1, 5, 3},
            {5, 1, 2, 6, 5},
            {5, 2, -2, -3, 6},
            {5, 3, 5, 6, 4},
            {5, 4, 6, -3, -4},
            {1, 1, 1, NA, NA},
            {NA, NA, 2, NA, NA},
            {NA, NA, NA, NA, 3},
            {4, NA, NA, 4, 4},
            {5, 5, 5, 5, 5},
            {6, 6, 6, 6, 6}}
        ' Corner 3 marked.
        TemplateData24 = {
            {5, 6, 5, NA, NA},
            {0, NA, 666, 1000, 0},
            {0, NA, 333, 1000, 0},
            {0, NA, 1000, 666, 0},
            {0, NA, 1000, 333, 0},
            {0, NA, 666, 666, 0},
            {0, NA, 333, 333, 0},
            {5, -3, 1, 5, 3},
            {5, 1, 2, 6, 5},
            {5, 2, -4, -1, 6},
            {5, 3, 5, 6, 4},
            {5, 4, 6, -1, -2},
            {NA, NA, NA, NA, 3},
            {4, NA, NA, 4, 4},
            {1, 1, 1, NA, NA},
            {NA, NA, 2, NA, NA},
            {5, 5, 5, 5, 5},
            {6, 6, 6, 6, 6}}
        ' Corner 4 marked.
        TemplateData25 = {
            {5, 6, 5, NA, NA},
            {0, NA, 0, 666, 0},
            {0, NA, 0, 333, 0},
            {0, NA, 333, 1000, 0},
            {0, NA, 666, 1000, 0},
            {0, NA, 333, 666, 0},
            {0, NA, 666, 333, 0},
            {5, -4, 1, 5, 3},
            {5, 1, 2, 6, 5},
            {5, 2, -1, -2, 6},
            {5, 3, 5, 6, 4},
            {5, 4, 6, -2, -3},
            {NA, NA, 2, NA, NA},
            {NA, NA, NA, NA, 3},
            {4, NA, NA, 4, 4},
            {1, 1, 1, NA, NA},
            {5, 5, 5, 5, 5},
            {6, 6, 6, 6, 6}}
        ' All corners marked: the whole quad split 3 by 3.
        TemplateData26 = {
            {5, 12, 9, NA, NA, NA, NA, NA, NA},
            {0, NA, 333, 0, 0, NA, NA, NA, NA},
            {0, NA, 666, 0, 0, NA, NA, NA, NA},
            {0, NA, 0, 333, 0, NA, NA, NA, NA},
            {0, NA, 333, 333, 0, NA, NA, NA, NA},
            {0, NA, 666, 333, 0, NA, NA, NA, NA},
            {0, NA, 1000, 333, 0, NA, NA, NA, NA},
            {0, NA, 0, 666, 0, NA, NA, NA, NA},
            {0, NA, 333, 666, 0, NA, NA, NA, NA},
            {0, NA, 666, 666, 0, NA, NA, NA, NA},
            {0, NA, 1000, 666, 0, NA, NA, NA, NA},
            {0, NA, 333, 1000, 0, NA, NA, NA, NA},
            {0, NA, 666, 1000, 0, NA, NA, NA, NA},
            {5, -1, 1, 4, 3, NA, NA, NA, NA},
            {5, 1, 2, 5, 4, NA, NA, NA, NA},
            {5, 2, -2, 6, 5, NA, NA, NA, NA},
            {5, 3, 4, 8, 7, NA, NA, NA, NA},
            {5, 4, 5, 9, 8, NA, NA, NA, NA},
            {5, 5, 6, 10, 9, NA, NA, NA, NA},
            {5, 7, 8, 11, -4, NA, NA, NA, NA},
            {5, 8, 9, 12, 11, NA, NA, NA, NA},
            {5, 9, 10, -3, 12, NA, NA, NA, NA},
            {1, 1, 1, NA, NA, NA, NA, NA, NA},
            {NA, NA, 2, NA, NA, 2, NA, NA, 2},
            {NA, NA, NA, NA, NA, NA, 3, 3, 3},
            {4, NA, NA, 4, NA, NA, 4, NA, NA},
            {5, 5, 5, 5, 5, 5, 5, 5, 5},
            {6, 6, 6, 6, 6, 6, 6, 6, 6}}
        ' Corners 4 and 1 marked.
        TemplateData27 = {
            {5, 10, 8, NA, NA, NA, NA, NA},
            {0, NA, 0, 666, 0, NA, NA, NA},
            {0, NA, 0, 333, 0, NA, NA, NA},
            {0, NA, 333, 0, 0, NA, NA, NA},
            {0, NA, 666, 0, 0, NA, NA, NA},
            {0, NA, 333, 1000, 0, NA, NA, NA},
            {0, NA, 666, 1000, 0, NA, NA, NA},
            {0, NA, 333, 666, 0, NA, NA, NA},
            {0, NA, 333, 333, 0, NA, NA, NA},
            {0, NA, 666, 666, 0, NA, NA, NA},
            {0, NA, 500, 333, 0, NA, NA, NA},
            {5, -4, 1, 7, 5, NA, NA, NA},
            {5, 1, 2, 8, 7, NA, NA, NA},
            {5, 2, -1, 3, 8, NA, NA, NA},
            {5, 5, 7, 9, 6, NA, NA, NA},
            {5, 7, 8, 10, 9, NA, NA, NA},
            {5, 8, 3, 4, 10, NA, NA, NA},
            {5, 9, 10, 4, -2, NA, NA, NA},
            {5, 6, 9, -2, -3, NA, NA, NA},
            {NA, NA, 2, NA, NA, 2, 3, NA},
            {NA, NA, NA, NA, NA, NA, NA, 3},
            {4, NA, NA, 4, NA, NA, NA, 4},
            {1, 1, 1, NA, NA, NA, NA, NA},
            {5, 5, 5, 5, 5, 5, 5, 5},
            {6, 6, 6, 6, 6, 6, 6, 6}}
        ' Corners 1 and 2 marked.
        TemplateData28 = {
            {5, 10, 8, NA, NA, NA, NA, NA},
            {0, NA, 333, 0, 0, NA, NA, NA},
            {0, NA, 666, 0, 0, NA, NA, NA},
            {0, NA, 1000, 333, 0, NA, NA, NA},
            {0, NA, 1000, 666, 0, NA, NA, NA},
            {0, NA, 0, 333, 0, NA, NA, NA},
            {0, NA, 0, 666, 0, NA, NA, NA},
            {0, NA, 333, 333, 0, NA, NA, NA},
            {0, NA, 666, 333, 0, NA, NA, NA},
            {0, NA, 333, 666, 0, NA, NA, NA},
            {0, NA, 666, 500, 0, NA, NA, NA},
            {5, -1, 1, 7, 5, NA, NA, NA},
            {5, 1, 2, 8, 7, NA, NA, NA},
            {5, 2, -2, 3, 8, NA, NA, NA},
            {5, 5, 7, 9, 6, NA, NA, NA},
            {5, 7, 8, 10, 9, NA, NA, NA},
            {5, 8, 3, 4, 10, NA, NA, NA},
            {5, 9, 10, 4, -3, NA, NA, NA},
            {5, 6, 9, -3, -4, NA, NA, NA},
            {1, 1, 1, NA, NA, NA, NA, NA},
            {NA, NA, 2, NA, NA, 2, 3, NA},
            {NA, NA, NA, NA, NA, NA, NA, 3},
            {4, NA, NA, 4, NA, NA, NA, 4},
            {5, 5, 5, 5, 5, 5, 5, 5},
            {6, 6, 6, 6, 6, 6, 6, 6}}
        ' Corners 2 and 3 marked.
        TemplateData29 = {
            {5, 10, 8, NA, NA, NA, NA, NA},
            {0, NA, 1000, 333, 0, NA, NA, NA},
            {0, NA, 1000, 666, 0, NA, NA, NA},
            {0, NA, 666, 1000, 0, NA, NA, NA},
            {0, NA, 333, 1000, 0, NA, NA, NA},
            {0, NA, 666, 0, 0, NA, NA, NA},
            {0, NA, 333, 0, 0, NA, NA, NA},
            {0, NA, 666, 333, 0, NA, NA, NA},
            {0, NA, 666, 666, 0, NA, NA, NA},
            {0, NA, 333, 333, 0, NA, NA, NA},
            {0, NA, 500, 666, 0, NA, NA, NA},
            {5, -2, 1, 7, 5, NA, NA, NA},
            {5, 1, 2, 8, 7, NA, NA, NA},
            {5, 2, -3, 3, 8, NA, NA, NA},
            {5, 5, 7, 9, 6, NA, NA, NA},
            {5, 7, 8, 10, 9, NA, NA, NA},
            {5, 8, 3, 4, 10, NA, NA, NA},
            {5, 9, 10, 4, -4, NA, NA, NA},
            {5, 6, 9, -4, -1, NA, NA, NA},
            {4, NA, NA, 4, NA, NA, NA, 4},
            {1, 1, 1, NA, NA, NA, NA, NA},
            {NA, NA, 2, NA, NA, 2, 3, NA},
            {NA, NA, NA, NA, NA, NA, NA, 3},
            {5, 5, 5, 5, 5, 5, 5, 5},
            {6, 6, 6, 6, 6, 6, 6, 6}}
        ' Corners 3 and 4 marked.
        TemplateData30 = {
            {5, 10, 8, NA, NA, NA, NA, NA},
            {0, NA, 666, 1000, 0, NA, NA, NA},
            {0, NA, 333, 1000, 0, NA, NA, NA},
            {0, NA, 0, 666, 0, NA, NA, NA},
            {0, NA, 0, 333, 0, NA, NA, NA},
            {0, NA, 1000, 666, 0, NA, NA, NA},
            {0, NA, 1000, 333, 0, NA, NA, NA},
            {0, NA, 666, 666, 0, NA, NA, NA},
            {0, NA, 333, 666, 0, NA, NA, NA},
            {0, NA, 666, 333, 0, NA, NA, NA},
            {0, NA, 333, 500, 0, NA, NA, NA},
            {5, -3, 1, 7, 5, NA, NA, NA},
            {5, 1, 2, 8, 7, NA, NA, NA},
            {5, 2, -4, 3, 8, NA, NA, NA},
            {5, 5, 7, 9, 6, NA, NA, NA},
            {5, 7, 8, 10, 9, NA, NA, NA},
            {5, 8, 3, 4, 10, NA, NA, NA},
            {5, 9, 10, 4, -1, NA, NA, NA},
            {5, 6, 9, -1, -2, NA, NA, NA},
            {NA, NA, NA, NA, NA, NA, NA, 3},
            {4, NA, NA, 4, NA, NA, NA, 4},
            {1, 1, 1, NA, NA, NA, NA, NA},
            {NA, NA, 2, NA, NA, 2, 3, NA},
            {5, 5, 5, 5, 5, 5, 5, 5},
            {6, 6, 6, 6, 6, 6, 6, 6}}
        ' Opposite corners and three corners mark every edge too, so they split the same way.
        TemplateData31 = TemplateData26
        ' As with TemplateData6, these names share one array with TemplateData26 by reference.
        TemplateData32 = TemplateData26
        ' TemplateData26 lists its nodes row by row of the grid: nodes 1 and 2 at R = 0.333 and
        ' 0.666 on S = 0, nodes 3 to 6 on S = 0.333, nodes 7 to 10 on S = 0.666, and nodes 11 and
        ' 12 on S = 1. The element rows place original nodes 1 to 4 at the grid corners (0,0),
        ' (1,0), (1,1) and (0,1).
        TemplateData33 = TemplateData26
        ' Face row 2 of TemplateData26 reads NA, NA, 2, NA, NA, 2, NA, NA, 2. Elements 3, 6 and 9
        ' form the column along R = 1, and each puts its face 2 on original face 2. For example,
        ' element 6 runs from node 6 at (1, 0.333) to node 10 at (1, 0.666) on that face.
        TemplateData34 = TemplateData26
        ' In TemplateData22, with corner 2 marked, nodes 1 and 2 cut edge 2-3 at S = 0.333 and
        ' 0.666. Nodes 3 and 4 cut edge 1-2 at R = 0.666 and 0.333. So element 5, -2, 1, 5, 3 is
        ' the corner square at node 2, with node 5 at (0.666, 0.333) as its inner corner.
        TemplateData35 = TemplateData26
        ' In TemplateData27, node 10 at R = 0.5, S = 0.333 is the one interior node off the
        ' third-point grid, and three quads meet there. The last two quads reach original corners
        ' 2 and 3, so edge 2-3 stays whole.
        TemplateData36 = TemplateData26

        ' Invert: no new node, one element of the same shape with its nodes in mirrored order.
        TemplateData60_InvertLine2 = {
            {1, 0, 1, NA, NA},
            {1, -2, -1, NA, NA},
            {1, NA, NA, NA, NA},
            {3, NA, NA, NA, NA},
            {2, NA, NA, NA, NA}}
        ' Each invert table's row 0 reads shape, 0, 1: zero new nodes and one element. Row 1 is
        ' therefore that element and every later row is a face row. Here the literal 0 is a count;
        ' it matches NA only because NA is 0. This table reverses all three nodes, so position 1
        ' takes original node 3, and its face rows match Line2's, with faces 2 and 3 swapped.
        TemplateData61_InvertLine3 = {
            {2, 0, 1, NA, NA},
            {2, -3, -2, -1, NA},
            {1, NA, NA, NA, NA},
            {3, NA, NA, NA, NA},
            {2, NA, NA, NA, NA}}
        ' Swaps nodes 1 and 2 and keeps node 3. The face rows swap faces 2 and 3 and faces 5 and
        ' 6. The fourth face row holds only NA.
        TemplateData62_InvertTri3 = {
            {3, 0, 1, NA, NA},
            {3, -2, -1, -3, NA},
            {1, NA, NA, NA, NA},
            {3, NA, NA, NA, NA},
            {2, NA, NA, NA, NA},
            {NA, NA, NA, NA, NA},
            {6, NA, NA, NA, NA},
            {5, NA, NA, NA, NA}}
        ' Reverses the first three nodes as 3, 2, 1 and the next three as 6, 5, 4. Its face rows
        ' are the same as the Tri3 table's.
        TemplateData63_InvertTri6 = {
            {4, 0, 1, NA, NA, NA, NA},
            {4, -3, -2, -1, -6, -5, -4},
            {1, NA, NA, NA, NA, NA, NA},
            {3, NA, NA, NA, NA, NA, NA},
            {2, NA, NA, NA, NA, NA, NA},
            {NA, NA, NA, NA, NA, NA, NA},
            {6, NA, NA, NA, NA, NA, NA},
            {5, NA, NA, NA, NA, NA, NA}}
        ' Node order is 2, 1, 4, 3, so new position 1 takes original node 2. The face rows map 1
        ' to 1, 2 to 4, 3 to 3, 4 to 2, 5 to 6 and 6 to 5.
        TemplateData64_InvertQuad4 = {
            {5, 0, 1, NA, NA},
            {5, -2, -1, -4, -3},
            {1, NA, NA, NA, NA},
            {4, NA, NA, NA, NA},
            {3, NA, NA, NA, NA},
            {2, NA, NA, NA, NA},
            {6, NA, NA, NA, NA},
            {5, NA, NA, NA, NA}}
        ' Positions 1 to 3 take original nodes 3, 2 and 1, and positions 4 to 8 take nodes 8, 7,
        ' 6, 5 and 4. The face rows match the Quad4 table.
        TemplateData65_InvertQuad8 = {
            {6, 0, 1, NA, NA, NA, NA, NA, NA},
            {6, -3, -2, -1, -8, -7, -6, -5, -4},
            {1, NA, NA, NA, NA, NA, NA, NA, NA},
            {4, NA, NA, NA, NA, NA, NA, NA, NA},
            {3, NA, NA, NA, NA, NA, NA, NA, NA},
            {2, NA, NA, NA, NA, NA, NA, NA, NA},
            {6, NA, NA, NA, NA, NA, NA, NA, NA},
            {5, NA, NA, NA, NA, NA, NA, NA, NA}}
        ' Same node order as the Quad8 table, with node 9 kept last. Each row is ten columns wide:
        ' the shape plus nine nodes.
        TemplateData66_InvertQuad9 = {
            {7, 0, 1, NA, NA, NA, NA, NA, NA, NA},
            {7, -3, -2, -1, -8, -7, -6, -5, -4, -9},
            {1, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {4, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {3, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {2, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {6, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {5, NA, NA, NA, NA, NA, NA, NA, NA, NA}}
        ' Swaps nodes 2 and 3. Faces 2 and 4 trade places, while faces 1 and 3 map to themselves.
        TemplateData67_InvertTet4 = {
            {8, 0, 1, NA, NA},
            {8, -1, -3, -2, -4},
            {1, NA, NA, NA, NA},
            {4, NA, NA, NA, NA},
            {3, NA, NA, NA, NA},
            {2, NA, NA, NA, NA}}
        ' The corners follow the Tet4 order 1, 3, 2, 4. Of the next six nodes, 5 and 7 swap and 9
        ' and 10 swap, while 6 and 8 keep their places.
        TemplateData68_InvertTet10 = {
            {9, 0, 1, NA, NA, NA, NA, NA, NA, NA, NA},
            {9, -1, -3, -2, -4, -7, -6, -5, -8, -10, -9},
            {1, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {4, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {3, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {2, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA}}
        ' Swaps nodes 2 and 4 and keeps nodes 1, 3 and 5. The face rows begin with 4: faces 1 and
        ' 4 swap, faces 2 and 3 swap, and face 5 stays.
        TemplateData69_InvertPyr5 = {
            {10, 0, 1, NA, NA, NA},
            {10, -1, -4, -3, -2, -5},
            {4, NA, NA, NA, NA, NA},
            {3, NA, NA, NA, NA, NA},
            {2, NA, NA, NA, NA, NA},
            {1, NA, NA, NA, NA, NA},
            {5, NA, NA, NA, NA, NA}}
        ' The corners follow the Pyr5 order. Positions 6 to 9 take nodes 9, 8, 7 and 6, position
        ' 10 keeps node 10, and positions 11 to 13 take nodes 13, 12 and 11. The face rows match
        ' the Pyr5 table.
        TemplateData70_InvertPyr13 = {
            {11, 0, 1, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {11, -1, -4, -3, -2, -5, -9, -8, -7, -6, -10, -13, -12, -11},
            {4, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {3, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {2, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {1, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {5, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA}}
        ' Swaps node 2 with 3 and node 5 with 6. Faces 3 and 5 trade places, and faces 1, 2 and 4
        ' map to themselves.
        TemplateData71_InvertWedge6 = {
            {12, 0, 1, NA, NA, NA, NA},
            {12, -1, -3, -2, -4, -6, -5},
            {1, NA, NA, NA, NA, NA, NA},
            {2, NA, NA, NA, NA, NA, NA},
            {5, NA, NA, NA, NA, NA, NA},
            {4, NA, NA, NA, NA, NA, NA},
            {3, NA, NA, NA, NA, NA, NA}}
        ' The corners follow the Wedge6 order. Positions 7 to 9 take nodes 9, 8 and 7, position 10
        ' keeps node 10, nodes 11 and 12 swap, and positions 13 to 15 take nodes 15, 14 and 13.
        ' Each row is sixteen columns wide: the shape plus fifteen nodes.
        TemplateData72_InvertWedge15 = {
            {13, 0, 1, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {13, -1, -3, -2, -4, -6, -5, -9, -8, -7, -10, -12, -11, -15, -14, -13},
            {1, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {2, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {5, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {4, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {3, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA}}
        ' Node order is 1, 4, 3, 2, 5, 8, 7, 6, so nodes 2 and 4 swap, as do nodes 6 and 8. Faces
        ' 3 and 6 trade places, faces 4 and 5 trade places, and faces 1 and 2 map to themselves.
        TemplateData73_InvertHex8 = {
            {14, 0, 1, NA, NA, NA, NA, NA, NA},
            {14, -1, -4, -3, -2, -5, -8, -7, -6},
            {1, NA, NA, NA, NA, NA, NA, NA, NA},
            {2, NA, NA, NA, NA, NA, NA, NA, NA},
            {6, NA, NA, NA, NA, NA, NA, NA, NA},
            {5, NA, NA, NA, NA, NA, NA, NA, NA},
            {4, NA, NA, NA, NA, NA, NA, NA, NA},
            {3, NA, NA, NA, NA, NA, NA, NA, NA}}
        ' The corners follow the Hex8 order. Positions 9 to 12 take nodes 12, 11, 10 and 9,
        ' positions 13 to 16 take nodes 13, 16, 15 and 14, and positions 17 to 20 take nodes 20,
        ' 19, 18 and 17. The face rows match the Hex8 table.
        TemplateData74_InvertHex20 = {
            {15, 0, 1, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {15, -1, -4, -3, -2, -5, -8, -7, -6, -12, -11, -10, -9, -13, -16, -15, -14, -20, -19, -18, -17},
            {1, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {2, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {6, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {5, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {4, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA},
            {3, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA, NA}}

        ' TemplateData has 77 entries: Nothing at index 0, then the fields in number order up to
        ' index 76. The initializer stores whatever array each field holds at this point, so this
        ' line must stay after every assignment above; a table assigned after it would leave its
        ' entry Nothing here. A template number of 0, or one whose field was never assigned,
        ' yields Nothing, and indexing into that throws.
        TemplateData = New Integer()(,) {Nothing, TemplateData1, TemplateData2, TemplateData3, TemplateData4, _
            TemplateData5, TemplateData6, TemplateData7, TemplateData8, TemplateData9, TemplateData10, _
            TemplateData11, TemplateData12, TemplateData13, TemplateData14, TemplateData15, TemplateData16, _
            TemplateData17, TemplateData18, TemplateData19, TemplateData20, TemplateData21, TemplateData22, _
            TemplateData23, TemplateData24, TemplateData25, TemplateData26, TemplateData27, TemplateData28, _
            TemplateData29, TemplateData30, TemplateData31, TemplateData32, TemplateData33, TemplateData34, _
            TemplateData35, TemplateData36, TemplateData37, TemplateData38, TemplateData39, TemplateData40, _
            TemplateData41, TemplateData42, TemplateData43, TemplateData44, TemplateData45, TemplateData46, _
            TemplateData47, TemplateData48, TemplateData49, TemplateData50, TemplateData51, TemplateData52, _
            TemplateData53, TemplateData54, TemplateData55, TemplateData56, TemplateData57, TemplateData58, _
            TemplateData59, TemplateData60_InvertLine2, TemplateData61_InvertLine3, _
            TemplateData62_InvertTri3, TemplateData63_InvertTri6, TemplateData64_InvertQuad4, _
            TemplateData65_InvertQuad8, TemplateData66_InvertQuad9, TemplateData67_InvertTet4, _
            TemplateData68_InvertTet10, TemplateData69_InvertPyr5, TemplateData70_InvertPyr13, _
            TemplateData71_InvertWedge6, TemplateData72_InvertWedge15, TemplateData73_InvertHex8, _
            TemplateData74_InvertHex20, TemplateData75_Hole, TemplateData76_Hole}
    End Sub

    ''' <summary>
    ''' Each gives the template number for a key of face IDs on its shape. Key "1" is the template
    ''' that inverts the element, as MeshTools.Invert uses it.
    ''' </summary>
    Public Shared Function Line2FaceIDtoTemplate(ByVal FaceID As String) As Integer
        ' Any other key ends the function without a Return, so it yields Integer's default of 0,
        ' which selects the Nothing entry of TemplateData. The comparison is on the whole string,
        ' so keys such as " 1" or "01" also give 0. A Nothing key compares as an empty string in
        ' Visual Basic, so it gives 0 as well without throwing.
        If FaceID = "1" Then Return 60
    End Function

    ''' <summary>
    ''' Key "1" gives 61, whose row 0 reads 2, 0, 1: one Line3 element and no new nodes.
    ''' </summary>
    Public Shared Function Line3FaceIDtoTemplate(ByVal FaceID As String) As Integer
        If FaceID = "1" Then Return 61
    End Function

    ''' <summary>
    ''' Key "1" gives 62, whose single element is a shape-3 triangle through original nodes 2, 1 and
    ''' 3.
    ''' </summary>
    Public Shared Function Tri3FaceIDtoTemplate(ByVal FaceID As String) As Integer
        If FaceID = "1" Then Return 62
    End Function

    ''' <summary>
    ''' Key "1" gives 63. Like 62, it carries original face 1 to face 1 and leaves face 4 as NA.
    ''' </summary>
    Public Shared Function Tri6FaceIDtoTemplate(ByVal FaceID As String) As Integer
        If FaceID = "1" Then Return 63
    End Function

    ''' <summary>
    ''' Key "1" gives 64, whose single element row reads 5, -2, -1, -4, -3.
    ''' </summary>
    Public Shared Function Quad4FaceIDtoTemplate(ByVal FaceID As String) As Integer
        If FaceID = "1" Then Return 64
    End Function

    ''' <summary>
    ''' Key "1" gives 65, the shape-6 table with eight nodes per element.
    ''' </summary>
    Public Shared Function Quad8FaceIDtoTemplate(ByVal FaceID As String) As Integer
        If FaceID = "1" Then Return 65
    End Function

    ''' <summary>
    ''' Key "1" gives 66, the shape-7 table; node 9 keeps position 9.
    ''' </summary>
    Public Shared Function Quad9FaceIDtoTemplate(ByVal FaceID As String) As Integer
        If FaceID = "1" Then Return 66
    End Function

    ''' <summary>
    ''' Key "1" gives 67, which has four face rows, one per face of the shape-8 element.
    ''' </summary>
    Public Shared Function Tet4FaceIDtoTemplate(ByVal FaceID As String) As Integer
        If FaceID = "1" Then Return 67
    End Function

    ''' <summary>
    ''' Key "1" gives 68, the shape-9 table with ten nodes per element.
    ''' </summary>
    Public Shared Function Tet10FaceIDtoTemplate(ByVal FaceID As String) As Integer
        If FaceID = "1" Then Return 68
    End Function

    ''' <summary>
    ''' Key "1" gives 69, which has five face rows; face 5 maps to itself.
    ''' </summary>
    Public Shared Function Pyr5FaceIDtoTemplate(ByVal FaceID As String) As Integer
        If FaceID = "1" Then Return 69
    End Function

    ''' <summary>
    ''' Key "1" gives 70, the shape-11 table whose element row lists thirteen nodes.
    ''' </summary>
    Public Shared Function Pyr13FaceIDtoTemplate(ByVal FaceID As String) As Integer
        If FaceID = "1" Then Return 70
    End Function

    ''' <summary>
    ''' Key "1" gives 71, the shape-12 table with six nodes per element.
    ''' </summary>
    Public Shared Function Wedge6FaceIDtoTemplate(ByVal FaceID As String) As Integer
        If FaceID = "1" Then Return 71
    End Function

    ''' <summary>
    ''' Key "1" gives 72, the shape-13 table with fifteen nodes per element.
    ''' </summary>
    Public Shared Function Wedge15FaceIDtoTemplate(ByVal FaceID As String) As Integer
        If FaceID = "1" Then Return 72
    End Function

    ''' <summary>
    ''' Key "1" gives 73, the shape-14 table with eight nodes per element.
    ''' </summary>
    Public Shared Function Hex8FaceIDtoTemplate(ByVal FaceID As String) As Integer
        If FaceID = "1" Then Return 73
    End Function

    ''' <summary>
    ''' Key "1" gives 74, the Hex20 table with shape 15 in row 0, the highest shape number among the
    ''' invert tables.
    ''' </summary>
    Public Shared Function MaxshapeFaceIDtoTemplate(ByVal FaceID As String) As Integer
        If FaceID = "1" Then Return 74
    End Function

End Class
