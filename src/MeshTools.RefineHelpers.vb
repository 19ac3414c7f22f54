' Builds and rewires mesh elements for refinement, and generates flat or curved QUAD4 shell
' patches. AddBetween and SetLinks share the MidNodes table, keyed by a pair of global node
' numbers. AddBetween must run first for every edge, creating at most one mid-edge node per edge.
' SetLinks then copies corner nodes or those mid-edge nodes into the connectivity of a new child
' element. RefineFaceList assumes the children were appended last, ending at numberOfElements, and
' picks which of them carry each original face; Flange and Pad append whole node rings and quads,
' then give them a shell thickness.
Friend Partial Class MeshTools

    ''' <summary>
    ''' Returns the global number of the node between local nodes L1 and L2 of element OrigEl,
    ''' creating it on first request. Because MidNodes is keyed by global node numbers, two elements
    ''' sharing an edge get the same mid node, whichever order they name its ends in.
    ''' </summary>
    Private Shared Function AddBetween(ByVal model As ModelData, ByVal OrigEl As Integer, ByVal L1 As Integer, ByVal L2 As Integer, ByRef MidNodes As EquationsKuEqualsF, Optional ByVal ForceNID As Integer = Nothing) As Integer

        ' To ensure the link to the nodes is clear
        Dim n1 = model.GetElement(OrigEl).Links(L1)
        Dim n2 = model.GetElement(OrigEl).Links(L2)
        Dim mid As Integer

        ' An Integer compared with Nothing tests for 0, so a zero entry means no mid node has been
        ' made for this edge yet.
        If MidNodes(n1, n2) = Nothing Then
            ' The node was not yet created! We need an extra node at the mid-point!
            If ForceNID = 0 Then
                ' Create a new node
                model.AddNode(0, 0, 0)
                'Get the node number of the newly created node
                mid = model.NNGESGlobal
            Else
                mid = ForceNID
            End If
            ' Both key orders are stored so a later lookup from the neighbouring element, which
            ' may list the edge ends reversed, finds the same node.
            MidNodes(n1, n2) = mid
            MidNodes(n2, n1) = mid

            Dim Rmid, Smid, Tmid As Double

            ' The midpoint is averaged in the element's own R,S,T coordinates rather than in
            ' X,Y,Z, so mapping it back through the element places it on the edge as the element
            ' describes it; for corners at R = -1 and R = 1 the mid node sits at R = 0.
            Rmid = (model.GetElement(OrigEl).Node_R(L1) + model.GetElement(OrigEl).Node_R(L2)) / 2
            Smid = (model.GetElement(OrigEl).Node_S(L1) + model.GetElement(OrigEl).Node_S(L2)) / 2
            Tmid = (model.GetElement(OrigEl).Node_T(L1) + model.GetElement(OrigEl).Node_T(L2)) / 2
            ' The global X, Y and Z of the mid node are passed as the output targets of the
            ' element's R,S,T-to-global transform.
            model.GetElement(OrigEl).TransformRSTtoXYZ(Rmid, Smid, Tmid, model.XGlobal(mid), model.YGlobal(mid), model.ZGlobal(mid))
        End If
        ' Reads back from the table, so a new node and one found earlier are returned the same
        ' way.
        Return MidNodes(n1, n2)

    End Function

    ''' <summary>
    ''' Fills one local node of child element NewEID from parent element EID: with only L1 given, it
    ''' copies the parent's corner node; with L2 given, it takes the mid node of edge L1-L2.
    ''' </summary>
    Private Shared Sub SetLinks(ByVal model As ModelData, ByRef MidNodes As EquationsKuEqualsF, ByVal NewEID As Integer, ByVal LocalNode As Integer, ByVal EID As Integer, ByVal L1 As Integer, Optional ByVal L2 As Integer = Nothing)
        ' L2 defaults to Nothing, which is 0 for Integer, so local index 0 cannot be used as a
        ' second link here.
        If L2 = Nothing Then
            model.ElementNode(NewEID, LocalNode) = model.GetElement(EID).Links(L1)
        Else
            ' Requires AddBetween to have already run for this edge; otherwise the table lookup
            ' yields 0 instead of a node number.
            model.ElementNode(NewEID, LocalNode) = MidNodes(model.GetElement(EID).Links(L1), model.GetElement(EID).Links(L2))
        End If
    End Sub

    ''' <summary>
    ''' Maps one face of a refined parent onto the child elements that now carry it, keeping the
    ''' same face number on each child. Children are addressed backwards from numberOfElements, the
    ''' number of the last child. For a HEX8 split into eight children numbered 101 to 108,
    ''' numberOfElements is 108 and face 2 becomes faces 2 of elements 105, 106, 107 and 108.
    ''' </summary>
    Private Shared Function RefineFaceList(ByVal shape As ShapeType, ByVal originalFaceID As Integer, ByVal numberOfElements As Integer) As List(Of AFace)
        Dim outputList As New List(Of AFace)

        Select Case shape
            Case ShapeType.LINE2, ShapeType.LINE3
                Select Case originalFaceID
                    ' A line splits into two children: face 1 goes to both, face 2 only to the
                    ' first (numberOfElements - 1) and face 3 only to the last.
                    Case 1 : outputList.Add(New AFace(numberOfElements - 1, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 0, originalFaceID))
                    Case 2 : outputList.Add(New AFace(numberOfElements - 1, originalFaceID))
                    Case 3 : outputList.Add(New AFace(numberOfElements - 0, originalFaceID))
                End Select

            Case ShapeType.TRI3, ShapeType.TRI6
                Select Case originalFaceID
                    Case 1
                        outputList.Add(New AFace(numberOfElements - 3, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 2, originalFaceID))
                    Case 2
                        outputList.Add(New AFace(numberOfElements - 2, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 1, originalFaceID))
                    Case 3
                        outputList.Add(New AFace(numberOfElements - 1, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 3, originalFaceID))
                    ' Face 4 of a triangle adds no child faces, so the returned list is empty for
                    ' it.
                    Case 4
                    ' Faces 5 and 6 are passed to all four children, including the last child
                    ' (numberOfElements - 0), which no edge face uses.
                    Case 5, 6
                        outputList.Add(New AFace(numberOfElements - 3, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 2, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 1, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 0, originalFaceID))
                End Select


            Case ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                Select Case originalFaceID
                    Case 1
                        outputList.Add(New AFace(numberOfElements - 3, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 2, originalFaceID))
                    Case 2
                        outputList.Add(New AFace(numberOfElements - 2, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 1, originalFaceID))
                    Case 3
                        outputList.Add(New AFace(numberOfElements - 1, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 0, originalFaceID))
                    Case 4
                        outputList.Add(New AFace(numberOfElements - 0, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 3, originalFaceID))
                    Case 5, 6
                        outputList.Add(New AFace(numberOfElements - 3, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 2, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 1, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 0, originalFaceID))
                End Select

            ' Tetrahedra use eight children, numberOfElements - 7 through numberOfElements; each
            ' face goes to four of them.
            Case ShapeType.TET4, ShapeType.TET10
                Select Case originalFaceID
                    Case 1
                        outputList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 6, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 0, originalFaceID))
                    Case 2
                        outputList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 6, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 4, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 3, originalFaceID))
                    Case 3
                        outputList.Add(New AFace(numberOfElements - 6, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 4, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 2, originalFaceID))
                    Case 4
                        outputList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 4, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 1, originalFaceID))
                End Select


            ' Pyramids use ten children, numberOfElements - 9 through numberOfElements; each of
            ' the five faces goes to four of them.
            Case ShapeType.PYR5, ShapeType.PYR13
                Select Case originalFaceID
                    Case 1
                        outputList.Add(New AFace(numberOfElements - 9, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 8, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 3, originalFaceID))
                    Case 2
                        outputList.Add(New AFace(numberOfElements - 8, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 2, originalFaceID))
                    Case 3
                        outputList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 6, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 1, originalFaceID))
                    Case 4
                        outputList.Add(New AFace(numberOfElements - 6, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 9, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 0, originalFaceID))
                    Case 5
                        outputList.Add(New AFace(numberOfElements - 9, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 8, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 6, originalFaceID))
                End Select


            ' Wedges use eight children, numberOfElements - 7 through numberOfElements; each of
            ' the five faces lists four of them.
            Case ShapeType.WEDGE6, ShapeType.WEDGE15
                Select Case originalFaceID
                    Case 1
                        outputList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 4, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 3, originalFaceID))
                    Case 2
                        outputList.Add(New AFace(numberOfElements - 6, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 2, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 1, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 0, originalFaceID))
                    Case 3
                        outputList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 4, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 2, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 1, originalFaceID))
                    Case 4
                        outputList.Add(New AFace(numberOfElements - 4, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 3, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 1, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 0, originalFaceID))
                    Case 5
                        outputList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 3, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 2, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 0, originalFaceID))
                End Select

            ' Hexahedra use eight children; opposite faces 1 and 2 take the first and last four
            ' children, and each other face takes two from each half.
            Case ShapeType.HEX8, ShapeType.HEX20
                Select Case originalFaceID
                    Case 1
                        outputList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 6, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 4, originalFaceID))
                    Case 2
                        outputList.Add(New AFace(numberOfElements - 3, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 2, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 1, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 0, originalFaceID))
                    Case 3
                        outputList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 6, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 3, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 2, originalFaceID))
                    Case 4
                        outputList.Add(New AFace(numberOfElements - 6, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 2, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 1, originalFaceID))
                    Case 5
                        outputList.Add(New AFace(numberOfElements - 5, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 4, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 1, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 0, originalFaceID))
                    Case 6
                        outputList.Add(New AFace(numberOfElements - 4, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 7, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 0, originalFaceID))
                        outputList.Add(New AFace(numberOfElements - 3, originalFaceID))
                End Select
        End Select

        ' An unhandled shape or face number falls through every Select and returns an empty list.
        Return outputList
    End Function

    ''' <summary>
    ''' Applies the template stored under face key "1" for the element's shape to that element;
    ''' shapes not listed leave the element unchanged.
    ''' </summary>
    Public Shared Sub Invert(ByVal Model As ModelData, ByVal elemID As Integer)
        Select Case Model.GetElement(elemID).Shape
            Case ShapeType.LINE2 : Templates.applyTemplate(Model, elemID, Templates.Line2FaceIDtoTemplate("1"))
            Case ShapeType.LINE3 : Templates.applyTemplate(Model, elemID, Templates.Line3FaceIDtoTemplate("1"))
            Case ShapeType.TRI3 : Templates.applyTemplate(Model, elemID, Templates.Tri3FaceIDtoTemplate("1"))
            Case ShapeType.TRI6 : Templates.applyTemplate(Model, elemID, Templates.Tri6FaceIDtoTemplate("1"))
            Case ShapeType.QUAD4 : Templates.applyTemplate(Model, elemID, Templates.Quad4FaceIDtoTemplate("1"))
            Case ShapeType.QUAD8 : Templates.applyTemplate(Model, elemID, Templates.Quad8FaceIDtoTemplate("1"))
            Case ShapeType.QUAD9 : Templates.applyTemplate(Model, elemID, Templates.Quad9FaceIDtoTemplate("1"))
            Case ShapeType.TET4 : Templates.applyTemplate(Model, elemID, Templates.Tet4FaceIDtoTemplate("1"))
            Case ShapeType.TET10 : Templates.applyTemplate(Model, elemID, Templates.Tet10FaceIDtoTemplate("1"))
            Case ShapeType.PYR5 : Templates.applyTemplate(Model, elemID, Templates.Pyr5FaceIDtoTemplate("1"))
            Case ShapeType.PYR13 : Templates.applyTemplate(Model, elemID, Templates.Pyr13FaceIDtoTemplate("1"))
            Case ShapeType.WEDGE6 : Templates.applyTemplate(Model, elemID, Templates.Wedge6FaceIDtoTemplate("1"))
            Case ShapeType.WEDGE15 : Templates.applyTemplate(Model, elemID, Templates.Wedge15FaceIDtoTemplate("1"))
            Case ShapeType.HEX8 : Templates.applyTemplate(Model, elemID, Templates.Hex8FaceIDtoTemplate("1"))
            ' HEX20 takes its template from MaxshapeFaceIDtoTemplate rather than from a table
            ' named after its own shape.
            Case ShapeType.HEX20 : Templates.applyTemplate(Model, elemID, Templates.MaxshapeFaceIDtoTemplate("1"))
        End Select
    End Sub

    ''' <summary>
    ''' Appends a flat annular ring of 32 QUAD4 shell elements at height z_flange, between diameter
    ''' di1 inside and da1 outside, and gives them shell thickness Thickness. The ByRef arguments
    ''' are only read.
    ''' </summary>
    Public Shared Sub Flange(ByVal model As ModelData, ByRef da1 As Double, ByRef di1 As Double, ByRef z_flange As Double, ByVal Thickness As Double)

        Dim x1, y1, dz, d_radt, d_radz, d_x, d_y, r0 As Double
        Dim i, j, k, NN_flange, NE_flange, NEPN_flange, nodeNr As Integer
        Dim XB(), YB(), ZB(), phi As Double

        Const NN_GESFL_MAX = 64
        Const NEPN_MAX = 4

        Dim knotenkoord(2) As Double
        ReDim XB(NN_GESFL_MAX)
        ReDim YB(NN_GESFL_MAX)
        ReDim ZB(NN_GESFL_MAX)

        ' Diameters become radii; with da1 = 200 and di1 = 100 the ring spans radius 50 to 100,
        ' and phi is one thirty-second of a turn.
        d_x = da1 / 2
        d_y = di1 / 2
        phi = 2 * Math.PI / 32
        'Creating Nodes and Coordinates
        dz = x1 - y1
        r0 = d_x - d_y
        knotenkoord(1) = d_y
        knotenkoord(2) = d_x
        d_radt = 0
        nodeNr = 0
        ' Nodes come in pairs per angle: odd local numbers 2i-1 on the inner radius, even 2i on
        ' the outer. The angle starts at 0 on the +Y axis, because X uses sine and Y cosine.
        For i = 1 To 32
            For j = 1 To 2
                nodeNr = nodeNr + 1
                If j = 1 Then
                    d_radz = d_y
                Else
                    d_radz = d_x
                End If
                XB(nodeNr) = d_radz * Math.Sin(d_radt)
                YB(nodeNr) = d_radz * Math.Cos(d_radt)
                ZB(nodeNr) = z_flange
            Next j
            d_radt = d_radt + phi
        Next i

        NN_flange = 2 * 32
        NE_flange = 32
        NEPN_flange = NEPN_MAX
        'Numbering of Nodes and Elements
        Dim zaehler_el As Integer
        ' Rows are sized NE_flange + 1 and columns NEPN_MAX, so rows and columns 1 to 4 are used.
        ' Element i joins inner and outer nodes at angle i, local 4 and 3, with the pair at the
        ' next angle, local 1 and 2; element 1 gets 3, 4, 2, 1.
        Dim NOC_muster_flange(NE_flange + 1, NEPN_MAX) As Integer
        zaehler_el = 0
        For i = 1 To NE_flange
            zaehler_el = zaehler_el + 1
            NOC_muster_flange(i, 4) = zaehler_el
            zaehler_el = zaehler_el + 1
            NOC_muster_flange(i, 3) = zaehler_el
            NOC_muster_flange(i, 2) = NOC_muster_flange(i, 3) + 2
            NOC_muster_flange(i, 1) = NOC_muster_flange(i, 4) + 2
            If zaehler_el Mod 2 <> 0 Then
                zaehler_el = zaehler_el - 1
            End If
        Next
        ' The last element would point at nodes 65 and 66, which do not exist, so it is wrapped
        ' back to the first pair to close the ring.
        NOC_muster_flange(NE_flange, 2) = 2
        NOC_muster_flange(NE_flange, 1) = 1
        'Definition of the Nodes
        For i = 1 To NN_flange
            ' All 64 nodes are added before any element, so the offset applied next can be taken
            ' from the final node count.
            model.AddNode(XB(i), YB(i), ZB(i))
        Next
        Dim Flangen As New List(Of Integer)
        'Definition of the template nodes for the flange elements
        For k = 1 To NE_flange
            ' Local numbers 1 to 64 become global ones by adding the count of nodes that existed
            ' before this ring; this relies on AddNode numbering the new nodes consecutively at
            ' the end.
            NOC_muster_flange(k, 1) = NOC_muster_flange(k, 1) + model.NNGESGlobal - NN_flange
            NOC_muster_flange(k, 2) = NOC_muster_flange(k, 2) + model.NNGESGlobal - NN_flange
            NOC_muster_flange(k, 3) = NOC_muster_flange(k, 3) + model.NNGESGlobal - NN_flange
            NOC_muster_flange(k, 4) = NOC_muster_flange(k, 4) + model.NNGESGlobal - NN_flange
            model.AddElement(ShapeType.QUAD4, NOC_muster_flange(k, 1), NOC_muster_flange(k, 2), NOC_muster_flange(k, 3), NOC_muster_flange(k, 4))
            Flangen.Add(model.NEGESGlobal)
        Next
        ' Only the elements collected in Flangen receive the shell thickness.
        model.CreateShellMaterial(Thickness, Flangen)

    End Sub

    ''' <summary>
    ''' Appends a pad of 160 QUAD4 shell elements on 192 nodes: an annulus from diameter DrmStut to
    ''' DrmPad, lifted onto a cylinder or sphere of diameter DrmShl. Every pad element is also added
    ''' to insideSurface as face 6, and the pad gets shell thickness Thickness.
    ''' </summary>
    Public Shared Sub Pad(ByVal model As ModelData, ByRef DrmPad As Double, ByRef DrmStut As Double, ByRef DrmShl As Double, ByRef ZYL As Integer, ByVal Thickness As Double, ByVal insideSurface As INamedSelection)

        'Deklaration der verwendeten Variablen
        Dim i, k, ik, j, l, kj As Integer
        Dim p_phi As Double
        Dim NN_GESPADmax As Integer
        Dim NE_GESPADmax As Integer
        Dim XP As Double()
        Dim YP As Double()
        Dim dr_kl, XP_sq(6), YP_sq(10), r_sq() As Double
        Dim ZP(), ZP_sq As Double
        Dim NOC_pad(,) As Integer

        NE_GESPADmax = 160
        NN_GESPADmax = 192

        ReDim r_sq(10)
        ReDim XP(NN_GESPADmax)
        ReDim YP(NN_GESPADmax)
        ReDim ZP(NN_GESPADmax)
        ReDim NOC_pad(160, 4)

        ' Radial width of the annulus, split into five equal steps; with DrmStut = 100 and DrmPad
        ' = 200 it is 50, giving ring radii 50, 60, 70, 80, 90 and 100.
        dr_kl = (DrmPad - DrmStut) / 2

        r_sq(1) = 0
        r_sq(2) = r_sq(1) + dr_kl / 5
        r_sq(3) = r_sq(2) + dr_kl / 5
        r_sq(4) = r_sq(3) + dr_kl / 5
        r_sq(5) = r_sq(4) + dr_kl / 5
        r_sq(6) = r_sq(5) + dr_kl / 5

        For ik = 1 To 6
            XP_sq(ik) = DrmStut / 2 + r_sq(ik)
        Next ik

        i = 0
        p_phi = 0
        ' 32 angles times 6 radii give the 192 nodes; node (j-1)*6+k lies on radius k at angle j,
        ' starting on the +X axis, since X uses cosine here.
        For j = 1 To 32
            For k = 1 To 6
                i = i + 1
                XP(i) = XP_sq(k) * Math.Cos(p_phi)
                YP(i) = XP_sq(k) * Math.Sin(p_phi)
            Next k
            p_phi = p_phi + 2 * Math.PI / 32
        Next j

        'Numbering of Nodes and Elements of the central pad
        l = 0
        ' Element kj joins radii r and r+1 at one angle, local 1 and 2, with the same radii at the
        ' next angle, local 4 and 3 (6 higher). l steps back after each element except the fifth
        ' in a strip, so elements 1 to 5 start at nodes 1 to 5 and element 6 starts at node 7; 31
        ' strips give 155 elements.
        For kj = 1 To NE_GESPADmax - 5
            l = l + 1
            NOC_pad(kj, 1) = l
            l = l + 1
            NOC_pad(kj, 2) = l
            NOC_pad(kj, 3) = NOC_pad(kj, 2) + 6
            NOC_pad(kj, 4) = NOC_pad(kj, 1) + 6
            If l Mod 6 <> 0 Then
                l = l - 1
            End If
        Next kj
        'unregular elements of the pad
        NOC_pad(156, 1) = 187
        ' Elements 156 to 160 close the ring, joining the last angle's nodes 187 to 192 with the
        ' first angle's nodes 1 to 6.
        NOC_pad(156, 2) = 188
        NOC_pad(157, 1) = 188
        NOC_pad(157, 2) = 189
        NOC_pad(158, 1) = 189
        NOC_pad(158, 2) = 190
        NOC_pad(159, 1) = 190
        NOC_pad(159, 2) = 191
        NOC_pad(160, 1) = 191
        NOC_pad(160, 2) = 192

        NOC_pad(156, 3) = 2 : NOC_pad(156, 4) = 1
        NOC_pad(157, 3) = 3 : NOC_pad(157, 4) = 2
        NOC_pad(158, 3) = 4 : NOC_pad(158, 4) = 3
        NOC_pad(159, 3) = 5 : NOC_pad(159, 4) = 4
        NOC_pad(160, 3) = 6 : NOC_pad(160, 4) = 5

        ' Calculation of the Z-coordinates of the pads
        If ZYL <> 0 Then
            ' With ZYL nonzero, Z is set so that X² + Z² equals the squared shell radius, a
            ' cylinder around the Y axis; every node's |X| must stay within DrmShl/2, since
            ' Math.Sqrt of a negative number gives NaN.
            For k = 1 To NN_GESPADmax
                ZP(k) = Math.Sqrt((DrmShl / 2) ^ 2 - XP(k) ^ 2)
            Next k
        Else
            ' Otherwise Z places the node on a sphere of radius DrmShl/2 about the origin; Abs
            ' keeps the root real if a node lies beyond that radius.
            For k = 1 To NN_GESPADmax
                ZP_sq = Math.Sqrt(XP(k) ^ 2 + YP(k) ^ 2)
                ZP(k) = Math.Sqrt(Math.Abs((DrmShl / 2) ^ 2 - ZP_sq ^ 2))
            Next k
        End If

        'Definition of the Nodes of the central pad
        For ik = 1 To NN_GESPADmax
            ' All nodes are added before the elements so the offset below can use the final node
            ' count.
            model.AddNode(XP(ik), YP(ik), ZP(ik))
        Next ik
        Dim PadElements As New List(Of Integer)
        For k = 1 To NE_GESPADmax
            ' Local numbers 1 to 192 are shifted by the count of nodes that existed before the
            ' pad; this relies on the pad's nodes being the last ones added and numbered
            ' consecutively.
            NOC_pad(k, 1) = NOC_pad(k, 1) + model.NNGESGlobal - NN_GESPADmax
            NOC_pad(k, 2) = NOC_pad(k, 2) + model.NNGESGlobal - NN_GESPADmax
            NOC_pad(k, 3) = NOC_pad(k, 3) + model.NNGESGlobal - NN_GESPADmax
            NOC_pad(k, 4) = NOC_pad(k, 4) + model.NNGESGlobal - NN_GESPADmax
            model.AddElement(ShapeType.QUAD4, NOC_pad(k, 1), NOC_pad(k, 2), NOC_pad(k, 3), NOC_pad(k, 4))
            PadElements.Add(model.NEGESGlobal)
            ' Face 6 of each new element is added to the caller's insideSurface selection, using
            ' the element's number as just added.
            model.NamedSelections.AddFace(insideSurface, New AFace(model.NEGESGlobal, 6))

        Next

        ' Thickness is applied only to the 160 pad elements collected above.
        model.CreateShellMaterial(Thickness, PadElements)

    End Sub


End Class
