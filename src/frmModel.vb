''' <summary>
''' The main window: manager tree, 3-D render panel, time graph, menus and toolbars. Its controls
''' are checked and enabled by ProjectClass, ViewSettings and NamedSelectionCollection when they
''' render; the handlers here only change the project and call WindowView.RefreshAll.
''' </summary>
Partial Class frmModel
    ''' <summary>
    ''' Shape that frmSingE selects when it opens; frmSingE stores the user's last choice here.
    ''' </summary>
    Public DefaultShape As ShapeType

    Private Const ModelFilter As String = "All supported files|*.liml;*.stl;*.cos;*.vol;*.msh;*.step;*.stp;*.iges;*.igs" _
        & "|LISA files|*.liml|STL files|*.stl|COSMOS files|*.cos|Netgen volume files|*.vol|Gmsh files|*.msh" _
        & "|STEP/IGES geometry|*.step;*.stp;*.iges;*.igs"

#Region "Project"
    ''' <summary>
    ''' Sets the window going for the project in CommonCode.Project, which the caller has already
    ''' set: clears the time graph, takes the panel size and fits the model in view.
    ''' </summary>
    Public Sub NewProject()
        WindowView.InitializeGraph()
        ' A menu without items would not open, so the loads menus are filled here and on opening.
        Laden_DropDownOpening(Laden, Nothing)
        Laden_DropDownOpening(BtnLoad, Nothing)
        ' The first refresh takes the panel size that the fit divides by.
        WindowView.RefreshAll()
        Fit_Click(Nothing, Nothing)
    End Sub

    Public Sub OpenFile(ByVal FileName As String)
        ' The project is replaced only after the file has been read without an exception.
        Project = New ProjectClass(FileName)
        UpdateFileMenu(FileName)
        NewProject()
    End Sub

    Public Sub SavePicture(ByVal FileName As String)
        WindowView.RenderToFile(FileName)
    End Sub

    Public Function PickNode(ByVal X As Single, ByVal Y As Single) As Integer
        Return Project.CurrentModel.PickNodeByPoint(X, Y)
    End Function

    Private Sub frmModel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The XNA device draws into the render panel.
        GraphicsWindow = pnlRender.Handle
    End Sub

    Private Sub frmModel_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If Not Project.PromptSaveChanges() Then e.Cancel = True
    End Sub
#End Region

