' Builds new solid elements from a selection of element faces by sweeping the faces' nodes.
' Extrude pushes them along a coordinate axis or an averaged face normal, Revolve turns them about
' a coordinate axis, and Loft draws them toward a second set of nodes found by a fixed node-number
' offset. All three follow one pipeline: drop unusable faces, collect the face nodes into a table
' keyed by node number, let ExtrudeCreateNodes append a run of new nodes per original node, place
' those nodes, then call ExtrudeCreateElements and ExtrudeDeleteOriginatingElements. Placement
' must come before element creation, because the new elements reference the new node numbers.
Option Explicit On

Imports System.Math
Imports Microsoft.Xna.Framework
Imports Lisa8.CommonCode
Partial Friend Class MeshTools
    ''' <summary>
    ''' Direction 1, 2 and 3 sweep along +X, +Y and +Z by Thickness, and -1, -2 and -3 along the
    ''' negative axes. Direction 4 and -4 sweep along each node's averaged face normal, scaled to
    ''' Thickness. Any other value matches no Case, so the new nodes get no coordinates from this
    ''' method.
    ''' </summary>
    Public Shared Sub Extrude(ByVal model As ModelData, ByVal OriginatingFaces As ArrayList, ByVal Direction As Integer, ByVal Thickness As Double, ByVal NumberOfElements As Integer)
        ExtrudeRemoveUnusableFaces(model, OriginatingFaces, Direction)
        Dim nodesIDs As Hashtable = ExtrudeFindNodesFromFaces(model, OriginatingFaces)
        ' Direction 4,-4, means pick up the nodes repeatedly and try to average the face normals of the element
        Dim Vx As Double, Vy As Double, Vz As Double, Vmag As Double
        ' The averaged-normal arrays are allocated only for Direction 4 and -4. No other direction
        ' indexes them.
        Dim nodeCount() As Integer, faceAverageNormal_X(), faceAverageNormal_Y(), faceAverageNormal_Z() As Double
        Dim faceNormals_X As New Hashtable
        Dim faceNormals_Y As New Hashtable
        Dim faceNormals_Z As New Hashtable
        If Direction = 4 Or Direction = -4 Then
            For Each F As AFace In OriginatingFaces
                ' FaceNormal writes the face normal into Vx, Vy and Vz. It is cached per AFace
                ' object so the accumulation loop below can reuse it for every node of that face.
                model.FaceNormal(F.ElemID, F.FaceID, Vx, Vy, Vz)
                faceNormals_X.Item(F) = Vx
                faceNormals_Y.Item(F) = Vy
                faceNormals_Z.Item(F) = Vz
            Next
            ' The arrays are indexed by global node number, with index 0 unused. They are sized
            ' before any new nodes exist, so they cover only the original nodes.
            ReDim faceAverageNormal_X(model.NNGESGlobal)
            ReDim faceAverageNormal_Y(model.NNGESGlobal)
            ReDim faceAverageNormal_Z(model.NNGESGlobal)
            ReDim nodeCount(model.NNGESGlobal)
            Dim n As Integer
            For Each F As AFace In OriginatingFaces
                For n = 1 To model.element(F.ElemID).NumFaceNodes(F.FaceID)
                    ' FaceAnyNode yields an element-local node position, and Links maps it to the
                    ' global node number that the arrays are keyed on. A node shared by several
                    ' selected faces collects one contribution per face.
                    Dim globalnode As Integer = model.element(F.ElemID).FaceAnyNode(n, F.FaceID)
                    faceAverageNormal_X(model.element(F.ElemID).Links(globalnode)) += faceNormals_X.Item(F)
                    faceAverageNormal_Y(model.element(F.ElemID).Links(globalnode)) += faceNormals_Y.Item(F)
                    faceAverageNormal_Z(model.element(F.ElemID).Links(globalnode)) += faceNormals_Z.Item(F)
                    nodeCount(model.element(F.ElemID).Links(globalnode)) += 1
                Next
            Next
            ' Nodes touched by no selected face keep a count of 0. They are skipped so nothing is
            ' divided by zero.
            For n = 1 To model.NNGESGlobal
                If nodeCount(n) > 0 Then
                    faceAverageNormal_X(n) /= nodeCount(n)
                    faceAverageNormal_Y(n) /= nodeCount(n)
                    faceAverageNormal_Z(n) /= nodeCount(n)
                End If
            Next
            ' Rescales each averaged normal to length Thickness. Example: faces with normals
            ' (1,0,0) and (0,1,0) meeting at a node average to (0.5,0.5,0), of length 0.707; with
            ' Thickness 2 the offset becomes (1.414,1.414,0). Normals that cancel give zero
            ' magnitude, so that node's new nodes stay on top of it.
            For n = 1 To model.NNGESGlobal
                Vmag = Sqrt(faceAverageNormal_X(n) ^ 2 + faceAverageNormal_Y(n) ^ 2 + faceAverageNormal_Z(n) ^ 2)
                If NonZero(Vmag) Then
                    faceAverageNormal_X(n) = Thickness * faceAverageNormal_X(n) / Vmag
                    faceAverageNormal_Y(n) = Thickness * faceAverageNormal_Y(n) / Vmag
                    faceAverageNormal_Z(n) = Thickness * faceAverageNormal_Z(n) / Vmag
                Else
                    faceAverageNormal_X(n) = 0.0
                    faceAverageNormal_Y(n) = 0.0
                    faceAverageNormal_Z(n) = 0.0
                End If
            Next
        End If
        ' For each original face node, ExtrudeCreateNodes appends Prop.NumberOfNewNodes nodes. The
        ' loop below treats the highest node numbers as that node's new run.
        For Each node As Integer In nodesIDs.Keys
            Dim Prop As OrigNodeProps = nodesIDs(node)
            ExtrudeCreateNodes(model, Prop, NumberOfElements)
            ' The factor (nn - NNGESGlobal + NumberOfNewNodes) counts 1 to NumberOfNewNodes along
            ' the run, so the last new node lands at the full offset. Example: Thickness 3 with
            ' three new nodes gives offsets 1, 2 and 3.
            For nn As Integer = model.NNGESGlobal - Prop.NumberOfNewNodes + 1 To model.NNGESGlobal
                Select Case Direction
                    Case 1
                        model.YGlobal(nn) = model.YGlobal(node)
                        model.ZGlobal(nn) = model.ZGlobal(node)
                        model.XGlobal(nn) = model.XGlobal(node) + Thickness / Prop.NumberOfNewNodes * (nn - model.NNGESGlobal + Prop.NumberOfNewNodes)
                    Case 2
                        model.XGlobal(nn) = model.XGlobal(node)
                        model.ZGlobal(nn) = model.ZGlobal(node)
                        model.YGlobal(nn) = model.YGlobal(node) + Thickness / Prop.NumberOfNewNodes * (nn - model.NNGESGlobal + Prop.NumberOfNewNodes)
                    Case 3
                        model.XGlobal(nn) = model.XGlobal(node)
                        model.YGlobal(nn) = model.YGlobal(node)
                        model.ZGlobal(nn) = model.ZGlobal(node) + Thickness / Prop.NumberOfNewNodes * (nn - model.NNGESGlobal + Prop.NumberOfNewNodes)
                    Case -1
                        model.YGlobal(nn) = model.YGlobal(node)
                        model.ZGlobal(nn) = model.ZGlobal(node)
                        model.XGlobal(nn) = model.XGlobal(node) - Thickness / Prop.NumberOfNewNodes * (nn - model.NNGESGlobal + Prop.NumberOfNewNodes)
                    Case -2
                        model.XGlobal(nn) = model.XGlobal(node)
                        model.ZGlobal(nn) = model.ZGlobal(node)
                        model.YGlobal(nn) = model.YGlobal(node) - Thickness / Prop.NumberOfNewNodes * (nn - model.NNGESGlobal + Prop.NumberOfNewNodes)
                    Case -3
                        model.XGlobal(nn) = model.XGlobal(node)
                        model.YGlobal(nn) = model.YGlobal(node)
                        model.ZGlobal(nn) = model.ZGlobal(node) - Thickness / Prop.NumberOfNewNodes * (nn - model.NNGESGlobal + Prop.NumberOfNewNodes)

                    ' For Direction 4, the per-node normal already has length Thickness, so it is
                    ' split into equal steps just like the axis cases.
                    Case 4
                        model.XGlobal(nn) = model.XGlobal(node) + faceAverageNormal_X(node) / Prop.NumberOfNewNodes * (nn - model.NNGESGlobal + Prop.NumberOfNewNodes)
                        model.YGlobal(nn) = model.YGlobal(node) + faceAverageNormal_Y(node) / Prop.NumberOfNewNodes * (nn - model.NNGESGlobal + Prop.NumberOfNewNodes)
                        model.ZGlobal(nn) = model.ZGlobal(node) + faceAverageNormal_Z(node) / Prop.NumberOfNewNodes * (nn - model.NNGESGlobal + Prop.NumberOfNewNodes)

                    Case -4
                        model.XGlobal(nn) = model.XGlobal(node) - faceAverageNormal_X(node) / Prop.NumberOfNewNodes * (nn - model.NNGESGlobal + Prop.NumberOfNewNodes)
                        model.YGlobal(nn) = model.YGlobal(node) - faceAverageNormal_Y(node) / Prop.NumberOfNewNodes * (nn - model.NNGESGlobal + Prop.NumberOfNewNodes)
                        model.ZGlobal(nn) = model.ZGlobal(node) - faceAverageNormal_Z(node) / Prop.NumberOfNewNodes * (nn - model.NNGESGlobal + Prop.NumberOfNewNodes)

                End Select
            Next
        Next
        ' Elements are built only after every new node has coordinates. The originating elements
        ' are deleted last because ExtrudeCreateElements works from their faces.
        ExtrudeCreateElements(model, OriginatingFaces, nodesIDs, Direction, NumberOfElements)
        ExtrudeDeleteOriginatingElements(model, OriginatingFaces)
    End Sub

    ''' <summary>
    ''' rotationAxis 1, 2 and 3 turn about X, Y and Z, and the negative values turn the opposite way
    ''' by the same angle. Direction 0 tells the shared helpers that no straight sweep direction
    ''' applies.
    ''' </summary>
    Public Shared Sub Revolve(ByVal model As ModelData, ByVal OriginatingFaces As ArrayList, ByVal rotationAxis As Integer, ByVal angleDegrees As Double, ByVal NumberOfElements As Integer)
        ExtrudeRemoveUnusableFaces(model, OriginatingFaces, 0)
        Dim nodesIDs As Hashtable = ExtrudeFindNodesFromFaces(model, OriginatingFaces)
        Dim initialAngle As Double
        For Each node As Integer In nodesIDs.Keys
            Dim Prop As OrigNodeProps = nodesIDs(node)
            ExtrudeCreateNodes(model, Prop, NumberOfElements)
            For nn As Integer = model.NNGESGlobal - Prop.NumberOfNewNodes + 1 To model.NNGESGlobal
                Select Case rotationAxis
                    Case 1 'x
                        model.XGlobal(nn) = model.XGlobal(node)
                        ' The node's distance from the X axis becomes the radius, and its angle is
                        ' measured from +Y toward +Z.
                        Dim rad As Double = Math.Sqrt(model.YGlobal(node) ^ 2 + model.ZGlobal(node) ^ 2)
                        ' When the node lies on the axis, the angle is not recomputed, but rad is
                        ' zero, so every new node is placed on the axis.
                        If NonZero(rad) Then
                            ' Acos only returns 0 to PI. For Z not above 0 the angle is mirrored
                            ' to 2*PI - Acos, giving the full circle; for example, Y=0, Z=-1 gives
                            ' 3*PI/2.
                            If model.ZGlobal(node) > 0.0 Then
                                initialAngle = Acos(model.YGlobal(node) / rad)
                            Else
                                initialAngle = 2.0 * PI - Acos(model.YGlobal(node) / rad)
                            End If

                        End If
                        ' The angle step is angleDegrees / NumberOfNewNodes, converted to radians.
                        ' Example: a node at Y=0, Z=1 starts at 90 degrees; revolving 90 degrees
                        ' with three new nodes puts the first at 120 degrees, Y=-0.5, Z=0.866.
                        ' Each pass restarts from the original node's angle, so the steps do not
                        ' compound.
                        initialAngle += PI / 180.0 * (angleDegrees / (Prop.NumberOfNewNodes)) * (nn - model.NNGESGlobal + Prop.NumberOfNewNodes)
                        model.YGlobal(nn) = rad * Math.Cos(initialAngle)
                        model.ZGlobal(nn) = rad * Math.Sin(initialAngle)

                    ' About Y, the angle is measured from +Z toward +X, with X deciding the
                    ' half-circle.
                    Case 2 'y
                        model.YGlobal(nn) = model.YGlobal(node)
                        Dim rad As Double = Math.Sqrt(model.ZGlobal(node) ^ 2 + model.XGlobal(node) ^ 2)
                        If NonZero(rad) Then
                            If model.XGlobal(node) > 0.0 Then
                                initialAngle = Acos(model.ZGlobal(node) / rad)
                            Else
                                initialAngle = 2.0 * PI - Acos(model.ZGlobal(node) / rad)
                            End If
                        End If
                        initialAngle += PI / 180.0 * (angleDegrees / (Prop.NumberOfNewNodes)) * (nn - model.NNGESGlobal + Prop.NumberOfNewNodes)
                        model.ZGlobal(nn) = rad * Math.Cos(initialAngle)
                        model.XGlobal(nn) = rad * Math.Sin(initialAngle)
                    ' About Z, the angle is measured from +X toward +Y, with Y deciding the
                    ' half-circle.
                    Case 3 'z
                        model.ZGlobal(nn) = model.ZGlobal(node)
                        Dim rad As Double = Math.Sqrt(model.XGlobal(node) ^ 2 + model.YGlobal(node) ^ 2)
                        If NonZero(rad) Then
                            If model.YGlobal(node) > 0.0 Then
                                initialAngle = Acos(model.XGlobal(node) / rad)
                            Else
                                initialAngle = 2.0 * PI - Acos(model.XGlobal(node) / rad)
                            End If
                        End If
                        initialAngle += PI / 180.0 * (angleDegrees / (Prop.NumberOfNewNodes)) * (nn - model.NNGESGlobal + Prop.NumberOfNewNodes)
                        model.XGlobal(nn) = rad * Math.Cos(initialAngle)
                        model.YGlobal(nn) = rad * Math.Sin(initialAngle)
                    ' The negative axes use the same angle measure but subtract the step, turning
                    ' the nodes the other way round the axis.
                    Case -1
                        model.XGlobal(nn) = model.XGlobal(node)
                        Dim rad As Double = Math.Sqrt(model.YGlobal(node) ^ 2 + model.ZGlobal(node) ^ 2)
                        If NonZero(rad) Then
                            If model.ZGlobal(node) > 0.0 Then
                                initialAngle = Acos(model.YGlobal(node) / rad)
                            Else
                                initialAngle = 2.0 * PI - Acos(model.YGlobal(node) / rad)
                            End If
                        End If
                        initialAngle -= PI / 180.0 * (angleDegrees / (Prop.NumberOfNewNodes)) * (nn - model.NNGESGlobal + Prop.NumberOfNewNodes)
                        model.YGlobal(nn) = rad * Math.Cos(initialAngle)
                        model.ZGlobal(nn) = rad * Math.Sin(initialAngle)

                    Case -2 'y
                        model.YGlobal(nn) = model.YGlobal(node)
                        Dim rad As Double = Math.Sqrt(model.ZGlobal(node) ^ 2 + model.XGlobal(node) ^ 2)
                        If NonZero(rad) Then
                            If model.XGlobal(node) > 0.0 Then
                                initialAngle = Acos(model.ZGlobal(node) / rad)
                            Else
                                initialAngle = 2.0 * PI - Acos(model.ZGlobal(node) / rad)
                            End If
                        End If
                        initialAngle -= PI / 180.0 * (angleDegrees / (Prop.NumberOfNewNodes)) * (nn - model.NNGESGlobal + Prop.NumberOfNewNodes)
                        model.ZGlobal(nn) = rad * Math.Cos(initialAngle)
                        model.XGlobal(nn) = rad * Math.Sin(initialAngle)
                    Case -3 'z
                        model.ZGlobal(nn) = model.ZGlobal(node)
                        Dim rad As Double = Math.Sqrt(model.XGlobal(node) ^ 2 + model.YGlobal(node) ^ 2)
                        If NonZero(rad) Then
                            If model.YGlobal(node) > 0.0 Then
                                initialAngle = Acos(model.XGlobal(node) / rad)
                            Else
                                initialAngle = 2.0 * PI - Acos(model.XGlobal(node) / rad)
                            End If
                        End If
                        initialAngle -= PI / 180.0 * (angleDegrees / (Prop.NumberOfNewNodes)) * (nn - model.NNGESGlobal + Prop.NumberOfNewNodes)
                        model.XGlobal(nn) = rad * Math.Cos(initialAngle)
                        model.YGlobal(nn) = rad * Math.Sin(initialAngle)
                End Select
            Next
        Next
        ExtrudeCreateElements(model, OriginatingFaces, nodesIDs, 0, NumberOfElements)
        ExtrudeDeleteOriginatingElements(model, OriginatingFaces)
        'Here we see if the last element connected to the last created node is a "closing" element
        'identified by the node which it is connected to in the original face 
        If angleDegrees = 360.0 Or angleDegrees = -360.0 Then 'might be closing
            ' Only an exact angle of 360 or -360 merges the sweep closed. The last new node of
            ' each run then coincides with its original node, so every element using it is
            ' repointed to the original node.
            For Each node As Integer In nodesIDs.Keys
                Dim Prop As OrigNodeProps = nodesIDs(node)
                Dim lastNode As Integer = Prop.FirstNewNode + Prop.NumberOfNewNodes - 1
                Dim elemID As Integer
                ' This loop ends only once repointing an element's node removes that element from
                ' ElementsConnectedToNode(lastNode).
                Do While model.ElementsConnectedToNode(lastNode).Count > 0
                    elemID = model.ElementsConnectedToNode(lastNode).Item(0)
                    For n As Integer = 1 To model.Element(elemID).EType
                        If model.ElementNode(elemID, n) = lastNode Then
                            model.ElementNode(elemID, n) = node
                        End If
                    Next
                Loop
            Next
            ' delete off any extra nodes introduced 
            Dim lastNodes As New List(Of Integer)
            ' The now-unused last nodes are collected, sorted, and reversed so they are deleted
            ' from the highest number down.
            For Each node As Integer In nodesIDs.Keys
                Dim Prop As OrigNodeProps = nodesIDs(node)
                lastNodes.Add(Prop.FirstNewNode + Prop.NumberOfNewNodes - 1)
            Next
            lastNodes.Sort()
            lastNodes.Reverse()
            For Each node As Integer In lastNodes
                model.DeleteNode(node)
            Next
        End If
    End Sub

    ''' <summary>
    ''' loftFaceNodeDifference pairs each selected node n with the existing node n +
    ''' loftFaceNodeDifference. The new elements run from the selected faces to those paired nodes.
    ''' </summary>
    Public Shared Sub Loft(ByVal model As ModelData, ByVal OriginatingFaces As ArrayList, ByVal NumberOfElements As Integer, ByVal loftFaceNodeDifference As Integer)
        ExtrudeRemoveUnusableFaces(model, OriginatingFaces, 0)
        Dim nodesIDs As Hashtable = ExtrudeFindNodesFromFaces(model, OriginatingFaces)
        Dim largestNode As Integer = 1
        Dim smallestNode As Integer = model.NNGESGlobal
        For Each node As Integer In nodesIDs.Keys
            largestNode = Math.Max(node, largestNode)
            smallestNode = Math.Min(node, smallestNode)
        Next
        ' Both bounds checks run before any node is created. A selection whose paired numbers fall
        ' outside 1 to NNGESGlobal shows a message and leaves without adding geometry.
        If largestNode + loftFaceNodeDifference > model.NNGESGlobal Then
            MsgBox("Error: Insufficient number of corresponding nodes. Every node in the selection must correspond with another node in the model.")
            Exit Sub
        End If
        If smallestNode + loftFaceNodeDifference < 1 Then
            MsgBox("Error: The specified node numbers aren't on two corresponding sets of faces.")
            Exit Sub
        End If
        Dim Oa As Integer
        Dim otherFaceNodeProp As New Dictionary(Of Integer, Integer)
        For Each node As Integer In nodesIDs.Keys
            Oa = node
            Dim Prop As OrigNodeProps = nodesIDs(node)
            ExtrudeCreateNodes(model, Prop, NumberOfElements)
            ' After creation, NNGESGlobal is this node's last new node. It is recorded as standing
            ' in for the paired node so the elements can be rewired to it later.
            otherFaceNodeProp(model.NNGESGlobal) = node + loftFaceNodeDifference
            For nn As Integer = model.NNGESGlobal - Prop.NumberOfNewNodes + 1 To model.NNGESGlobal
                ' fractionDistance runs from 1/NumberOfNewNodes up to exactly 1, so the last new
                ' node sits on the paired node. Example: with four new nodes the first is a
                ' quarter of the way across.
                Dim fractionDistance As Double = (nn - (model.NNGESGlobal - Prop.NumberOfNewNodes)) / Prop.NumberOfNewNodes
                model.XGlobal(nn) = (1 - fractionDistance) * model.XGlobal(Oa) + (fractionDistance) * model.XGlobal(Oa + loftFaceNodeDifference)
                model.YGlobal(nn) = (1 - fractionDistance) * model.YGlobal(Oa) + (fractionDistance) * model.YGlobal(Oa + loftFaceNodeDifference)
                model.ZGlobal(nn) = (1 - fractionDistance) * model.ZGlobal(Oa) + (fractionDistance) * model.ZGlobal(Oa + loftFaceNodeDifference)
            Next
        Next
        ' The element count before creation marks where the lofted elements begin. Only elements
        ' above NEStart are rewired below.
        Dim NEStart As Integer = model.NEGESGlobal

        ExtrudeCreateElements(model, OriginatingFaces, nodesIDs, 0, NumberOfElements)
        Dim nodeID As Integer
        ' Every reference to a recorded last node is swapped for its paired node, so the lofted
        ' elements attach directly to the existing second face.
        For e As Integer = NEStart + 1 To model.NEGESGlobal
            For N As Integer = 1 To model.Element(e).EType
                nodeID = model.ElementNode(e, N)
                If otherFaceNodeProp.ContainsKey(nodeID) Then
                    model.ElementNode(e, N) = otherFaceNodeProp(nodeID)
                End If
            Next
        Next
        ExtrudeDeleteOriginatingElements(model, OriginatingFaces)
        ' secondFaceNodes is used as a set of the paired node numbers. The stored value 0 is never
        ' read.
        Dim secondFaceNodes As New Dictionary(Of Integer, Integer)
        For Each val As Integer In otherFaceNodeProp.Values
            secondFaceNodes(val) = 0
        Next
        Dim deleteElement As Boolean
        Dim MakeHoleElements As New List(Of Integer)
        ' An element among the first NEStart whose every node is a paired node lies wholly on the
        ' second face. Those elements are collected and removed together.
        For e As Integer = 1 To NEStart
            deleteElement = False
            For N As Integer = 1 To model.Element(e).EType
                If Not (secondFaceNodes.ContainsKey(model.ElementNode(e, N))) Then
                    deleteElement = True
                End If
            Next
            If Not (deleteElement) Then
                MakeHoleElements.Add(e)
            End If
        Next
        model.DeleteElements(MakeHoleElements, False)
        ' Scanning downward deletes the recorded last nodes from the highest number first. After
        ' the rewiring above, the lofted elements no longer use these nodes.
        For n As Integer = model.NNGESGlobal To 1 Step -1
            If otherFaceNodeProp.ContainsKey(n) Then
                model.DeleteNode(n)
            End If
        Next
    End Sub

End Class
