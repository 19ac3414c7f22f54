''' <summary>
''' The manager tree's folders, CAD geometry, the VRML export and the time graph, reached
''' from the tree and from ProjectClass as the user reaches them.
''' </summary>
Public Class ModelTreeTests
    Inherits TestBase

    Private Shared Function Active(ByVal model As ModelData, ByVal flag As String) As Boolean
        Return CBool(GetType(ModelData).GetField(flag, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(model))
    End Function

    <Fact>
    Public Sub FoldersActivateAndGiveMenus()
        ' A transient thermal model has an Initial Conditions folder too.
        CommonCode.Project = New ProjectClass(WriteFile("mixed.liml", RenderingTests.MixedLiml.Replace("S30", "T31")))
        Dim model = CommonCode.Project.MDLmodel
        Dim folders = {"Components & Materials", "Named Selections", "Loads & Constraints", "Initial Conditions"}
        Dim firstItems = {"Add selected elements to new component", "New node selection", "New temperature", "New temperature"}
        Dim flags = {"ComponentsActive", "", "LoadsActive", "InitialConditionsActive"}
        For i As Integer = 0 To 3
            Dim folder = ManagerTree.Node(folders(i))
            folder.AfterSelect()
            Assert.Equal(firstItems(i), ManagerTree.Menu(folder).Items(0).Text)
            For Each flag In {"ComponentsActive", "NamedSelectionsActive", "LoadsActive", "LoadCasesActive", "InitialConditionsActive"}
                Assert.Equal(flag = flags(i), Active(model, flag))
            Next
        Next
        ' Nothing is selected, so there is nothing to make a component of.
        Assert.False(ManagerTree.MenuItem(ManagerTree.Node(folders(0)), firstItems(0)).Enabled)
    End Sub

    <Fact>
    Public Sub ImportsStepIntoGeometryFolder()
        CommonCode.Project = New ProjectClass(WriteFile("part.step", "ISO-10303-21;"))
        Dim cad = ManagerTree.Node("part.step")
        Assert.Same(ManagerTree.Node("Geometry"), cad.Parent)
        Dim items As New List(Of String)
        For Each item As System.Windows.Forms.ToolStripItem In ManagerTree.Menu(cad).Items
            items.Add(item.Text)
        Next
        Assert.Equal({"Mesh", "Mesher options", "New local refinement", "Delete"}, items)
        Assert.True(ManagerTree.MenuItem(cad, "Mesh").Font.Bold)

        ' Mesh_Click past the mesher: the mesh goes to a component linked to the geometry, and
        ' meshing again replaces it. Two of its face selections lie on the same CAD surface 5,
        ' which the import links to one selection.
        Dim mesh = New ProjectClass(WriteFile("mesh.liml", RenderingTests.MixedLiml.Replace("</liml8>",
            "<faceselection name=""Top"" geomsurfaceid=""5""><face eid=""1"" faceid=""2"" /></faceselection>" &
            "<faceselection name=""Upper"" geomsurfaceid=""5""><face eid=""2"" faceid=""4"" /></faceselection></liml8>"))).MDLmodel
        CommonCode.Project.MDLmodel.ImportCad(mesh, 1)
        CommonCode.Project.MDLmodel.ImportCad(mesh, 1)
        Assert.Equal(4, CommonCode.Project.MDLmodel.NEGESGlobal)
        Assert.Equal(12, CommonCode.Project.MDLmodel.NNGESGlobal)
        Assert.NotNull(ManagerTree.Node("Geometry_1 <4 elements linked>"))
        Assert.NotNull(ManagerTree.Node("Top <linked>"))

        ManagerTree.Click(cad, "Delete")
        Assert.Empty(ManagerTree.Node("Geometry").Nodes)
        Assert.Equal(0, CommonCode.Project.MDLmodel.NEGESGlobal)
    End Sub

    <Fact>
    Public Sub SavesVrml()
        CommonCode.Project = New ProjectClass(WriteFile("mixed.liml", RenderingTests.MixedLiml))
        Dim fileName = Path.Combine(Folder, "mixed.wrl")
        CommonCode.Project.SaveToFile(fileName)
        Dim text = File.ReadAllText(fileName)
        Assert.StartsWith("#VRML V2.0 utf8", text)
        ' A face set for each element but the beam, which is drawn as its mesh line only; the
        ' hexahedron's first face, and the beam's free end at (3, 0, 0).
        Assert.Equal(3, text.Split({"IndexedFaceSet"}, StringSplitOptions.None).Length - 1)
        Assert.Contains(" 0, 1, 2, 3, 0, -1", text)
        Assert.Contains(" 3  0  0", text)
        ' The mesh lines and the points each have their own shape, so no geometry holds two
        ' color fields.
        For Each block In text.Split({"geometry "}, StringSplitOptions.None).Skip(1)
            Assert.True(block.Split({"color Color"}, StringSplitOptions.None).Length <= 2, block)
        Next
    End Sub

    <Fact>
    Public Sub TimeGraphOfClickedNodeAfterTransientSolve()
        ' A steel block whose nodes 1 and 2 are held at 100 degrees for four steps of 0.5 s.
        Window.Show()
        SolveFromTree(WriteFile("transient.liml",
            "<liml8><analysis type=""T31"" timesteps=""4"" stepsize=""0.5"" />" &
            "<mat mid=""1"" name=""Steel""><mechanical type=""Isotropic"" density=""7800"" />" &
            "<thermal type=""Isotropic"" thermalconductivity=""50"" specificheat=""500"" /></mat>" & CubeNodes &
            "<nodetemperature nid=""1"" value=""100"" /><nodetemperature nid=""2"" value=""100"" />" &
            "<elset name=""Solid"" material=""Steel"">" & Hexahedron & "</elset></liml8>"))
        Assert.True(CommonCode.SolverSucceeded)
        ManagerTree.Node("Solution").AfterSelect()

        ' A click on node 7, as the render panel's MouseUp passes it on.
        Dim solution = CommonCode.Project.GPHModel
        Dim x, y, z As Single
        solution.DisplayInfo.ProjectPoint(1, 1, 2, x, y, z)
        solution.NamedSelections.ClickOnPoint(solution, x, y)
        Dim curve = Window.graphTime.GraphPane.CurveList(0)
        Assert.Equal("Temperature at node 7", curve.Label.Text)
        Assert.Equal(5, curve.Points.Count)
        Assert.Equal(2.0, curve.Points(4).X)
        Assert.True(curve.Points(4).Y > curve.Points(1).Y And curve.Points(1).Y > 0)
        ' With the node still selected, a result picked in the tree is plotted at it.
        ManagerTree.Node("Heat Flux X").AfterSelect()
        Assert.Equal("Heat Flux X at node 7", Window.graphTime.GraphPane.CurveList(0).Label.Text)
    End Sub

    <Fact>
    Public Sub GravityNodeDeletesTheLoad()
        CommonCode.Project = New ProjectClass(WriteFile("mixed.liml", RenderingTests.MixedLiml))
        CommonCode.Project.MDLmodel.NewGravity()
        ManagerTree.Click(ManagerTree.Node("Gravity"), "Delete")
        Assert.Null(CommonCode.Project.MDLmodel.Gravity)
        Assert.Null(ManagerTree.Node("Gravity"))
    End Sub

    <Fact>
    Public Sub CentrifugalNodeEditMarksTheModelChanged()
        CommonCode.Project = New ProjectClass(WriteFile("spin.liml", Bar(1, False, "S30", "", "<centrifugal><angularvelocity><z>2</z></angularvelocity></centrifugal>")))
        Try
            ClickAndDrive(Of frmCustomInputBox)(Sub() ManagerTree.Click(ManagerTree.Node("Centrifugal Force"), "Edit"), Sub(dialog) dialog.cmdOK.PerformClick())
        Finally
            ' A new input box raises Shown again for the tests that answer it there.
            Lisa8.My.MyProject.Forms.frmCustomInputBox = Nothing
        End Try
        Assert.True(CommonCode.Project.SaveChanges)
    End Sub
End Class