#Region "File menu"
    Private Sub mnuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNew.Click
        If Project.PromptSaveChanges() Then
            Project = New ProjectClass
            NewProject()
        End If
    End Sub

    Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpen.Click
        If Not Project.PromptSaveChanges() Then Exit Sub
        CommonDialog1Open.Filter = ModelFilter
        If CommonDialog1Open.ShowDialog() = DialogResult.OK Then OpenFile(CommonDialog1Open.FileName)
    End Sub

    Private Sub mnuImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuImport.Click
        CommonDialog1Open.Filter = ModelFilter
        If CommonDialog1Open.ShowDialog() = DialogResult.OK Then
            Dim incoming As New ProjectClass(CommonDialog1Open.FileName)
            Project.SaveForUndo()
            Project.MergeFrom(incoming)
            WindowView.RefreshAll()
        End If
    End Sub

    Private Sub mnuAddPicture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddPicture.Click
        CommonDialog1Open.Filter = "Pictures|*.bmp;*.png;*.jpg;*.jpeg;*.gif"
        If CommonDialog1Open.ShowDialog() = DialogResult.OK Then
            Project.AddBackgroundPicture(CommonDialog1Open.FileName)
            WindowView.RefreshAll()
        End If
    End Sub

    ''' <summary>
    ''' Saves to the project's .liml file, or asks for a name when there is none. A successful
    ''' save leaves Project.SaveChanges False, which PromptSaveChanges relies on.
    ''' </summary>
    Public Sub Speichern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Speichern.Click
        If Project.SaveFileName <> "" AndAlso Project.SaveFileName.ToLower.EndsWith(".liml") Then
            Project.SaveToFile(Project.SaveFileName, False, LimlFormatVersion.v8)
        Else
            mnuSaveAs_Click(sender, e)
        End If
    End Sub

    Private Sub mnuSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveAs.Click
        If CommonDialog1Save.ShowDialog() = DialogResult.OK Then
            ' Filter 2 is the version 7 format and filter 3 ASCII STL; see the designer filter.
            Dim version As LimlFormatVersion = LimlFormatVersion.v8
            If CommonDialog1Save.FilterIndex = 2 Then version = LimlFormatVersion.v7
            Project.SaveToFile(CommonDialog1Save.FileName, CommonDialog1Save.FilterIndex = 3, version)
            If Project.SaveFileName = CommonDialog1Save.FileName Then UpdateFileMenu(CommonDialog1Save.FileName)
            WindowView.RefreshAll()
        End If
    End Sub

    Private Sub mnuFile_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFile.DropDownOpening
        ' The four recent files come from the settings that UpdateFileMenu writes.
        Dim recent() As ToolStripMenuItem = {mnuRecent1, mnuRecent2, mnuRecent3, mnuRecent4}
        For i As Integer = 0 To 3
            recent(i).Text = GetSetting(THISAPP, ThisKey, "RecentFile" & (i + 1), "")
            recent(i).Visible = recent(i).Text <> ""
        Next
    End Sub

    Private Sub mnuRecent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRecent1.Click, mnuRecent2.Click, mnuRecent3.Click, mnuRecent4.Click
        If Project.PromptSaveChanges() Then OpenFile(CType(sender, ToolStripItem).Text)
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Close()
    End Sub
#End Region

#Region "Edit and view menus"
    Private Sub Undo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Undo.Click, Redo.Click
        Dim changed As Boolean
        If sender Is Undo Then changed = Project.Undo() Else changed = Project.Redo()
        If changed Then
            ' The model object was swapped, so the view and tree are rebuilt from it.
            Project.ViewChanges.HeavyGraphics = True
            Project.ViewChanges.Manager = True
            WindowView.RefreshAll()
        End If
    End Sub

    Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        Project.MDLmodel.DeleteSelectedThings_Click()
    End Sub

    Public Sub Fit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Fit.Click
        Project.CurrentModel.FindFittedSize()
        WindowView.RefreshAll()
    End Sub

    Private Sub ViewToggle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnWireFrame.Click, BtnHiddenLine.Click, btnThickShells.Click, BtnShowElementNumbers.Click, btnElementAxes.Click, btnShowLoads.Click, btnDefUnDef.Click, btnVectorArrows.Click
        With Project.CurrentViewSettings
            If sender Is BtnWireFrame Then .WireFrame = Not .WireFrame
            If sender Is BtnHiddenLine Then .HiddenLine = Not .HiddenLine
            If sender Is btnThickShells Then .ThickShells = Not .ThickShells
            If sender Is BtnShowElementNumbers Then .ShowElementNumbers = Not .ShowElementNumbers
            If sender Is btnElementAxes Then .OrientationVectors = Not .OrientationVectors
            If sender Is btnShowLoads Then .ShowLoads = Not .ShowLoads
            If sender Is btnDefUnDef Then .DefUnDef = Not .DefUnDef
            If sender Is btnVectorArrows Then .VectorField = Not .VectorField
        End With
        WindowView.RefreshAll()
    End Sub

    Private Sub MouseMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PanMouse.Click, RotateMouse.Click, ZoomWind.Click, mnuSelectRectangle.Click, mnuSelectCircle.Click, mnuTapeMeasure.Click, btnTapeMeasure.Click
        ' Setting the mode refreshes the view and the checked items.
        If sender Is PanMouse Then UIState.MouseMode = MouseModeType.Pan
        If sender Is RotateMouse Then UIState.MouseMode = MouseModeType.Rotate
        If sender Is ZoomWind Then UIState.MouseMode = MouseModeType.Zoom
        If sender Is mnuSelectRectangle Then UIState.MouseMode = MouseModeType.SelectRectangle
        If sender Is mnuSelectCircle Then UIState.MouseMode = MouseModeType.SelectCircle
        If sender Is mnuTapeMeasure Or sender Is btnTapeMeasure Then UIState.MouseMode = MouseModeType.TapeMeasure
    End Sub

    Private Sub SelectType_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectNodes.Click, btnSelectFaces.Click, btnSelectElements.Click, mnuSelectNodes.Click, mnuSelectFaces.Click, mnuSelectElements.Click
        Dim selType As SelectionType = SelectionType.Elements
        If sender Is btnSelectNodes Or sender Is mnuSelectNodes Then selType = SelectionType.Nodes
        If sender Is btnSelectFaces Or sender Is mnuSelectFaces Then selType = SelectionType.Faces
        Project.CurrentModel.NamedSelections.CurrentType(Project.CurrentModel) = selType
        UIState.SelectRectangleOrCircle()
    End Sub

    Private Sub mnuBackgroundColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBackgroundColor.Click
        ' Pre- and post-processing each keep their own background colour.
        If CommonDialog1Color.ShowDialog() = DialogResult.OK Then
            If Project.IsPostPro Then
                My.Settings.BackgroundColorSolution = CommonDialog1Color.Color
            Else
                My.Settings.BackgroundColor = CommonDialog1Color.Color
            End If
            My.Settings.Save()
            Project.ViewChanges.LightGraphics = True
            WindowView.RefreshAll()
        End If
    End Sub
