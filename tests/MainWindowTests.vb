' The program keeps its state in shared fields (Project, UIState, WindowView) that every test's
' CommonCode.Init replaces, so test classes must not run side by side.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The main window as the user drives it: its menu and toolbar items are clicked and its panels
''' get mouse events, so each job runs through the window's own handlers.
''' </summary>
Public Class MainWindowTests
    Inherits TestBase
    Implements IDisposable

    Private ReadOnly Cube As String

    ''' <summary>
    ''' Starts the window as Main does, on an empty project, and opens the cube in it.
    ''' </summary>
    Public Sub New()
        Cube = WriteFile("cube.liml", CubeLiml)
        Window.NewProject()
        Window.Show()
        Window.OpenFile(Cube)
    End Sub

    Private Sub CloseWindow() Implements IDisposable.Dispose
        Window.Dispose()
        MyBase.Dispose()
    End Sub

    Private Sub Mouse(ByVal kind As String, ByVal button As System.Windows.Forms.MouseButtons, ByVal at As System.Drawing.Point)
        Dim raise = GetType(System.Windows.Forms.Control).GetMethod("On" & kind, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        raise.Invoke(Window.pnlRender, {New System.Windows.Forms.MouseEventArgs(button, 1, at.X, at.Y, 0)})
    End Sub

    Private Sub Drag(ByVal from As System.Drawing.Point, ByVal [to] As System.Drawing.Point)
        Mouse("MouseDown", System.Windows.Forms.MouseButtons.Left, from)
        Mouse("MouseMove", System.Windows.Forms.MouseButtons.Left, [to])
        Mouse("MouseUp", System.Windows.Forms.MouseButtons.Left, [to])
    End Sub

    ''' <summary>
    ''' Where a node of the cube shows on the render panel.
    ''' </summary>
    Private Function OnScreen(ByVal node As Integer) As System.Drawing.Point
        Dim model = Project.CurrentModel
        Dim x, y, z As Single
        Project.CurrentViewSettings.ProjectPoint(model(node), model.YGlobal(node), model.ZGlobal(node), x, y, z)
        Return New System.Drawing.Point(CInt(x), CInt(y))
    End Function

    <Fact>
    Public Sub OpenFileFillsTreeAndStatus()
        Assert.Equal(Path.GetFullPath(Cube), Project.SaveFileName)
        Assert.Equal("Analysis <Static 3D>", Window.tvManager.Nodes(0).Text)
        Assert.Equal("Component <1 elements>", Window.tvManager.Nodes(2).Nodes(0).Text)
        Assert.StartsWith("Elements:  1 ", Window.Status.Text)
        Assert.Equal("cube.liml - LISA", Window.Text)

        ' A Netgen volume file opens the same with Unix or Windows line ends.
        Dim vol = String.Join(vbLf, "mesh3d", "surfaceelements", "4", "1 1 1 0 3 1 3 2", "2 1 1 0 3 1 2 4", "3 1 1 0 3 2 3 4",
                              "4 1 1 0 3 1 4 3", "volumeelements", "1", "1 4 1 2 3 4", "points", "4", "0 0 0", "1 0 0", "0 1 0", "0 0 1", "")
        For Each lines In {vol, vol.Replace(vbLf, vbCrLf)}
            Window.OpenFile(WriteFile("tet.vol", lines))
            Assert.Equal(4, Project.MDLmodel.NNGESGlobal)
            Assert.Equal(1, Project.MDLmodel.NEGESGlobal)
            Assert.Equal(ShapeType.TET4, Project.MDLmodel.element(1).Shape)
        Next
    End Sub

    <Fact>
    Public Sub SaveWritesFileThatOpensAgain()
        Project.SaveForUndo()
        Project.MDLmodel.AddNode(5, 6, 7)
        Window.Speichern.PerformClick()
        Assert.False(Project.SaveChanges)

        Window.OpenFile(Cube)
        Assert.Equal(9, Project.MDLmodel.NNGESGlobal)
        Assert.Equal(7.0, Project.MDLmodel.ZGlobal(9))
    End Sub

    <Fact>
    Public Sub RecentFilesMenuListsLatestFirstAndReopens()
        Dim other = WriteFile("other.liml", CubeLiml)
        Window.OpenFile(other)
        Window.mnuFile.ShowDropDown()
        Window.mnuFile.HideDropDown()
        Assert.Equal(Path.GetFullPath(other), Path.GetFullPath(Window.mnuRecent1.Text))
        Assert.Equal(Path.GetFullPath(Cube), Path.GetFullPath(Window.mnuRecent2.Text))
        Assert.True(Window.mnuRecent2.Available)

        Window.mnuRecent2.PerformClick()
        Assert.Equal(Path.GetFullPath(Cube), Project.SaveFileName)
        Assert.Equal(Path.GetFullPath(Cube), Path.GetFullPath(GetSetting(THISAPP, ThisKey, "RecentFile1", "")))
    End Sub

    ''' <summary>
    ''' Choosing what to select converts the selection and starts rectangle picking, unless circle
    ''' picking is already on.
    ''' </summary>
    <Fact>
    Public Sub SelectionTypeSwitchesConvertAndKeepCirclePicking()
        Window.PanMouse.PerformClick()
        Window.btnSelectNodes.PerformClick()
        Assert.Equal(MouseModeType.SelectRectangle, UIState.MouseMode)
        Assert.True(Window.mnuSelectNodes.Checked)
        Drag(New System.Drawing.Point(1, 1), New System.Drawing.Point(Window.pnlRender.Width - 2, Window.pnlRender.Height - 2))
        Assert.Equal(8, Project.MDLmodel.SelectedNodes(False, False).Count)

        Window.mnuSelectElements.PerformClick()
        Assert.Equal(SelectionType.Elements, Project.MDLmodel.NamedSelections.CurrentType(Project.MDLmodel))
        Assert.True(Window.btnSelectElements.Checked)
        Assert.False(Window.btnSelectNodes.Checked)
        Assert.Equal(New List(Of Integer) From {1}, Project.MDLmodel.SelectedElements(False, False))

        Window.mnuSelectCircle.PerformClick()
        Window.btnSelectFaces.PerformClick()
        Assert.Equal(MouseModeType.SelectCircle, UIState.MouseMode)
        Assert.Equal(SelectionType.Faces, Project.MDLmodel.NamedSelections.CurrentType(Project.MDLmodel))
    End Sub

    <Fact>
    Public Sub PanDragMovesViewAndTapeMeasureGivesDistance()
        Window.PanMouse.PerformClick()
        Assert.True(Window.PanMouse.Checked)
        Dim before = OnScreen(1)
        Drag(New System.Drawing.Point(100, 100), New System.Drawing.Point(150, 120))
        Assert.Equal(New System.Drawing.Point(before.X + 50, before.Y + 20), OnScreen(1))

        Window.btnTapeMeasure.PerformClick()
        Drag(OnScreen(1), OnScreen(7))
        Assert.Equal(Math.Sqrt(6), UIState.NumberInFront, 5)
    End Sub

    <Fact>
    Public Sub UndoAndRedoSwapTheModel()
        Project.SaveForUndo()
        Project.MDLmodel.AddNode(5, 6, 7)
        Window.Undo.PerformClick()
        Assert.Equal(8, Project.MDLmodel.NNGESGlobal)
        Assert.StartsWith("Elements:  1     Nodes: 8", Window.Status.Text)
        Window.Redo.PerformClick()
        Assert.Equal(9, Project.MDLmodel.NNGESGlobal)
    End Sub

    ''' <summary>
    ''' Rebuilding the tree after the change must not activate the nodes it clears away: the solution
    ''' node among them would switch to post-processing, and collapsing would be stored.
    ''' </summary>
    <Fact>
    Public Sub MeshToolsMenuOffersToolsOfTheSelectionAndRunsThem()
        Dim names = Window.MeshToolsMenu(False, False, True).ConvertAll(Function(item) item.Text)
        Assert.Contains("Refine", names)
        Assert.Contains("Quick hex", names)
        Assert.DoesNotContain("Move", names)
        Assert.DoesNotContain("Change shape to", names)
        Assert.Contains("Move", Window.MeshToolsMenu(True, False, False).ConvertAll(Function(item) item.Text))

        Window.tvManager.SelectedNode = Window.tvManager.Nodes(0)
        Window.mnuSelectElements.PerformClick()
        Drag(New System.Drawing.Point(1, 1), New System.Drawing.Point(Window.pnlRender.Width - 2, Window.pnlRender.Height - 2))
        Window.MeshToolsMenu(False, False, True).Find(Function(item) item.Text = "Refine").PerformClick()
        Assert.Equal(8, Project.MDLmodel.NEGESGlobal)
        Assert.True(Project.SaveChanges)
        Assert.False(Project.IsPostPro)
        Assert.StartsWith("Elements:  8 ", Window.Status.Text)
        Assert.True(Window.tvManager.Nodes(2).IsExpanded)

        ' The selected hexahedra into tetrahedra.
        ClickAndDrive(Of frmChangeShape)(AddressOf Window.MeshToolsMenu(False, False, True).Find(Function(item) item.Text = "Change shapes").PerformClick,
                                         Sub(dialog)
                                             dialog.opt84.Checked = True
                                             dialog.Command1.PerformClick()
                                         End Sub)
        Assert.True(Project.MDLmodel.NEGESGlobal > 8)
        Assert.Equal(ShapeType.TET4, Project.MDLmodel.element(1).Shape)
    End Sub

    <Fact>
    Public Sub OpenCracksMenuTogglesAndExitButtonLeaves()
        Window.OpenCracksToolStripMenuItem.PerformClick()
        Assert.True(UIState.OpenCracks)
        Assert.False(Window.Elements.Enabled)
        Window.cmdExitOpenCracks.PerformClick()
        Assert.False(UIState.OpenCracks)
        Assert.True(Window.Elements.Enabled)
    End Sub

    <Fact>
    Public Sub AddNodeFormAddsTypedNode()
        Window.mnuAddNode.PerformClick()
        Dim form = Global.Lisa8.My.MyProject.Forms.frmSingN
        form.Text1.Text = "5" : form.Text2.Text = "6" : form.Text3.Text = "7"
        form.Command1.PerformClick()
        form.Close()
        Assert.Equal(9, Project.MDLmodel.NNGESGlobal)
        Assert.Equal(6.0, Project.MDLmodel.YGlobal(9))
    End Sub

    <Fact>
    Public Sub EquationCurveSpacesNodesEvenlyAlongTheCurve()
        ' y = x^2 from x = 0 to 2 in five elements of equal length, after the cube's eight nodes.
        ClickAndDrive(Of frmEquationCurve)(AddressOf Window.mnuEquationCurve.PerformClick,
                                           Sub(dialog)
                                               dialog.txtPmin.Text = "0" : dialog.txtPmax.Text = "2"
                                               dialog.txtXeqn.Text = "p" : dialog.txtYeqn.Text = "p^2" : dialog.txtZeqn.Text = "0"
                                               dialog.txtNumElem.Text = "5"
                                               dialog.optCurveLength.Checked = True
                                               dialog.cmdOK.PerformClick()
                                           End Sub)
        Dim model = Project.MDLmodel
        Assert.Equal(14, model.NNGESGlobal)
        ' The length along y = x^2 from 0 to x; the nodes are a fifth of the whole apart.
        Dim along As Func(Of Double, Double) = Function(x) x * Math.Sqrt(1 + 4 * x * x) / 2 + Math.Log(2 * x + Math.Sqrt(1 + 4 * x * x)) / 4
        For n = 9 To 14
            Assert.Equal(along(2) * (n - 9) / 5, along(model(n)), 0.01)
        Next
    End Sub
End Class
