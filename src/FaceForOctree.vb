Imports Microsoft.Xna.Framework

''' <summary>
''' Holds a copy of a face's vertices and a padded axis-aligned box around them. The octree
''' tests only the box, never the vertices.
''' </summary>
Friend Class FaceForOctree
    Implements OctreeGeometricThing

    Private _Vertices() As Direct3D.VertexPositionNormalColorTexture
    Private _FaceId As AFace

    ReadOnly Property Vertices() As Direct3D.VertexPositionNormalColorTexture()
        Get
            Return _Vertices
        End Get
    End Property

    ReadOnly Property FaceId() As AFace
        Get
            Return _FaceId
        End Get
    End Property

    Private AabbX1 As Single
    Private AabbX2 As Single
    Private AabbY1 As Single
    Private AabbY2 As Single
    Private AabbZ1 As Single
    Private AabbZ2 As Single

    ''' <summary>
    ''' vertexCount must not exceed the length of vertices. Only the first vertexCount entries
    ''' are copied.
    ''' </summary>
    Sub New(ByVal faceId As AFace, ByVal vertices() As Direct3D.VertexPositionNormalColorTexture, ByVal vertexCount As Integer)
        _FaceId = faceId
        '==================================================================
        'Since this geometry is static, now I can generate its Bounding Box
        'Later on in the real time sense it'd have to be in Update rather than
        'in the Constructor
        '==================================================================

        ReDim _Vertices(vertexCount - 1)

        Array.Copy(vertices, _Vertices, vertexCount)

        '==================================================================
        'Arbitrary values set so that they are assured to change when
        'the loop below is run
        '==================================================================

        AabbX1 = Single.MaxValue
        AabbY1 = Single.MaxValue
        AabbZ1 = Single.MaxValue
        AabbX2 = Single.MinValue
        AabbY2 = Single.MinValue
        AabbZ2 = Single.MinValue

        ' With vertexCount 0 this loop never runs. The box stays inverted, the padding turns
        ' it into +inf..-inf, and ExistsInNode rejects it in every cell.
        For Each vertexPositionNormalColorTexture In _Vertices
            With vertexPositionNormalColorTexture

                '==================================================================
                'Basically, go through each vertex of the Face and if the value of
                'the compoenent is bigger or smaller than the current values, set
                'the current values to the component values
                '==================================================================

                AabbX1 = Math.Min(AabbX1, .position.X)
                AabbY1 = Math.Min(AabbY1, .position.Y)
                AabbZ1 = Math.Min(AabbZ1, .position.Z)
                AabbX2 = Math.Max(AabbX2, .position.X)
                AabbY2 = Math.Max(AabbY2, .position.Y)
                AabbZ2 = Math.Max(AabbZ2, .position.Z)
            End With
        Next

        '==================================================================
        'Because 1) planar surfaces are often present in most geometries
        'which would create flat Axis-aligned bounding Boxes and
        '2)I just don't know how to create aabb for objects that are
        'just edges rather than solid models (all surfaces are necessarily planar)
        '3)surfaces without a thickness does not PhsyicallyExistInAabb
        'the following was put in for workaround. let me know if you have "correct"
        'solutions in mind.
        '==================================================================

        Dim minBoxSize As Single = Math.Max(Math.Max(AabbX2 - AabbX1, AabbY2 - AabbY1), AabbZ2 - AabbZ1)

        ' Each side grows by 1% of minBoxSize, which holds the largest extent. Example: a face
        ' spanning 10 by 4 in X and Y at constant Z grows 0.1 per side, so its Z extent
        ' becomes 0.2. If all vertices coincide the extent is 0 and the box stays a point.
        AabbX1 -= (minBoxSize * 0.01F)
        AabbY1 -= (minBoxSize * 0.01F)
        AabbZ1 -= (minBoxSize * 0.01F)
        AabbX2 += (minBoxSize * 0.01F)
        AabbY2 += (minBoxSize * 0.01F)
        AabbZ2 += (minBoxSize * 0.01F)

    End Sub

    ''' <summary>
    ''' Overlap test with closed bounds. A box that only touches the cell boundary counts as
    ''' inside, so a face on a shared boundary goes into both cells.
    ''' </summary>
    Public Function ExistsInNode(ByVal center As Vector3, ByVal width As Single) As Boolean Implements OctreeGeometricThing.ExistsInNode
        If (AabbX1 > center.X + width / 2) Then
            Return False
        End If
        If (AabbX2 < center.X - width / 2) Then
            Return False
        End If
        If (AabbY1 > center.Y + width / 2) Then
            Return False
        End If
        If (AabbY2 < center.Y - width / 2) Then
            Return False
        End If
        If (AabbZ1 > center.Z + width / 2) Then
            Return False
        End If
        If (AabbZ2 < center.Z - width / 2) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Containment test, also closed. A box lying exactly on the cell boundary counts as fully
    ''' within.
    ''' </summary>
    Public Function FullyWithinNode(ByVal center As Vector3, ByVal width As Single) As Boolean Implements OctreeGeometricThing.FullyWithinNode
        If (AabbX1 < center.X - width / 2) Then
            Return False
        End If
        If (AabbX2 > center.X + width / 2) Then
            Return False
        End If
        If (AabbY1 < center.Y - width / 2) Then
            Return False
        End If
        If (AabbY2 > center.Y + width / 2) Then
            Return False
        End If
        If (AabbZ1 < center.Z - width / 2) Then
            Return False
        End If
        If (AabbZ2 > center.Z + width / 2) Then
            Return False
        End If
        Return True
    End Function

    '''<summary>
    '''Ray aabb test based on ideas from Real Time Rendering's intersect chapter
    '''</summary>
    Public Function RayAabbIntersection(ByVal origin As Vector3, ByVal direction As Vector3) As Boolean
        Dim tmin, tmax As Single

        '==================================================================
        'Loop unrolled
        '==================================================================

        Dim temp1, temp2, txmin, txmax As Single
        ' Same slab test as OctreeNode.RayIntersection, but against the padded box. Zero
        ' direction components give infinities, or NaN when the origin sits on a box plane,
        ' which makes the result False.
        temp1 = (AabbX1 - origin.X) / direction.X
        temp2 = (AabbX2 - origin.X) / direction.X

        Dim tymin, tymax, temp3, temp4 As Single
        temp3 = (AabbY1 - origin.Y) / direction.Y
        temp4 = (AabbY2 - origin.Y) / direction.Y

        Dim tzmin, tzmax As Single
        Dim temp5, temp6 As Single
        temp5 = (AabbZ1 - origin.Z) / direction.Z
        temp6 = (AabbZ2 - origin.Z) / direction.Z

        txmin = Math.Min(temp1, temp2)
        txmax = Math.Max(temp1, temp2)
        tymin = Math.Min(temp3, temp4)

        tymax = Math.Max(temp3, temp4)
        tzmin = Math.Min(temp5, temp6)

        tzmax = Math.Max(temp5, temp6)
        tmin = Math.Max(Math.Max(txmin, tymin), tzmin)

        tmax = Math.Min(Math.Min(txmax, tymax), tzmax)

        '==================================================================
        'The check below works assuming origin is not within the box
        '==================================================================

        Return (tmin < tmax) AndAlso (tmax >= 0)
    End Function
End Class
