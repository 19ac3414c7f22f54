' Repairs mesh elements whose node lists repeat a node, builds single test elements, and splits
' chosen elements off from the rest of the mesh by giving them their own copies of shared nodes.
' FixIfCollapsed compares the node numbers of one element and rewrites its shape and node list to
' a smaller shape through Model.ElementShape and Model.ElementNode. When the shape changes, it
' also drops that element's faces from Model.NamedSelections. DisconnectElements works in three
' passes over all elements, using one array indexed by element number and one indexed by node
' number. QuickHex and QuickQuad append a unit cube or square of new nodes, add one element over
' them and leave those nodes as the selection.
Partial Class MeshTools

#Region "Code Doctor"

    ''' <summary>
    ''' Runs through shape-specific blocks in a fixed order, from solids down to lines. Each block
    ''' tests CurrElem.Shape, looks for one pattern of equal node numbers and, if one matches,
    ''' writes the smaller shape and its reordered nodes back to Model. Returns True when no two of
    ''' the element's node numbers are equal at the end, and False when a repeat remains, such as a
    ''' HEX8 whose repeats match none of the listed pairs.
    ''' </summary>
    Public Shared Function FixIfCollapsed(ByVal Model As ModelData, ByVal ElemID As Integer) As Boolean
        ' Holds the rewritten node list, indexed from 1 to match Model.ElementNode; the blocks
        ' below fill at most slots 1 to 8.
        Dim NewNodes(20) As Integer
        Dim i, j As Integer
        Dim NewShape, OldShape As ShapeType
        Dim CurrElem As ElementWrapper
        Dim Collapsed As Boolean
        ' OldShape is captured before any block runs, so the face cleanup at the end can tell
        ' whether anything changed. Later blocks test CurrElem.Shape again, so a block acts on the
        ' shape an earlier block stored, as far as the wrapper reflects Model's stored element.
        CurrElem = Model.Element(ElemID)

        'Calculate the 'new' element
        OldShape = CurrElem.Shape

        ' HEX8 nodes 1 to 4 form one face and 5 to 8 the opposite face, with i joined to i+4,
        ' which is the layout QuickHex builds. When two parallel edges of one face both collapse,
        ' that face becomes a line and the hex becomes a wedge. Each branch lists the two
        ' remaining triangles as wedge nodes 1-3 and 4-6, with corresponding corners aligned.
        If CurrElem.Shape = ShapeType.HEX8 Then
            ' Example: nodes 10,10,30,30,50,60,70,80 match here (10=10 and 30=30) and become wedge
            ' nodes 10,50,60,30,80,70.
            If CurrElem(1) = CurrElem(2) And CurrElem(4) = CurrElem(3) Then
                NewShape = ShapeType.WEDGE6
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(5)
                NewNodes(3) = CurrElem(6)
                NewNodes(4) = CurrElem(4)
                NewNodes(5) = CurrElem(8)
                NewNodes(6) = CurrElem(7)
            ElseIf CurrElem(1) = CurrElem(4) And CurrElem(2) = CurrElem(3) Then
                NewShape = ShapeType.WEDGE6
                NewNodes(1) = CurrElem(5)
                NewNodes(2) = CurrElem(1)
                NewNodes(3) = CurrElem(8)
                NewNodes(4) = CurrElem(6)
                NewNodes(5) = CurrElem(2)
                NewNodes(6) = CurrElem(7)
            ElseIf CurrElem(5) = CurrElem(6) And CurrElem(8) = CurrElem(7) Then
                NewShape = ShapeType.WEDGE6
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(5)
                NewNodes(3) = CurrElem(2)
                NewNodes(4) = CurrElem(4)
                NewNodes(5) = CurrElem(8)
                NewNodes(6) = CurrElem(3)
            ElseIf CurrElem(5) = CurrElem(8) And CurrElem(6) = CurrElem(7) Then
                NewShape = ShapeType.WEDGE6
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(4)
                NewNodes(3) = CurrElem(8)
                NewNodes(4) = CurrElem(2)
                NewNodes(5) = CurrElem(3)
                NewNodes(6) = CurrElem(7)
            ElseIf CurrElem(1) = CurrElem(5) And CurrElem(2) = CurrElem(6) Then
                NewShape = ShapeType.WEDGE6
                NewNodes(1) = CurrElem(8)
                NewNodes(2) = CurrElem(1)
                NewNodes(3) = CurrElem(4)
                NewNodes(4) = CurrElem(7)
                NewNodes(5) = CurrElem(2)
                NewNodes(6) = CurrElem(3)
            ElseIf CurrElem(1) = CurrElem(2) And CurrElem(5) = CurrElem(6) Then
                NewShape = ShapeType.WEDGE6
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(3)
                NewNodes(3) = CurrElem(4)
                NewNodes(4) = CurrElem(5)
                NewNodes(5) = CurrElem(7)
                NewNodes(6) = CurrElem(8)
            ElseIf CurrElem(2) = CurrElem(6) And CurrElem(3) = CurrElem(7) Then
                'New order is 1, 5, 2, 4, 8, 3
                NewShape = ShapeType.WEDGE6
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(5)
                NewNodes(3) = CurrElem(2)
                NewNodes(4) = CurrElem(4)
                NewNodes(5) = CurrElem(8)
                NewNodes(6) = CurrElem(3)
            ElseIf CurrElem(2) = CurrElem(3) And CurrElem(6) = CurrElem(7) Then
                'New Nodes 1, 2, 4, 5, 6, 8
                NewShape = ShapeType.WEDGE6
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(4)
                NewNodes(4) = CurrElem(5)
                NewNodes(5) = CurrElem(6)
                NewNodes(6) = CurrElem(8)
            ElseIf CurrElem(3) = CurrElem(7) And CurrElem(4) = CurrElem(8) Then
                'Node 4 = Node 8
                'Order is 2, 6, 3, 1, 5, 4
                NewShape = ShapeType.WEDGE6
                NewNodes(1) = CurrElem(2)
                NewNodes(2) = CurrElem(6)
                NewNodes(3) = CurrElem(3)
                NewNodes(4) = CurrElem(1)
                NewNodes(5) = CurrElem(5)
                NewNodes(6) = CurrElem(4)
            ElseIf CurrElem(3) = CurrElem(4) And CurrElem(7) = CurrElem(8) Then
                'Order is 1, 2, 3, 5, 6, 7
                NewShape = ShapeType.WEDGE6
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(3)
                NewNodes(4) = CurrElem(5)
                NewNodes(5) = CurrElem(6)
                NewNodes(6) = CurrElem(7)
            ElseIf CurrElem(4) = CurrElem(8) And CurrElem(1) = CurrElem(5) Then
                'New Order: 1, 6, 2, 4, 7, 3
                NewShape = ShapeType.WEDGE6
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(6)
                NewNodes(3) = CurrElem(2)
                NewNodes(4) = CurrElem(4)
                NewNodes(5) = CurrElem(7)
                NewNodes(6) = CurrElem(3)
            ElseIf CurrElem(4) = CurrElem(1) And CurrElem(8) = CurrElem(5) Then
                NewShape = ShapeType.WEDGE6
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(3)
                NewNodes(4) = CurrElem(5)
                NewNodes(5) = CurrElem(6)
                NewNodes(6) = CurrElem(7)
            Else
                'It is likely that a HEX8 nontriangular face is collapsed.
                NewShape = ShapeType.HEX8
            End If

            'set the new shape if appropriate and also swap the nodes, keeping everything
            'tidy
            If NewShape = ShapeType.WEDGE6 Then
                ' Every block ends with this same write-back: the new shape is stored first, then
                ' NewNodes is copied slot by slot for 1 to CurrElem.EType.
                Model.ElementShape(ElemID) = NewShape
                For i = 1 To CurrElem.EType
                    Model.ElementNode(ElemID, i) = NewNodes(i)
                Next
            End If

        End If

        ' A HEX8 whose bottom and top faces each fold along a diagonal (1=3, 2=4, 5=7, 6=8)
        ' flattens to the quad 1,2,6,5.
        If CurrElem.Shape = ShapeType.HEX8 Then
            If CurrElem(1) = CurrElem(3) And CurrElem(2) = CurrElem(4) And CurrElem(5) = CurrElem(7) And CurrElem(6) = CurrElem(8) Then
                NewShape = ShapeType.QUAD4
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(6)
                NewNodes(4) = CurrElem(5)
            ElseIf CurrElem(1) = CurrElem(6) And CurrElem(2) = CurrElem(5) And CurrElem(4) = CurrElem(7) And CurrElem(3) = CurrElem(8) Then
                NewShape = ShapeType.QUAD4
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(3)
                NewNodes(4) = CurrElem(4)
            ElseIf CurrElem(2) = CurrElem(7) And CurrElem(3) = CurrElem(6) And CurrElem(1) = CurrElem(8) And CurrElem(4) = CurrElem(5) Then
                NewShape = ShapeType.QUAD4
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(3)
                NewNodes(4) = CurrElem(4)
            Else
                NewShape = ShapeType.HEX8
            End If
            If NewShape = ShapeType.QUAD4 Then
                Model.ElementShape(ElemID) = NewShape
                For i = 1 To CurrElem.EType
                    Model.ElementNode(ElemID, i) = NewNodes(i)
                Next
            End If
        End If

        'This is to convert a wedge element into a pyramid element
        If CurrElem.Shape = ShapeType.WEDGE6 Then
            ' Wedge triangles are 1,2,3 and 4,5,6, with i joined to i+3. When one joining edge
            ' collapses, its point becomes the pyramid apex in slot 5 and the opposite quad face
            ' becomes the base; here 1=4 gives base 2,5,6,3 and apex 1.
            If CurrElem(1) = CurrElem(4) Then
                NewShape = ShapeType.PYR5
                NewNodes(1) = CurrElem(2)
                NewNodes(2) = CurrElem(5)
                NewNodes(3) = CurrElem(6)
                NewNodes(4) = CurrElem(3)
                NewNodes(5) = CurrElem(1)
            ElseIf CurrElem(2) = CurrElem(5) Then
                NewShape = ShapeType.PYR5
                NewNodes(1) = CurrElem(3)
                NewNodes(2) = CurrElem(6)
                NewNodes(3) = CurrElem(4)
                NewNodes(4) = CurrElem(1)
                NewNodes(5) = CurrElem(2)
            ElseIf CurrElem(3) = CurrElem(6) Then
                NewShape = ShapeType.PYR5
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(4)
                NewNodes(3) = CurrElem(5)
                NewNodes(4) = CurrElem(2)
                NewNodes(5) = CurrElem(3)
            Else
                NewShape = ShapeType.WEDGE6
            End If

            If NewShape = ShapeType.PYR5 Then
                Model.ElementShape(ElemID) = NewShape
                For i = 1 To CurrElem.EType
                    Model.ElementNode(ElemID, i) = NewNodes(i)
                Next
            End If
        End If

        'To convert a wedge element into a tetrahedral element
        If CurrElem.Shape = ShapeType.WEDGE6 Then
            ' A whole triangle merging into one point leaves a tetrahedron made of the other
            ' triangle plus that point. The second branch lists the base as 6,5,4, in reverse
            ' order, with apex 1.
            If CurrElem(4) = CurrElem(5) And CurrElem(4) = CurrElem(6) Then
                NewShape = ShapeType.TET4
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(3)
                NewNodes(4) = CurrElem(4)
            ElseIf CurrElem(1) = CurrElem(2) And CurrElem(1) = CurrElem(3) Then
                NewShape = ShapeType.TET4
                NewNodes(1) = CurrElem(6)
                NewNodes(2) = CurrElem(5)
                NewNodes(3) = CurrElem(4)
                NewNodes(4) = CurrElem(1)
            Else
                NewShape = ShapeType.WEDGE6
            End If
            If NewShape = ShapeType.TET4 Then
                Model.ElementShape(ElemID) = NewShape
                For i = 1 To CurrElem.EType
                    Model.ElementNode(ElemID, i) = NewNodes(i)
                Next
            End If
        End If

        'To convert a wedge element to a quadrilateral element
        If CurrElem.Shape = ShapeType.WEDGE6 Then
            ' NewShape is set before the tests and reset to WEDGE6 in the Else, so only a match
            ' leads to the write-back. Two corresponding edges collapsing flattens the wedge; for
            ' example, 1=2 and 4=5 leave the quad 1,3,6,4.
            NewShape = ShapeType.QUAD4
            If CurrElem(1) = CurrElem(2) And CurrElem(4) = CurrElem(5) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(3)
                NewNodes(3) = CurrElem(6)
                NewNodes(4) = CurrElem(4)
            ElseIf CurrElem(2) = CurrElem(3) And CurrElem(5) = CurrElem(6) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(5)
                NewNodes(4) = CurrElem(4)
            ElseIf CurrElem(1) = CurrElem(3) And CurrElem(4) = CurrElem(6) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(5)
                NewNodes(4) = CurrElem(4)
            Else
                NewShape = ShapeType.WEDGE6
            End If
            If NewShape = ShapeType.QUAD4 Then
                Model.ElementShape(ElemID) = NewShape
                For i = 1 To CurrElem.EType
                    Model.ElementNode(ElemID, i) = NewNodes(i)
                Next
            End If
        End If

        'To convert a pyramid element Into a tetrahedral element
        If CurrElem.Shape = ShapeType.PYR5 Then
            ' The pyramid base is 1 to 4 and the apex is 5. A collapsed base edge or an apex lying
            ' on a base node drops one duplicate and keeps four positions. Example: nodes
            ' 7,7,8,9,12 match 1=2 and give the tet 7,8,9,12.
            NewShape = ShapeType.TET4
            If CurrElem(1) = CurrElem(2) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(3)
                NewNodes(3) = CurrElem(4)
                NewNodes(4) = CurrElem(5)
            ElseIf CurrElem(2) = CurrElem(3) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(4)
                NewNodes(4) = CurrElem(5)
            ElseIf CurrElem(3) = CurrElem(4) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(4)
                NewNodes(4) = CurrElem(5)
            ElseIf CurrElem(4) = CurrElem(1) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(3)
                NewNodes(4) = CurrElem(5)
            ElseIf CurrElem(5) = CurrElem(1) Then
                NewNodes(1) = CurrElem(2)
                NewNodes(2) = CurrElem(3)
                NewNodes(3) = CurrElem(4)
                NewNodes(4) = CurrElem(5)
            ElseIf CurrElem(5) = CurrElem(2) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(3)
                NewNodes(3) = CurrElem(4)
                NewNodes(4) = CurrElem(5)
            ElseIf CurrElem(5) = CurrElem(3) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(4)
                NewNodes(4) = CurrElem(5)
            ElseIf CurrElem(5) = CurrElem(4) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(3)
                NewNodes(4) = CurrElem(5)
            Else
                NewShape = ShapeType.PYR5
            End If

            If NewShape = ShapeType.TET4 Then
                Model.ElementShape(ElemID) = NewShape
                For i = 1 To CurrElem.EType
                    Model.ElementNode(ElemID, i) = NewNodes(i)
                Next
            End If
        End If

        'To convert a pyramid element to a triangular element
        If CurrElem.Shape = ShapeType.PYR5 Then
            NewShape = ShapeType.TRI3
            ' Both base diagonals collapsing turns the base into the segment 1-2, which with apex
            ' 5 leaves the triangle 1,2,5.
            If CurrElem(1) = CurrElem(3) And CurrElem(2) = CurrElem(4) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(5)
            Else
                NewShape = ShapeType.PYR5
            End If
            If NewShape = ShapeType.TRI3 Then
                Model.ElementShape(ElemID) = NewShape
                For i = 1 To CurrElem.EType
                    Model.ElementNode(ElemID, i) = NewNodes(i)
                Next
            End If
        End If

        'To convert a tetrahedral element to a triangular element
        If CurrElem.Shape = ShapeType.TET4 Then
            NewShape = ShapeType.TRI3
            ' Tests the six node pairs in turn, and the first matching pair decides which node is
            ' dropped. The TRI3 block further down can reduce the result further if it still
            ' repeats a node.
            If CurrElem(1) = CurrElem(2) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(3)
                NewNodes(3) = CurrElem(4)
            ElseIf CurrElem(1) = CurrElem(3) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(4)
            ElseIf CurrElem(1) = CurrElem(4) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(3)
            ElseIf CurrElem(2) = CurrElem(3) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(4)
            ElseIf CurrElem(2) = CurrElem(4) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(3)
                NewNodes(3) = CurrElem(4)
            ElseIf CurrElem(3) = CurrElem(4) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(3)
            Else
                NewShape = ShapeType.TET4
            End If
            If NewShape = ShapeType.TRI3 Then
                Model.ElementShape(ElemID) = NewShape
                For i = 1 To CurrElem.EType
                    Model.ElementNode(ElemID, i) = NewNodes(i)
                Next
            End If
        End If

        'To convert a QUAD9 into QUAD8
        If CurrElem.Shape = ShapeType.QUAD9 Then
            ' The ninth node is dropped when it coincides with any of nodes 1 to 8; the first
            ' eight are kept in place.
            NewShape = ShapeType.QUAD8
            If CurrElem(9) = CurrElem(1) Or CurrElem(9) = CurrElem(2) Or CurrElem(9) = CurrElem(3) Or CurrElem(9) = CurrElem(4) Or _
                CurrElem(9) = CurrElem(5) Or CurrElem(9) = CurrElem(6) Or CurrElem(9) = CurrElem(7) Or CurrElem(9) = CurrElem(8) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(3)
                NewNodes(4) = CurrElem(4)
                NewNodes(5) = CurrElem(5)
                NewNodes(6) = CurrElem(6)
                NewNodes(7) = CurrElem(7)
                NewNodes(8) = CurrElem(8)
            Else
                NewShape = ShapeType.QUAD9
            End If
            If NewShape = ShapeType.QUAD8 Then
                Model.ElementShape(ElemID) = NewShape
                For i = 1 To CurrElem.EType
                    Model.ElementNode(ElemID, i) = NewNodes(i)
                Next
            End If
        End If

        'To convert a quad8 element into a tri6 element
        If CurrElem.Shape = ShapeType.QUAD8 Then
            ' The QUAD8 blocks treat odd positions as corners and even positions as midside nodes,
            ' since the QUAD4 block keeps 1,3,5,7. A whole edge (corner, midside, corner) merging
            ' into one point leaves six nodes in order; for example, 1=2=3 gives TRI6 nodes
            ' 1,4,5,6,7,8.
            NewShape = ShapeType.TRI6
            If CurrElem(1) = CurrElem(2) And CurrElem(1) = CurrElem(3) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(4)
                NewNodes(3) = CurrElem(5)
                NewNodes(4) = CurrElem(6)
                NewNodes(5) = CurrElem(7)
                NewNodes(6) = CurrElem(8)
            ElseIf CurrElem(3) = CurrElem(4) And CurrElem(3) = CurrElem(5) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(3)
                NewNodes(4) = CurrElem(6)
                NewNodes(5) = CurrElem(7)
                NewNodes(6) = CurrElem(8)
            ElseIf CurrElem(5) = CurrElem(6) And CurrElem(5) = CurrElem(7) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(3)
                NewNodes(4) = CurrElem(4)
                NewNodes(5) = CurrElem(5)
                NewNodes(6) = CurrElem(8)
            ElseIf CurrElem(7) = CurrElem(8) And CurrElem(7) = CurrElem(1) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(3)
                NewNodes(4) = CurrElem(4)
                NewNodes(5) = CurrElem(5)
                NewNodes(6) = CurrElem(6)
            Else
                NewShape = ShapeType.QUAD8
            End If
            If NewShape = ShapeType.TRI6 Then
                Model.ElementShape(ElemID) = NewShape
                For i = 1 To CurrElem.EType
                    Model.ElementNode(ElemID, i) = NewNodes(i)
                Next
            End If
        End If
        'To convert a Quad8 element into a LINE3 element
        If CurrElem.Shape = ShapeType.QUAD8 Then
            NewShape = ShapeType.LINE3
            ' Requires all four midside nodes to be the same point and the opposite corner pairs
            ' 1,5 and 3,7 to merge. The result is a line from corner 1 to corner 3 with node 2
            ' between them.
            If CurrElem(2) = CurrElem(4) And CurrElem(2) = CurrElem(6) And CurrElem(2) = CurrElem(8) And CurrElem(1) = CurrElem(5) And CurrElem(3) = CurrElem(7) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(3)
            Else
                NewShape = ShapeType.QUAD8
            End If
            If NewShape = ShapeType.LINE3 Then
                Model.ElementShape(ElemID) = NewShape
                For i = 1 To CurrElem.EType
                    Model.ElementNode(ElemID, i) = NewNodes(i)
                Next
            End If
        End If

        'To convert a Quad8 element to a Quad4 element
        If CurrElem.Shape = ShapeType.QUAD8 Then
            NewShape = ShapeType.QUAD4
            ' When each midside node coincides with one of its own edge's corners, no edge has a
            ' separate midside point, so only corners 1,3,5,7 are kept.
            If (CurrElem(2) = CurrElem(1) Or CurrElem(2) = CurrElem(3)) And (CurrElem(4) = CurrElem(3) Or CurrElem(4) = CurrElem(5)) And (CurrElem(6) = CurrElem(5) Or CurrElem(6) = CurrElem(7)) And (CurrElem(8) = CurrElem(7) Or CurrElem(8) = CurrElem(1)) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(3)
                NewNodes(3) = CurrElem(5)
                NewNodes(4) = CurrElem(7)
            Else
                NewShape = ShapeType.QUAD8
            End If
            If NewShape = ShapeType.QUAD4 Then
                Model.ElementShape(ElemID) = NewShape
                For i = 1 To CurrElem.EType
                    Model.ElementNode(ElemID, i) = NewNodes(i)
                Next
            End If
        End If
        'To convert a Tri6 element into a Tri3 element
        If CurrElem.Shape = ShapeType.TRI6 Then
            NewShape = ShapeType.TRI3
            ' Same test as the QUAD8 one above, with corners at 1, 3 and 5 and a midside node
            ' between each pair.
            If (CurrElem(2) = CurrElem(1) Or CurrElem(2) = CurrElem(3)) And (CurrElem(4) = CurrElem(3) Or CurrElem(4) = CurrElem(5)) And (CurrElem(6) = CurrElem(5) Or CurrElem(6) = CurrElem(1)) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(3)
                NewNodes(3) = CurrElem(5)
            Else
                NewShape = ShapeType.TRI6
            End If
            If NewShape = ShapeType.TRI3 Then
                Model.ElementShape(ElemID) = NewShape
                For i = 1 To CurrElem.EType
                    Model.ElementNode(ElemID, i) = NewNodes(i)
                Next
            End If
        End If

        'To convert a Tri6 element into a LINE3 element
        If CurrElem.Shape = ShapeType.TRI6 Then
            NewShape = ShapeType.LINE3
            ' One edge merges into a point (1=2=3) and the other two midside nodes are equal. This
            ' leaves the segment from 1 to 5 with node 4 in the middle.
            If CurrElem(1) = CurrElem(2) And CurrElem(1) = CurrElem(3) And CurrElem(4) = CurrElem(6) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(4)
                NewNodes(3) = CurrElem(5)
            ElseIf CurrElem(3) = CurrElem(4) And CurrElem(3) = CurrElem(5) And CurrElem(2) = CurrElem(6) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(3)
            ElseIf CurrElem(5) = CurrElem(6) And CurrElem(5) = CurrElem(1) And CurrElem(2) = CurrElem(4) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(3)
            Else
                NewShape = ShapeType.TRI6
            End If
            If NewShape = ShapeType.LINE3 Then
                Model.ElementShape(ElemID) = NewShape
                For i = 1 To CurrElem.EType
                    Model.ElementNode(ElemID, i) = NewNodes(i)
                Next
            End If
        End If

        ' Any equal adjacent corner pair drops one node; for example, 1,1,4,6 gives the triangle
        ' 1,4,6. The last two branches both drop node 4, so they keep the same positions 1,2,3.
        If CurrElem.Shape = ShapeType.QUAD4 Then
            NewShape = ShapeType.TRI3
            If CurrElem(1) = CurrElem(2) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(3)
                NewNodes(3) = CurrElem(4)
            ElseIf CurrElem(2) = CurrElem(3) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(4)
            ElseIf CurrElem(3) = CurrElem(4) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(3)
            ElseIf CurrElem(4) = CurrElem(1) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
                NewNodes(3) = CurrElem(3)
            Else
                NewShape = ShapeType.QUAD4
            End If
            If NewShape = ShapeType.TRI3 Then
                Model.ElementShape(ElemID) = NewShape
                For i = 1 To CurrElem.EType
                    Model.ElementNode(ElemID, i) = NewNodes(i)
                Next
            End If
        End If

        'To convert a QUAD4 into a 2D element
        If CurrElem.Shape = ShapeType.QUAD4 Then
            ' Both diagonals folding (1=3 and 2=4) leaves the segment 1-2.
            NewShape = ShapeType.LINE2
            If CurrElem(1) = CurrElem(3) And CurrElem(2) = CurrElem(4) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
            Else
                NewShape = ShapeType.QUAD4
            End If
            If NewShape = ShapeType.LINE2 Then
                Model.ElementShape(ElemID) = NewShape
                For i = 1 To CurrElem.EType
                    Model.ElementNode(ElemID, i) = NewNodes(i)
                Next
            End If
        End If

        'To convert a TRI3 into a 2D element
        If CurrElem.Shape = ShapeType.TRI3 Then
            NewShape = ShapeType.LINE2
            ' Any repeated pair leaves a two-node line of the distinct positions. The third branch
            ' keeps 1,2 because 2 and 3 are the same point.
            If CurrElem(1) = CurrElem(2) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(3)
            ElseIf CurrElem(1) = CurrElem(3) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
            ElseIf CurrElem(2) = CurrElem(3) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(2)
            Else
                NewShape = ShapeType.TRI3
            End If
            If NewShape = ShapeType.LINE2 Then
                Model.ElementShape(ElemID) = NewShape
                For i = 1 To CurrElem.EType
                    Model.ElementNode(ElemID, i) = NewNodes(i)
                Next

            End If
        End If
        'To convert a LINE3 into a LINE2 element
        If CurrElem.Shape = ShapeType.LINE3 Then
            NewShape = ShapeType.LINE2
            ' A midside node lying on either end leaves just the two ends.
            If CurrElem(2) = CurrElem(1) Or CurrElem(2) = CurrElem(3) Then
                NewNodes(1) = CurrElem(1)
                NewNodes(2) = CurrElem(3)
            Else
                NewShape = ShapeType.LINE3
            End If
            If NewShape = ShapeType.LINE2 Then
                Model.ElementShape(ElemID) = NewShape
                For i = 1 To CurrElem.EType
                    Model.ElementNode(ElemID, i) = NewNodes(i)
                Next
            End If
        End If

        'remove selected faces from this element
        If OldShape <> CurrElem.Shape Then
            ' Six is the face count of a HEX8. Face numbers belong to the shape the element had on
            ' entry, so those selections are cleared once the shape differs.
            For i = 1 To 6
                Model.NamedSelections.RemoveFace(New AFace(ElemID, i))
            Next
        End If

        ' Reads the stored element again through Model.Element and compares node pairs. Exit For
        ' leaves only the inner loop, which does not change the result once Collapsed is True.
        Collapsed = False
        For i = 1 To Model.Element(ElemID).EType
            For j = i + 1 To Model.Element(ElemID).EType
                If Model.Element(ElemID)(i) = Model.Element(ElemID)(j) Then
                    Collapsed = True
                    Exit For
                End If
            Next
        Next
        Return Not Collapsed
    End Function

    ''' <summary>
    ''' Gives the listed elements private copies of the nodes they share with unlisted elements, so
    ''' afterwards the two groups share no node number. IDs in elements must lie in 1 to
    ''' NEGESGlobal, and repeated IDs have no extra effect.
    ''' </summary>
    Public Shared Sub DisconnectElements(ByVal model As ModelData, ByVal elements As Collections.Generic.IEnumerable(Of Integer))
        ' nIndex is indexed by original node number and sized from the node count at entry; nodes
        ' added below are never looked up in it. A value of 0 means the node is used only by
        ' listed elements or not at all, -1 means an unlisted element uses it, and a positive
        ' value is the number of its copy.
        Dim nIndex As Integer() = New Integer(model.NNGESGlobal) {}
        Dim elemMap As Boolean() = New Boolean(model.NEGESGlobal) {}
        Dim i, e, n As Integer
        For Each i In elements
            elemMap(i) = True
        Next
        ' Pass 1 flags every node used by an unlisted element.
        For e = 1 To model.NEGESGlobal
            If elemMap(e) = False Then
                For n = 1 To model.Element(e).EType
                    nIndex(model.Element(e)(n)) = -1
                Next
            End If
        Next
        ' Pass 2 makes one copy of each flagged node the first time a listed element reaches it,
        ' and later listed elements find the positive value and reuse that copy. Example: with
        ' four nodes, element 1 = 1,2,3 unlisted and element 2 = 2,3,4 listed, nodes 2 and 3 get
        ' copies 5 and 6 while node 4 stays 0.
        For e = 1 To model.NEGESGlobal
            If elemMap(e) Then
                For n = 1 To model.Element(e).EType
                    If nIndex(model.Element(e)(n)) = -1 Then
                        ' The added node becomes number NNGESGlobal, and its coordinates are then
                        ' copied from the original node through the default property, YGlobal and
                        ' ZGlobal.
                        model.AddNode(0, 0, 0)
                        model(model.NNGESGlobal, False) = model(model.Element(e)(n), False)
                        model.YGlobal(model.NNGESGlobal, False) = model.YGlobal(model.Element(e)(n), False)
                        model.ZGlobal(model.NNGESGlobal, False) = model.ZGlobal(model.Element(e)(n), False)
                        nIndex(model.Element(e)(n)) = model.NNGESGlobal
                    End If
                Next
            End If
        Next
        ' Pass 3 rewrites references only after all copies exist, so every lookup in nIndex still
        ' uses an original node number; in the example, element 2 becomes 5,6,4.
        For e = 1 To model.NEGESGlobal
            If elemMap(e) Then
                For n = 1 To model.Element(e).EType
                    ' Skips nodes left at 0, which no unlisted element uses.
                    If nIndex(model.Element(e)(n)) > 0 Then
                        model.ElementNode(e, n) = nIndex(model.Element(e)(n))
                    End If
                Next
            End If
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Adds a unit cube of eight new nodes with one HEX8 over them, then makes those nodes the
    ''' selection.
    ''' </summary>
    Public Shared Sub QuickHex(ByVal model As ModelData)
        Dim Dx, Origin As Double
        Dim a As Integer()
        Dim i As Integer
        Dx = 1.0
        Origin = 0
        ' Each existing node whose default-property coordinate is zero redraws Origin as Rnd()*Dx,
        ' a value in [0, Dx), and the last draw is the one used. With no such node, or with no
        ' nodes at all, the cube starts at 0.
        For i = 1 To model.NNGESGlobal
            If model(i, False) = 0 Then
                Origin = Rnd() * Dx
            End If
        Next
        ' Nodes 1-4 are the z=0 face in counterclockwise order seen from +z, and 5-8 are the same
        ' corners at z=Dx, which is the HEX8 order the collapse checks rely on.
        model.AddNode(Origin, 0, 0)
        model.AddNode(Origin + Dx, 0, 0)
        model.AddNode(Origin + Dx, Dx, 0)
        model.AddNode(Origin + 0, Dx, 0)
        model.AddNode(Origin + 0, 0, Dx)
        model.AddNode(Origin + Dx, 0, Dx)
        model.AddNode(Origin + Dx, Dx, Dx)
        model.AddNode(Origin, Dx, Dx)
        ' ReDim gives 21 zeroed slots. Only a(0) to a(7) are filled, with the new node numbers
        ' NNGESGlobal-7 to NNGESGlobal, and AddElement receives this 0-based array.
        ReDim a(20)
        For i = 1 To 8
            a(i - 1) = model.NNGESGlobal - 8 + i
        Next
        model.AddElement(ShapeType.HEX8, a)
        ' The selection is cleared, and the eight new nodes are then selected by counting back
        ' from the current node total.
        model.ClearSelection()
        For i = 1 To 8
            model.NodeSelected(model.NNGESGlobal - 8 + i) = True
        Next
        ' FindFittedSize runs only when this cube is the model's only element.
        If model.NEGESGlobal = 1 Then
            model.FindFittedSize()
        End If
    End Sub

    ''' <summary>
    ''' Works like QuickHex, but builds a unit square at z=0 with a QUAD4 over its four new nodes.
    ''' </summary>
    Public Shared Sub QuickQuad(ByVal model As ModelData)
        Dim Dx, Origin As Double
        Dim i As Integer
        Dx = 1.0
        Origin = 0
        ' Origin is chosen the same way as in QuickHex.
        For i = 1 To model.NNGESGlobal
            If model(i, False) = 0 Then
                Origin = Rnd() * Dx
            End If
        Next
        model.AddNode(Origin, 0, 0)
        model.AddNode(Origin + Dx, 0, 0)
        model.AddNode(Origin + Dx, Dx, 0)
        model.AddNode(Origin + 0, Dx, 0)
        ' NNGESGlobal-3 to NNGESGlobal are the four nodes just added, in counterclockwise order.
        model.AddElement(ShapeType.QUAD4, New Integer() {model.NNGESGlobal - 3, model.NNGESGlobal - 2, model.NNGESGlobal - 1, model.NNGESGlobal})
        model.ClearSelection()
        For i = 1 To 4
            model.NodeSelected(model.NNGESGlobal - 4 + i) = True
        Next
        ' FindFittedSize runs only when this square is the model's only element.
        If model.NEGESGlobal = 1 Then
            model.FindFittedSize()
        End If
    End Sub

End Class