#End Region

#Region "Elements, loads, templates, results and tools"
    Private Sub mnuAddNode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddNode.Click
        frmSingN.Owner = Me
        frmSingN.Show()
    End Sub

    Private Sub mnuAddElement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddElement.Click
        ' frmSingE sets the AddElement mouse mode, in which clicks on the panel feed it nodes.
        frmSingE.Owner = Me
        frmSingE.Show()
    End Sub

    Private Sub mnuElementList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuElementList.Click
        ' A new form each time, because its Load reads the model.
        Using list As New frmElementList
        list.SetupForm(Project.MDLmodel)
        list.ShowDialog()
        End Using
        WindowView.RefreshAll()
    End Sub

    Private Sub mnuEquationCurve_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEquationCurve.Click
        Project.SaveForUndo()
        frmEquationCurve.ShowDialog()
        WindowView.RefreshAll()
    End Sub

    Private Sub OpenCracks_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenCracksToolStripMenuItem.Click, cmdExitOpenCracks.Click
        UIState.OpenCracks = sender Is OpenCracksToolStripMenuItem And Not UIState.OpenCracks
        WindowView.RefreshAll()
    End Sub

    Private Sub Elements_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles Elements.DropDownOpening
        Dim selType As SelectionType = Project.MDLmodel.NamedSelections.CurrentType(Project.MDLmodel)
        mnuMeshTools.DropDownItems.Clear()
        mnuMeshTools.DropDownItems.AddRange(MeshToolsMenu(selType = SelectionType.Nodes, selType = SelectionType.Faces, selType = SelectionType.Elements).ToArray)
    End Sub

    Private Sub Laden_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles Laden.DropDownOpening, BtnLoad.DropDownOpening
        ' The loads that fit the analysis type and current selection, as in the selection menus.
        Dim menu As ToolStripDropDownItem = sender
        menu.DropDownItems.Clear()
        menu.DropDownItems.AddRange(Project.MDLmodel.LoadsAndConstraintsMenu(False).ToArray)
    End Sub

    Private Sub Template_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSphere.Click, mnuSemiEllipsoid.Click, mnuTorisphere.Click, mnuCircularPlate.Click, mnuPlateWithCircHole.Click, mnuPlateWithOctaHole.Click, mnuPlateWithQuadHole.Click, mnuOctagon.Click
        ' frmComp builds the template its caption names; the Tag holds that name. It is given the
        ' values that SingleComps_F reads for that template, in that order, and its picture; only
        ' the plates and the octagon are built by quadrant.
        Project.SaveForUndo()
        With frmComp
            .Text = CType(sender, ToolStripItem).Tag
            .framePositions.Visible = Not {"Sphere", "Semi Ellipsoid", "Torisphere"}.Contains(.Text)
            .chkConcentric.Visible = .Text = "CircularPlate"
            Select Case .Text
                Case "Sphere"
                    .LblParam.Text = "Inner radius, radius, divisions"
                    .txtParam.Text = "20,54,8"
                    .Picture1.Image = .ImageSphere.Image
                Case "Semi Ellipsoid", "Torisphere"
                    .LblParam.Text = "Inner radius, radius, thickness, divisions"
                    .txtParam.Text = "10,50,10,8"
                    .Picture1.Image = .ImagePolyshell.Image
                Case "CircularPlate"
                    .LblParam.Text = "Radius"
                    .txtParam.Text = "40"
                    .Picture1.Image = .ImageCircularPlate.Image
                Case "Octagon"
                    .LblParam.Text = "Width"
                    .txtParam.Text = "40"
                    .Picture1.Image = .ImageOctagon.Image
                Case "PlateWithCircHole"
                    .LblParam.Text = "Width, hole radius"
                    .txtParam.Text = "40,10"
                    .Picture1.Image = .ImageBox.Image
                Case Else
                    .LblParam.Text = "Width, hole width"
                    .txtParam.Text = "40,20"
                    .Picture1.Image = .ImageBox.Image
            End Select
            .ShowDialog()
        End With
    End Sub

    Private Sub mnuCylinderNozzle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCylinderNozzle.Click
        Project.SaveForUndo()
        frmCyNoz.ShowDialog()
    End Sub

    Private Sub DeflectedButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeflectedButton.Click
        ' Deformed turns back to undeformed; undeformed asks for the deformation to show.
        If Project.GPHModel.DeformFactor <> 0 Then
            Project.GPHModel.DeformFactor = 0
            WindowView.RefreshAll()
        Else
            frmDeformed.RefreshForm()
            frmDeformed.ShowDialog()
        End If
    End Sub

    Private Sub btnAnimate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnimate.Click
        Using animate As New frmAnimate
        animate.ShowDialog()
        End Using
        WindowView.RefreshAll()
    End Sub

    Private Sub mnuCheckModel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCheckModel.Click
        Using errors As New frmErrorList
        errors.ShowDialog()
        End Using
    End Sub

    Private Sub mnuComRegistration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuComRegistration.Click
        Using registration As New frmComRegistration
        registration.ShowDialog()
        End Using
    End Sub
