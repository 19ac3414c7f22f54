Partial Class ElementMatrices

#Region " Finite Element Routines "

    ''' <summary>
    ''' Fills MassMatrix with the consistent mass terms for a solid element of the given Shape, each
    ''' term a fixed fraction times ElementMass. Degrees of freedom are numbered from 1: node n in
    ''' direction d (1 to 3) sits at row and column (n - 1) * 3 + d, so row and column 0 are cleared
    ''' but never written. EType is used as the node count, because the final loop mirrors EType * 3
    ''' rows and columns. It must match the number of nodes the chosen Shape writes, and both array
    ''' bounds must reach at least EType * 3. An ElementMass of zero gives an all-zero matrix, and a
    ''' Shape with no case below leaves the matrix all zero as well.
    ''' </summary>
    Private Shared Sub MassConsistentSolid(ByVal Shape As ShapeType, ByVal EType As Integer, ByVal MassMatrix(,) As Double, ByVal ElementMass As Double)
        'Calculates the consistant mass matrix for the 3D element provided

        ' Zero the mass matrix
        System.Array.Clear(MassMatrix, 0, MassMatrix.Length)
        ' Every case writes only the upper triangle, and only couplings between the same direction
        ' at two nodes; x never couples to y or z. All other entries rely on the clear above, so
        ' it must stay ahead of this block, and the mirror loop must stay after it. In every case
        ' the terms for one direction add up to ElementMass once both triangles are counted, which
        ' gives a quick check after editing any coefficient.
        Select Case Shape

            ' Per direction, the diagonal is 0.1 and every pair of nodes is 0.05, so the sum is 4
            ' * 0.1 + 12 * 0.05 = 1.0. With ElementMass = 2 that gives 0.2 on the diagonal and 0.1
            ' off it.
            Case ShapeType.TET4 'Linear tetrahedron
                ' Unlike the other shapes, this one builds its entries from loop offsets rather
                ' than listing each pair.
                For I As Integer = 1 To 4
                    ' MM1 picks the direction, so with I = 2 and MM1 = 3 the diagonal write lands
                    ' at (6, 6) and the +1 offset at (6, 9), which is node 2 with node 3 in
                    ' direction 3. The largest index reached is 12, at I = 4 and MM1 = 3, so both
                    ' array bounds must be at least 12 for this shape.
                    For MM1 As Integer = 1 To 3
                        ' The +0 offset places the node's own diagonal term at ((I - 1) * 3 + MM1)
                        ' in both row and column.
                        MassMatrix((I - 1) * 3 + MM1, (I - 1 + 0) * 3 + MM1) = 0.1 * ElementMass
                        ' The guards keep the column node at 4 or below. Offset +1 gives pairs
                        ' (1,2), (2,3), (3,4), +2 gives (1,3), (2,4), and +3 gives (1,4), so each
                        ' of the six pairs is written once and only above the diagonal.
                        If I <= 3 Then MassMatrix((I - 1) * 3 + MM1, (I - 1 + 1) * 3 + MM1) = 0.05 * ElementMass
                        ' Trace I = 1, MM1 = 1: the column is (0 + 2) * 3 + 1 = 7, which is node 3
                        ' in direction 1, and it holds 0.05 * ElementMass. At I = 3 the guard
                        ' fails, because the column would then belong to a fifth node that this
                        ' shape does not have.
                        If I <= 2 Then MassMatrix((I - 1) * 3 + MM1, (I - 1 + 2) * 3 + MM1) = 0.05 * ElementMass
                        ' Only I = 1 passes, so this writes just (1, 10), (2, 11) and (3, 12), the
                        ' node 1 to node 4 pairs. With the lines above, each direction gets 4
                        ' diagonal and 6 upper entries, 10 writes per direction and 30 in all.
                        If I <= 1 Then MassMatrix((I - 1) * 3 + MM1, (I - 1 + 3) * 3 + MM1) = 0.05 * ElementMass
                    Next MM1
                Next I

            ' Nodes 1 to 4 have a diagonal of 0.064 and node 5 has 0.104. Pairs among nodes 1 to 4
            ' are 0.032 or 0.016, and each of them pairs with node 5 at 0.04. The full rows sum to
            ' 0.184 for each of nodes 1 to 4 and 0.264 for node 5, and 4 * 0.184 + 0.264 = 1.0.
            Case ShapeType.PYR5

                ' The offsets 0, 3, 6 and so on are (node - 1) * 3, so 12 + MM1 is node 5 in
                ' direction MM1. The same layout holds in every case below, with the last offset
                ' showing the node count.
                For MM1 As Integer = 1 To 3
                    ' With ElementMass = 10 this puts 0.64 at (MM1, MM1). Nodes 1 to 4 all share
                    ' this diagonal, and the row sums above hold only while the four stay equal.
                    MassMatrix(0 + MM1, 0 + MM1) = (0.064) * ElementMass

                    ' Node 1 meets node 2 at 0.032, the same value it has with node 4 a few lines
                    ' down. Node 3 gets half of that.
                    MassMatrix(0 + MM1, 3 + MM1) = (0.032) * ElementMass

                    ' The 0.016 pairs are node 1 with node 3 here and node 2 with node 4 further
                    ' down. These are the only two of the six pairs among nodes 1 to 4 at the
                    ' lower value; the other four are 0.032.
                    MassMatrix(0 + MM1, 6 + MM1) = (0.016) * ElementMass

                    MassMatrix(0 + MM1, 9 + MM1) = (0.032) * ElementMass

                    ' With ElementMass = 25, this write and the three matching ones below put 1.0
                    ' at (node row, 12 + MM1) for each of nodes 1 to 4. After mirroring, row 12 +
                    ' MM1 holds those four 1.0 values and 2.6 on its diagonal.
                    MassMatrix(0 + MM1, 12 + MM1) = (0.04) * ElementMass

                    ' Node 2's row starts at its own diagonal because its pair with node 1 was
                    ' already written as (MM1, 3 + MM1). A term written below the diagonal
                    ' instead, such as (3 + MM1, MM1), would be replaced by the mirror loop with
                    ' the zero still in the upper slot.
                    MassMatrix(3 + MM1, 3 + MM1) = (0.064) * ElementMass

                    MassMatrix(3 + MM1, 6 + MM1) = (0.032) * ElementMass

                    MassMatrix(3 + MM1, 9 + MM1) = (0.016) * ElementMass

                    MassMatrix(3 + MM1, 12 + MM1) = (0.04) * ElementMass

                    MassMatrix(6 + MM1, 6 + MM1) = (0.064) * ElementMass

                    MassMatrix(6 + MM1, 9 + MM1) = (0.032) * ElementMass

                    MassMatrix(6 + MM1, 12 + MM1) = (0.04) * ElementMass

                    MassMatrix(9 + MM1, 9 + MM1) = (0.064) * ElementMass

                    ' This is the last of the four 0.04 writes into node 5's column. Losing any
                    ' one of them would drop node 5's row to 0.224. The direction total would fall
                    ' to 0.92, since the lost term counts once in each triangle.
                    MassMatrix(9 + MM1, 12 + MM1) = (0.04) * ElementMass

                    ' Node 5 carries the largest diagonal here, and the 0.04 terms on its column
                    ' are written in the rows of nodes 1 to 4.
                    MassMatrix(12 + MM1, 12 + MM1) = (0.104) * ElementMass

                Next

            ' The diagonal is 2/36 and the off-diagonal terms are 1/36 or 0.5/36. Each full row
            ' sums to 6/36, and six rows give 36/36.
            Case ShapeType.WEDGE6

                ' Each pass writes 21 upper entries, 6 diagonals and 15 pairs, for direction MM1.
                ' The last offset, 15, is node 6, so this shape needs EType = 6 and array bounds
                ' of at least 18.
                For MM1 As Integer = 1 To 3
                    ' Row 1 adds up as 2 + 1 + 1 + 1 + 0.5 + 0.5 = 6 over 36. This only holds
                    ' because the row continues in the terms mirrored from the other rows.
                    MassMatrix(0 + MM1, 0 + MM1) = ((2.0 / 36.0)) * ElementMass

                    ' The 1/36 pairs are those within nodes 1 to 3, those within nodes 4 to 6, and
                    ' each node n with n + 3. This line is node 1 with node 2. Every other pair
                    ' across the two groups takes 0.5/36.
                    MassMatrix(0 + MM1, 3 + MM1) = ((1.0 / 36.0)) * ElementMass

                    MassMatrix(0 + MM1, 6 + MM1) = ((1.0 / 36.0)) * ElementMass

                    MassMatrix(0 + MM1, 9 + MM1) = ((1.0 / 36.0)) * ElementMass

                    ' Node 1 with node 5 crosses the groups but is not an n with n + 3 pair, so it
                    ' takes the half value. Node 1 with node 6 on the next write is the same.
                    MassMatrix(0 + MM1, 12 + MM1) = ((0.5 / 36.0)) * ElementMass

                    MassMatrix(0 + MM1, 15 + MM1) = ((0.5 / 36.0)) * ElementMass

                    ' With ElementMass = 36 the entries become exactly 2, 1 and 0.5. Once its
                    ' first term is mirrored in, row 2 reads 1, 2, 1, 0.5, 1, 0.5.
                    MassMatrix(3 + MM1, 3 + MM1) = ((2.0 / 36.0)) * ElementMass

                    MassMatrix(3 + MM1, 6 + MM1) = ((1.0 / 36.0)) * ElementMass

                    ' Node 2 with node 4 crosses the groups, so it is 0.5/36. The next write, node
                    ' 2 with node 5, is the n with n + 3 pair and stays at 1/36.
                    MassMatrix(3 + MM1, 9 + MM1) = ((0.5 / 36.0)) * ElementMass

                    MassMatrix(3 + MM1, 12 + MM1) = ((1.0 / 36.0)) * ElementMass

                    MassMatrix(3 + MM1, 15 + MM1) = ((0.5 / 36.0)) * ElementMass

                    ' Row 3 reaches its 6/36 as 1 + 1 + 2 + 0.5 + 0.5 + 1. Its first two terms
                    ' come from the rows of nodes 1 and 2 through the mirror loop.
                    MassMatrix(6 + MM1, 6 + MM1) = ((2.0 / 36.0)) * ElementMass

                    MassMatrix(6 + MM1, 9 + MM1) = ((0.5 / 36.0)) * ElementMass

                    MassMatrix(6 + MM1, 12 + MM1) = ((0.5 / 36.0)) * ElementMass

                    MassMatrix(6 + MM1, 15 + MM1) = ((1.0 / 36.0)) * ElementMass

                    ' From here on only the diagonals of nodes 4 to 6 and their three pairs among
                    ' themselves remain. Those pairs use 1/36, matching the pattern among nodes 1
                    ' to 3.
                    MassMatrix(9 + MM1, 9 + MM1) = ((2.0 / 36.0)) * ElementMass

                    MassMatrix(9 + MM1, 12 + MM1) = ((1.0 / 36.0)) * ElementMass

                    MassMatrix(9 + MM1, 15 + MM1) = ((1.0 / 36.0)) * ElementMass

                    MassMatrix(12 + MM1, 12 + MM1) = ((2.0 / 36.0)) * ElementMass

                    MassMatrix(12 + MM1, 15 + MM1) = ((1.0 / 36.0)) * ElementMass

                    ' Node 6's only own write is this diagonal. With ElementMass = 36 its full row
                    ' is 0.5 + 0.5 + 1 + 1 + 1 + 2 = 6.
                    MassMatrix(15 + MM1, 15 + MM1) = ((2.0 / 36.0)) * ElementMass

                Next

            ' Over 216, each node's full row holds one 8 on the diagonal, three 4s, three 2s and
            ' one 1. That sums to 27/216 = 1/8 per row, and eight rows give 1.
            Case ShapeType.HEX8

                ' Each pass writes 36 upper entries, 8 diagonals and 28 pairs, up to index 24, so
                ' this shape needs EType = 8.
                For MM1 As Integer = 1 To 3
                    ' With ElementMass = 216 the entries come out as exactly 8, 4, 2 and 1, which
                    ' makes the table easy to check by hand.
                    MassMatrix(0 + MM1, 0 + MM1) = ((8.0 / 216.0)) * ElementMass

                    ' Each node has 4/216 with three others, 2/216 with three and 1/216 with one.
                    ' For node 1 the 4/216 partners are nodes 2, 4 and 5.
                    MassMatrix(0 + MM1, 3 + MM1) = ((4.0 / 216.0)) * ElementMass

                    MassMatrix(0 + MM1, 6 + MM1) = ((2.0 / 216.0)) * ElementMass

                    MassMatrix(0 + MM1, 9 + MM1) = ((4.0 / 216.0)) * ElementMass

                    MassMatrix(0 + MM1, 12 + MM1) = ((4.0 / 216.0)) * ElementMass

                    MassMatrix(0 + MM1, 15 + MM1) = ((2.0 / 216.0)) * ElementMass

                    ' Node 1 pairs at 1/216 only with node 7. The other such pairs are node 2 with
                    ' 8, 3 with 5 and 4 with 6, so each node has exactly one.
                    MassMatrix(0 + MM1, 18 + MM1) = ((1.0 / 216.0)) * ElementMass

                    MassMatrix(0 + MM1, 21 + MM1) = ((2.0 / 216.0)) * ElementMass

                    MassMatrix(3 + MM1, 3 + MM1) = ((8.0 / 216.0)) * ElementMass

                    MassMatrix(3 + MM1, 6 + MM1) = ((4.0 / 216.0)) * ElementMass

                    MassMatrix(3 + MM1, 9 + MM1) = ((2.0 / 216.0)) * ElementMass

                    MassMatrix(3 + MM1, 12 + MM1) = ((2.0 / 216.0)) * ElementMass

                    MassMatrix(3 + MM1, 15 + MM1) = ((4.0 / 216.0)) * ElementMass

                    MassMatrix(3 + MM1, 18 + MM1) = ((2.0 / 216.0)) * ElementMass

                    ' This is node 2's only 1/216 pair. Its 4/216 partners are nodes 1, 3 and 6,
                    ' and its 2/216 partners are nodes 4, 5 and 7.
                    MassMatrix(3 + MM1, 21 + MM1) = ((1.0 / 216.0)) * ElementMass

                    MassMatrix(6 + MM1, 6 + MM1) = ((8.0 / 216.0)) * ElementMass

                    MassMatrix(6 + MM1, 9 + MM1) = ((4.0 / 216.0)) * ElementMass

                    ' Node 3 with node 5 is at 1/216. With ElementMass = 216, row 3 becomes 2, 4,
                    ' 8, 4, 1, 2, 4, 2 after mirroring, which sums to 27.
                    MassMatrix(6 + MM1, 12 + MM1) = ((1.0 / 216.0)) * ElementMass

                    MassMatrix(6 + MM1, 15 + MM1) = ((2.0 / 216.0)) * ElementMass

                    MassMatrix(6 + MM1, 18 + MM1) = ((4.0 / 216.0)) * ElementMass

                    MassMatrix(6 + MM1, 21 + MM1) = ((2.0 / 216.0)) * ElementMass

                    MassMatrix(9 + MM1, 9 + MM1) = ((8.0 / 216.0)) * ElementMass

                    MassMatrix(9 + MM1, 12 + MM1) = ((2.0 / 216.0)) * ElementMass

                    ' Node 4 with node 6 completes the four 1/216 pairs. None of the rows for
                    ' nodes 5 to 8 writes another 1/216 term.
                    MassMatrix(9 + MM1, 15 + MM1) = ((1.0 / 216.0)) * ElementMass

                    MassMatrix(9 + MM1, 18 + MM1) = ((2.0 / 216.0)) * ElementMass

                    MassMatrix(9 + MM1, 21 + MM1) = ((4.0 / 216.0)) * ElementMass

                    ' From node 5 on, each row writes only pairs with higher-numbered nodes. Node
                    ' 5's links to nodes 1 to 4 are the entries already placed in their rows: 4,
                    ' 2, 1 and 2 over 216.
                    MassMatrix(12 + MM1, 12 + MM1) = ((8.0 / 216.0)) * ElementMass

                    MassMatrix(12 + MM1, 15 + MM1) = ((4.0 / 216.0)) * ElementMass

                    MassMatrix(12 + MM1, 18 + MM1) = ((2.0 / 216.0)) * ElementMass

                    MassMatrix(12 + MM1, 21 + MM1) = ((4.0 / 216.0)) * ElementMass

                    MassMatrix(15 + MM1, 15 + MM1) = ((8.0 / 216.0)) * ElementMass

                    MassMatrix(15 + MM1, 18 + MM1) = ((4.0 / 216.0)) * ElementMass

                    MassMatrix(15 + MM1, 21 + MM1) = ((2.0 / 216.0)) * ElementMass

                    MassMatrix(18 + MM1, 18 + MM1) = ((8.0 / 216.0)) * ElementMass

                    MassMatrix(18 + MM1, 21 + MM1) = ((4.0 / 216.0)) * ElementMass

                    ' Node 8's diagonal is its only own write. Its other seven terms, 2, 1, 2, 4,
                    ' 4, 2, 4 over 216, arrive from rows 1 to 7 through the mirror loop.
                    MassMatrix(21 + MM1, 21 + MM1) = ((8.0 / 216.0)) * ElementMass

                Next

            ' Over 420, nodes 1 to 4 have a diagonal of 6 (2/140) and 1 between each other.
            ' Against nodes 5 to 10 they have -4 (-1/105) or -6 (-1/70). Nodes 5 to 10 have a
            ' diagonal of 32 (16/210) and 16 (4/105) or 8 (4/210) between each other. The full row
            ' sums are -21 for each of nodes 1 to 4 and 84 for each of nodes 5 to 10, and 4 * -21
            ' + 6 * 84 = 420. Summing rows of this matrix therefore gives nodes 1 to 4 a negative
            ' share of the mass.
            Case ShapeType.TET10

                ' Each pass writes 55 upper entries for ten nodes, up to index 30, so this shape
                ' needs EType = 10. With ElementMass = 420 every entry is a whole number: 6, 1,
                ' -4, -6, 32, 16 or 8.
                For MM1 As Integer = 1 To 3
                    ' 2/140 equals 6/420, six times the 1/420 that node 1 shares with each of
                    ' nodes 2, 3 and 4.
                    MassMatrix(0 + MM1, 0 + MM1) = ((2.0 / 140.0)) * ElementMass

                    ' The six pairs among nodes 1 to 4 all take this 1/420: three written in row
                    ' 1, two in row 2 and one in row 3.
                    MassMatrix(0 + MM1, 3 + MM1) = ((1.0 / 420.0)) * ElementMass

                    MassMatrix(0 + MM1, 6 + MM1) = ((1.0 / 420.0)) * ElementMass

                    MassMatrix(0 + MM1, 9 + MM1) = ((1.0 / 420.0)) * ElementMass

                    ' Which of nodes 5 to 10 gets -1/105 and which gets -1/70 changes from row to
                    ' row. Each of nodes 1 to 4 has three of each, so copying one row's pattern
                    ' onto another would break the sums.
                    MassMatrix(0 + MM1, 12 + MM1) = ((-1.0 / 105.0)) * ElementMass

                    ' Node 1's -1/70 partners are nodes 6, 9 and 10, and its -1/105 partners are
                    ' nodes 5, 7 and 8. In units of 1/420 its row is 6 + 3 * 1 + 3 * (-4) + 3 *
                    ' (-6) = -21.
                    MassMatrix(0 + MM1, 15 + MM1) = ((-1.0 / 70.0)) * ElementMass

                    MassMatrix(0 + MM1, 18 + MM1) = ((-1.0 / 105.0)) * ElementMass

                    MassMatrix(0 + MM1, 21 + MM1) = ((-1.0 / 105.0)) * ElementMass

                    MassMatrix(0 + MM1, 24 + MM1) = ((-1.0 / 70.0)) * ElementMass

                    MassMatrix(0 + MM1, 27 + MM1) = ((-1.0 / 70.0)) * ElementMass

                    MassMatrix(3 + MM1, 3 + MM1) = ((2.0 / 140.0)) * ElementMass

                    MassMatrix(3 + MM1, 6 + MM1) = ((1.0 / 420.0)) * ElementMass

                    MassMatrix(3 + MM1, 9 + MM1) = ((1.0 / 420.0)) * ElementMass

                    ' For node 2 the -1/105 partners are nodes 5, 6 and 9, and the -1/70 partners
                    ' are nodes 7, 8 and 10.
                    MassMatrix(3 + MM1, 12 + MM1) = ((-1.0 / 105.0)) * ElementMass

                    MassMatrix(3 + MM1, 15 + MM1) = ((-1.0 / 105.0)) * ElementMass

                    MassMatrix(3 + MM1, 18 + MM1) = ((-1.0 / 70.0)) * ElementMass

                    MassMatrix(3 + MM1, 21 + MM1) = ((-1.0 / 70.0)) * ElementMass

                    MassMatrix(3 + MM1, 24 + MM1) = ((-1.0 / 105.0)) * ElementMass

                    MassMatrix(3 + MM1, 27 + MM1) = ((-1.0 / 70.0)) * ElementMass

                    MassMatrix(6 + MM1, 6 + MM1) = ((2.0 / 140.0)) * ElementMass

                    MassMatrix(6 + MM1, 9 + MM1) = ((1.0 / 420.0)) * ElementMass

                    ' For node 3 the split is -1/70 with nodes 5, 8 and 9 and -1/105 with nodes 6,
                    ' 7 and 10.
                    MassMatrix(6 + MM1, 12 + MM1) = ((-1.0 / 70.0)) * ElementMass

                    MassMatrix(6 + MM1, 15 + MM1) = ((-1.0 / 105.0)) * ElementMass

                    MassMatrix(6 + MM1, 18 + MM1) = ((-1.0 / 105.0)) * ElementMass

                    MassMatrix(6 + MM1, 21 + MM1) = ((-1.0 / 70.0)) * ElementMass

                    MassMatrix(6 + MM1, 24 + MM1) = ((-1.0 / 70.0)) * ElementMass

                    MassMatrix(6 + MM1, 27 + MM1) = ((-1.0 / 105.0)) * ElementMass

                    MassMatrix(9 + MM1, 9 + MM1) = ((2.0 / 140.0)) * ElementMass

                    ' Node 4 takes -1/70 with nodes 5, 6 and 7 and -1/105 with nodes 8, 9 and 10,
                    ' so its three larger negatives come first in column order.
                    MassMatrix(9 + MM1, 12 + MM1) = ((-1.0 / 70.0)) * ElementMass

                    MassMatrix(9 + MM1, 15 + MM1) = ((-1.0 / 70.0)) * ElementMass

                    MassMatrix(9 + MM1, 18 + MM1) = ((-1.0 / 70.0)) * ElementMass

                    MassMatrix(9 + MM1, 21 + MM1) = ((-1.0 / 105.0)) * ElementMass

                    MassMatrix(9 + MM1, 24 + MM1) = ((-1.0 / 105.0)) * ElementMass

                    MassMatrix(9 + MM1, 27 + MM1) = ((-1.0 / 105.0)) * ElementMass

                    ' Each of nodes 5 to 10 couples at 4/105 with four of the others and at 4/210
                    ' with the remaining one. The 4/210 pairs are 5 with 10, 6 with 8, and 7 with
                    ' 9.
                    MassMatrix(12 + MM1, 12 + MM1) = ((16.0 / 210.0)) * ElementMass

                    ' Seen from node 5, the corner terms are -1/105 from nodes 1 and 2 and -1/70
                    ' from nodes 3 and 4, -20/420 in all. Its row then sums to 32 + 4 * 16 + 8 -
                    ' 20 = 84 in units of 1/420.
                    MassMatrix(12 + MM1, 15 + MM1) = ((4.0 / 105.0)) * ElementMass

                    MassMatrix(12 + MM1, 18 + MM1) = ((4.0 / 105.0)) * ElementMass

                    MassMatrix(12 + MM1, 21 + MM1) = ((4.0 / 105.0)) * ElementMass

                    MassMatrix(12 + MM1, 24 + MM1) = ((4.0 / 105.0)) * ElementMass

                    MassMatrix(12 + MM1, 27 + MM1) = ((4.0 / 210.0)) * ElementMass

                    ' Node 6 gets -1/70 from nodes 1 and 4 and -1/105 from nodes 2 and 3, again
                    ' -20/420. Each of nodes 5 to 10 carries this same corner total of two -4 and
                    ' two -6 over 420.
                    MassMatrix(15 + MM1, 15 + MM1) = ((16.0 / 210.0)) * ElementMass

                    MassMatrix(15 + MM1, 18 + MM1) = ((4.0 / 105.0)) * ElementMass

                    ' This 4/210 is the node 6 with node 8 pair. Writing 4/105 here instead would
                    ' raise the rows of nodes 6 and 8 by 8/420 each and break their sums of 84.
                    MassMatrix(15 + MM1, 21 + MM1) = ((4.0 / 210.0)) * ElementMass

                    MassMatrix(15 + MM1, 24 + MM1) = ((4.0 / 105.0)) * ElementMass

                    MassMatrix(15 + MM1, 27 + MM1) = ((4.0 / 105.0)) * ElementMass

                    MassMatrix(18 + MM1, 18 + MM1) = ((16.0 / 210.0)) * ElementMass

                    MassMatrix(18 + MM1, 21 + MM1) = ((4.0 / 105.0)) * ElementMass

                    MassMatrix(18 + MM1, 24 + MM1) = ((4.0 / 210.0)) * ElementMass

                    MassMatrix(18 + MM1, 27 + MM1) = ((4.0 / 105.0)) * ElementMass

                    MassMatrix(21 + MM1, 21 + MM1) = ((16.0 / 210.0)) * ElementMass

                    MassMatrix(21 + MM1, 24 + MM1) = ((4.0 / 105.0)) * ElementMass

                    MassMatrix(21 + MM1, 27 + MM1) = ((4.0 / 105.0)) * ElementMass

                    MassMatrix(24 + MM1, 24 + MM1) = ((16.0 / 210.0)) * ElementMass

                    MassMatrix(24 + MM1, 27 + MM1) = ((4.0 / 105.0)) * ElementMass

                    ' Node 10's diagonal closes the table. Its links to nodes 5 to 9, which are 8,
                    ' 16, 16, 16, 16 over 420, all come from the rows above through the mirror
                    ' loop.
                    MassMatrix(27 + MM1, 27 + MM1) = ((16.0 / 210.0)) * ElementMass

                Next

            ' The fractions are written unreduced, so a term that looks different from its
            ' neighbours may still share their value. The full rows sum to -0.0875 for each of
            ' nodes 1 to 4, -0.05 for node 5, 0.2 for each of nodes 6 to 9, and 0.15 for each of
            ' nodes 10 to 13. In total that is -0.35 - 0.05 + 0.8 + 0.6 = 1.0.
            Case ShapeType.PYR13

                ' Rows for nodes 1 to 4 repeat the same eight values, shifted so that each node
                ' meets them at different columns. An edit to one value must be made in the
                ' matching position of the other three rows.
                For MM1 As Integer = 1 To 3
                    ' Each pass writes 91 upper entries, 13 diagonals and 78 pairs, up to index
                    ' 39, so this shape needs EType = 13. With ElementMass = 25200, row 1 reads
                    ' 440, 260, 300, 260, 135, -560, -580, -580, -560, -320, -360, -280, -360,
                    ' which sums to -2205, or -0.0875.
                    MassMatrix(0 + MM1, 0 + MM1) = ((55.0 / 3150.0)) * ElementMass

                    MassMatrix(0 + MM1, 3 + MM1) = ((130.0 / 12600.0)) * ElementMass

                    ' 15/1260 is 300/25200, larger than the 260/25200 that node 1 has with nodes 2
                    ' and 4. The same larger value goes to node 2 with node 4 at (3 + MM1, 9 +
                    ' MM1).
                    MassMatrix(0 + MM1, 6 + MM1) = ((15.0 / 1260.0)) * ElementMass

                    MassMatrix(0 + MM1, 9 + MM1) = ((130.0 / 12600.0)) * ElementMass

                    MassMatrix(0 + MM1, 12 + MM1) = ((22.5 / 4200.0)) * ElementMass

                    ' Against nodes 6 to 9, each of nodes 1 to 4 has two terms of -50/2250 and two
                    ' of -2900/126000. Node 1 takes the first with nodes 6 and 9 and the second
                    ' with nodes 7 and 8.
                    MassMatrix(0 + MM1, 15 + MM1) = ((-50.0 / 2250.0)) * ElementMass

                    MassMatrix(0 + MM1, 18 + MM1) = ((-2900.0 / 126000.0)) * ElementMass

                    MassMatrix(0 + MM1, 21 + MM1) = ((-2900.0 / 126000.0)) * ElementMass

                    MassMatrix(0 + MM1, 24 + MM1) = ((-50.0 / 2250.0)) * ElementMass

                    ' Against nodes 10 to 13, each of nodes 1 to 4 has one -320/25200, two -6/420
                    ' and one -1/90. The -320/25200 term always pairs node n with node n + 9, here
                    ' node 1 with node 10.
                    MassMatrix(0 + MM1, 27 + MM1) = ((-320.0 / 25200.0)) * ElementMass

                    MassMatrix(0 + MM1, 30 + MM1) = ((-6.0 / 420.0)) * ElementMass

                    MassMatrix(0 + MM1, 33 + MM1) = ((-1.0 / 90.0)) * ElementMass

                    MassMatrix(0 + MM1, 36 + MM1) = ((-6.0 / 420.0)) * ElementMass

                    ' Node 2's row shifts node 1's pattern by one node. Here -50/2250 sits with
                    ' nodes 6 and 7, and -320/25200 with node 11.
                    MassMatrix(3 + MM1, 3 + MM1) = ((55.0 / 3150.0)) * ElementMass

                    MassMatrix(3 + MM1, 6 + MM1) = ((130.0 / 12600.0)) * ElementMass

                    MassMatrix(3 + MM1, 9 + MM1) = ((15.0 / 1260.0)) * ElementMass

                    MassMatrix(3 + MM1, 12 + MM1) = ((22.5 / 4200.0)) * ElementMass

                    MassMatrix(3 + MM1, 15 + MM1) = ((-50.0 / 2250.0)) * ElementMass

                    MassMatrix(3 + MM1, 18 + MM1) = ((-50.0 / 2250.0)) * ElementMass

                    MassMatrix(3 + MM1, 21 + MM1) = ((-2900.0 / 126000.0)) * ElementMass

                    MassMatrix(3 + MM1, 24 + MM1) = ((-2900.0 / 126000.0)) * ElementMass

                    MassMatrix(3 + MM1, 27 + MM1) = ((-6.0 / 420.0)) * ElementMass

                    MassMatrix(3 + MM1, 30 + MM1) = ((-320.0 / 25200.0)) * ElementMass

                    MassMatrix(3 + MM1, 33 + MM1) = ((-6.0 / 420.0)) * ElementMass

                    MassMatrix(3 + MM1, 36 + MM1) = ((-1.0 / 90.0)) * ElementMass

                    MassMatrix(6 + MM1, 6 + MM1) = ((55.0 / 3150.0)) * ElementMass

                    MassMatrix(6 + MM1, 9 + MM1) = ((130.0 / 12600.0)) * ElementMass

                    ' This is the third of the four equal 22.5/4200 terms in node 5's column. With
                    ' ElementMass = 25200 each is 135, so after mirroring, row 5 reads 135 four
                    ' times before its 360 diagonal.
                    MassMatrix(6 + MM1, 12 + MM1) = ((22.5 / 4200.0)) * ElementMass

                    MassMatrix(6 + MM1, 15 + MM1) = ((-2900.0 / 126000.0)) * ElementMass

                    MassMatrix(6 + MM1, 18 + MM1) = ((-50.0 / 2250.0)) * ElementMass

                    MassMatrix(6 + MM1, 21 + MM1) = ((-50.0 / 2250.0)) * ElementMass

                    MassMatrix(6 + MM1, 24 + MM1) = ((-2900.0 / 126000.0)) * ElementMass

                    MassMatrix(6 + MM1, 27 + MM1) = ((-1.0 / 90.0)) * ElementMass

                    MassMatrix(6 + MM1, 30 + MM1) = ((-6.0 / 420.0)) * ElementMass

                    MassMatrix(6 + MM1, 33 + MM1) = ((-320.0 / 25200.0)) * ElementMass

                    MassMatrix(6 + MM1, 36 + MM1) = ((-6.0 / 420.0)) * ElementMass

                    ' Node 4's diagonal is its first own write. Its terms with nodes 1 to 3, which
                    ' are 260, 300 and 260 over 25200, come from the rows above.
                    MassMatrix(9 + MM1, 9 + MM1) = ((55.0 / 3150.0)) * ElementMass

                    MassMatrix(9 + MM1, 12 + MM1) = ((22.5 / 4200.0)) * ElementMass

                    MassMatrix(9 + MM1, 15 + MM1) = ((-2900.0 / 126000.0)) * ElementMass

                    MassMatrix(9 + MM1, 18 + MM1) = ((-2900.0 / 126000.0)) * ElementMass

                    MassMatrix(9 + MM1, 21 + MM1) = ((-50.0 / 2250.0)) * ElementMass

                    MassMatrix(9 + MM1, 24 + MM1) = ((-50.0 / 2250.0)) * ElementMass

                    MassMatrix(9 + MM1, 27 + MM1) = ((-6.0 / 420.0)) * ElementMass

                    MassMatrix(9 + MM1, 30 + MM1) = ((-1.0 / 90.0)) * ElementMass

                    MassMatrix(9 + MM1, 33 + MM1) = ((-6.0 / 420.0)) * ElementMass

                    ' This -320/25200 pairs node 4 with node 13, the last of the n with n + 9
                    ' pairs.
                    MassMatrix(9 + MM1, 36 + MM1) = ((-320.0 / 25200.0)) * ElementMass

                    ' Node 5 pairs at 22.5/4200 with each of nodes 1 to 4, and those terms sit in
                    ' their rows. It pairs at -6/420 with nodes 6 to 9 and at -1/140 with nodes 10
                    ' to 13. The row sum is 6/420 + 4 * 22.5/4200 - 4 * 6/420 - 4/140 = -0.05.
                    MassMatrix(12 + MM1, 12 + MM1) = ((6.0 / 420.0)) * ElementMass

                    ' With ElementMass = 25200, node 5's own row is 360 on the diagonal, -360 with
                    ' each of nodes 6 to 9 and -180 with each of nodes 10 to 13.
                    MassMatrix(12 + MM1, 15 + MM1) = ((-6.0 / 420.0)) * ElementMass

                    MassMatrix(12 + MM1, 18 + MM1) = ((-6.0 / 420.0)) * ElementMass

                    MassMatrix(12 + MM1, 21 + MM1) = ((-6.0 / 420.0)) * ElementMass

                    MassMatrix(12 + MM1, 24 + MM1) = ((-6.0 / 420.0)) * ElementMass

                    MassMatrix(12 + MM1, 27 + MM1) = ((-1.0 / 140.0)) * ElementMass

                    MassMatrix(12 + MM1, 30 + MM1) = ((-1.0 / 140.0)) * ElementMass

                    MassMatrix(12 + MM1, 33 + MM1) = ((-1.0 / 140.0)) * ElementMass

                    MassMatrix(12 + MM1, 36 + MM1) = ((-1.0 / 140.0)) * ElementMass

                    ' Among nodes 6 to 9 the terms alternate between 1/21 and 4/105, so 6 with 8
                    ' and 7 with 9 take the smaller value.
                    MassMatrix(15 + MM1, 15 + MM1) = ((16.0 / 210.0)) * ElementMass

                    ' At ElementMass = 25200 the block among nodes 6 to 9 reads 1920 on the
                    ' diagonal, 1200 for 1/21 and 960 for 4/105.
                    MassMatrix(15 + MM1, 18 + MM1) = ((1.0 / 21.0)) * ElementMass

                    MassMatrix(15 + MM1, 21 + MM1) = ((4.0 / 105.0)) * ElementMass

                    MassMatrix(15 + MM1, 24 + MM1) = ((1.0 / 21.0)) * ElementMass

                    ' Each of nodes 6 to 9 pairs at 10/315 with two of nodes 10 to 13 and at 5/315
                    ' with the other two. Node 6 takes 10/315 with nodes 10 and 11. At 25200 its
                    ' row is 5280 + 2400 - 2280 - 360 = 5040, or 0.2.
                    MassMatrix(15 + MM1, 27 + MM1) = ((10.0 / 315.0)) * ElementMass

                    MassMatrix(15 + MM1, 30 + MM1) = ((10.0 / 315.0)) * ElementMass

                    MassMatrix(15 + MM1, 33 + MM1) = ((5.0 / 315.0)) * ElementMass

                    MassMatrix(15 + MM1, 36 + MM1) = ((5.0 / 315.0)) * ElementMass

                    ' Node 7's row shifts the pattern by one, so 10/315 moves to nodes 11 and 12.
                    ' Its terms from the rows above are -2900/126000 from nodes 1 and 4, -50/2250
                    ' from nodes 2 and 3, and -6/420 from node 5.
                    MassMatrix(18 + MM1, 18 + MM1) = ((16.0 / 210.0)) * ElementMass

                    MassMatrix(18 + MM1, 21 + MM1) = ((1.0 / 21.0)) * ElementMass

                    MassMatrix(18 + MM1, 24 + MM1) = ((4.0 / 105.0)) * ElementMass

                    MassMatrix(18 + MM1, 27 + MM1) = ((5.0 / 315.0)) * ElementMass

                    MassMatrix(18 + MM1, 30 + MM1) = ((10.0 / 315.0)) * ElementMass

                    MassMatrix(18 + MM1, 33 + MM1) = ((10.0 / 315.0)) * ElementMass

                    MassMatrix(18 + MM1, 36 + MM1) = ((5.0 / 315.0)) * ElementMass

                    MassMatrix(21 + MM1, 21 + MM1) = ((16.0 / 210.0)) * ElementMass

                    MassMatrix(21 + MM1, 24 + MM1) = ((1.0 / 21.0)) * ElementMass

                    MassMatrix(21 + MM1, 27 + MM1) = ((5.0 / 315.0)) * ElementMass

                    MassMatrix(21 + MM1, 30 + MM1) = ((5.0 / 315.0)) * ElementMass

                    MassMatrix(21 + MM1, 33 + MM1) = ((10.0 / 315.0)) * ElementMass

                    MassMatrix(21 + MM1, 36 + MM1) = ((10.0 / 315.0)) * ElementMass

                    ' Node 9's 10/315 partners are nodes 10 and 13, which closes the four shifted
                    ' patterns. With ElementMass = 25200 its row also sums to 5040, the same 0.2
                    ' as nodes 6 to 8.
                    MassMatrix(24 + MM1, 24 + MM1) = ((16.0 / 210.0)) * ElementMass

                    MassMatrix(24 + MM1, 27 + MM1) = ((10.0 / 315.0)) * ElementMass

                    MassMatrix(24 + MM1, 30 + MM1) = ((5.0 / 315.0)) * ElementMass

                    MassMatrix(24 + MM1, 33 + MM1) = ((5.0 / 315.0)) * ElementMass

                    MassMatrix(24 + MM1, 36 + MM1) = ((10.0 / 315.0)) * ElementMass

                    ' Nodes 10 to 13 use a separate set of values over 630, with 32 on the
                    ' diagonal and 16 or 8 between each other. Each pair at 8 (10 with 12, 11 with
                    ' 13) is the only such pair in its two rows.
                    MassMatrix(27 + MM1, 27 + MM1) = ((32.0 / 630.0)) * ElementMass

                    ' At ElementMass = 25200 this block reads 1280 on the diagonal, 640 for 16/630
                    ' and 320 for 8/630.
                    MassMatrix(27 + MM1, 30 + MM1) = ((16.0 / 630.0)) * ElementMass

                    MassMatrix(27 + MM1, 33 + MM1) = ((8.0 / 630.0)) * ElementMass

                    MassMatrix(27 + MM1, 36 + MM1) = ((16.0 / 630.0)) * ElementMass

                    MassMatrix(30 + MM1, 30 + MM1) = ((32.0 / 630.0)) * ElementMass

                    MassMatrix(30 + MM1, 33 + MM1) = ((16.0 / 630.0)) * ElementMass

                    MassMatrix(30 + MM1, 36 + MM1) = ((8.0 / 630.0)) * ElementMass

                    MassMatrix(33 + MM1, 33 + MM1) = ((32.0 / 630.0)) * ElementMass

                    MassMatrix(33 + MM1, 36 + MM1) = ((16.0 / 630.0)) * ElementMass

                    ' Node 13's diagonal is the final write, and its twelve other terms come
                    ' through the mirror loop. At ElementMass = 25200 its row adds up to 2880 +
                    ' 2400 - 1320 - 180 = 3780, which is 0.15 of 25200.
                    MassMatrix(36 + MM1, 36 + MM1) = ((32.0 / 630.0)) * ElementMass

                Next

            ' Nodes 1 to 6 have a diagonal of 8/360, nodes 7 to 9 and 13 to 15 have 32/540, and
            ' nodes 10 to 12 have 64/720. The full rows sum to -1/9 for each of nodes 1 to 6, 1/6
            ' for each of nodes 7 to 9 and 13 to 15, and 2/9 for each of nodes 10 to 12. In total
            ' that is 6 * (-1/9) + 6 * (1/6) + 3 * (2/9) = 1.
            Case ShapeType.WEDGE15

                ' Each pass writes 120 upper entries, 15 diagonals and 105 pairs, up to index 45,
                ' so this shape needs EType = 15. With ElementMass = 1080 every entry here is a
                ' whole number.
                For MM1 As Integer = 1 To 3
                    ' Each of nodes 1 to 6 has only positive terms with the other five of nodes 1
                    ' to 6, and only negative terms with nodes 7 to 15.
                    MassMatrix(0 + MM1, 0 + MM1) = ((8.0 / 360.0)) * ElementMass

                    ' In units of 1/1080, pairs within nodes 1 to 3 or within nodes 4 to 6 are 16,
                    ' each n with n + 3 is 18, and every other pair among nodes 1 to 6 is 17. Node
                    ' 1 therefore reads 24, 16, 16, 18, 17, 17.
                    MassMatrix(0 + MM1, 3 + MM1) = ((4.0 / 270.0)) * ElementMass

                    MassMatrix(0 + MM1, 6 + MM1) = ((4.0 / 270.0)) * ElementMass

                    MassMatrix(0 + MM1, 9 + MM1) = ((3.0 / 180.0)) * ElementMass

                    MassMatrix(0 + MM1, 12 + MM1) = ((17.0 / 1080.0)) * ElementMass

                    MassMatrix(0 + MM1, 15 + MM1) = ((17.0 / 1080.0)) * ElementMass

                    MassMatrix(0 + MM1, 18 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(0 + MM1, 21 + MM1) = ((-5.0 / 270.0)) * ElementMass

                    MassMatrix(0 + MM1, 24 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    ' -2/60, or -36/1080, is node 1's most negative term, here with node 10. Each
                    ' of nodes 10 to 12 receives it from two of nodes 1 to 6: node 10 from nodes 1
                    ' and 4, node 11 from 2 and 5, and node 12 from 3 and 6.
                    MassMatrix(0 + MM1, 27 + MM1) = ((-2.0 / 60.0)) * ElementMass

                    MassMatrix(0 + MM1, 30 + MM1) = ((-5.0 / 180.0)) * ElementMass

                    MassMatrix(0 + MM1, 33 + MM1) = ((-5.0 / 180.0)) * ElementMass

                    MassMatrix(0 + MM1, 36 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(0 + MM1, 39 + MM1) = ((-4.0 / 270.0)) * ElementMass

                    ' In units of 1/1080, row 1 is 108 from nodes 1 to 6 and -228 from nodes 7 to
                    ' 15. That gives -120, the -1/9 stated above.
                    MassMatrix(0 + MM1, 42 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(3 + MM1, 3 + MM1) = ((8.0 / 360.0)) * ElementMass

                    MassMatrix(3 + MM1, 6 + MM1) = ((4.0 / 270.0)) * ElementMass

                    MassMatrix(3 + MM1, 9 + MM1) = ((17.0 / 1080.0)) * ElementMass

                    MassMatrix(3 + MM1, 12 + MM1) = ((3.0 / 180.0)) * ElementMass

                    MassMatrix(3 + MM1, 15 + MM1) = ((17.0 / 1080.0)) * ElementMass

                    ' Node 2's terms with nodes 7 to 15 are node 1's values moved one place along
                    ' within each group of three. For example, -2/60 moves from node 10 to node
                    ' 11.
                    MassMatrix(3 + MM1, 18 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(3 + MM1, 21 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(3 + MM1, 24 + MM1) = ((-5.0 / 270.0)) * ElementMass

                    MassMatrix(3 + MM1, 27 + MM1) = ((-5.0 / 180.0)) * ElementMass

                    MassMatrix(3 + MM1, 30 + MM1) = ((-2.0 / 60.0)) * ElementMass

                    MassMatrix(3 + MM1, 33 + MM1) = ((-5.0 / 180.0)) * ElementMass

                    MassMatrix(3 + MM1, 36 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(3 + MM1, 39 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(3 + MM1, 42 + MM1) = ((-4.0 / 270.0)) * ElementMass

                    MassMatrix(6 + MM1, 6 + MM1) = ((8.0 / 360.0)) * ElementMass

                    MassMatrix(6 + MM1, 9 + MM1) = ((17.0 / 1080.0)) * ElementMass

                    MassMatrix(6 + MM1, 12 + MM1) = ((17.0 / 1080.0)) * ElementMass

                    MassMatrix(6 + MM1, 15 + MM1) = ((3.0 / 180.0)) * ElementMass

                    ' Node 3 continues the same move, so its -5/270 falls on node 7 and its -4/270
                    ' on node 13.
                    MassMatrix(6 + MM1, 18 + MM1) = ((-5.0 / 270.0)) * ElementMass

                    MassMatrix(6 + MM1, 21 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(6 + MM1, 24 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(6 + MM1, 27 + MM1) = ((-5.0 / 180.0)) * ElementMass

                    MassMatrix(6 + MM1, 30 + MM1) = ((-5.0 / 180.0)) * ElementMass

                    MassMatrix(6 + MM1, 33 + MM1) = ((-2.0 / 60.0)) * ElementMass

                    MassMatrix(6 + MM1, 36 + MM1) = ((-4.0 / 270.0)) * ElementMass

                    MassMatrix(6 + MM1, 39 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(6 + MM1, 42 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(9 + MM1, 9 + MM1) = ((8.0 / 360.0)) * ElementMass

                    MassMatrix(9 + MM1, 12 + MM1) = ((4.0 / 270.0)) * ElementMass

                    MassMatrix(9 + MM1, 15 + MM1) = ((4.0 / 270.0)) * ElementMass

                    ' With ElementMass = 1080, node 4's terms against nodes 7 to 15 read -24, -16,
                    ' -24, -36, -30, -30, -24, -20, -24. Compared with node 1, the -16 and -20
                    ' values trade places.
                    MassMatrix(9 + MM1, 18 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(9 + MM1, 21 + MM1) = ((-4.0 / 270.0)) * ElementMass

                    MassMatrix(9 + MM1, 24 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(9 + MM1, 27 + MM1) = ((-2.0 / 60.0)) * ElementMass

                    MassMatrix(9 + MM1, 30 + MM1) = ((-5.0 / 180.0)) * ElementMass

                    MassMatrix(9 + MM1, 33 + MM1) = ((-5.0 / 180.0)) * ElementMass

                    MassMatrix(9 + MM1, 36 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(9 + MM1, 39 + MM1) = ((-5.0 / 270.0)) * ElementMass

                    MassMatrix(9 + MM1, 42 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(12 + MM1, 12 + MM1) = ((8.0 / 360.0)) * ElementMass

                    MassMatrix(12 + MM1, 15 + MM1) = ((4.0 / 270.0)) * ElementMass

                    MassMatrix(12 + MM1, 18 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(12 + MM1, 21 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(12 + MM1, 24 + MM1) = ((-4.0 / 270.0)) * ElementMass

                    MassMatrix(12 + MM1, 27 + MM1) = ((-5.0 / 180.0)) * ElementMass

                    MassMatrix(12 + MM1, 30 + MM1) = ((-2.0 / 60.0)) * ElementMass

                    MassMatrix(12 + MM1, 33 + MM1) = ((-5.0 / 180.0)) * ElementMass

                    MassMatrix(12 + MM1, 36 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(12 + MM1, 39 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(12 + MM1, 42 + MM1) = ((-5.0 / 270.0)) * ElementMass

                    ' This is node 6's diagonal. Its terms with nodes 1 to 5, which are 17, 17,
                    ' 18, 16 and 16 over 1080, all come from the rows above.
                    MassMatrix(15 + MM1, 15 + MM1) = ((8.0 / 360.0)) * ElementMass

                    MassMatrix(15 + MM1, 18 + MM1) = ((-4.0 / 270.0)) * ElementMass

                    MassMatrix(15 + MM1, 21 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(15 + MM1, 24 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(15 + MM1, 27 + MM1) = ((-5.0 / 180.0)) * ElementMass

                    MassMatrix(15 + MM1, 30 + MM1) = ((-5.0 / 180.0)) * ElementMass

                    MassMatrix(15 + MM1, 33 + MM1) = ((-2.0 / 60.0)) * ElementMass

                    MassMatrix(15 + MM1, 36 + MM1) = ((-5.0 / 270.0)) * ElementMass

                    MassMatrix(15 + MM1, 39 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    MassMatrix(15 + MM1, 42 + MM1) = ((-4.0 / 180.0)) * ElementMass

                    ' From here on every term is positive, because only pairs among nodes 7 to 15
                    ' remain.
                    MassMatrix(18 + MM1, 18 + MM1) = ((32.0 / 540.0)) * ElementMass

                    ' In units of 1/1080, nodes 7 to 9 and 13 to 15 carry 64 on the diagonal, and
                    ' their pairs among these six are 32 or 16. Their pairs with nodes 10 to 12
                    ' are 48 or 24.
                    MassMatrix(18 + MM1, 21 + MM1) = ((8.0 / 270.0)) * ElementMass

                    MassMatrix(18 + MM1, 24 + MM1) = ((8.0 / 270.0)) * ElementMass

                    MassMatrix(18 + MM1, 27 + MM1) = ((1.0 / 22.5)) * ElementMass

                    MassMatrix(18 + MM1, 30 + MM1) = ((1.0 / 22.5)) * ElementMass

                    MassMatrix(18 + MM1, 33 + MM1) = ((1.0 / 45.0)) * ElementMass

                    MassMatrix(18 + MM1, 36 + MM1) = ((8.0 / 270.0)) * ElementMass

                    MassMatrix(18 + MM1, 39 + MM1) = ((4.0 / 270.0)) * ElementMass

                    ' Node 7's row is 64 + 248 from nodes 8 to 15, minus 132 from nodes 1 to 6,
                    ' which is 180 in units of 1/1080, or 1/6.
                    MassMatrix(18 + MM1, 42 + MM1) = ((4.0 / 270.0)) * ElementMass

                    MassMatrix(21 + MM1, 21 + MM1) = ((32.0 / 540.0)) * ElementMass

                    MassMatrix(21 + MM1, 24 + MM1) = ((8.0 / 270.0)) * ElementMass

                    MassMatrix(21 + MM1, 27 + MM1) = ((1.0 / 45.0)) * ElementMass

                    MassMatrix(21 + MM1, 30 + MM1) = ((1.0 / 22.5)) * ElementMass

                    MassMatrix(21 + MM1, 33 + MM1) = ((1.0 / 22.5)) * ElementMass

                    MassMatrix(21 + MM1, 36 + MM1) = ((4.0 / 270.0)) * ElementMass

                    MassMatrix(21 + MM1, 39 + MM1) = ((8.0 / 270.0)) * ElementMass

                    MassMatrix(21 + MM1, 42 + MM1) = ((4.0 / 270.0)) * ElementMass

                    MassMatrix(24 + MM1, 24 + MM1) = ((32.0 / 540.0)) * ElementMass

                    MassMatrix(24 + MM1, 27 + MM1) = ((1.0 / 22.5)) * ElementMass

                    MassMatrix(24 + MM1, 30 + MM1) = ((1.0 / 45.0)) * ElementMass

                    MassMatrix(24 + MM1, 33 + MM1) = ((1.0 / 22.5)) * ElementMass

                    MassMatrix(24 + MM1, 36 + MM1) = ((4.0 / 270.0)) * ElementMass

                    MassMatrix(24 + MM1, 39 + MM1) = ((4.0 / 270.0)) * ElementMass

                    MassMatrix(24 + MM1, 42 + MM1) = ((8.0 / 270.0)) * ElementMass

                    ' Nodes 10 to 12 take 1/22.5 with most of the other nodes 7 to 15 and 1/45
                    ' with two of them. That gives their rows the largest sum, 2/9.
                    MassMatrix(27 + MM1, 27 + MM1) = ((64.0 / 720.0)) * ElementMass

                    ' With ElementMass = 1080, node 10's row is 96 on the diagonal, 48 with six of
                    ' nodes 7 to 15, 24 with nodes 8 and 14, and -192 in total from nodes 1 to 6.
                    ' That gives 240.
                    MassMatrix(27 + MM1, 30 + MM1) = ((1.0 / 22.5)) * ElementMass

                    MassMatrix(27 + MM1, 33 + MM1) = ((1.0 / 22.5)) * ElementMass

                    MassMatrix(27 + MM1, 36 + MM1) = ((1.0 / 22.5)) * ElementMass

                    MassMatrix(27 + MM1, 39 + MM1) = ((1.0 / 45.0)) * ElementMass

                    MassMatrix(27 + MM1, 42 + MM1) = ((1.0 / 22.5)) * ElementMass

                    MassMatrix(30 + MM1, 30 + MM1) = ((64.0 / 720.0)) * ElementMass

                    MassMatrix(30 + MM1, 33 + MM1) = ((1.0 / 22.5)) * ElementMass

                    MassMatrix(30 + MM1, 36 + MM1) = ((1.0 / 22.5)) * ElementMass

                    MassMatrix(30 + MM1, 39 + MM1) = ((1.0 / 22.5)) * ElementMass

                    ' Node 11's two 1/45 partners are nodes 9 and 15. Node 12's, below, are nodes
                    ' 7 and 13.
                    MassMatrix(30 + MM1, 42 + MM1) = ((1.0 / 45.0)) * ElementMass

                    MassMatrix(33 + MM1, 33 + MM1) = ((64.0 / 720.0)) * ElementMass

                    MassMatrix(33 + MM1, 36 + MM1) = ((1.0 / 45.0)) * ElementMass

                    MassMatrix(33 + MM1, 39 + MM1) = ((1.0 / 22.5)) * ElementMass

                    MassMatrix(33 + MM1, 42 + MM1) = ((1.0 / 22.5)) * ElementMass

                    MassMatrix(36 + MM1, 36 + MM1) = ((32.0 / 540.0)) * ElementMass

                    MassMatrix(36 + MM1, 39 + MM1) = ((8.0 / 270.0)) * ElementMass

                    MassMatrix(36 + MM1, 42 + MM1) = ((8.0 / 270.0)) * ElementMass

                    MassMatrix(39 + MM1, 39 + MM1) = ((32.0 / 540.0)) * ElementMass

                    MassMatrix(39 + MM1, 42 + MM1) = ((8.0 / 270.0)) * ElementMass

                    ' Node 15's diagonal ends the case. Its row is 64 + 248 - 132 = 180 in units
                    ' of 1/1080, the 1/6 stated for nodes 13 to 15.
                    MassMatrix(42 + MM1, 42 + MM1) = ((32.0 / 540.0)) * ElementMass

                Next

            ' This branch writes 20 nodes, since the last offset 57 + MM1 reaches 60, so EType
            ' must be 20 for the mirror loop to cover it all. Over 27, nodes 1 to 8 have a
            ' diagonal of 0.7 and nodes 9 to 20 have 1.6. The full rows sum to -3.375/27 = -0.125
            ' for each of nodes 1 to 8 and 4.5/27 = 1/6 for each of nodes 9 to 20. In total that
            ' is 8 * -0.125 + 12 * 1/6 = 1.
            Case ShapeType.HEX20

                ' Among nodes 1 to 8 every pair is positive (0.55, 0.5 or 0.425 over 27). Every
                ' pair between those nodes and nodes 9 to 20 is negative (-0.8, -0.65 or -0.45
                ' over 27).
                For MM1 As Integer = 1 To 3
                    ' Each pass writes 210 upper entries, 20 diagonals and 190 pairs. Among nodes
                    ' 1 to 8, the 0.55, 0.5 and 0.425 terms sit exactly where the HEX8 case puts
                    ' 4, 2 and 1, so the two tables can be checked against each other.
                    MassMatrix(0 + MM1, 0 + MM1) = ((0.7 / 27.0)) * ElementMass

                    MassMatrix(0 + MM1, 3 + MM1) = ((0.55 / 27.0)) * ElementMass

                    MassMatrix(0 + MM1, 6 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(0 + MM1, 9 + MM1) = ((0.55 / 27.0)) * ElementMass

                    MassMatrix(0 + MM1, 12 + MM1) = ((0.55 / 27.0)) * ElementMass

                    MassMatrix(0 + MM1, 15 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(0 + MM1, 18 + MM1) = ((0.425 / 27.0)) * ElementMass

                    MassMatrix(0 + MM1, 21 + MM1) = ((0.5 / 27.0)) * ElementMass

                    ' Each of nodes 1 to 8 has three -0.8, six -0.65 and three -0.45 terms with
                    ' nodes 9 to 20, -7.65 over 27 in all. Node 1's -0.8 partners are nodes 9, 12
                    ' and 13.
                    MassMatrix(0 + MM1, 24 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(0 + MM1, 27 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(0 + MM1, 30 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(0 + MM1, 33 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(0 + MM1, 36 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(0 + MM1, 39 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    ' With ElementMass = 27, row 1 has 0.7 + 1.65 + 1.5 + 0.425 = 4.275 from nodes
                    ' 1 to 8 against -7.65 from nodes 9 to 20. That gives the -3.375 stated above.
                    MassMatrix(0 + MM1, 42 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(0 + MM1, 45 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(0 + MM1, 48 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(0 + MM1, 51 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(0 + MM1, 54 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(0 + MM1, 57 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(3 + MM1, 3 + MM1) = ((0.7 / 27.0)) * ElementMass

                    MassMatrix(3 + MM1, 6 + MM1) = ((0.55 / 27.0)) * ElementMass

                    MassMatrix(3 + MM1, 9 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(3 + MM1, 12 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(3 + MM1, 15 + MM1) = ((0.55 / 27.0)) * ElementMass

                    MassMatrix(3 + MM1, 18 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(3 + MM1, 21 + MM1) = ((0.425 / 27.0)) * ElementMass

                    ' Node 2's -0.8 partners are nodes 9, 10 and 14, and its -0.45 partners are
                    ' nodes 16, 19 and 20.
                    MassMatrix(3 + MM1, 24 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(3 + MM1, 27 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(3 + MM1, 30 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(3 + MM1, 33 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(3 + MM1, 36 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(3 + MM1, 39 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(3 + MM1, 42 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(3 + MM1, 45 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(3 + MM1, 48 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(3 + MM1, 51 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(3 + MM1, 54 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(3 + MM1, 57 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(6 + MM1, 6 + MM1) = ((0.7 / 27.0)) * ElementMass

                    MassMatrix(6 + MM1, 9 + MM1) = ((0.55 / 27.0)) * ElementMass

                    MassMatrix(6 + MM1, 12 + MM1) = ((0.425 / 27.0)) * ElementMass

                    MassMatrix(6 + MM1, 15 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(6 + MM1, 18 + MM1) = ((0.55 / 27.0)) * ElementMass

                    MassMatrix(6 + MM1, 21 + MM1) = ((0.5 / 27.0)) * ElementMass

                    ' Node 3 pairs at -0.8 with nodes 10, 11 and 15 and at -0.45 with nodes 13, 17
                    ' and 20.
                    MassMatrix(6 + MM1, 24 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(6 + MM1, 27 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(6 + MM1, 30 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(6 + MM1, 33 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(6 + MM1, 36 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(6 + MM1, 39 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(6 + MM1, 42 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(6 + MM1, 45 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(6 + MM1, 48 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(6 + MM1, 51 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(6 + MM1, 54 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(6 + MM1, 57 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(9 + MM1, 9 + MM1) = ((0.7 / 27.0)) * ElementMass

                    MassMatrix(9 + MM1, 12 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(9 + MM1, 15 + MM1) = ((0.425 / 27.0)) * ElementMass

                    MassMatrix(9 + MM1, 18 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(9 + MM1, 21 + MM1) = ((0.55 / 27.0)) * ElementMass

                    ' Node 4 pairs at -0.8 with nodes 11, 12 and 16 and at -0.45 with nodes 14, 17
                    ' and 18.
                    MassMatrix(9 + MM1, 24 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(9 + MM1, 27 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(9 + MM1, 30 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(9 + MM1, 33 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(9 + MM1, 36 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(9 + MM1, 39 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(9 + MM1, 42 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(9 + MM1, 45 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(9 + MM1, 48 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(9 + MM1, 51 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(9 + MM1, 54 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(9 + MM1, 57 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    ' Node 5 has 0.425 only with node 3, and that term was written in row 3. Its
                    ' own row starts at the diagonal and has -0.8 with nodes 13, 17 and 20.
                    MassMatrix(12 + MM1, 12 + MM1) = ((0.7 / 27.0)) * ElementMass

                    MassMatrix(12 + MM1, 15 + MM1) = ((0.55 / 27.0)) * ElementMass

                    MassMatrix(12 + MM1, 18 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(12 + MM1, 21 + MM1) = ((0.55 / 27.0)) * ElementMass

                    MassMatrix(12 + MM1, 24 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(12 + MM1, 27 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(12 + MM1, 30 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(12 + MM1, 33 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(12 + MM1, 36 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(12 + MM1, 39 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(12 + MM1, 42 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(12 + MM1, 45 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(12 + MM1, 48 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(12 + MM1, 51 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(12 + MM1, 54 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(12 + MM1, 57 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    ' Node 6's 0.425 pair is with node 4 and came from row 4. Its -0.8 partners
                    ' are nodes 14, 17 and 18.
                    MassMatrix(15 + MM1, 15 + MM1) = ((0.7 / 27.0)) * ElementMass

                    MassMatrix(15 + MM1, 18 + MM1) = ((0.55 / 27.0)) * ElementMass

                    MassMatrix(15 + MM1, 21 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(15 + MM1, 24 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(15 + MM1, 27 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(15 + MM1, 30 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(15 + MM1, 33 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(15 + MM1, 36 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(15 + MM1, 39 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(15 + MM1, 42 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(15 + MM1, 45 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(15 + MM1, 48 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(15 + MM1, 51 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(15 + MM1, 54 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(15 + MM1, 57 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    ' Node 7 pairs at 0.425 with node 1, written in row 1. Its -0.8 partners are
                    ' nodes 15, 18 and 19, and its -0.45 partners are nodes 9, 12 and 13.
                    MassMatrix(18 + MM1, 18 + MM1) = ((0.7 / 27.0)) * ElementMass

                    MassMatrix(18 + MM1, 21 + MM1) = ((0.55 / 27.0)) * ElementMass

                    MassMatrix(18 + MM1, 24 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(18 + MM1, 27 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(18 + MM1, 30 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(18 + MM1, 33 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(18 + MM1, 36 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(18 + MM1, 39 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(18 + MM1, 42 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(18 + MM1, 45 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(18 + MM1, 48 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(18 + MM1, 51 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(18 + MM1, 54 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(18 + MM1, 57 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    ' Node 8's 0.425 pair is with node 2, written in row 2. Its -0.8 partners are
                    ' nodes 16, 19 and 20.
                    MassMatrix(21 + MM1, 21 + MM1) = ((0.7 / 27.0)) * ElementMass

                    MassMatrix(21 + MM1, 24 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(21 + MM1, 27 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(21 + MM1, 30 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(21 + MM1, 33 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(21 + MM1, 36 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(21 + MM1, 39 + MM1) = ((-0.45 / 27.0)) * ElementMass

                    MassMatrix(21 + MM1, 42 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(21 + MM1, 45 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(21 + MM1, 48 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(21 + MM1, 51 + MM1) = ((-0.65 / 27.0)) * ElementMass

                    MassMatrix(21 + MM1, 54 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    MassMatrix(21 + MM1, 57 + MM1) = ((-0.8 / 27.0)) * ElementMass

                    ' Nodes 9 to 20 couple to each other only with positive terms, from 0.4 to 1.0
                    ' over 27. Each of them has its largest off-diagonal value, 1.0, with four
                    ' others.
                    MassMatrix(24 + MM1, 24 + MM1) = ((1.6 / 27.0)) * ElementMass

                    ' Node 9 pairs at 1.0 with nodes 10, 12, 13 and 14, at 0.8 with nodes 11 and
                    ' 17, at 0.5 with nodes 15, 16, 18 and 20, and at 0.4 with node 19.
                    MassMatrix(24 + MM1, 27 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(24 + MM1, 30 + MM1) = ((0.8 / 27.0)) * ElementMass

                    MassMatrix(24 + MM1, 33 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(24 + MM1, 36 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(24 + MM1, 39 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(24 + MM1, 42 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(24 + MM1, 45 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(24 + MM1, 48 + MM1) = ((0.8 / 27.0)) * ElementMass

                    MassMatrix(24 + MM1, 51 + MM1) = ((0.5 / 27.0)) * ElementMass

                    ' With ElementMass = 27, row 9 holds 1.6 + 4 * 1.0 + 2 * 0.8 + 4 * 0.5 + 0.4 =
                    ' 9.6 among nodes 9 to 20 and -5.1 from nodes 1 to 8. That gives the 4.5
                    ' stated above.
                    MassMatrix(24 + MM1, 54 + MM1) = ((0.4 / 27.0)) * ElementMass

                    MassMatrix(24 + MM1, 57 + MM1) = ((0.5 / 27.0)) * ElementMass

                    ' Node 10 pairs at 1.0 with nodes 9, 11, 14 and 15, at 0.8 with nodes 12 and
                    ' 18, at 0.5 with nodes 13, 16, 17 and 19, and at 0.4 with node 20.
                    MassMatrix(27 + MM1, 27 + MM1) = ((1.6 / 27.0)) * ElementMass

                    MassMatrix(27 + MM1, 30 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(27 + MM1, 33 + MM1) = ((0.8 / 27.0)) * ElementMass

                    MassMatrix(27 + MM1, 36 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(27 + MM1, 39 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(27 + MM1, 42 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(27 + MM1, 45 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(27 + MM1, 48 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(27 + MM1, 51 + MM1) = ((0.8 / 27.0)) * ElementMass

                    MassMatrix(27 + MM1, 54 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(27 + MM1, 57 + MM1) = ((0.4 / 27.0)) * ElementMass

                    MassMatrix(30 + MM1, 30 + MM1) = ((1.6 / 27.0)) * ElementMass

                    MassMatrix(30 + MM1, 33 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(30 + MM1, 36 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(30 + MM1, 39 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(30 + MM1, 42 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(30 + MM1, 45 + MM1) = ((1.0 / 27.0)) * ElementMass

                    ' The 0.4 pairs are 9 with 19, 10 with 20, 11 with 17 here, 12 with 18, 13
                    ' with 15 and 14 with 16, so each of nodes 9 to 20 appears in exactly one.
                    MassMatrix(30 + MM1, 48 + MM1) = ((0.4 / 27.0)) * ElementMass

                    MassMatrix(30 + MM1, 51 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(30 + MM1, 54 + MM1) = ((0.8 / 27.0)) * ElementMass

                    MassMatrix(30 + MM1, 57 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(33 + MM1, 33 + MM1) = ((1.6 / 27.0)) * ElementMass

                    MassMatrix(33 + MM1, 36 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(33 + MM1, 39 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(33 + MM1, 42 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(33 + MM1, 45 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(33 + MM1, 48 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(33 + MM1, 51 + MM1) = ((0.4 / 27.0)) * ElementMass

                    MassMatrix(33 + MM1, 54 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(33 + MM1, 57 + MM1) = ((0.8 / 27.0)) * ElementMass

                    MassMatrix(36 + MM1, 36 + MM1) = ((1.6 / 27.0)) * ElementMass

                    MassMatrix(36 + MM1, 39 + MM1) = ((0.8 / 27.0)) * ElementMass

                    ' This is one of the six 0.4 pairs. Node 13's 0.8 partners are nodes 14 and
                    ' 16, and its 1.0 partners are nodes 9, 12, 17 and 20.
                    MassMatrix(36 + MM1, 42 + MM1) = ((0.4 / 27.0)) * ElementMass

                    MassMatrix(36 + MM1, 45 + MM1) = ((0.8 / 27.0)) * ElementMass

                    MassMatrix(36 + MM1, 48 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(36 + MM1, 51 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(36 + MM1, 54 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(36 + MM1, 57 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(39 + MM1, 39 + MM1) = ((1.6 / 27.0)) * ElementMass

                    MassMatrix(39 + MM1, 42 + MM1) = ((0.8 / 27.0)) * ElementMass

                    MassMatrix(39 + MM1, 45 + MM1) = ((0.4 / 27.0)) * ElementMass

                    MassMatrix(39 + MM1, 48 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(39 + MM1, 51 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(39 + MM1, 54 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(39 + MM1, 57 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(42 + MM1, 42 + MM1) = ((1.6 / 27.0)) * ElementMass

                    MassMatrix(42 + MM1, 45 + MM1) = ((0.8 / 27.0)) * ElementMass

                    MassMatrix(42 + MM1, 48 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(42 + MM1, 51 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(42 + MM1, 54 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(42 + MM1, 57 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(45 + MM1, 45 + MM1) = ((1.6 / 27.0)) * ElementMass

                    MassMatrix(45 + MM1, 48 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(45 + MM1, 51 + MM1) = ((0.5 / 27.0)) * ElementMass

                    MassMatrix(45 + MM1, 54 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(45 + MM1, 57 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(48 + MM1, 48 + MM1) = ((1.6 / 27.0)) * ElementMass

                    MassMatrix(48 + MM1, 51 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(48 + MM1, 54 + MM1) = ((0.8 / 27.0)) * ElementMass

                    MassMatrix(48 + MM1, 57 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(51 + MM1, 51 + MM1) = ((1.6 / 27.0)) * ElementMass

                    MassMatrix(51 + MM1, 54 + MM1) = ((1.0 / 27.0)) * ElementMass

                    MassMatrix(51 + MM1, 57 + MM1) = ((0.8 / 27.0)) * ElementMass

                    MassMatrix(54 + MM1, 54 + MM1) = ((1.6 / 27.0)) * ElementMass

                    MassMatrix(54 + MM1, 57 + MM1) = ((1.0 / 27.0)) * ElementMass

                    ' Node 20's diagonal ends the case. With ElementMass = 27, its terms from
                    ' nodes 9 to 19 are 0.5, 0.4, 0.5, 0.8, 1.0, 0.5, 0.5, 1.0, 1.0, 0.8, 1.0,
                    ' which sum to 8.0, and its corner terms sum to -5.1.
                    MassMatrix(57 + MM1, 57 + MM1) = ((1.6 / 27.0)) * ElementMass

                Next

        End Select

        ' Fill in remaining terms
        For J As Integer = 1 To EType * 3
            ' For HEX20 this runs 60 * 61 / 2 = 1830 times, and for TET4 12 * 13 / 2 = 78; the I =
            ' J pass copies each diagonal onto itself. If EType exceeds the chosen Shape's node
            ' count, the extra rows only copy zeros. Because MassMatrix is an array, passing it
            ' ByVal still passes the reference, so these writes reach the caller's array.
            For I As Integer = J To EType * 3
                ' The copy runs from upper to lower. Swapping the indices would overwrite the
                ' computed upper terms with the zeros still sitting in the lower triangle.
                MassMatrix(I, J) = MassMatrix(J, I)
            Next
        Next

    End Sub

#End Region

End Class
