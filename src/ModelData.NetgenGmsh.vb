' Loads finite-element meshes from Netgen volume files and Gmsh 2.x ASCII files into a new
' ModelData, and writes a model out as Gmsh 2.2 ASCII. Both readers add all nodes first, then add
' elements through AddElement and rewrite local node slots so each element follows the model's own
' local numbering. Where surfaces are kept (Netgen with isCad, and always for Gmsh), surface
' elements are grouped into named face selections per geometric surface. Those selections are
' copied onto the volume mesh, and then the flat elements are deleted if at least one non-flat
' element remains. GmshToLisaNode serves both directions of the Gmsh conversion, so the reader and
' the writer share one permutation table. Any exception during reading is shown in a message box
' and turns into a Nothing result.
Imports System.IO
Imports System.Text.RegularExpressions

Partial Friend Class ModelData
    Inherits ModelDataBase

    ''' <summary>
    ''' Parses a Netgen volume mesh by flattening the file into one space-separated token list and
    ''' walking it with a single cursor, beginIndex, which each section search resets and each read
    ''' advances. It returns Nothing after a message box on an unknown element shape or on any
    ''' exception, such as a section keyword that is never found, which leaves the cursor past the
    ''' end. When SubDomains is not Nothing, it is reallocated and gets a subdomain number for each
    ''' surface element.
    ''' </summary>
    Public Shared Function ReadNetGenVolFile(ByVal FileName As String, ByRef SubDomains() As Integer, ByVal isCad As Boolean) As ModelData
        ' True when the surface section is the UV variant, whose elements carry 2*lnp extra UV
        ' tokens that have to be skipped.
        Dim AddFaces As Boolean = False
        Dim d As New ModelData(False)

        Try
            Dim beginIndex As Integer
            Dim read As String = System.IO.File.ReadAllText(FileName)
            'Remove all new lines, since we have to read it space separated.
            read = read.Replace(ControlChars.Cr, " ").Replace(ControlChars.Lf, " ")

            ' RemoveEmptyEntries makes runs of blanks and the former line breaks act as one
            ' separator, so each number becomes exactly one token whatever the layout.
            Dim dummyarr() As String = read.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim count As Integer
            Dim npts, ncel, lnp, nused As Integer
            Dim SurfaceNo, Sd, ElNo2, ptnum As Integer
            Dim x, y, z As Double
            ' Zero-based scratch buffer for one element's node numbers, reused for every element;
            ' it holds 51 entries, and a larger node count throws and ends in the Catch.
            Dim Nodes(50) As Integer
            'Find the number of Nodes
            For beginIndex = 0 To UBound(dummyarr)
                ' Matching is by substring on the lower-cased token, so the first token containing
                ' the keyword anywhere is taken as the section header.
                If (dummyarr(beginIndex).ToLower.Contains("points")) Then
                    Exit For
                End If
            Next
            ' The token after the header is the point count, followed by x y z triples; points are
            ' added in file order, and element node numbers read later are used as model node
            ' numbers without translation.
            beginIndex = beginIndex + 1
            npts = valint(dummyarr(beginIndex))
            'Read the Nodes
            For ptnum = 1 To npts
                ' The node is created at the origin and its coordinates are then set through
                ' NNGESGlobal, which after AddNode is the number of the node just added.
                d.AddNode(0, 0, 0)
                beginIndex = beginIndex + 1
                x = valdbl(dummyarr(beginIndex))
                beginIndex = beginIndex + 1
                y = valdbl(dummyarr(beginIndex))
                beginIndex = beginIndex + 1
                z = valdbl(dummyarr(beginIndex))
                d.XGlobal(d.NNGESGlobal, False) = x
                d.YGlobal(d.NNGESGlobal, False) = y
                d.ZGlobal(d.NNGESGlobal, False) = z
            Next

            'Find the number of elements
            For beginIndex = 0 To UBound(dummyarr)
                ' The search restarts at token 0, so sections are found regardless of their order
                ' in the file.
                If (dummyarr(beginIndex).ToLower.Contains("volumeelements")) Then
                    Exit For
                End If
            Next

            'Now, create the elements
            beginIndex = beginIndex + 1
            ' Each volume element is a leading number read into nused and not used further, then
            ' its node count lnp, then lnp node numbers.
            ncel = valint(dummyarr(beginIndex))
            For ElNo2 = 1 To ncel
                beginIndex = beginIndex + 1
                nused = valint(dummyarr(beginIndex))
                beginIndex = beginIndex + 1
                lnp = valint(dummyarr(beginIndex))
                For i As Integer = 1 To lnp
                    beginIndex = beginIndex + 1
                    Nodes(i - 1) = valint(dummyarr(beginIndex))
                Next
                ' Only 4- and 10-node elements are accepted; any other count aborts the whole read
                ' with Nothing and discards the nodes already added.
                If lnp = 4 Then
                    'First order tetraeders
                    d.AddElement(ShapeType.TET4, Nodes)
                    'GMSH and Lisa have a different definition of orientation
                    If (d.VolumeOfTet(d.NEGESGlobal, 1, 2, 3, 4) < 0) Then
                        ' Swapping local nodes 1 and 3 mirrors the tetrahedron, which flips the
                        ' sign of its volume, so every TET4 ends up with non-negative volume;
                        ' count serves here only as the swap temporary.
                        count = d.element(d.NEGESGlobal)(3)
                        d.ElementNode(d.NEGESGlobal, 3) = d.element(d.NEGESGlobal)(1)
                        d.ElementNode(d.NEGESGlobal, 1) = count
                    End If
                ElseIf lnp = 10 Then
                    'Second order tetraeders
                    d.AddElement(ShapeType.TET10, Nodes)
                    ' The slots filled by AddElement are overwritten: the first two corners trade
                    ' places, which reverses orientation, and the last four file nodes are
                    ' rearranged. Traced, file nodes n0..n9 end up as n1 n0 n2 n3 n4 n5 n7 n8 n6
                    ' n9 in slots 1 to 10.
                    d.ElementNode(d.NEGESGlobal, 1) = Nodes(1)
                    d.ElementNode(d.NEGESGlobal, 2) = Nodes(0)
                    d.ElementNode(d.NEGESGlobal, 3) = Nodes(2)
                    d.ElementNode(d.NEGESGlobal, 4) = Nodes(3)
                    d.ElementNode(d.NEGESGlobal, 5) = Nodes(4)
                    d.ElementNode(d.NEGESGlobal, 6) = Nodes(5)
                    d.ElementNode(d.NEGESGlobal, 7) = Nodes(7)
                    d.ElementNode(d.NEGESGlobal, 8) = Nodes(8)
                    d.ElementNode(d.NEGESGlobal, 9) = Nodes(6)
                    d.ElementNode(d.NEGESGlobal, 10) = Nodes(9)
                Else
                    MsgBox("Volume element " & ElNo2 & " has an unknown shape with " & lnp & " nodes")
                    Return Nothing
                End If
            Next

            ' Surfaces are read only when the file has no volume elements or when isCad asks for
            ' them; otherwise the surface section is never looked at.
            If ncel = 0 Or isCad Then
                Dim surfaceIdToGeometrySurfaceName = New Dictionary(Of Integer, INamedSelection)
                'Find the number of elements
                For beginIndex = 0 To UBound(dummyarr)
                    If (dummyarr(beginIndex).ToLower.Contains("surfaceelements")) Then
                        ' The first header containing surfaceelements decides the layout; its UV
                        ' variant sets AddFaces so the UV pairs after each node list are skipped.
                        AddFaces = dummyarr(beginIndex).ToLower.Contains("surfaceelementsuv")
                        Exit For
                    End If
                Next

                'Now, create the faces
                beginIndex = beginIndex + 1
                ' ncel is reused for the surface count, so the volume element count is no longer
                ' available after this line.
                ncel = valint(dummyarr(beginIndex))
                If SubDomains IsNot Nothing Then
                    ' ReDim drops any earlier contents. The array is indexed by element number,
                    ' so it also covers the volume elements read above.
                    ReDim SubDomains(d.NEGESGlobal + ncel)
                End If
                ' Each surface element is read as surface number, subdomain, two skipped tokens,
                ' node count and node numbers, followed by 2*lnp UV values when AddFaces is set.
                For SurfaceToElement = 1 To ncel
                    beginIndex = beginIndex + 1
                    SurfaceNo = valint(dummyarr(beginIndex))
                    beginIndex = beginIndex + 1

                    Sd = valint(dummyarr(beginIndex))
                    ' The step of 3 passes over the two tokens after the subdomain and lands on
                    ' the node count.
                    beginIndex = beginIndex + 3
                    lnp = valint(dummyarr(beginIndex))
                    For i As Integer = 1 To lnp
                        beginIndex = beginIndex + 1
                        Nodes(i - 1) = valint(dummyarr(beginIndex))
                    Next
                    If AddFaces Then
                        'Read the UV-points, we don't need them
                        beginIndex = beginIndex + 2 * lnp
                    End If
                    If lnp = 3 Then
                        'First order triangles
                        d.AddElement(ShapeType.TRI3, Nodes)
                    ElseIf lnp = 6 Then
                        'Second order triangles
                        d.AddElement(ShapeType.TRI6, Nodes)
                        ' Slots are rewritten so corners sit at odd positions and mid-side nodes
                        ' at even ones: n5 goes between corners n0 and n1, n3 between n1 and n2,
                        ' and n4 between n2 and n0.
                        d.ElementNode(d.NEGESGlobal, 1) = Nodes(0)
                        d.ElementNode(d.NEGESGlobal, 2) = Nodes(5)
                        d.ElementNode(d.NEGESGlobal, 3) = Nodes(1)
                        d.ElementNode(d.NEGESGlobal, 4) = Nodes(3)
                        d.ElementNode(d.NEGESGlobal, 5) = Nodes(2)
                        d.ElementNode(d.NEGESGlobal, 6) = Nodes(4)
                    ElseIf lnp = 4 Then
                        'First order quadrilaterals
                        d.AddElement(ShapeType.QUAD4, Nodes)
                        d.ElementNode(d.NEGESGlobal, 1) = Nodes(0)
                        d.ElementNode(d.NEGESGlobal, 2) = Nodes(1)
                        d.ElementNode(d.NEGESGlobal, 3) = Nodes(2)
                        d.ElementNode(d.NEGESGlobal, 4) = Nodes(3)
                    ElseIf lnp = 8 Then
                        'Second order quadrilaterals
                        d.AddElement(ShapeType.QUAD8, Nodes)
                        ' Same interleaving as TRI6: corners n0..n3 go to slots 1, 3, 5 and 7,
                        ' with n4 between n0 and n1, n7 between n1 and n2, n5 between n2 and n3,
                        ' and n6 between n3 and n0.
                        d.ElementNode(d.NEGESGlobal, 1) = Nodes(0)
                        d.ElementNode(d.NEGESGlobal, 2) = Nodes(4)
                        d.ElementNode(d.NEGESGlobal, 3) = Nodes(1)
                        d.ElementNode(d.NEGESGlobal, 4) = Nodes(7)
                        d.ElementNode(d.NEGESGlobal, 5) = Nodes(2)
                        d.ElementNode(d.NEGESGlobal, 6) = Nodes(5)
                        d.ElementNode(d.NEGESGlobal, 7) = Nodes(3)
                        d.ElementNode(d.NEGESGlobal, 8) = Nodes(6)
                    Else
                        MsgBox("Surface element " & SurfaceToElement & " has an unknown shape with " & lnp & " nodes")
                        Return Nothing
                    End If
                    If (isCad) Then
                        ' One face selection is created for each distinct surface number when that
                        ' number is first seen, then cached, so later elements of the same surface
                        ' are appended to it rather than creating duplicates.
                        If Not surfaceIdToGeometrySurfaceName.ContainsKey(SurfaceNo) Then
                            surfaceIdToGeometrySurfaceName.Add(SurfaceNo, d.NamedSelections.AddFaceSelection("Surface" & SurfaceNo, SurfaceNo))
                        End If
                        ' The face refers to the surface element just added by its element number.
                        d.NamedSelections.AddFace(surfaceIdToGeometrySurfaceName(SurfaceNo), New AFace(d.NEGESGlobal, 5))
                    End If
                    If SubDomains IsNot Nothing Then
                        ' Surface elements are numbered after the volume elements, which is why
                        ' the array was sized with the volume count included; entries for volume
                        ' elements are never written here and stay zero.
                        SubDomains(d.NEGESGlobal) = Sd
                    End If
                Next
                If isCad Then
                    ' Runs before the deletion below, while the surface elements that the face
                    ' selections refer to still exist.
                    d.NamedSelections.CopyFaceSelectionsFromPlaneToVolume(d)
                    ' Delete all element which are totally flat
                    Dim removeList As New List(Of Integer)
                    For i As Integer = 1 To d.NEGESGlobal
                        If (d.element(i).IsFlat()) Then
                            removeList.Add(i)
                        End If
                    Next
                    ' Deletion is skipped when every element is flat, so a file with only surface
                    ' elements keeps them; with 100 tetrahedra and 40 triangles, the 40 triangles
                    ' are removed.
                    If (removeList.Count < d.NEGESGlobal) Then
                        d.DeleteElements(removeList, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Catches indexing past the end of the token list, for instance when a section keyword
            ' is missing, and node counts larger than the buffer; the partly built model is
            ' discarded.
            MsgBox("Error reading Netgen file " & FileName)
            Return Nothing
        End Try

        Return d
    End Function

    ''' <summary>
    ''' Reads a Gmsh 2.x ASCII mesh in three passes over the file: a format check, a scan for the
    ''' highest element dimension, and then the actual load of nodes and elements. Line elements are
    ''' kept only when the mesh is purely one-dimensional; otherwise every supported surface and
    ''' volume element is loaded, so surfaces can become face selections before flat elements are
    ''' deleted. It returns Nothing after a message box for version 1.0 or binary files and for any
    ''' exception.
    ''' </summary>
    Public Shared Function ReadGmshAsciiFile(ByVal FileName As String) As ModelData
        Dim d As New ModelData(False)
        Dim InputLine As String
        'Find the dimension of the mesh.
        Dim Dimension As Integer
        ' Maps a Gmsh geometric entity number to the component created for it, so all volume
        ' elements of one entity share one component.
        Dim idToComponent As New Dictionary(Of Integer, Integer)
        Try
            Using sr As New StreamReader(FileName)
                sr.DiscardBufferedData()
                While sr.Peek <> -1
                    InputLine = sr.ReadLine
                    ' The line after $MeshFormat holds version, file type and data size; a version
                    ' above 2.2 only triggers a warning, while a non-zero file type means binary
                    ' and stops the read.
                    If (InputLine.StartsWith("$MeshFormat")) Then
                        Dim t As String() = Split(sr.ReadLine, " ")
                        If (CommonCode.valdbl(t(0)) > 2.2) Then
                            MsgBox("Warning. Gmsh file format version is " & t(0) & ". Only versions 2.0, 2.1 and 2.2 are supported. Errors may occur.")
                        End If
                        If (CommonCode.valint(t(1)) <> 0) Then
                            MsgBox("Error. Gmsh file is not in ASCII format.")
                            Return Nothing
                        End If
                    End If
                    ' $NOD is the node header of the older 1.0 format, which this reader does not
                    ' parse.
                    If (InputLine.StartsWith("$NOD")) Then
                        MsgBox("Error. Gmsh file format version is 1.0. Only versions 2.0, 2.1 and 2.2 are supported.")
                        Return Nothing
                    End If
                End While
                sr.Close()
            End Using

            'Find the highest element dimension in the file
            Using sr As New StreamReader(FileName)
                While sr.Peek <> -1
                    InputLine = sr.ReadLine
                    If (InputLine.StartsWith("$Elements")) Then
                        ' In this pass the elements are read only for their type code, the second
                        ' field, so the mesh dimension is known before any element is created.
                        Dim numEl As Integer = CommonCode.valint(sr.ReadLine())
                        For j As Integer = 1 To numEl
                            ' Collapsing whitespace runs to a single space lets Split on one space
                            ' return one field per value, even with tabs or repeated blanks.
                            InputLine = Regex.Replace(sr.ReadLine(), "\s+", " ")
                            Dim t As String() = Split(InputLine, " ")
                            'Types of elements
                            'Lines = 1 and 8
                            'Triangles = 2 and 9
                            'Quads = 3, 10 and 16
                            'Tetraeders = 4, 11
                            Select Case CommonCode.valint(t(1))
                                Case 1, 8
                                    Dimension = Math.Max(Dimension, 1)
                                Case 2, 3, 9, 10, 16
                                    Dimension = Math.Max(Dimension, 2)
                                ' Hexahedra, prisms and pyramids, codes 5 to 7 and 17 to 19 in the
                                ' shape mapping below, also count as three-dimensional; codes not
                                ' listed leave Dimension unchanged, and it starts at zero.
                                Case 4, 5, 6, 7, 11, 17, 18, 19
                                    Dimension = Math.Max(Dimension, 3)
                            End Select
                        Next
                    End If
                End While
                sr.Close()
            End Using

            Dim Nodes() As Integer
            Dim FirstEl, Index, GeometricEntity As Integer
            Dim sym As ShapeType

            Dim array As String()
            Dim nel, neln As Integer
            Dim GeometrySurfaceNameToNamedSelection As Dictionary(Of Integer, INamedSelection)
            Dim tagToNode As Dictionary(Of Integer, Integer)
            Dim tagToElement As Dictionary(Of Integer, Integer)

            Using tempSr As New StreamReader(FileName)
                GeometrySurfaceNameToNamedSelection = New Dictionary(Of Integer, INamedSelection)
                tagToElement = New Dictionary(Of Integer, Integer)
                tagToNode = New Dictionary(Of Integer, Integer)
                While tempSr.Peek <> -1
                    InputLine = tempSr.ReadLine
                    If (InputLine.StartsWith("$Nodes")) Then
                        nel = CommonCode.valint(tempSr.ReadLine())
                        For j As Integer = 1 To nel
                            InputLine = Regex.Replace(tempSr.ReadLine(), "\s+", " ")
                            Dim t As String() = Split(InputLine, " ")
                            ' Gmsh node tags need not be consecutive, so each tag is mapped to the
                            ' sequential model node number j, which matches the order in which
                            ' nodes are added; tags 10, 20 and 30 become nodes 1, 2 and 3.
                            tagToNode(CommonCode.valint(t(0))) = j
                            d.AddNode(CommonCode.valdbl(t(1)), CommonCode.valdbl(t(2)), CommonCode.valdbl(t(3)))
                        Next
                    ElseIf (InputLine.StartsWith("$Elements")) Then
                        nel = CommonCode.valint(tempSr.ReadLine())
                        ' Buffer for one element's nodes in model slot order, reused for every
                        ' element; the largest supported shape needs 20 of its entries.
                        ReDim Nodes(20)
                        For j As Integer = 1 To nel
                            InputLine = Regex.Replace(tempSr.ReadLine(), "\s+", " ")
                            array = Split(InputLine, " ")
                            ' The third field is the number of tags, and node tags start at field
                            ' 3 + neln; for the line "7 2 2 1 5 4 8 9" the triangle's node tags
                            ' are 4, 8 and 9.
                            neln = CommonCode.valint(array(2))
                            Select Case CommonCode.valint(array(1))
                                Case 1
                                    sym = ShapeType.LINE2
                                Case 8
                                    sym = ShapeType.LINE3
                                Case 2
                                    sym = ShapeType.TRI3
                                Case 3
                                    sym = ShapeType.QUAD4
                                Case 9
                                    sym = ShapeType.TRI6
                                Case 10
                                    sym = ShapeType.QUAD9
                                Case 16
                                    sym = ShapeType.QUAD8
                                Case 4
                                    sym = ShapeType.TET4
                                Case 5
                                    sym = ShapeType.HEX8
                                Case 6
                                    sym = ShapeType.WEDGE6
                                Case 7
                                    sym = ShapeType.PYR5
                                Case 11
                                    sym = ShapeType.TET10
                                Case 17
                                    sym = ShapeType.HEX20
                                Case 18
                                    sym = ShapeType.WEDGE15
                                Case 19
                                    sym = ShapeType.PYR13
                                Case Else
                                    ' Unsupported type codes become 0, which the filter below
                                    ' rejects, so such lines are skipped without a message.
                                    sym = CType(0, ShapeType)
                            End Select
                            ' Lines are kept only when Dimension is 1, and every non-line shape is
                            ' kept when it is higher, so a volume mesh still loads its boundary
                            ' triangles; with Dimension 0 no element is kept.
                            If sym > 0 And ((Dimension = 1 And (sym = ShapeType.LINE2 Or sym = ShapeType.LINE3)) Or (Dimension > 1 And Not (sym = ShapeType.LINE2 Or sym = ShapeType.LINE3))) Then
                                For i As Integer = 1 To ElementWrapper.EType(sym)
                                    ' Each Gmsh position i is stored in the model slot
                                    ' GmshToLisaNode returns; for TRI6 the second listed node goes
                                    ' to slot 3, that is Nodes(2). A tag missing from $Nodes
                                    ' throws KeyNotFoundException and ends in the Catch.
                                    Nodes(GmshToLisaNode(sym, i) - 1) = tagToNode(CommonCode.valint(array(2 + neln + i)))
                                Next
                                d.AddElement(sym, Nodes)
                                FirstEl = d.NEGESGlobal
                                tagToElement(CommonCode.valint(array(0))) = FirstEl
                                ' Fields 3 and 4 are the first two tags, and only the second, the
                                ' geometric entity, is used for grouping; with fewer than two
                                ' tags, GeometricEntity keeps the previous element's value, or 0
                                ' for the first element.
                                If neln >= 2 Then
                                    Index = CommonCode.valint(array(3))
                                    GeometricEntity = CommonCode.valint(array(4))
                                End If
                                If d.element(FirstEl).IsVolume Then
                                    If Not idToComponent.ContainsKey(GeometricEntity) Then
                                        idToComponent(GeometricEntity) = d.Components.Add("Geometric entity " & GeometricEntity)
                                    End If
                                    d.element(FirstEl).ComponentId = idToComponent(GeometricEntity)
                                End If
                                If d.element(FirstEl).IsFlat Then
                                    ' One face selection per geometric entity, created on first
                                    ' use and cached in the dictionary so that later flat elements
                                    ' of that entity are appended to it.
                                    If Not GeometrySurfaceNameToNamedSelection.ContainsKey(GeometricEntity) Then
                                        ' Create the new named selection
                                        GeometrySurfaceNameToNamedSelection.Add(GeometricEntity, d.NamedSelections.AddFaceSelection("Geometric entity " & GeometricEntity, GeometricEntity))
                                    End If
                                    d.NamedSelections.AddFace(GeometrySurfaceNameToNamedSelection(GeometricEntity), New AFace(d.NEGESGlobal, 5))
                                End If
                            Else
                                FirstEl = 0
                            End If
                        Next
                    End If
                End While
                tempSr.Close()
            End Using

            ' Has to run before the flat elements are deleted, because the face selections refer
            ' to them by element number.
            d.NamedSelections.CopyFaceSelectionsFromPlaneToVolume(d)

            ' Delete all element which are totally flat
            Dim removeList As New List(Of Integer)
            For i As Integer = 1 To d.NEGESGlobal
                If (d.element(i).IsFlat()) Then
                    removeList.Add(i)
                End If
            Next
            ' In a purely two-dimensional mesh every element is flat, so the deletion is skipped
            ' and the surface mesh survives.
            If (removeList.Count < d.NEGESGlobal) Then
                d.DeleteElements(removeList, False)
            End If

        Catch ex As Exception
            ' Any failure, such as a missing node tag or an element line with too few fields,
            ' discards the partly built model.
            MsgBox("Error reading Gmsh ASCII file " & FileName)
            Return Nothing
        End Try

        Return d
    End Function

    'Converts the Gmsh node numbering to Lisa's numbering.
    Private Shared Function GmshToLisaNode(shape As ShapeType, localNode As Integer) As Integer
        ' Takes a 1-based Gmsh local node number and returns the model's slot for that shape. The
        ' reader stores Gmsh node i into slot GmshToLisaNode(i), and the writer emits slot
        ' GmshToLisaNode(j) as Gmsh node j. A shape or position that is not listed falls through
        ' to the default result 0.
        Select Case shape
            Case ShapeType.LINE2
                Return localNode
            Case ShapeType.LINE3
                ' Gmsh positions 1 and 2 go to slots 1 and 3 and position 3 to slot 2, so the
                ' model keeps the middle node between the two ends.
                Select Case localNode
                    Case 1 : Return 1
                    Case 2 : Return 3
                    Case 3 : Return 2
                End Select


            Case ShapeType.TRI3
                Return localNode

            Case ShapeType.QUAD4
                Return localNode

            Case ShapeType.TRI6
                ' Gmsh corners 1 to 3 go to the odd slots 1, 3 and 5 and mid-side nodes 4 to 6 to
                ' the even slots 2, 4 and 6, the same interleaving the Netgen reader builds.
                Select Case localNode
                    Case 1 : Return 1
                    Case 2 : Return 3
                    Case 3 : Return 5
                    Case 4 : Return 2
                    Case 5 : Return 4
                    Case 6 : Return 6
                End Select

            Case ShapeType.QUAD8, ShapeType.QUAD9
                ' QUAD8 and QUAD9 share one table: corners go to odd slots and mid-side nodes to
                ' even slots, and the ninth node of QUAD9 stays in slot 9.
                Select Case localNode
                    Case 1 : Return 1
                    Case 2 : Return 3
                    Case 3 : Return 5
                    Case 4 : Return 7
                    Case 5 : Return 2
                    Case 6 : Return 4
                    Case 7 : Return 6
                    Case 8 : Return 8
                    Case 9 : Return 9
                End Select

            Case ShapeType.TET4
                Return localNode

            Case ShapeType.HEX8
                Return localNode

            Case ShapeType.WEDGE6
                Return localNode

            Case ShapeType.PYR5
                Return localNode

            Case ShapeType.TET10
                ' Only the last two mid-side nodes trade places: Gmsh node 9 goes to slot 10 and
                ' node 10 to slot 9.
                Select Case localNode
                    Case 1 : Return 1
                    Case 2 : Return 2
                    Case 3 : Return 3
                    Case 4 : Return 4
                    Case 5 : Return 5
                    Case 6 : Return 6
                    Case 7 : Return 7
                    Case 8 : Return 8
                    Case 9 : Return 10
                    Case 10 : Return 9
                End Select

            Case ShapeType.HEX20
                ' Nodes 1 to 9 and 15 to 17 keep their slots, while the others are permuted: Gmsh
                ' 10 and 12 swap to 12 and 10, 11, 13 and 14 go to 13, 14 and 11, and 18, 19 and
                ' 20 go to 20, 18 and 19.
                Select Case localNode
                    Case 1 : Return 1
                    Case 2 : Return 2
                    Case 3 : Return 3
                    Case 4 : Return 4
                    Case 5 : Return 5
                    Case 6 : Return 6
                    Case 7 : Return 7
                    Case 8 : Return 8
                    Case 9 : Return 9
                    Case 10 : Return 12
                    Case 11 : Return 13
                    Case 12 : Return 10
                    Case 13 : Return 14
                    Case 14 : Return 11
                    Case 15 : Return 15
                    Case 16 : Return 16
                    Case 17 : Return 17
                    Case 18 : Return 20
                    Case 19 : Return 18
                    Case 20 : Return 19
                End Select


            Case ShapeType.WEDGE15
                ' Nodes 1 to 7 and 11 to 13 keep their slots; Gmsh 8, 9 and 10 go to 9, 10 and 8,
                ' and 14 and 15 swap.
                Select Case localNode
                    Case 1 : Return 1
                    Case 2 : Return 2
                    Case 3 : Return 3
                    Case 4 : Return 4
                    Case 5 : Return 5
                    Case 6 : Return 6
                    Case 7 : Return 7
                    Case 8 : Return 9
                    Case 9 : Return 10
                    Case 10 : Return 8
                    Case 11 : Return 11
                    Case 12 : Return 12
                    Case 13 : Return 13
                    Case 14 : Return 15
                    Case 15 : Return 14
                End Select

            Case ShapeType.PYR13
                ' Nodes 1 to 6, 12 and 13 keep their slots; Gmsh 7 to 11 go to 9, 10, 7, 11 and 8.
                Select Case localNode
                    Case 1 : Return 1
                    Case 2 : Return 2
                    Case 3 : Return 3
                    Case 4 : Return 4
                    Case 5 : Return 5
                    Case 6 : Return 6
                    Case 7 : Return 9
                    Case 8 : Return 10
                    Case 9 : Return 7
                    Case 10 : Return 11
                    Case 11 : Return 8
                    Case 12 : Return 12
                    Case 13 : Return 13
                End Select

        End Select
    End Function

    'Outputs the model to the Gmsh 2.2 format.
    Public Sub WriteGmshAsciiFile(ByVal fileName As String)
        Dim element As ElementWrapper
        ' Overwrites any existing file. Nodes get tags 1 to NNGESGlobal, equal to their model
        ' numbers, so element node numbers can be written without translation. Because every
        ' element line has zero tags, reading the file back with ReadGmshAsciiFile places all
        ' volume elements in the single component for geometric entity 0.
        Using sw As New System.IO.StreamWriter(fileName, False, System.Text.Encoding.ASCII)
            sw.WriteLine("$MeshFormat")
            'Version 3.0 is not supported by GMSH, so we currently write version 2.2
            sw.WriteLine("2.2 0 8")
            sw.WriteLine("$EndMeshFormat")


            'Write all nodes
            sw.WriteLine("$Nodes")
            sw.WriteLine(CStr(NNGESGlobal))
            For i As Integer = 1 To NNGESGlobal
                sw.WriteLine(i & " " & Me.XGlobal(i, False) & " " & Me.YGlobal(i, False) & " " & Me.ZGlobal(i, False))
            Next
            sw.WriteLine("$EndNodes")

            'Write all elements
            sw.WriteLine("$Elements")
            sw.WriteLine(CStr(NEGESGlobal))
            For i As Integer = 1 To NEGESGlobal
                element = Me.element(i)
                'Write the element number
                sw.Write(i & " ")
                'Write the element type
                Select Case element.Shape
                    ' These type codes are the inverse of the reader's mapping, so a written file
                    ' reads back as the same shapes.
                    Case ShapeType.LINE2
                        sw.Write("1")
                    Case ShapeType.LINE3
                        sw.Write("8")

                    Case ShapeType.TRI3
                        sw.Write("2")
                    Case ShapeType.TRI6
                        sw.Write("9")
                    Case ShapeType.QUAD4
                        sw.Write("3")
                    Case ShapeType.QUAD8
                        sw.Write("16")
                    Case ShapeType.QUAD9
                        sw.Write("10")
                    Case ShapeType.TET4
                        sw.Write("4")
                    Case ShapeType.TET10
                        sw.Write("11")
                    Case ShapeType.PYR5
                        sw.Write("7")
                    Case ShapeType.PYR13
                        sw.Write("19")
                    Case ShapeType.WEDGE6
                        sw.Write("6")
                    Case ShapeType.WEDGE15
                        sw.Write("18")
                    Case ShapeType.HEX8
                        sw.Write("5")
                    Case ShapeType.HEX20
                        sw.Write("17")
                End Select

                ' This 0 is the tag count, so the node numbers follow directly after it.
                sw.Write(" 0")

                'Write the node numbers
                For j As Integer = 1 To element.EType
                    ' Gmsh position j takes the model node in slot GmshToLisaNode(j), which undoes
                    ' the reader's placement; for TRI6, position 2 writes slot 3.
                    sw.Write(" " & element(GmshToLisaNode(element.Shape, j)))
                Next

                sw.WriteLine()
            Next
            sw.WriteLine("$EndElements")
            sw.Close()
        End Using
    End Sub

End Class
