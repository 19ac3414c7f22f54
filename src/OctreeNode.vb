' One cube of an octree that sorts geometric things by where their bounds touch space. TestAndAdd
' walks a thing down to every leaf whose cube it touches, so one thing can sit in several leaves.
' TrySplit then turns a crowded leaf into eight half-width children and hands its things down, so
' only leaves hold things. RayIntersection collects the things of every leaf whose cube the ray
' crosses, as candidates for finer tests. ToLimlFile writes each leaf cube into a project as an
' eight-node cube element.
Imports Microsoft.Xna.Framework

Friend Class OctreeNode

    ''' <summary>
    ''' Nothing while the node is a leaf; once split, it always holds eight children, laid out as
    ''' described in TrySplit.
    ''' </summary>
    Private Children() As OctreeNode
    Private Center As Vector3
    ''' <summary>
    ''' Full edge length of the cube, so each face lies Width / 2 from Center on its axis.
    ''' </summary>
    Private Width As Single
    ''' <summary>
    ''' Only leaves keep entries; TrySplit empties this list after handing its things to the
    ''' children.
    ''' </summary>
    Private Things As List(Of OctreeGeometricThing) = New List(Of OctreeGeometricThing)
    Private Depth As Integer

    ''' <summary>
    ''' A leaf splits only when it holds more than 30 things (31 or more) and its Depth is below 8.
    ''' With the root at depth 0, the deepest leaves are 1/256 of the root's width.
    ''' </summary>
    Const NodeCapacity As Integer = 30
    Const MaxDepth As Integer = 8


    ''' <summary>
    ''' Recurses into children and writes one cube element per leaf, so split nodes add nothing
    ''' themselves.
    ''' </summary>
    Public Sub ToLimlFile(ByVal treeProject As ProjectClass)
        If Children Is Nothing Then
            treeProject.MDLmodel.AddNode(Center.X - Width / 2, Center.Y - Width / 2, Center.Z + Width / 2)
            treeProject.MDLmodel.AddNode(Center.X + Width / 2, Center.Y - Width / 2, Center.Z + Width / 2)
            treeProject.MDLmodel.AddNode(Center.X + Width / 2, Center.Y - Width / 2, Center.Z - Width / 2)
            treeProject.MDLmodel.AddNode(Center.X - Width / 2, Center.Y - Width / 2, Center.Z - Width / 2)
            treeProject.MDLmodel.AddNode(Center.X - Width / 2, Center.Y + Width / 2, Center.Z + Width / 2)
            treeProject.MDLmodel.AddNode(Center.X + Width / 2, Center.Y + Width / 2, Center.Z + Width / 2)
            treeProject.MDLmodel.AddNode(Center.X + Width / 2, Center.Y + Width / 2, Center.Z - Width / 2)
            treeProject.MDLmodel.AddNode(Center.X - Width / 2, Center.Y + Width / 2, Center.Z - Width / 2)
            ' The element refers back to the eight nodes just added by offsets from NNGESGlobal,
            ' so the eight AddNode calls must come immediately before it and in this order: the
            ' four bottom corners, then the four top corners in the same winding.
            treeProject.MDLmodel.AddElement(ShapeType.Cube_8Nodes, treeProject.MDLmodel.NNGESGlobal - 7, treeProject.MDLmodel.NNGESGlobal - 6, treeProject.MDLmodel.NNGESGlobal - 5, treeProject.MDLmodel.NNGESGlobal - 4, treeProject.MDLmodel.NNGESGlobal - 3, treeProject.MDLmodel.NNGESGlobal - 2, treeProject.MDLmodel.NNGESGlobal - 1, treeProject.MDLmodel.NNGESGlobal - 0)
        Else
            For Each node In Children
                node.ToLimlFile(treeProject)
            Next
        End If
    End Sub

    Sub New(ByVal center As Vector3, ByVal width As Single, ByVal depth As Integer)
        Me.Center = center
        Me.Width = width
        Me.Depth = depth
    End Sub

    ''' <summary>
    ''' Returns True when the thing touches this cube, whether it lands here or in the children, and
    ''' otherwise the default False. A thing touching several children is added to each of them.
    ''' </summary>
    Public Function TestAndAdd(ByVal thing As OctreeGeometricThing) As Boolean
        If thing.ExistsInNode(Center, Width) Then
            If Children Is Nothing Then
                Things.Add(thing)
            Else
                For Each node In Children
                    node.TestAndAdd(thing)
                Next
            End If
            Return True
        End If

    End Function

    Public Sub TrySplit()
        If Things.Count > NodeCapacity And Depth < MaxDepth Then
            Dim sensiblySplittable As Boolean = False
            ' A split is made only if at least one thing's bounds lie fully inside a cube of twice
            ' this node's width about the same center.
            For Each thing In Things
                If thing.FullyWithinNode(Center, Width * 2) = True Then
                    sensiblySplittable = True
                    Exit For
                End If
            Next
            If sensiblySplittable Then
                ReDim Children(7)
                ' Children 0 to 3 lie on the -X side and 4 to 7 on +X; in each half the first two
                ' are -Y and the last two +Y; even indices are +Z, odd ones -Z. For center (0,0,0)
                ' and width 8, child 0 has center (-2,-2,2) and width 4, spanning x from -4 to 0.
                Children(0) = New OctreeNode(Vector3.Add(Center, New Vector3(-Width / 4, -Width / 4, Width / 4)), Width / 2, Depth + 1)
                Children(1) = New OctreeNode(Vector3.Add(Center, New Vector3(-Width / 4, -Width / 4, -Width / 4)), Width / 2, Depth + 1)
                Children(2) = New OctreeNode(Vector3.Add(Center, New Vector3(-Width / 4, Width / 4, Width / 4)), Width / 2, Depth + 1)
                Children(3) = New OctreeNode(Vector3.Add(Center, New Vector3(-Width / 4, Width / 4, -Width / 4)), Width / 2, Depth + 1)
                Children(4) = New OctreeNode(Vector3.Add(Center, New Vector3(Width / 4, -Width / 4, Width / 4)), Width / 2, Depth + 1)
                Children(5) = New OctreeNode(Vector3.Add(Center, New Vector3(Width / 4, -Width / 4, -Width / 4)), Width / 2, Depth + 1)
                Children(6) = New OctreeNode(Vector3.Add(Center, New Vector3(Width / 4, Width / 4, Width / 4)), Width / 2, Depth + 1)
                Children(7) = New OctreeNode(Vector3.Add(Center, New Vector3(Width / 4, Width / 4, -Width / 4)), Width / 2, Depth + 1)
                ' Each thing is retested against every child, so a thing that crosses the split
                ' planes is copied into every child it touches.
                For Each thing In Things
                    For Each node In Children
                        node.TestAndAdd(thing)
                    Next
                Next
                ' Clearing keeps the rule that things live only in leaves, which RayIntersection
                ' relies on when it reads Things only at leaves.
                Things.Clear()
                For Each node In Children
                    ' Recursion lets one call build several levels, until every leaf is at or
                    ' under capacity, at MaxDepth, or has no thing worth splitting for.
                    node.TrySplit()
                Next
            End If
        End If
    End Sub

    '''<summary>
    '''Ray versus AABB test based on ideas from Real Time Rendering's intersect chapter
    '''</summary>
    Public Function RayIntersection(ByVal origin As Vector3, ByVal direction As Vector3) As List(Of OctreeGeometricThing)
        ' Stays empty when the ray misses this cube.
        Dim result As New List(Of OctreeGeometricThing)

        Dim tmin, tmax As Single

        '==================================================================
        'First checks if the ray cuts through the AABB
        '==================================================================

        'Loop unrolled
        Dim temp1, temp2, txmin, txmax As Single
        ' Each axis gives the ray parameters where the ray meets the cube's two faces. The ray
        ' crosses the cube when the latest entry comes before the earliest exit. For origin
        ' (-5,0,0), direction (1,0.1,0.1), center (0,0,0) and width 2: x gives 4 and 6, y and z
        ' give -10 and 10, so tmin is 4 and tmax is 6, a hit.
        temp1 = (Center.X - Width / 2 - origin.X) / direction.X
        temp2 = (Center.X + Width / 2 - origin.X) / direction.X

        Dim tymin, tymax, temp3, temp4 As Single
        temp3 = (Center.Y - Width / 2 - origin.Y) / direction.Y
        temp4 = (Center.Y + Width / 2 - origin.Y) / direction.Y

        Dim tzmin, tzmax As Single
        Dim temp5, temp6 As Single
        temp5 = (Center.Z - Width / 2 - origin.Z) / direction.Z
        temp6 = (Center.Z + Width / 2 - origin.Z) / direction.Z

        txmin = Math.Min(temp1, temp2)
        txmax = Math.Max(temp1, temp2)
        tymin = Math.Min(temp3, temp4)
        tymax = Math.Max(temp3, temp4)
        tzmin = Math.Min(temp5, temp6)
        tzmax = Math.Max(temp5, temp6)
        tmin = Math.Max(Math.Max(txmin, tymin), tzmin)
        tmax = Math.Min(Math.Min(txmax, tymax), tzmax)

        ' The comparison is strict, so a ray that only grazes an edge (tmin = tmax) misses.
        If (tmin < tmax) AndAlso (tmax >= 0) Then
            If Not Children Is Nothing Then
                '==================================================================
                'If so, go through children until you reach the leaf nodes
                '==================================================================

                For Each node In Children
                    ' Child results are appended in child order; a thing stored in several hit
                    ' leaves appears once for each leaf.
                    result.AddRange(node.RayIntersection(origin, direction))
                Next
            Else
                '==================================================================
                'Once you reach the leaf nodes, add all the geometries in the 
                'leaf node to a list for ray-triangle intersection testing
                '==================================================================

                For Each thing In Things
                    result.Add(thing)
                Next
            End If
        End If
        Return result
    End Function
End Class
