' Builds layers of extruded elements from a list of element faces. ExtrudeRemoveUnusableFaces
' prunes the face list. ExtrudeFindNodesFromFaces collects the distinct global nodes on the
' remaining faces into a Hashtable of OrigNodeProps, flagging the nodes that need two new nodes
' per layer. ExtrudeCreateNodes reserves a consecutive block of nodes for an entry, and it must
' run for every entry before ExtrudeCreateElements, which reads FirstNewNode and the coordinates
' of those nodes. ExtrudeCreateElements stacks elements on each face, uses ExtrusionFaceChange for
' face IDs and selects the result. ExtrudeDeleteOriginatingElements then removes line and planar
' source elements, emptying the face list as it goes.
Partial Friend Class MeshTools
#Region "element creation"

    ''' <summary>
    ''' Maps a face ID of the original element to the matching face ID on an element extruded from
    ''' it. Invert must match the reversed base winding used for that element. Returns 0 when there
    ''' is no counterpart, which includes triangle faces when the new shape is not a wedge and quad
    ''' faces when it is not HEX8 or HEX20.
    ''' </summary>
    Private Shared Function ExtrusionFaceChange(ByVal OldFID As Integer, ByVal OldShape As ShapeType, ByVal NewShape As ShapeType, ByVal Invert As Boolean) As Integer
        Select Case OldShape
            ' Line shapes are mapped without looking at NewShape or Invert: face 2 becomes face 4
            ' and face 3 becomes face 2 of the new element, and face 1 gives 0.
            Case ShapeType.LINE2, ShapeType.LINE3
                If OldFID = 1 Then Return 0
                If OldFID = 2 Then Return 4
                If OldFID = 3 Then Return 2
            Case ShapeType.TRI3, ShapeType.TRI6
                ' Faces 1 to 3 map onto wedge faces 3 to 5. With Invert, faces 1 and 3 swap
                ' targets, mirroring the base corner order 1,3,2 that ExtrudeCreateElements uses
                ' for inverted wedges. Faces 5 and 6 give 0.
                If NewShape = ShapeType.WEDGE6 Or NewShape = ShapeType.WEDGE15 Then
                    If Invert Then
                        If OldFID = 1 Then Return 5
                        If OldFID = 2 Then Return 4
                        If OldFID = 3 Then Return 3
                        If OldFID = 5 Then Return 0
                        If OldFID = 6 Then Return 0
                    Else
                        If OldFID = 1 Then Return 3
                        If OldFID = 2 Then Return 4
                        If OldFID = 3 Then Return 5
                        If OldFID = 5 Then Return 0
                        If OldFID = 6 Then Return 0
                    End If
                End If
            Case ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                ' Faces 1 to 4 map to hex faces 3 to 6 in order. With Invert the mapping is
                ' reversed (1→6 … 4→3), following the inverted base corner order 1,4,3,2. Faces 5
                ' and 6 give 0.
                If NewShape = ShapeType.HEX8 Or NewShape = ShapeType.HEX20 Then
                    If Invert Then
                        If OldFID = 1 Then Return 6
                        If OldFID = 2 Then Return 5
                        If OldFID = 3 Then Return 4
                        If OldFID = 4 Then Return 3
                        If OldFID = 5 Then Return 0
                        If OldFID = 6 Then Return 0
                    Else
                        If OldFID = 1 Then Return 3
                        If OldFID = 2 Then Return 4
                        If OldFID = 3 Then Return 5
                        If OldFID = 4 Then Return 6
                        If OldFID = 5 Then Return 0
                        If OldFID = 6 Then Return 0
                    End If
                End If
        End Select
        ' Also reached for a LINE face ID outside 1 to 3 and for any OldShape not listed.
        Return 0
    End Function

    ''' <summary>
    ''' Prunes OriginatingFaces in place. Entries whose element ID lies outside 1 to NEGESGlobal are
    ''' dropped. A LINE2 or LINE3 face is kept only when direction is not ±4 and its face ID is 1.
    ''' Faces of other shapes, listed or not, survive this first pass. A second pass then drops
    ''' every face that appears in the AdjacentFaces result of any face still in the list.
    ''' </summary>
    Private Shared Sub ExtrudeRemoveUnusableFaces(ByVal model As ModelData, ByVal OriginatingFaces As ArrayList, ByVal direction As Integer)
        Dim count As Integer
        Dim ecount As Integer
        Dim elemid As Integer
        ' Walks backward so that RemoveAt does not shift the indices still to be visited.
        For count = OriginatingFaces.Count - 1 To 0 Step -1
            elemid = CType(OriginatingFaces.Item(count), AFace).ElemID
            ' Checked before anything else so that model.element is never indexed with an ID
            ' outside the model's element range.
            If elemid > model.NEGESGlobal Or elemid < 1 Then
                OriginatingFaces.RemoveAt(count)
            Else
                Select Case model.element(elemid).Shape
                    ' shapes where an entire face can always be extruded
                    Case ShapeType.TRI3, ShapeType.TRI6, _
                            ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9, _
                            ShapeType.TET4, ShapeType.TET10, _
                            ShapeType.PYR5, ShapeType.PYR13, _
                            ShapeType.WEDGE6, ShapeType.WEDGE15, _
                            ShapeType.HEX8, ShapeType.HEX20
                    Case ShapeType.LINE2, ShapeType.LINE3
                        ' With direction 4 or -4 no line face is kept at all; with any other
                        ' direction only face 1 is.
                        If direction = 4 Or direction = -4 Then
                            OriginatingFaces.RemoveAt(count)
                        Else
                            If CType(OriginatingFaces.Item(count), AFace).FaceID <> 1 Then
                                OriginatingFaces.RemoveAt(count)
                            End If
                        End If
                    Case Else
                End Select
            End If
        Next
        Dim adjacent As AFace
        ' Used only as a set; the stored 0 is never read. Assigning through Item instead of Add
        ' means a face reached from two originating faces raises no duplicate-key exception.
        Dim alreadyExtruded As New Dictionary(Of AFace, Integer)
        ' Built from the list as left by the first pass, so faces removed there contribute no
        ' neighbours.
        For Each originatingFace As AFace In OriginatingFaces
            For Each adjacent In model.AdjacentFaces(originatingFace)
                alreadyExtruded.Item(adjacent) = 0
            Next
        Next
        ' Example: if faces A and B are both listed and AdjacentFaces(A) returns B, then B is
        ' removed. A is removed only if some listed face in turn reports A as adjacent.
        For ecount = OriginatingFaces.Count - 1 To 0 Step -1
            If alreadyExtruded.ContainsKey(CType(OriginatingFaces.Item(ecount), AFace)) Then
                OriginatingFaces.RemoveAt(ecount)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns a table keyed by global node ID (the element's Links applied to the local face
    ''' node), with one OrigNodeProps per distinct node on the faces. Corner nodes are gathered
    ''' first; Quadratic is set when any face using the node has mid nodes, so a corner shared by a
    ''' linear and a quadratic face ends up Quadratic whatever the face order. Mid nodes come next,
    ''' at most the first four per face, matching the Math.Min(…, 4) cap in ExtrudeCreateElements.
    ''' </summary>
    Private Shared Function ExtrudeFindNodesFromFaces(ByVal model As ModelData, ByVal OriginatingFaces As ArrayList) As Hashtable
        Dim count As Integer
        Dim gnodeid As Integer
        Dim currentprop As OrigNodeProps
        Dim usequadratic As Boolean
        Dim face As AFace
        Dim elemid As Integer
        Dim mcount As Integer
        Dim originatingNodes As Hashtable = New Hashtable
        For Each face In OriginatingFaces
            elemid = face.ElemID
            For count = 1 To model.element(elemid).NumFaceCornerNodes(face.FaceID)
                gnodeid = model.element(elemid).FaceCornerNode(count, face.FaceID)
                ' The flag describes this face only, not the node: it says whether this face
                ' carries mid nodes.
                If model.element(elemid).NumFaceMidNodes(face.FaceID) > 0 Then
                    usequadratic = True
                Else
                    usequadratic = False
                End If
                ' Nothing means the node has not been seen yet. An existing entry can only be
                ' raised to Quadratic here, never lowered.
                If originatingNodes.Item(model.element(elemid).Links(gnodeid)) Is Nothing Then
                    currentprop = New OrigNodeProps
                    currentprop.Quadratic = usequadratic
                    originatingNodes.Add(model.element(elemid).Links(gnodeid), currentprop)
                Else
                    If usequadratic Then
                        CType(originatingNodes.Item(model.element(elemid).Links(gnodeid)), OrigNodeProps).Quadratic = True
                    End If
                End If
            Next
        Next
        ' Runs after the corner pass, so a node already entered as a corner keeps its Quadratic
        ' flag, and the mid node pass never adds a duplicate key.
        For Each face In OriginatingFaces
            elemid = face.ElemID
            For mcount = 1 To model.element(elemid).NumFaceMidNodes(face.FaceID)
                ' A fifth or later mid node is skipped, so it gets no table entry and no new
                ' nodes.
                If mcount < 5 Then
                    gnodeid = model.element(elemid).FaceMidsideNode(mcount, face.FaceID)
                    If originatingNodes.Item(model.element(elemid).Links(gnodeid)) Is Nothing Then
                        currentprop = New OrigNodeProps
                        currentprop.Quadratic = False
                        originatingNodes.Add(model.element(elemid).Links(gnodeid), currentprop)
                    End If
                End If
            Next
        Next
        Return originatingNodes
    End Function


    ''' <summary>
    ''' For each face, creates NumberOfElements stacked elements whose shape follows the face shape,
    ''' copying the source element's ComponentId. Layer 1 sits on the original face nodes, and each
    ''' later layer sits on the previous layer's top nodes. New node IDs are computed from
    ''' FirstNewNode, so every node on the faces needs a filled entry in originatingNodes. At the
    ''' end, every element created in this call is selected.
    ''' </summary>
    Private Shared Sub ExtrudeCreateElements(ByVal model As ModelData, ByVal OriginatingFaces As ArrayList, ByVal originatingNodes As Hashtable, ByVal direction As Integer, ByVal NumberOfElements As Integer)
        Dim elemid As Integer
        ' Index 0 is never used. Corners use indices 1 to 4 and mid nodes 1 to 5, since the first
        ' layer copies all of a face's mid nodes.
        Dim originalCornerN(4) As Integer
        Dim originalMidsideN(5) As Integer
        Dim newC(4) As Integer
        Dim newM(5) As Integer

        ' Element count before any creation; every element above this ID at the end was made by
        ' this call.
        Dim firstnewelement As Integer = model.NEGESGlobal
        Dim thisnewelement As Integer
        Dim newelement As Integer
        Dim shape As ShapeType
        Dim face As AFace
        Dim tempNewface As Integer

        ' variables used to calculate the correct orientation
        Dim count As Integer
        Dim orientationtest As Boolean
        Dim currentnode As Integer
        Dim distance As Double
        Dim maxdistance As Double
        Dim xdir As Double
        Dim ydir As Double
        Dim zdir As Double
        Dim facex As Double
        Dim facey As Double
        Dim facez As Double
        Dim icount As Integer
        Dim ncount As Integer
        Dim mcount As Integer


        ' for every originating face
        For Each face In OriginatingFaces
            elemid = face.ElemID

            ' for planar elements, extrude everything in the same direction to avoid accidental element inversion
            ' determine if this element will be inverted
            If model.element(elemid).FaceShape(face.FaceID) = FaceShapeType.Tri3 Or _
                    model.element(elemid).FaceShape(face.FaceID) = FaceShapeType.Tri6 Or _
                    model.element(elemid).FaceShape(face.FaceID) = FaceShapeType.Quad4 Or _
                    model.element(elemid).FaceShape(face.FaceID) = FaceShapeType.Quad8 Or _
                    model.element(elemid).FaceShape(face.FaceID) = FaceShapeType.Quad9 Then
                ' for arbitrary faces, find the side with the longest edge and compare the normals
                maxdistance = 0
                ' Takes the corner whose first new node lies farthest from it as the extrusion
                ' direction, then compares that direction with the face normal. Example: normal
                ' (0,0,1) and offset (0,0,2) give a dot product of 2 > 0, so orientationtest is
                ' False and the base keeps the face order. An offset of (0,0,-2) gives -2 and
                ' reverses the base order.
                For count = 1 To model.element(elemid).NumFaceCornerNodes(face.FaceID)
                    currentnode = model.element(elemid).Links(model.element(elemid).FaceCornerNode(count, face.FaceID))
                    ' For a quadratic corner this is the mid-height node, otherwise it is the top
                    ' node; either lies along the extrusion, and its coordinates must already be
                    ' set because they are read here.
                    icount = originatingNodes.Item(currentnode).firstnewnode
                    distance = Math.Sqrt((model.XGlobal(icount) - model.XGlobal(currentnode)) ^ 2 + (model.YGlobal(icount) - model.YGlobal(currentnode)) ^ 2 + (model.ZGlobal(icount) - model.ZGlobal(currentnode)) ^ 2)
                    If distance > maxdistance Then
                        xdir = model.XGlobal(icount) - model.XGlobal(currentnode)
                        ydir = model.YGlobal(icount) - model.YGlobal(currentnode)
                        zdir = model.ZGlobal(icount) - model.ZGlobal(currentnode)
                        maxdistance = distance
                    End If
                Next
                model.FaceNormal(face.ElemID, face.FaceID, facex, facey, facez)
                If facex * xdir + facey * ydir + facez * zdir > 0 Then
                    orientationtest = False
                Else
                    orientationtest = True
                End If
            ElseIf model.element(elemid).IsFlat() And face.FaceID < 5 Then
                If direction = 4 Then
                    orientationtest = False
                ElseIf direction = -4 Then
                    orientationtest = True
                Else
                    orientationtest = False
                End If
            Else
                ' Every other face keeps the face order.
                orientationtest = False
            End If

            ' ID that the first layer for this face will get. Later layers follow consecutively,
            ' which the face-ID loop below assumes when it adds faceIncrement.
            thisnewelement = model.NEGESGlobal + 1
            ' Sized for the 20 node entries that HEX20 receives, indices 0 to 19.
            Dim tempArray(20) As Integer
            'create a new element by extruding the face
            For count = 1 To NumberOfElements
                ' Quad8 and Quad9 faces both give HEX20, so only four of a Quad9 face's mid nodes
                ' are used.
                Select Case model.element(elemid).FaceShape(face.FaceID)
                    Case FaceShapeType.Line2
                        shape = ShapeType.QUAD4
                    Case FaceShapeType.Line3
                        shape = ShapeType.QUAD8
                    Case FaceShapeType.Tri3
                        shape = ShapeType.WEDGE6
                    Case FaceShapeType.Tri6
                        shape = ShapeType.WEDGE15
                    Case FaceShapeType.Quad4
                        shape = ShapeType.HEX8
                    Case FaceShapeType.Quad8, FaceShapeType.Quad9
                        shape = ShapeType.HEX20
                End Select


                ' On layer 1 the base arrays hold the original face nodes. Its top node is the
                ' first node of each block, or the first plus one for a quadratic node, whose
                ' first block node is the mid-height node.
                If count = 1 Then
                    ' first new volume element
                    For ncount = 1 To model.element(elemid).NumFaceCornerNodes(face.FaceID)
                        originalCornerN(ncount) = model.element(elemid).Links(model.element(elemid).FaceCornerNode(ncount, face.FaceID))
                    Next
                    For mcount = 1 To model.element(elemid).NumFaceMidNodes(face.FaceID)
                        originalMidsideN(mcount) = model.element(elemid).Links(model.element(elemid).FaceMidsideNode(mcount, face.FaceID))
                    Next
                    ' create numbers for the new node
                    ' calculate the basecase for new nodes
                    For ncount = 1 To model.element(elemid).NumFaceCornerNodes(face.FaceID)
                        If originatingNodes.Item(originalCornerN(ncount)).quadratic Then
                            newC(ncount) = originatingNodes.Item(originalCornerN(ncount)).firstnewnode + 1
                        Else
                            newC(ncount) = originatingNodes.Item(originalCornerN(ncount)).firstnewnode
                        End If
                    Next
                    ' Capped at four mid nodes, the same limit ExtrudeFindNodesFromFaces applies,
                    ' so every mid node used here has a table entry.
                    For mcount = 1 To Math.Min(model.element(elemid).NumFaceMidNodes(face.FaceID), 4)
                        If originatingNodes.Item(originalMidsideN(mcount)).quadratic Then
                            newM(mcount) = originatingNodes.Item(originalMidsideN(mcount)).firstnewnode + 1
                        Else
                            newM(mcount) = originatingNodes.Item(originalMidsideN(mcount)).firstnewnode
                        End If
                    Next
                Else
                    ' all other volume elements
                    For ncount = 1 To model.element(elemid).NumFaceCornerNodes(face.FaceID)
                        originalCornerN(ncount) = model.element(elemid).Links(model.element(elemid).FaceCornerNode(ncount, face.FaceID))
                        If originatingNodes.Item(originalCornerN(ncount)).quadratic Then
                            originalCornerN(ncount) = originatingNodes.Item(originalCornerN(ncount)).firstnewnode + count * 2 - 3
                        Else
                            originalCornerN(ncount) = originatingNodes.Item(originalCornerN(ncount)).firstnewnode + count - 2
                        End If
                    Next
                    For mcount = 1 To Math.Min(model.element(elemid).NumFaceMidNodes(face.FaceID), 4)
                        originalMidsideN(mcount) = model.element(elemid).Links(model.element(elemid).FaceMidsideNode(mcount, face.FaceID))
                        If originatingNodes.Item(originalMidsideN(mcount)).quadratic Then
                            originalMidsideN(mcount) = originatingNodes.Item(originalMidsideN(mcount)).firstnewnode + count * 2 - 3
                        Else
                            originalMidsideN(mcount) = originatingNodes.Item(originalMidsideN(mcount)).firstnewnode + count - 2
                        End If
                    Next
                    ' calculate basecase and get nodes for everything that's been done
                    For ncount = 1 To model.element(elemid).NumFaceCornerNodes(face.FaceID)
                        If originatingNodes.Item(model.element(elemid).Links(model.element(elemid).FaceCornerNode(ncount, face.FaceID))).quadratic Then
                            ' Adding 2 steps over the mid-height node to this layer's top node.
                            ' newC(ncount) - 1 is then the mid-height node used by the quadratic
                            ' shapes below.
                            newC(ncount) = originalCornerN(ncount) + 2
                        Else
                            newC(ncount) = originalCornerN(ncount) + 1
                        End If
                    Next
                    For mcount = 1 To Math.Min(model.element(elemid).NumFaceMidNodes(face.FaceID), 4)
                        If originatingNodes.Item(model.element(elemid).Links(model.element(elemid).FaceMidsideNode(mcount, face.FaceID))).quadratic Then
                            newM(mcount) = originalMidsideN(mcount) + 2
                        Else
                            newM(mcount) = originalMidsideN(mcount) + 1
                        End If
                    Next
                End If
                newelement = thisnewelement + count - 1
                Select Case shape
                    Case ShapeType.QUAD4
                        ' For a line face, orientationtest only chooses which end node comes
                        ' first, which flips the winding of the quad.
                        If orientationtest Then
                            tempArray(0) = originalCornerN(1)
                            tempArray(1) = originalCornerN(2)
                            tempArray(2) = newC(2)
                            tempArray(3) = newC(1)
                        Else
                            tempArray(0) = originalCornerN(2)
                            tempArray(1) = originalCornerN(1)
                            tempArray(2) = newC(1)
                            tempArray(3) = newC(2)
                        End If
                    ' newC - 1 is the mid-height node at each end, and newM(1) is the top mid node
                    ' of the edge. Both ends of a Line3 face are Quadratic because the face's own
                    ' mid node sets the flag.
                    Case ShapeType.QUAD8
                        If orientationtest Then
                            tempArray(0) = originalCornerN(1)
                            tempArray(1) = originalMidsideN(1)
                            tempArray(2) = originalCornerN(2)
                            tempArray(3) = newC(2) - 1
                            tempArray(4) = newC(2)
                            tempArray(5) = newM(1)
                            tempArray(6) = newC(1)
                            tempArray(7) = newC(1) - 1
                        Else
                            tempArray(0) = originalCornerN(2)
                            tempArray(1) = originalMidsideN(1)
                            tempArray(2) = originalCornerN(1)
                            tempArray(3) = newC(1) - 1
                            tempArray(4) = newC(1)
                            tempArray(5) = newM(1)
                            tempArray(6) = newC(2)
                            tempArray(7) = newC(2) - 1
                        End If
                    ' Inverted wedges take base corners in the order 1,3,2, and the top corners
                    ' follow the same order.
                    Case ShapeType.WEDGE6
                        If orientationtest Then
                            tempArray(0) = originalCornerN(1)
                            tempArray(1) = originalCornerN(3)
                            tempArray(2) = originalCornerN(2)
                            tempArray(3) = newC(1)
                            tempArray(4) = newC(3)
                            tempArray(5) = newC(2)
                        Else
                            tempArray(0) = originalCornerN(1)
                            tempArray(1) = originalCornerN(2)
                            tempArray(2) = originalCornerN(3)
                            tempArray(3) = newC(1)
                            tempArray(4) = newC(2)
                            tempArray(5) = newC(3)
                        End If
                    ' Entries are six corners (base then top), three base mid nodes, three
                    ' mid-height nodes from newC - 1 and three top mid nodes. The inverted form
                    ' lists the mid nodes as 3,2,1 to follow the reversed corner loop.
                    Case ShapeType.WEDGE15
                        If orientationtest Then
                            tempArray(0) = originalCornerN(1)
                            tempArray(1) = originalCornerN(3)
                            tempArray(2) = originalCornerN(2)
                            tempArray(3) = newC(1)
                            tempArray(4) = newC(3)
                            tempArray(5) = newC(2)
                            tempArray(6) = originalMidsideN(3)
                            tempArray(7) = originalMidsideN(2)
                            tempArray(8) = originalMidsideN(1)
                            tempArray(9) = newC(1) - 1
                            tempArray(10) = newC(3) - 1
                            tempArray(11) = newC(2) - 1
                            tempArray(12) = newM(3)
                            tempArray(13) = newM(2)
                            tempArray(14) = newM(1)
                        Else
                            tempArray(0) = originalCornerN(1)
                            tempArray(1) = originalCornerN(2)
                            tempArray(2) = originalCornerN(3)
                            tempArray(3) = newC(1)
                            tempArray(4) = newC(2)
                            tempArray(5) = newC(3)
                            tempArray(6) = originalMidsideN(1)
                            tempArray(7) = originalMidsideN(2)
                            tempArray(8) = originalMidsideN(3)
                            tempArray(9) = newC(1) - 1
                            tempArray(10) = newC(2) - 1
                            tempArray(11) = newC(3) - 1
                            tempArray(12) = newM(1)
                            tempArray(13) = newM(2)
                            tempArray(14) = newM(3)
                        End If
                    ' Inverted hexes use base order 1,4,3,2, which reverses the winding while
                    ' keeping corner 1 first; the top corners repeat that order.
                    Case ShapeType.HEX8
                        If orientationtest Then
                            tempArray(0) = originalCornerN(1)
                            tempArray(1) = originalCornerN(4)
                            tempArray(2) = originalCornerN(3)
                            tempArray(3) = originalCornerN(2)
                            tempArray(4) = newC(1)
                            tempArray(5) = newC(4)
                            tempArray(6) = newC(3)
                            tempArray(7) = newC(2)
                        Else
                            tempArray(0) = originalCornerN(1)
                            tempArray(1) = originalCornerN(2)
                            tempArray(2) = originalCornerN(3)
                            tempArray(3) = originalCornerN(4)
                            tempArray(4) = newC(1)
                            tempArray(5) = newC(2)
                            tempArray(6) = newC(3)
                            tempArray(7) = newC(4)
                        End If
                    ' Twenty entries: eight corners, four base mid nodes, four mid-height nodes
                    ' and four top mid nodes. When inverted, the mid nodes run 4,3,2,1, matching
                    ' the edges of the reversed corner loop 1-4-3-2-1.
                    Case ShapeType.HEX20
                        If orientationtest Then
                            tempArray(0) = originalCornerN(1)
                            tempArray(1) = originalCornerN(4)
                            tempArray(2) = originalCornerN(3)
                            tempArray(3) = originalCornerN(2)
                            tempArray(4) = newC(1)
                            tempArray(5) = newC(4)
                            tempArray(6) = newC(3)
                            tempArray(7) = newC(2)
                            tempArray(8) = originalMidsideN(4)
                            tempArray(9) = originalMidsideN(3)
                            tempArray(10) = originalMidsideN(2)
                            tempArray(11) = originalMidsideN(1)
                            tempArray(12) = newC(1) - 1
                            tempArray(13) = newC(4) - 1
                            tempArray(14) = newC(3) - 1
                            tempArray(15) = newC(2) - 1
                            tempArray(16) = newM(4)
                            tempArray(17) = newM(3)
                            tempArray(18) = newM(2)
                            tempArray(19) = newM(1)
                        Else
                            tempArray(0) = originalCornerN(1)
                            tempArray(1) = originalCornerN(2)
                            tempArray(2) = originalCornerN(3)
                            tempArray(3) = originalCornerN(4)
                            tempArray(4) = newC(1)
                            tempArray(5) = newC(2)
                            tempArray(6) = newC(3)
                            tempArray(7) = newC(4)
                            tempArray(8) = originalMidsideN(1)
                            tempArray(9) = originalMidsideN(2)
                            tempArray(10) = originalMidsideN(3)
                            tempArray(11) = originalMidsideN(4)
                            tempArray(12) = newC(1) - 1
                            tempArray(13) = newC(2) - 1
                            tempArray(14) = newC(3) - 1
                            tempArray(15) = newC(4) - 1
                            tempArray(16) = newM(1)
                            tempArray(17) = newM(2)
                            tempArray(18) = newM(3)
                            tempArray(19) = newM(4)
                        End If
                End Select
                ' Relies on AddElement appending the new element as number NEGESGlobal, which the
                ' next line and the selection loop read back.
                model.AddElement(shape, tempArray)
                model.element(model.NEGESGlobal).ComponentId = model.element(elemid).ComponentId
            Next
            ' create new faces
            Dim visitedfaces As New List(Of AFace)
            For Each newface As Integer In model.element(elemid).FaceIDs()
                tempNewface = ExtrusionFaceChange(newface, model.element(elemid).Shape, model.element(thisnewelement).Shape, orientationtest)
                If tempNewface > 0 Then
                    visitedfaces.Clear()
                    For faceIncrement As Integer = 1 To NumberOfElements
                        visitedfaces.Add(New AFace(thisnewelement + faceIncrement - 1, tempNewface))
                    Next
                End If
            Next
        Next
        ' select the new elements
        model.ClearSelection()
        model.NamedSelections.CurrentType(model) = SelectionType.Elements
        ' Covers every element this call created, from firstnewelement + 1 up to the current
        ' count.
        For count = firstnewelement + 1 To model.NEGESGlobal
            model.NamedSelections.AddElement(Nothing, count)
        Next
    End Sub

    ''' <summary>
    ''' Deletes the source elements whose face has no counterpart on the new element, the same face
    ''' IDs that ExtrusionFaceChange maps to 0. These are LINE face 1 and TRI or QUAD faces 5 or 6;
    ''' volume sources and any other face leave the element in place. Each pass takes the entry with
    ''' the highest element ID and then removes it, so deletions run from the highest ID to the
    ''' lowest and the list is empty on return.
    ''' </summary>
    Private Shared Sub ExtrudeDeleteOriginatingElements(ByVal model As ModelData, ByVal OriginatingFaces As ArrayList)
        Dim count As Integer
        Dim maxelem As Integer
        Dim maxpos As Integer
        Dim elemid As Integer
        Dim faceid As Integer
        Dim shape As ShapeType
        While OriginatingFaces.Count > 0
            maxelem = 0
            maxpos = -1

            ' The strict > keeps the first of several entries that share the same element ID.
            For count = 0 To OriginatingFaces.Count - 1
                elemid = CType(OriginatingFaces.Item(count), AFace).ElemID
                If elemid > maxelem Then
                    maxelem = elemid
                    maxpos = count
                End If
            Next

            shape = model.element(OriginatingFaces.Item(maxpos).elemid).Shape
            faceid = OriginatingFaces.Item(maxpos).faceid
            ' where we can delete the original face
            If (shape = ShapeType.LINE2 And faceid = 1) Or _
                    (shape = ShapeType.LINE3 And faceid = 1) Or _
                    (shape = ShapeType.TRI3 And (faceid = 5 Or faceid = 6)) Or _
                    (shape = ShapeType.TRI6 And (faceid = 5 Or faceid = 6)) Or _
                    (shape = ShapeType.QUAD4 And (faceid = 5 Or faceid = 6)) Or _
                    (shape = ShapeType.QUAD8 And (faceid = 5 Or faceid = 6)) Or _
                    (shape = ShapeType.QUAD9 And (faceid = 5 Or faceid = 6)) Then
                model.DeleteElement(maxelem)
            End If
            OriginatingFaces.RemoveAt(maxpos)
        End While
    End Sub

    ''' <summary>
    ''' Reserves the new nodes for one originating node: two per layer when Quadratic (mid-height,
    ''' then top), one otherwise. All are added at the origin. Example: with NNGESGlobal 100,
    ''' Quadratic set and 3 layers, FirstNewNode is 101 and the block runs 101 to 106.
    ''' </summary>
    Private Shared Sub ExtrudeCreateNodes(ByVal model As ModelData, ByRef OriginatingNodeProperties As OrigNodeProps, ByVal numberOfElements As Integer)
        If OriginatingNodeProperties.Quadratic Then
            OriginatingNodeProperties.NumberOfNewNodes = numberOfElements * 2
        Else
            OriginatingNodeProperties.NumberOfNewNodes = numberOfElements
        End If
        ' Read before any node is added; the block is consecutive only if AddNode appends each
        ' node as the next ID.
        OriginatingNodeProperties.FirstNewNode = model.NNGESGlobal + 1
        For temp As Integer = 1 To OriginatingNodeProperties.NumberOfNewNodes
            model.AddNode(0, 0, 0)
        Next
    End Sub

#End Region
End Class
