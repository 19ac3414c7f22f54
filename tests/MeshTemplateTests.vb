''' <summary>
''' The mesh tools that split or reorder elements by template, as the user reaches them: Elements >
''' Mesh tools in the main window, on the current selection of the model opened there.
''' </summary>
Public Class MeshTemplateTests
    Inherits TestBase
    Implements IDisposable

    Public Sub New()
        Window.NewProject()
        Window.Show()
    End Sub

    Private Sub CloseWindow() Implements IDisposable.Dispose
        Window.Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Opens in the window a model of nodes given as x, y, z triples and elements given as shape
    ''' name and nodes, and selects the listed nodes (all of them when none are listed).
    ''' </summary>
    Private Function Open(ByVal xyz As Double(), ByVal elements As String(), ParamArray ByVal selected As Integer()) As ModelData
        Dim text As New System.Text.StringBuilder("<liml8><analysis type=""S30"" />")
        For n = 1 To xyz.Length \ 3
            text.Append("<node nid=""" & n & """ x=""" & xyz(3 * n - 3) & """ y=""" & xyz(3 * n - 2) & """ z=""" & xyz(3 * n - 1) & """ />")
        Next
        text.Append("<elset>")
        For e = 1 To elements.Length
            Dim parts = elements(e - 1).Split(" "c)
            text.Append("<elem eid=""" & e & """ shape=""" & parts(0) & """ nodes=""" & String.Join(" ", parts.Skip(1)) & """ />")
        Next
        Window.OpenFile(WriteFile("model.liml", text.Append("</elset></liml8>").ToString))
        Dim model = Project.MDLmodel
        For n = 1 To model.NNGESGlobal
            model.NamedSelections(n) = selected.Length = 0 OrElse selected.Contains(n)
        Next
        Return model
    End Function

    ''' <summary>A grid of n by n unit squares in the XY plane, nodes numbered row by row.</summary>
    Private Function Grid(ByVal n As Integer, ParamArray ByVal marked As Integer()) As ModelData
        Dim xyz As New List(Of Double)
        Dim quads As New List(Of String)
        For j = 0 To n
            For i = 0 To n
                xyz.AddRange({i, j, 0})
                Dim c = j * (n + 1) + i + 1
                If i < n And j < n Then quads.Add("quad4 " & c & " " & c + 1 & " " & c + n + 2 & " " & c + n + 1)
            Next
        Next
        Return Open(xyz.ToArray, quads.ToArray, marked)
    End Function

    ''' <summary>Elements > Mesh tools > tool.</summary>
    Private Sub MeshTool(ByVal tool As String)
        Window.Elements.ShowDropDown()
        Dim item = Window.mnuMeshTools.DropDownItems.Cast(Of System.Windows.Forms.ToolStripItem).First(Function(i) i.Text = tool)
        Window.Elements.HideDropDown()
        item.PerformClick()
    End Sub

    ''' <summary>
    ''' Checks the mesh of the window's model: the element count, no two nodes in one place, every
    ''' element with a positive Jacobian at its centre, and the total area or volume.
    ''' </summary>
    Private Sub AssertMesh(ByVal count As Integer, ByVal measure As Double)
        Dim model = Project.MDLmodel
        Assert.Equal(count, model.NEGESGlobal)
        Dim places As New HashSet(Of String)
        For n = 1 To model.NNGESGlobal
            Assert.True(places.Add(Math.Round(model(n), 6) & " " & Math.Round(model.YGlobal(n), 6) & " " & Math.Round(model.ZGlobal(n), 6)), "duplicate node " & n)
        Next
        Dim total As Double
        For e = 1 To model.NEGESGlobal
            Dim el = model.Element(e)
            Assert.True(Jacobian(el) > 0, "element " & e & " inverted")
            total += If(el.IsVolume, el.Volume3D, el.Area2D)
        Next
        Assert.Equal(measure, total, 6)
    End Sub

    Private Shared Function Jacobian(ByVal el As ElementWrapper) As Double
        Dim r, s, t As Double
        For i = 1 To el.EType
            r += el.Node_R(i) / el.EType : s += el.Node_S(i) / el.EType : t += el.Node_T(i) / el.EType
        Next
        Dim NR(20), NS(20), NT(20), J(2, 2) As Double
        el.ShapeFunctionDerivatives(r, s, t, NR, NS, NT)
        For i = 1 To el.EType
            Dim xyz = {el.GetX(i), el.GetY(i), el.GetZ(i)}
            For c = 0 To 2
                J(0, c) += NR(i) * xyz(c) : J(1, c) += NS(i) * xyz(c) : J(2, c) += NT(i) * xyz(c)
            Next
        Next
        If Not el.IsVolume Then Return J(0, 0) * J(1, 1) - J(0, 1) * J(1, 0)
        Return J(0, 0) * (J(1, 1) * J(2, 2) - J(1, 2) * J(2, 1)) - J(0, 1) * (J(1, 0) * J(2, 2) - J(1, 2) * J(2, 0)) + J(0, 2) * (J(1, 0) * J(2, 1) - J(1, 1) * J(2, 0))
    End Function

    ''' <summary>
    ''' No node of the flat mesh lies inside an element's edge, so neighbours share every node on
    ''' the edge between them.
    ''' </summary>
    Private Sub AssertConforming()
        Dim model = Project.MDLmodel
        For e = 1 To model.NEGESGlobal
            Dim el = model.Element(e)
            For k = 1 To el.EType
                Dim a = el(k), b = el(k Mod el.EType + 1)
                For n = 1 To model.NNGESGlobal
                    Dim cross = (model(b) - model(a)) * (model.YGlobal(n) - model.YGlobal(a)) - (model.YGlobal(b) - model.YGlobal(a)) * (model(n) - model(a))
                    Dim along = ((model(n) - model(a)) * (model(b) - model(a)) + (model.YGlobal(n) - model.YGlobal(a)) * (model.YGlobal(b) - model.YGlobal(a))) / ((model(b) - model(a)) ^ 2 + (model.YGlobal(b) - model.YGlobal(a)) ^ 2)
                    Assert.False(Math.Abs(cross) < 0.000001 And along > 0.000001 And along < 0.999999, "node " & n & " hangs on element " & e)
                Next
            Next
        Next
    End Sub

    <Fact>
    Public Sub RefineSplitsQuadsTrianglesHexahedraAndTetrahedra()
        Dim square = {0.0, 0, 0, 1, 0, 0, 1, 1, 0, 0, 1, 0, 2, 0, 0, 2, 1, 0}
        Dim cube = square.Concat({0.0, 0, 1, 1, 0, 1, 1, 1, 1, 0, 1, 1, 2, 0, 1, 2, 1, 1}).ToArray
        Dim cases = {({"quad4 1 2 3 4", "quad4 2 5 6 3"}, square, 8, 2.0),
                     ({"tri3 1 2 3", "tri3 2 5 3"}, square, 8, 1.0),
                     ({"hex8 1 2 3 4 7 8 9 10", "hex8 2 5 6 3 8 11 12 9"}, cube, 16, 2.0),
                     ({"tet4 1 2 3 7", "tet4 2 5 3 8"}, cube, 16, 1 / 3)}
        For Each c In cases
            ' Two elements sharing an edge or face, each split in 4 or 8.
            Open(c.Item2, c.Item1)
            ' All nodes are selected, so switching the selection to elements selects both.
            Window.mnuSelectElements.PerformClick()
            MeshTool("Refine")
            AssertMesh(c.Item3, c.Item4)
        Next
    End Sub

    <Fact>
    Public Sub TwoToOneAndThreeToOneTransitionsAroundMarkedNodes()
        ' Corners 6 and 7 of a 3 by 3 patch: at 2:1 the two quads holding both split in 4 and the
        ' four holding one split in 3; at 3:1 they split in 8 and 5.
        For Each c In {("Refine 2:1 at nodes", 23), ("Refine 3:1 at nodes", 39)}
            Grid(3, 6, 7)
            MeshTool(c.Item1)
            AssertMesh(c.Item2, 9)
            AssertConforming()
        Next
    End Sub

    <Fact>
    Public Sub MirrorInvertsFlatAndSolidElements()
        Dim cube = {0.0, 0, 0, 1, 0, 0, 1, 1, 0, 0, 1, 0, 0, 0, 1, 1, 0, 1, 1, 1, 1, 0, 1, 1, 2, 0, 0, 2, 1, 0}
        Open(cube, {"hex8 1 2 3 4 5 6 7 8", "tri3 2 9 3", "quad4 2 9 10 3"})
        ' Mirroring turns every element inside out, and the invert templates turn each back.
        ' The dialog asks for the plane's normal; X is its default.
        Dim answer As EventHandler = Sub(s, e) Lisa8.My.MyProject.Forms.frmCustomInputBox.cmdOK.PerformClick()
        AddHandler Lisa8.My.MyProject.Forms.frmCustomInputBox.Shown, answer
        Try
            MeshTool("Mirror about plane")
        Finally
            RemoveHandler Lisa8.My.MyProject.Forms.frmCustomInputBox.Shown, answer
        End Try
        Assert.Equal(-2.0, Project.MDLmodel(9))
        AssertMesh(3, 2.5)
    End Sub

    <Fact>
    Public Sub TemplatesMenuBuildsOneShellAndPlatesByTickedQuadrant()
        ' Each template's dialog is accepted with the values it offers: the sphere with all four
        ' quadrant boxes ticked, which it does not read, and the plate with two of them.
        For Each c In {(Window.mnuSphere, 96, True), (Window.mnuCircularPlate, 96, False)}
            CommonCode.Project = New ProjectClass
            Window.NewProject()
            Lisa8.My.MyProject.Forms.frmComp.Chk180270DEG.Checked = c.Item3
            Lisa8.My.MyProject.Forms.frmComp.Chk270360DEG.Checked = c.Item3
            ClickAndDrive(Of frmComp)(AddressOf c.Item1.PerformClick, Sub(dialog) dialog.Command1.PerformClick())
            Dim model = Project.MDLmodel
            Assert.Equal(c.Item2, model.NEGESGlobal)
            Dim elements As New HashSet(Of String)
            For e = 1 To model.NEGESGlobal
                Assert.True(elements.Add(String.Join(" ", Enumerable.Range(1, 4).Select(Function(k) model.Element(e)(k)).OrderBy(Function(n) n))), "duplicate element " & e)
            Next
            ' The new elements, all of the model's, are the project's current selection.
            Assert.Equal(Enumerable.Range(1, c.Item2), model.SelectedElements(False, False).OrderBy(Function(e) e))
        Next
    End Sub

    <Fact>
    Public Sub CylinderNozzleTemplateAsksToCheckABlankField()
        ' With the shell diameter blank, the dialog says to check the input and builds nothing;
        ' with its value back, it builds the merged mesh and closes.
        Dim boxes As Integer = 0
        Dim closer As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler closer.Tick, Sub(s, e)
                                    For Each box In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToList
                                        boxes += 1
                                        box.Close()
                                    Next
                                End Sub
        Dim elementsAfterBlank As Integer = -1
        closer.Start()
        Try
            ClickAndDrive(Of frmCyNoz)(AddressOf Window.mnuCylinderNozzle.PerformClick,
                                       Sub(dialog)
                                           Dim diameter = dialog.Text2.Text
                                           dialog.Text2.Text = ""
                                           dialog.Command2.PerformClick()
                                           elementsAfterBlank = Project.MDLmodel.NEGESGlobal
                                           dialog.Text2.Text = diameter
                                           dialog.Command2.PerformClick()
                                       End Sub)
        Finally
            closer.Dispose()
        End Try
        Assert.Equal(1, boxes)
        Assert.Equal(0, elementsAfterBlank)
        Assert.True(Project.MDLmodel.NEGESGlobal > 0)
    End Sub
End Class
