' Subdivides one element using a numbered template stored in TemplateData(templateNo). When the
' element's shape matches the template, ApplyTemplate adds the template's new nodes, then adds new
' elements copied from the parent with their shape and connectivity rewritten. It then carries
' named-selection faces over to the new elements and deletes the parent. The private helpers read
' the table, which has a header row, then one row per new node, one per new element and one per
' parent face. Nodes are added before elements because element connectivity refers to the new
' nodes by offset.
Partial Class Templates

    Public Shared Sub ApplyTemplate(ByVal Model As ModelData, ByVal ElemID As Integer, ByVal TemplateNo As Integer)
        Dim NewFaces(20) As Double
        Dim ThisFace As Integer
        Dim NewNodeNo As List(Of AFace)
        Dim ElemFaceID, NewNodeID As Integer
        Dim NewElemNo, NewElemId As Integer
        Dim ne As Integer, nn As Integer

        ' A parent whose shape differs from the template's original shape is left untouched and
        ' nothing is added.
        If Model.Element(ElemID).Shape = OriginalShape(TemplateNo) Then
            ' Both counts are taken before anything is added. ne (from NNGESGlobal) is the base
            ' for new node numbers and nn (from NEGESGlobal) is the base for new element numbers,
            ' so template entry k maps to node ne + k or element nn + k.
            ne = Model.NNGESGlobal
            nn = Model.NEGESGlobal

            For NewNodeID = 1 To NumberOfNewNodes(TemplateNo)
                ' Each new node is added at the origin and then moved: its template R, S, T are
                ' mapped through the parent element into the coordinates of the newest node, index
                ' NNGESGlobal.
                Model.AddNode(0, 0, 0)
                Model.Element(ElemID).TransformRSTtoXYZ(NewNodeR(Model, ElemID, TemplateNo, NewNodeID), NewNodeS(Model, ElemID, TemplateNo, NewNodeID), _
                                                        NewNodeT(Model, ElemID, TemplateNo, NewNodeID), Model(Model.NNGESGlobal), Model.YGlobal(Model.NNGESGlobal), Model.ZGlobal(Model.NNGESGlobal))
            Next NewNodeID

            For NewElemId = 1 To NumberOfNewElements(TemplateNo)
                ' The copy keeps the parent's other data; only the shape and nodes of the newest
                ' element, NEGESGlobal, are overwritten below.
                Model.AddDuplicateElement(ElemID)
                Model.ElementShape(Model.NEGESGlobal) = NewElementShape(TemplateNo, NewElemId)
                For LocalNodeNo = 1 To Model.Element(Model.NEGESGlobal).EType
                    ' Positive entries name a new node and negative ones a parent node: with ne =
                    ' 100, an entry of 3 gives node 103, while -2 gives the parent's local node 2.
                    If NewElementLocalNode(TemplateNo, NewElemId, LocalNodeNo) > 0 Then
                        Model.ElementNode(Model.NEGESGlobal, LocalNodeNo) = ne + NewElementLocalNode(TemplateNo, NewElemId, LocalNodeNo)
                    Else
                        Model.ElementNode(Model.NEGESGlobal, LocalNodeNo) = Model.Element(ElemID)(-NewElementLocalNode(TemplateNo, NewElemId, LocalNodeNo))
                    End If
                Next LocalNodeNo
            Next NewElemId

            NewNodeNo = New List(Of AFace)
            For Each ElemFaceID In Model.Element(ElemID).FaceIDs
                NewNodeNo.Clear()
                For NewElemNo = 1 To NumberOfNewElements(TemplateNo)
                    ThisFace = GetNewFace(TemplateNo, ElemFaceID, NewElemNo)
                    If ThisFace > 0 Then
                        NewNodeNo.Add(New AFace(nn + NewElemNo, ThisFace))
                    End If
                Next NewElemNo
            Next ElemFaceID
            ' A positive face number means that new element's face lies on the parent face. The
            ' child face is added wherever a named selection holds the parent face, so selections
            ' survive the split.
            For Each ElemFaceID In Model.Element(ElemID).FaceIDs
                For NewElemNo = 1 To NumberOfNewElements(TemplateNo)
                    ThisFace = GetNewFace(TemplateNo, ElemFaceID, NewElemNo)
                    If ThisFace > 0 Then
                        Model.NamedSelections.IfHasFaceThenAddFace(New AFace(ElemID, ElemFaceID), New AFace(nn + NewElemNo, ThisFace))
                        Model.NamedSelections.IfHasFaceThenAddFaceCurrent(New AFace(ElemID, ElemFaceID), New AFace(nn + NewElemNo, ThisFace), False)
                    End If
                Next NewElemNo
            Next
            ' The parent is deleted last because the node positions, element copies and face
            ' lookups above all read it.
            Model.DeleteElement(ElemID)

        End If

    End Sub

    Private Shared Function OriginalShape(ByVal templateNo As Integer) As ShapeType
        ' Row 0 is the header: column 0 holds the original shape, column 1 the number of new nodes
        ' and column 2 the number of new elements.
        Return CType(TemplateData(templateNo)(0, 0), ShapeType)
    End Function

    Private Shared Function NumberOfNewNodes(ByVal templateNo As Integer) As Integer
        Return TemplateData(templateNo)(0, 1)
    End Function

    Private Shared Function NewNodeR(ByVal Model As ModelData, ByVal ElemID As Integer, ByVal templateNo As Integer, ByVal NewNode As Integer) As Double
        Dim Node1 As Double, Node2 As Double
        ' A zero in column 0 means explicit natural coordinates in columns 2 to 4, stored in
        ' thousandths. Otherwise columns 0 and 1 name two parent local nodes and the new node sits
        ' midway between them.
        If TemplateData(templateNo)(NewNode, 0) = 0 Then
            Select Case TemplateData(templateNo)(NewNode, 2)
                ' 333 and 666 give exact thirds, which thousandths cannot hold: 333 gives 1/3
                ' rather than 0.333, while 500 gives 0.5.
                Case 333
                    Return 1 / 3
                Case 666
                    Return 2 / 3
                Case Else
                    Return TemplateData(templateNo)(NewNode, 2) / 1000
            End Select
        Else
            Node1 = Model.Element(ElemID).Node_R(TemplateData(templateNo)(NewNode, 0))
            Node2 = Model.Element(ElemID).Node_R(TemplateData(templateNo)(NewNode, 1))
            Return (Node1 + Node2) / 2
        End If
    End Function

    Private Shared Function NewNodeS(ByVal Model As ModelData, ByVal ElemID As Integer, ByVal templateNo As Integer, ByVal NewNode As Integer) As Double
        Dim Node1 As Double, Node2 As Double
        If TemplateData(templateNo)(NewNode, 0) = 0 Then
            Select Case TemplateData(templateNo)(NewNode, 3)
                Case 333
                    Return 1 / 3
                Case 666
                    Return 2 / 3
                Case Else
                    Return TemplateData(templateNo)(NewNode, 3) / 1000
            End Select
        Else
            Node1 = Model.Element(ElemID).Node_S(TemplateData(templateNo)(NewNode, 0))
            Node2 = Model.Element(ElemID).Node_S(TemplateData(templateNo)(NewNode, 1))
            Return (Node1 + Node2) / 2
        End If
    End Function

    Private Shared Function NewNodeT(ByVal Model As ModelData, ByVal ElemID As Integer, ByVal templateNo As Integer, ByVal NewNode As Integer) As Double
        Dim Node1 As Double, Node2 As Double
        If TemplateData(templateNo)(NewNode, 0) = 0 Then
            Select Case TemplateData(templateNo)(NewNode, 4)
                Case 333
                    Return 1 / 3
                Case 666
                    Return 2 / 3
                Case Else
                    Return TemplateData(templateNo)(NewNode, 4) / 1000
            End Select
        Else
            Node1 = Model.Element(ElemID).Node_T(TemplateData(templateNo)(NewNode, 0))
            Node2 = Model.Element(ElemID).Node_T(TemplateData(templateNo)(NewNode, 1))
            Return (Node1 + Node2) / 2
        End If
    End Function

    Private Shared Function NumberOfNewElements(ByVal templateNo As Integer) As Integer
        Return TemplateData(templateNo)(0, 2)
    End Function

    Private Shared Function NewElementShape(ByVal templateNo As Integer, ByVal NewElem As Integer) As ShapeType
        ' Element rows follow the node rows: with 5 new nodes, new element 2 is row 7, with its
        ' shape in column 0 and its local nodes from column 1.
        Return CType(TemplateData(templateNo)(NumberOfNewNodes(templateNo) + NewElem, 0), ShapeType)
    End Function

    Private Shared Function NewElementLocalNode(ByVal templateNo As Integer, ByVal NewElem As Integer, ByVal LocalNode As Integer) As Integer
        Return TemplateData(templateNo)(NumberOfNewNodes(templateNo) + NewElem, LocalNode)
    End Function

    Private Shared Function GetNewFace(ByVal templateNo As Integer, ByVal originalFaceID As Integer, ByVal NewElem As Integer) As Integer
        ' Face rows follow the element rows: with 5 new nodes and 4 new elements, parent face 3 is
        ' row 12. Column NewElem - 1 holds that element's face number, or zero or less where it
        ' has none.
        Return TemplateData(templateNo)(NumberOfNewNodes(templateNo) + NumberOfNewElements(templateNo) + originalFaceID, NewElem - 1)
    End Function

End Class
