Public Class ProjectFileTests
    Inherits TestBase

    <Fact>
    Public Sub OpensSavesAndReopensLiml()
        Dim project As New ProjectClass(WriteFile("cube.liml", CubeLiml))
        Assert.Equal(8, project.MDLmodel.NNGESGlobal)
        Assert.Equal(1, project.MDLmodel.NEGESGlobal)

        Dim saved = Path.Combine(Folder, "saved.liml")
        project.SaveToFile(saved)
        Assert.False(project.SaveChanges)

        Dim reopened As New ProjectClass(saved)
        Assert.Equal(ShapeType.HEX8, reopened.MDLmodel.element(1).Shape)
        Assert.Equal(2.0, reopened.MDLmodel.ZGlobal(7))
        Assert.Equal(1.0, reopened.MDLmodel.XGlobal(7))
        Assert.Equal(reopened.MDLmodel.AnalysisType, ModelDataBase.AnalysisTypeType.Static3D)
    End Sub

    <Fact>
    Public Sub ReadsAsciiStl()
        Dim facet = "facet normal 0 0 1" & vbLf & " outer loop" & vbLf &
            "  vertex 0 0 0" & vbLf & "  vertex 2 0 0" & vbLf & "  vertex 0 3 0" & vbLf &
            " endloop" & vbLf & "endfacet" & vbLf
        Dim project As New ProjectClass(WriteFile("tri.stl", "solid t" & vbLf & facet & facet & "endsolid t" & vbLf))
        Assert.Equal(2, project.MDLmodel.NEGESGlobal)
        Assert.Equal(ShapeType.TRI3, project.MDLmodel.element(1).Shape)
        Assert.Equal(3.0, project.MDLmodel.YGlobal(project.MDLmodel.element(1)(3)))
    End Sub
End Class
