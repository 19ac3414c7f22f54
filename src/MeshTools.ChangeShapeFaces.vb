' Turns a model into three-node triangle shells and works out which faces of the new elements take
' over each face of an element whose shape changes. ChangeShapeFaceList takes an old shape, a new
' shape, an element count NEGlobalOld and a face number. It returns AFace entries built from
' NEGlobalOld plus an offset and a face number, so the new elements are numbered straight after
' the old count. ConvertAllToTri3 runs a fixed order: turn volumes into shells, delete everything
' that is not a shell, refine the higher-order shells, then pass each shell through ChangeShape
' until it is TRI3.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports ZedGraph

Partial Friend Class MeshTools

#Region "Mesh Modification"

#Region "Change Shape"

#Region "ChangeShapeFaceList"
    ''' <summary>
    ''' Shape pairs without their own branch fall to the Else branch. Within a handled pair, any
    ''' face number without a Case gives an empty list, for example face 4 for TRI3 to QUAD4 or
    ''' faces 5 and 6 for TET4 to HEX8.
    ''' </summary>
    Private Shared Function ChangeShapeFaceList(ByVal OldShape As ShapeType, ByVal NewShape As ShapeType, ByVal NEGlobalOld As Integer, ByVal theFaceID As Integer) As List(Of AFace)

        Dim FaceList As New List(Of AFace)

        ' In VB, And binds tighter than Or, so this reads as (QUAD4 to TRI3) or (QUAD9 to TRI6).
        ' Both pairs share one face table.
        If OldShape = ShapeType.QUAD4 And NewShape = ShapeType.TRI3 Or OldShape = ShapeType.QUAD9 And NewShape = ShapeType.TRI6 Then

            Select Case theFaceID
                Case 1
                    FaceList.Add(New AFace(NEGlobalOld + 1, 1))
                Case 2
                    FaceList.Add(New AFace(NEGlobalOld + 1, 2))
                Case 3
                    FaceList.Add(New AFace(NEGlobalOld + 2, 2))
                Case 4
                    FaceList.Add(New AFace(NEGlobalOld + 2, 3))
                Case 5
                    FaceList.Add(New AFace(NEGlobalOld + 1, 5))
                    FaceList.Add(New AFace(NEGlobalOld + 2, 5))
                Case 6
                    FaceList.Add(New AFace(NEGlobalOld + 1, 6))
                    FaceList.Add(New AFace(NEGlobalOld + 2, 6))

            End Select
        ElseIf OldShape = ShapeType.TRI3 And NewShape = ShapeType.QUAD4 Then
            ' Each of the three triangle edges maps to two new elements, one edge per entry pair.
            ' Faces 5 and 6 map to the same face on all three.
            Select Case theFaceID
                Case 1
                    FaceList.Add(New AFace(NEGlobalOld + 1, 1))
                    FaceList.Add(New AFace(NEGlobalOld + 2, 1))
                Case 2
                    FaceList.Add(New AFace(NEGlobalOld + 2, 2))
                    FaceList.Add(New AFace(NEGlobalOld + 3, 2))
                Case 3
                    FaceList.Add(New AFace(NEGlobalOld + 3, 3))
                    FaceList.Add(New AFace(NEGlobalOld + 1, 4))
                Case 5
                    FaceList.Add(New AFace(NEGlobalOld + 1, 5))
                    FaceList.Add(New AFace(NEGlobalOld + 2, 5))
                    FaceList.Add(New AFace(NEGlobalOld + 3, 5))
                Case 6
                    FaceList.Add(New AFace(NEGlobalOld + 1, 6))
                    FaceList.Add(New AFace(NEGlobalOld + 2, 6))
                    FaceList.Add(New AFace(NEGlobalOld + 3, 6))
            End Select
        ElseIf OldShape = ShapeType.HEX8 And NewShape = ShapeType.TET4 Then
            ' With NEGlobalOld = 10, face 2 of the hexahedron becomes face 3 of element 11 and
            ' face 2 of element 15. Each hexahedron face is covered by two tetrahedron faces.
            Select Case theFaceID
                Case 1
                    FaceList.Add(New AFace(NEGlobalOld + 2, 1))
                    FaceList.Add(New AFace(NEGlobalOld + 4, 1))
                Case 2
                    FaceList.Add(New AFace(NEGlobalOld + 1, 3))
                    FaceList.Add(New AFace(NEGlobalOld + 5, 2))
                Case 3
                    FaceList.Add(New AFace(NEGlobalOld + 1, 2))
                    FaceList.Add(New AFace(NEGlobalOld + 4, 2))
                Case 4
                    FaceList.Add(New AFace(NEGlobalOld + 4, 3))
                    FaceList.Add(New AFace(NEGlobalOld + 5, 1))
                Case 5
                    FaceList.Add(New AFace(NEGlobalOld + 2, 3))
                    FaceList.Add(New AFace(NEGlobalOld + 5, 3))
                Case 6
                    FaceList.Add(New AFace(NEGlobalOld + 1, 4))
                    FaceList.Add(New AFace(NEGlobalOld + 2, 4))
            End Select
        ElseIf OldShape = ShapeType.HEX8 And NewShape = ShapeType.PYR5 Then
            ' Face k maps to face 5 of element NEGlobalOld + k, one pyramid for each hexahedron
            ' face.
            Select Case theFaceID
                Case 1
                    FaceList.Add(New AFace(NEGlobalOld + 1, 5))
                Case 2
                    FaceList.Add(New AFace(NEGlobalOld + 2, 5))
                Case 3
                    FaceList.Add(New AFace(NEGlobalOld + 3, 5))
                Case 4
                    FaceList.Add(New AFace(NEGlobalOld + 4, 5))
                Case 5
                    FaceList.Add(New AFace(NEGlobalOld + 5, 5))
                Case 6
                    FaceList.Add(New AFace(NEGlobalOld + 6, 5))
            End Select
        ElseIf OldShape = ShapeType.HEX8 And NewShape = ShapeType.WEDGE6 Then
            Select Case theFaceID
                Case 1
                    FaceList.Add(New AFace(NEGlobalOld + 1, 1))
                    FaceList.Add(New AFace(NEGlobalOld + 2, 1))
                Case 2
                    FaceList.Add(New AFace(NEGlobalOld + 1, 2))
                    FaceList.Add(New AFace(NEGlobalOld + 2, 2))
                Case 3
                    FaceList.Add(New AFace(NEGlobalOld + 1, 3))
                Case 4
                    FaceList.Add(New AFace(NEGlobalOld + 1, 4))
                Case 5
                    FaceList.Add(New AFace(NEGlobalOld + 2, 3))
                Case 6
                    FaceList.Add(New AFace(NEGlobalOld + 2, 4))
            End Select
        ElseIf OldShape = ShapeType.TET4 And NewShape = ShapeType.HEX8 Then
            ' Each of the four tetrahedron faces is shared by three of the new hexahedra, each
            ' using its own local face number.
            Select Case theFaceID
                Case 1
                    FaceList.Add(New AFace(NEGlobalOld + 1, 1))
                    FaceList.Add(New AFace(NEGlobalOld + 2, 1))
                    FaceList.Add(New AFace(NEGlobalOld + 3, 1))
                Case 2
                    FaceList.Add(New AFace(NEGlobalOld + 1, 3))
                    FaceList.Add(New AFace(NEGlobalOld + 3, 3))
                    FaceList.Add(New AFace(NEGlobalOld + 4, 3))
                Case 3
                    FaceList.Add(New AFace(NEGlobalOld + 2, 5))
                    FaceList.Add(New AFace(NEGlobalOld + 3, 4))
                    FaceList.Add(New AFace(NEGlobalOld + 4, 2))
                Case 4
                    FaceList.Add(New AFace(NEGlobalOld + 1, 6))
                    FaceList.Add(New AFace(NEGlobalOld + 2, 6))
                    FaceList.Add(New AFace(NEGlobalOld + 4, 6))
            End Select
        Else
            ' Any other pair keeps the face number on the single element NEGlobalOld + 1.
            FaceList.Add(New AFace(NEGlobalOld + 1, theFaceID))
        End If

        Return FaceList

    End Function

    Public Shared Sub ConvertAllToTri3(ByVal model As ModelData)

        Dim CList As New List(Of Integer)

        ' Every element number goes into the list, so ConvertVolumesToShells is applied to the
        ' whole model.
        For i As Integer = 1 To model.NEGESGlobal
            CList.Add(i)
        Next

        ConvertVolumesToShells(model, CList)

        ' Counting down means that if deleting element i shifts the numbers of later elements,
        ' only elements already visited move. No element is skipped.
        For i As Integer = model.NEGESGlobal To 1 Step -1
            If model.Element(i).Shape <> ShapeType.TRI3 And _
                model.Element(i).Shape <> ShapeType.TRI6 And _
                model.Element(i).Shape <> ShapeType.QUAD4 And _
                model.Element(i).Shape <> ShapeType.QUAD8 And _
                model.Element(i).Shape <> ShapeType.QUAD9 Then

                model.DeleteElement(i)
            End If
        Next


        ' After deletion only shells remain, and the ones collected here are those with more nodes
        ' than TRI3 or QUAD4.
        Dim ElList As New List(Of Integer)
        For i As Integer = 1 To model.NEGESGlobal
            If model.Element(i).Shape = ShapeType.TRI6 Or _
                model.Element(i).Shape = ShapeType.QUAD8 Or _
                model.Element(i).Shape = ShapeType.QUAD9 Then
                ElList.Add(i)
            End If
        Next

        Refine(model, ElList)

        ' A VB For loop reads its upper bound once. Elements added by ChangeShape during the loop
        ' are not visited, so the branches below handle them through model.NEGESGlobal.
        For i As Integer = 1 To model.NEGESGlobal
            If model.Element(i).Shape = ShapeType.TRI6 Then
                ChangeShape(model, i, ShapeType.TRI3)
            ElseIf model.Element(i).Shape = ShapeType.QUAD4 Then
                ChangeShape(model, i, ShapeType.TRI3)
            ElseIf model.Element(i).Shape = ShapeType.QUAD8 Then
                ' QUAD8 is first turned into QUAD9 so that it can follow the same route as the
                ' QUAD9 branch.
                ChangeShape(model, i, ShapeType.QUAD9)
                ChangeShape(model, i, ShapeType.TRI6)
                ' model.NEGESGlobal is read after the split into TRI6, so this call changes the
                ' highest-numbered element, which is treated as the other half of element i.
                ChangeShape(model, model.NEGESGlobal, ShapeType.TRI3)
                ChangeShape(model, i, ShapeType.TRI3)
            ElseIf model.Element(i).Shape = ShapeType.QUAD9 Then
                ChangeShape(model, i, ShapeType.TRI6)
                ' The same two-step route as for QUAD8: the extra element at the end is reduced to
                ' TRI3 first, then element i itself.
                ChangeShape(model, model.NEGESGlobal, ShapeType.TRI3)
                ChangeShape(model, i, ShapeType.TRI3)
            End If
        Next

    End Sub

#End Region

#End Region

#End Region


End Class