#End Region

#Region "Mesh tools"
    ''' <summary>
    ''' The mesh tools for a node, face or element selection of the model, as new items on each
    ''' call so that each menu gets its own. Quick hex and quick quad need no selection.
    ''' </summary>
    Public Function MeshToolsMenu(ByVal nodes As Boolean, ByVal faces As Boolean, ByVal elements As Boolean) As List(Of ToolStripItem)
        Dim names As New List(Of String)
        If nodes Then names.AddRange(New String() {"Move", "Copy", "Scale", "Mirror about plane", "Mirror about node", _
            "Merge nearby nodes", "Erase unused nodes", "Insert node between", "Refine 2:1 at nodes", "Refine 3:1 at nodes", _
            "Fit to sphere/cylinder/cone"})
        If faces Then names.AddRange(New String() {"Extrude", "Revolve", "Loft"})
        If elements Then names.AddRange(New String() {"Refine", "Refine custom", "Change shapes", _
            "Convert volumes to shells", "Disconnect elements", "Fix collapsed elements", "Remesh 2-D", "Remesh 3-D"})
        names.AddRange(New String() {"Quick hex", "Quick quad"})
        Dim items As New List(Of ToolStripItem)
        For Each tool As String In names
            items.Add(New ToolStripMenuItem(tool, Nothing, AddressOf MeshTool_Click))
        Next
        Return items
    End Function

    Private Sub MeshTool_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim model As ModelData = Project.MDLmodel
        Dim tool As String = CType(sender, ToolStripItem).Text
        ' Numbers are asked for first; Nothing (Cancel) leaves the model untouched.
        Dim v As String() = New String() {}
        Dim fit As frmSurfaceFit = Nothing
        Dim mesher As frmCADmesher = Nothing
        Select Case tool
            Case "Move" : v = CustomInputBox(tool, Nothing, "X", "0", "Y", "0", "Z", "0")
            Case "Scale" : v = CustomInputBox(tool, Nothing, "X factor", "1", "Y factor", "1", "Z factor", "1")
            Case "Mirror about plane" : v = CustomInputBox(tool, Nothing, "Plane normal (1=X, 2=Y, 3=Z)", "1")
            Case "Mirror about node" : v = CustomInputBox(tool, Nothing, "Node", "")
            Case "Merge nearby nodes" : v = CustomInputBox(tool, Nothing, "Tolerance", "0.001")
            Case "Loft" : v = CustomInputBox(tool, Nothing, "Number of elements", "1", "Node number difference", "")
            Case "Refine custom" : v = CustomInputBox(tool, Nothing, "Divisions R", "2", "Divisions S", "2", "Divisions T", "2", _
                                                      "Grading R", "0", "Grading S", "0", "Grading T", "0")
            Case "Fit to sphere/cylinder/cone"
                fit = New frmSurfaceFit
                If fit.ShowDialog() <> DialogResult.OK Then v = Nothing
            Case "Remesh 2-D", "Remesh 3-D"
                ' The mesher options for a 2-D region, or for the closed surface written as STL.
                mesher = New frmCADmesher
                mesher.SetValues(IIf(tool = "Remesh 2-D", "2d", ".stl"), New MesherParameters)
                If mesher.ShowDialog() <> DialogResult.OK Then v = Nothing
        End Select
        If v Is Nothing Then Exit Sub
        Project.SaveForUndo()
        Dim nodes As List(Of Integer) = model.SelectedNodes(False, True)
        Dim elements As List(Of Integer) = model.SelectedElements(False, True)
        Select Case tool
            Case "Move"
                For Each n As Integer In nodes
                    MeshTools.MoveNode(model, n, valdbl(v(0)), valdbl(v(1)), valdbl(v(2)))
                Next
            Case "Copy" : MeshTools.CopyMesh(model, nodes)
            Case "Scale"
                For Each n As Integer In nodes
                    MeshTools.ScaleNode(model, n, valdbl(v(0)), valdbl(v(1)), valdbl(v(2)))
                Next
            Case "Mirror about plane" : MeshTools.MirrorAboutPlane(model, valint(v(0)), nodes)
            Case "Mirror about node" : MeshTools.MirrorAboutPoint(model, valint(v(0)), nodes)
            Case "Merge nearby nodes" : MeshTools.MergeNearbyNodes(model, valdbl(v(0)), nodes, False)
            Case "Erase unused nodes" : MeshTools.EraseUnusedNodes(model, nodes)
            Case "Insert node between" : MeshTools.InsertNodeBetween(model, nodes)
            Case "Refine 2:1 at nodes" : MeshTools.TwoRef(model, nodes)
            Case "Refine 3:1 at nodes" : MeshTools.ThreeRef(model, nodes)
            Case "Fit to sphere/cylinder/cone" : SurfaceFit(fit, model, nodes)
            Case "Extrude"
                frmExtrude.SetupForm(New ArrayList(model.SelectedFaces()))
                frmExtrude.ShowDialog()
            Case "Revolve"
                frmRevolve.SetupForm(New ArrayList(model.SelectedFaces()))
                frmRevolve.ShowDialog()
            Case "Loft" : MeshTools.Loft(model, New ArrayList(model.SelectedFaces()), valint(v(0)), valint(v(1)))
            Case "Refine" : MeshTools.Refine(model, elements)
            Case "Refine custom"
                MeshTools.RefineCustom(model, elements, valint(v(0)), valint(v(1)), valint(v(2)), valdbl(v(3)), valdbl(v(4)), valdbl(v(5)))
            Case "Change shapes"
                Using changeShape As New frmChangeShape
                changeShape.ShowDialog()
                End Using
            Case "Convert volumes to shells" : MeshTools.ConvertVolumesToShells(model, elements)
            Case "Disconnect elements" : MeshTools.DisconnectElements(model, elements)
            Case "Fix collapsed elements"
                For Each el As Integer In elements
                    MeshTools.FixIfCollapsed(model, el)
                Next
            Case "Remesh 2-D" : AutoMesh.Remesh2D(model, elements, mesher.GetValues)
            Case "Remesh 3-D" : AutoMesh.Remesh3D(model, elements, mesher.GetValues)
            Case "Quick hex" : MeshTools.QuickHex(model)
            Case "Quick quad" : MeshTools.QuickQuad(model)
        End Select
        WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' Moves the nodes onto the surface chosen in frmSurfaceFit. Moving along Z lifts nodes onto a
    ''' sphere, a cylinder along X or Y, or a cone about Z (Hollow_F); moving radially projects
    ''' them onto a sphere or a cylinder about X, Y or Z.
    ''' </summary>
    Private Sub SurfaceFit(ByVal fit As frmSurfaceFit, ByVal model As ModelData, ByVal nodes As List(Of Integer))
        With fit
            Dim r As Double = valdbl(.txtRadiusAngle.Text)
            Dim x As Double = valdbl(.txtCenterX.Text)
            Dim y As Double = valdbl(.txtCenterY.Text)
            Dim z As Double = valdbl(.txtCenterZ.Text)
            Dim axis As Integer = 3
            If .optAxisX.Checked Then axis = 1
            If .optAxisY.Checked Then axis = 2
            For Each n As Integer In nodes
                If .optCone.Checked Then
                    MeshTools.Hollow_F(model, n, r, 7, x, y, z)
                ElseIf .optMoveZ.Checked And .optSphere.Checked Then
                    MeshTools.Hollow_F(model, n, r, 1, x, y, z)
                ElseIf .optMoveZ.Checked Then
                    MeshTools.Hollow_F(model, n, r, IIf(axis = 1, 6, 5), x, y, z)
                ElseIf .optSphere.Checked Then
                    MeshTools.SphereFitRadial(model, n, r, x, y, z)
                Else
                    MeshTools.CylindricalFit_F(model, n, r, axis, x, y, z)
                End If
            Next
        End With
    End Sub
#End Region

#Region "Manager tree"
    ''' <summary>
    ''' Clearing the tree for a rebuild collapses and selects the nodes it removes (Mono raises
    ''' events for that). Those are not the user's, so nothing is activated or stored then.
    ''' </summary>
    Private Sub tvManager_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvManager.AfterSelect
        If Project.DoesItNeedToRefreshManager Then Exit Sub
        DirectCast(e.Node, ManagerCustomTreeNode).AfterSelect()
    End Sub

    Private Sub tvManager_AfterExpandOrCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvManager.AfterExpand, tvManager.AfterCollapse
        If Project.DoesItNeedToRefreshManager Then Exit Sub
        DirectCast(e.Node, ManagerCustomTreeNode).StoreExpandedState()
    End Sub

    ''' <summary>
    ''' Right-click selects the node under the cursor so the MouseClick context menu acts on that
    ''' node.
    ''' </summary>
    Private Sub tvManager_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvManager.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim selected As TreeNode = tvManager.GetNodeAt(New Point(e.X, e.Y))
            If Not selected Is Nothing Then
                tvManager.SelectedNode = selected
            End If
        End If
    End Sub

    Private Sub tvManager_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvManager.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso Not tvManager.SelectedNode Is Nothing Then
            DirectCast(tvManager.SelectedNode, ManagerCustomTreeNode).ShowContextMenu(New Point(e.X, e.Y))
        End If
    End Sub

    Private Sub tvManager_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvManager.DoubleClick
        If Not tvManager.SelectedNode Is Nothing Then
            DirectCast(tvManager.SelectedNode, ManagerCustomTreeNode).DoDefaultAction()
        End If
    End Sub

    Private Sub tvManager_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvManager.KeyDown
        If Not tvManager.SelectedNode Is Nothing AndAlso e.KeyCode = Keys.Apps Then
            DirectCast(tvManager.SelectedNode, ManagerCustomTreeNode).ShowContextMenu(New Point(tvManager.SelectedNode.Bounds.Left, (tvManager.SelectedNode.Bounds.Top + tvManager.SelectedNode.Bounds.Bottom) / 2))
        End If
    End Sub
#End Region

#Region "Render panel"
    Private Sub pnlRender_Paint(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlRender.Paint, pnlRender.Resize
        ' Not while the form is being built: the refresh reaches it through its default instance.
        If Not IsHandleCreated Then Exit Sub
        WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' A left press on the view triad turns to that axis; otherwise it starts a drag in the
    ''' current mouse mode. In AddElement mode the node under the mouse goes to frmSingE.
    ''' </summary>
    Private Sub pnlRender_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlRender.MouseDown
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        Dim display As ViewSettings = Project.CurrentViewSettings
        UIState.MouseDragStartX = e.X
        UIState.MouseDragStartY = e.Y
        UIState.MouseDragPreviousY = e.Y
        UIState.NoteNearMouse = ""
        Dim triadPart As Integer = display.TriadHitTest(e.X, e.Y)
        UIState.ClickedOnTriad = triadPart > 0
        UIState.InADrag = Not UIState.ClickedOnTriad
        Select Case triadPart
            Case 1 : display.RotatePreset(ViewSettings.PresetRotations.YZplusX2D)
            Case 2 : display.RotatePreset(ViewSettings.PresetRotations.ZXplusY2D)
            Case 3 : display.RotatePreset(ViewSettings.PresetRotations.XYplusZ2D)
            Case 4 : display.RotatePreset(ViewSettings.PresetRotations.XYplusZ3D)
            Case Else
                UIState.RubberBandX2 = e.X
                UIState.RubberBandY2 = e.Y
                UIState.RubberBandRadius = 0
                Select Case UIState.MouseMode
                    Case MouseModeType.SelectRectangle : UIState.RubberBandShape = RUBBERBAND.Rectangle
                    Case MouseModeType.SelectCircle : UIState.RubberBandShape = RUBBERBAND.Circle
                    Case MouseModeType.TapeMeasure
                        ' The first node of the measurement; the old reading is cleared.
                        UIState.NumberInFront = NoValue
                        UIState.AddClick(e.X, e.Y)
                        UIState.RubberBandShape = RUBBERBAND.Line
                    Case MouseModeType.AddElement
                        UIState.AddClick(e.X, e.Y)
                        frmSingE.AddNode(UIState.ClickedNode)
                End Select
        End Select
        WindowView.RefreshAll()
    End Sub

    Private Sub pnlRender_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlRender.MouseMove
        If Not UIState.InADrag Then Exit Sub
        Dim display As ViewSettings = Project.CurrentViewSettings
        Dim dx As Single = e.X - UIState.MouseDragStartX
        Dim dy As Single = e.Y - UIState.MouseDragStartY
        Select Case UIState.MouseMode
            Case MouseModeType.Pan, MouseModeType.Rotate
                ' Half a degree per pixel about the screen axes through the rotation centre.
                If UIState.MouseMode = MouseModeType.Pan Then
                    display.PanPixels(dx, dy)
                Else
                    display.RotateAboutPoint(2, dx / 2, display.RotateCenterX, display.RotateCenterY, display.RotateCenterZ, False)
                    display.RotateAboutPoint(1, dy / 2, display.RotateCenterX, display.RotateCenterY, display.RotateCenterZ, False)
                End If
                ' Pan and rotate go step by step from the last mouse position.
                UIState.MouseDragStartX = e.X
                UIState.MouseDragStartY = e.Y
            Case MouseModeType.Zoom
                ' Dragging down zooms out and up zooms in, about the point first pressed.
                display.ZoomScale(CSng(1.01 ^ (e.Y - UIState.MouseDragPreviousY)), UIState.MouseDragStartX, UIState.MouseDragStartY)
                UIState.MouseDragPreviousY = e.Y
        End Select
        UIState.RubberBandX2 = e.X
        UIState.RubberBandY2 = e.Y
        UIState.RubberBandRadius = Math.Sqrt(dx ^ 2 + dy ^ 2)
        WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' A right click picks for and shows the selection's context menu. Ending a selection drag
    ''' picks by rectangle or circle, or by point when the mouse hardly moved; ending a tape
    ''' measure shows the distance between the two nodes.
    ''' </summary>
    Private Sub pnlRender_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlRender.MouseUp
        Dim model As ModelData = Project.CurrentModel
        If e.Button = Windows.Forms.MouseButtons.Right Then
            model.NamedSelections.PickByPointForContextMenu(model, e.X, e.Y)
            WindowView.RefreshAll()
            Dim menu As ContextMenuStrip = model.GraphicsContextMenu()
            If menu IsNot Nothing Then menu.Show(pnlRender, e.Location)
            Exit Sub
        End If
        If Not UIState.InADrag Then Exit Sub
        UIState.InADrag = False
        UIState.RubberBandShape = RUBBERBAND.None
        Select Case UIState.MouseMode
            Case MouseModeType.SelectRectangle, MouseModeType.SelectCircle
                If Math.Abs(e.X - UIState.MouseDragStartX) < 3 And Math.Abs(e.Y - UIState.MouseDragStartY) < 3 Then
                    UIState.NoteNearMouse = model.NamedSelections.ClickOnPoint(model, e.X, e.Y)
                ElseIf UIState.MouseMode = MouseModeType.SelectRectangle Then
                    model.NamedSelections.PickByRectangle(model, Project.CurrentViewSettings, UIState.MouseDragStartX, UIState.MouseDragStartY, e.X, e.Y)
                Else
                    model.NamedSelections.PickByCircle(model, Project.CurrentViewSettings, UIState.MouseDragStartX, UIState.MouseDragStartY, UIState.RubberBandRadius)
                End If
            Case MouseModeType.TapeMeasure
                Dim n1 As Integer = UIState.ClickedNode
                Dim n2 As Integer = PickNode(e.X, e.Y)
                If n1 > 0 And n2 > 0 Then
                    UIState.NumberInFront = Math.Sqrt((model(n2) - model(n1)) ^ 2 + (model.YGlobal(n2) - model.YGlobal(n1)) ^ 2 + (model.ZGlobal(n2) - model.ZGlobal(n1)) ^ 2)
                    UIState.NumberInFrontX = e.X
                    UIState.NumberInFrontY = e.Y
                End If
        End Select
        WindowView.RefreshAll()
    End Sub
#End Region

#Region "Time graph"
    Private Sub cmdPlayPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPlayPause.Click
        Project.CurrentModel.TimeSteps.AnimationToggle()
    End Sub

    Private Sub tmrAnimation_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrAnimation.Tick
        If Project.CurrentModel.TimeSteps.AnimateUpdate() Then WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' Clicking the graph, or dragging the cursor button along it, sets the time shown.
    ''' </summary>
    Private Sub graphTime_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles graphTime.MouseClick, cmdTimeCursor.MouseMove
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        Dim time, y As Double
        graphTime.GraphPane.ReverseTransform(graphTime.PointToClient(MousePosition), time, y)
        Project.CurrentModel.TimeSteps.ActiveTimeValue = time
        WindowView.RefreshAll()
    End Sub
#End Region

End Class
