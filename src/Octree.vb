Imports Microsoft.Xna.Framework

Friend Class Octree

    Private Root As OctreeNode

    'Set width a bit larger to eliminate z-fighting
    Sub New(ByVal center As Vector3, ByVal width As Single)
        ' Example: width 100 gives a root cell of 101.23, which is 1.23% larger.
        Root = New OctreeNode(center, CSng(width * 1.0123), 0)
    End Sub


    Public Sub TestAndAdd(ByVal thing As OctreeGeometricThing)
        Root.TestAndAdd(thing)
    End Sub

    ''' <summary>
    ''' Call this after every TestAndAdd. Once the root has children, things added later go to
    ''' the children they touch.
    ''' </summary>
    Public Sub TrySplit()
        Root.TrySplit()
    End Sub

    ''' <summary>
    ''' This returns candidates only. A thing stored in several leaves appears once per leaf.
    ''' </summary>
    Public Function RayIntersection(ByVal origin As Vector3, ByVal direction As Vector3) As List(Of OctreeGeometricThing)
        Dim temp As List(Of OctreeGeometricThing) = Root.RayIntersection(origin, direction)
        Return temp
    End Function

    Public Sub ToLimlFile(ByVal filename As String)
        Dim treeProject As New ProjectClass
        Root.ToLimlFile(treeProject)
        treeProject.SaveLimlFile(filename, LimlFormatVersion.v8)
    End Sub
End Class
