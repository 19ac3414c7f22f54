Partial Friend Class MeshTools
    ''' <summary>
    ''' Quarter-turns every node about the vertical axis, then cyclically shifts each element's node
    ''' order once per quarter turn. Only -90, -180 and -270 are accepted.
    ''' </summary>
    Private Shared Sub ZRotateSingleComp_F(ByRef Model As ModelData, ByRef Angle_Z As Integer)
        Dim InNode1 As Integer
        Dim TempCoord As Double
        Dim TempNode As Integer
        Dim InRot As Integer
        Dim InED As Integer
        Dim InEND As Integer
        With Model
            '---Nodes---
            For InNode1 = 1 To .NNGESGlobal
                Select Case Angle_Z
                    Case -90
                        '---X, Y Swap---
                        TempCoord = .YGlobal(InNode1, False)
                        ' (x, y) becomes (y, -x), so (1, 0) moves to (0, -1).
                        .YGlobal(InNode1, False) = -CDbl(.XGlobal(InNode1, False))
                        .XGlobal(InNode1, False) = TempCoord
                    Case -180
                        '---X, Y Inverse---
                        .YGlobal(InNode1, False) = -CDbl(.YGlobal(InNode1, False))
                        .XGlobal(InNode1, False) = -CDbl(.XGlobal(InNode1, False))
                    Case -270
                        '---X, Y Swap---
                        TempCoord = .YGlobal(InNode1, False)
                        ' (x, y) becomes (-y, x), so (1, 0) moves to (0, 1).
                        .YGlobal(InNode1, False) = CDbl(.XGlobal(InNode1, False))
                        .XGlobal(InNode1, False) = -TempCoord
                    Case Else
                        ' This is reached on the first node, so no node or element has been
                        ' changed yet.
                        MsgBox("Cannot rotate by angle " & Angle_Z)
                        Return
                End Select
            Next
        End With

        '---Elements---
        For InRot = 1 To CInt(Angle_Z / -90)     'Number of rotations necessary.
            ' -90 gives 1 shift, -180 gives 2 and -270 gives 3.
            For InED = 1 To Model.NEGESGlobal
                '---Stores the first node of the element in TempNode----
                TempNode = Model.Element(InED).Links(1)

                '---Swaps the nodes of the Element to rotate the element---
                For InEND = 1 To Model.Element(InED).EType - 1
                    ' EType is the node count, so nodes 1,2,3,4 become 2,3,4,1.
                    Model.ElementNode(InED, InEND) = Model.Element(InED).Links(InEND + 1)
                Next

                '---Connects the first and the last point of the element---
                Model.ElementNode(InED, Model.Element(InED).EType) = TempNode
            Next
        Next

    End Sub

    ''' <summary>
    ''' Scale a single node
    ''' </summary>
    Public Shared Sub ScaleNode(ByVal model As ModelData, ByRef NodeNumber As Integer,
                                ByRef XFactor As Double, ByRef YFactor As Double,
                                ByRef ZFactor As Double)
        With model
            .XGlobal(NodeNumber, False) *= XFactor
            .YGlobal(NodeNumber, False) *= YFactor
            .ZGlobal(NodeNumber, False) *= ZFactor
        End With
    End Sub

    ''' <summary>
    ''' Change Element shapes
    ''' </summary>
    ''' <param name="elements">
    ''' List of elements which should be changed From oldShape to newShape
    ''' </param>
    Public Shared Sub ChangeShapes(ByRef model As ModelData, ByVal elements As IEnumerable(Of Integer), ByVal oldShape As ShapeType, ByVal newShape As ShapeType)
        ' Elements that ChangeShape appends are numbered above this count, and MergeByElements
        ' adds them to the merge set.
        Dim neg As Integer = model.NEGESGlobal
        For Each iEs As Integer In elements
            If model.Element(iEs).Shape = oldShape Then
                ChangeShape(model, iEs, newShape)
            End If
        Next
        MergeByElements(model, elements, neg)
        Return
    End Sub

    Public Shared Sub MergeByElements(ByVal model As ModelData, ByVal elements As IEnumerable(Of Integer), ByVal originalNumberOfElements As Integer)
        '---Get Node numbers of elements which should be merged.---
        Dim elementList As New System.Collections.Generic.List(Of Integer)
        elementList.AddRange(elements)
        For iNe As Integer = originalNumberOfElements + 1 To model.NEGESGlobal
            elementList.Add(iNe)
        Next
        Dim changeList As New Dictionary(Of Integer, Integer)
        For Each iEs As Integer In elementList
            For [iN] As Integer = 1 To model.Element(iEs).EType
                ' The dictionary acts as a set, so shared nodes are listed once. The value is
                ' unused.
                changeList(model.ElementNode(iEs, [iN])) = 0
            Next
        Next
        '---Maximum dist between two nodes---
        Dim minX As Double, minY As Double, minZ As Double,
            maxX As Double, maxY As Double, maxZ As Double
        model.BoundingBox(minX, minY, minZ, maxX, maxY, maxZ, True)
        ' The tolerance is 1e-8 of the bounding box diagonal. A 10 by 10 by 0 box gives about
        ' 1.4e-7.
        Dim maxDist As Double = Math.Sqrt((maxX - minX) ^ 2 + (maxY - minY) ^ 2 + (maxZ - minZ) ^ 2) * 0.00000001

        '---Merge nodes and rename elements---
        MergeNearbyNodes(model, maxDist, changeList.Keys, False)

    End Sub

End Class
