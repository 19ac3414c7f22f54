''' <summary>
''' Builds model files in the test's own folder (LIML, ASCII STL, binary STL and a command file
''' using a cylindrical system), opens each through the ProjectClass constructor and checks node and
''' element counts, shapes and coordinates in MDLmodel. The LIML test also covers saving. A good
''' save clears SaveChanges. After SaveForUndo marks an edit, a save that throws keeps the flag and
''' the old SaveFileName. The saved file then reopens with the same geometry.
''' </summary>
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

        ' After an edit, a save that cannot be written (its folder does not exist) leaves the
        ' project unsaved and under its old name.
        project.SaveForUndo()
        Assert.Throws(Of DirectoryNotFoundException)(Sub() project.SaveToFile(Path.Combine(Folder, "missing", "lost.liml")))
        Assert.True(project.SaveChanges)
        Assert.Equal(saved, project.SaveFileName)

        Dim reopened As New ProjectClass(saved)
        Assert.Equal(ShapeType.HEX8, reopened.MDLmodel.element(1).Shape)
        ' Node 7 of CubeLiml lies at (1, 1, 2).
        Assert.Equal(2.0, reopened.MDLmodel.ZGlobal(7))
        Assert.Equal(1.0, reopened.MDLmodel.XGlobal(7))
        Assert.Equal(reopened.MDLmodel.AnalysisType, ModelDataBase.AnalysisTypeType.Static3D)
    End Sub

    <Fact>
    Public Sub ReadsAsciiStl()
        Dim facet = "facet normal 0 0 1" & vbLf & " outer loop" & vbLf &
            "  vertex 0 0 0" & vbLf & "  vertex 2 0 0" & vbLf & "  vertex 0 3 0" & vbLf &
            " endloop" & vbLf & "endfacet" & vbLf
        ' The same facet is written twice, so two triangles are expected.
        Dim project As New ProjectClass(WriteFile("tri.stl", "solid t" & vbLf & facet & facet & "endsolid t" & vbLf))
        Assert.Equal(2, project.MDLmodel.NEGESGlobal)
        Assert.Equal(ShapeType.TRI3, project.MDLmodel.element(1).Shape)
        ' The third vertex of the first facet is (0, 3, 0).
        Assert.Equal(3.0, project.MDLmodel.YGlobal(project.MDLmodel.element(1)(3)))
    End Sub

    <Fact>
    Public Sub ReadsBinaryStlWithColouredFacets()
        ' Two 50-byte facet records whose attribute words hold a colour, &H7C00; the second
        ' facet's vertices are (2, 0, 0), (2, 3, 0) and (0, 3, 0).
        Dim fileName = Path.Combine(Folder, "colour.stl")
        Using writer As New BinaryWriter(File.Create(fileName))
            ' Layout is an 80-byte header, then a 32-bit facet count.
            writer.Write(New Byte(79) {})
            writer.Write(2UI)
            ' Each record holds 12 singles (normal, then three vertices) followed by the 16-bit
            ' attribute word.
            For Each facet In {New Single() {0, 0, 1, 0, 0, 0, 2, 0, 0, 0, 3, 0}, New Single() {0, 0, 1, 2, 0, 0, 2, 3, 0, 0, 3, 0}}
                For Each value In facet : writer.Write(value) : Next
                writer.Write(CUShort(&H7C00))
            Next
        End Using
        Dim project As New ProjectClass(fileName)
        Assert.Equal(2, project.MDLmodel.NEGESGlobal)
        ' Six nodes means three per facet, even though the two facets share two corner positions.
        Assert.Equal(6, project.MDLmodel.NNGESGlobal)
        ' The second vertex of the second facet is (2, 3, 0).
        Assert.Equal(2.0, project.MDLmodel.XGlobal(project.MDLmodel.element(2)(2)))
        Assert.Equal(3.0, project.MDLmodel.YGlobal(project.MDLmodel.element(2)(2)))
    End Sub

    <Fact>
    Public Sub ReadsCosmosCylindricalNodes()
        ' With a cylindrical system active, a node at radius 10 and angle 30 degrees lies at
        ' x = 10 cos 30 = 8.660254, y = 10 sin 30 = 5.
        Dim project As New ProjectClass(WriteFile("ring.cos", "ACTSET,CS,1" & vbCrLf & "ND,1,10,30,2" & vbCrLf))
        Assert.Equal(1, project.MDLmodel.NNGESGlobal)
        Assert.Equal(8.660254, project.MDLmodel.XGlobal(1), 6)
        Assert.Equal(5.0, project.MDLmodel.YGlobal(1), 6)
        ' The third value, z, is taken as given.
        Assert.Equal(2.0, project.MDLmodel.ZGlobal(1))
    End Sub
End Class
