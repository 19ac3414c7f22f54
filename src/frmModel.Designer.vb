<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmModel
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.mnuMain = New System.Windows.Forms.MenuStrip
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuNew = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuImport = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAddPicture = New System.Windows.Forms.ToolStripMenuItem
        Me.Speichern = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSaveAs = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileSep1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuRecent1 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRecent2 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRecent3 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRecent4 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileSep2 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem
        Me.Undo = New System.Windows.Forms.ToolStripMenuItem
        Me.Redo = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem
        Me.Fit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuViewSep1 = New System.Windows.Forms.ToolStripSeparator
        Me.PanMouse = New System.Windows.Forms.ToolStripMenuItem
        Me.RotateMouse = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomWind = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuViewSep2 = New System.Windows.Forms.ToolStripSeparator
        Me.BtnWireFrame = New System.Windows.Forms.ToolStripMenuItem
        Me.BtnHiddenLine = New System.Windows.Forms.ToolStripMenuItem
        Me.btnThickShells = New System.Windows.Forms.ToolStripMenuItem
        Me.BtnShowElementNumbers = New System.Windows.Forms.ToolStripMenuItem
        Me.btnElementAxes = New System.Windows.Forms.ToolStripMenuItem
        Me.btnShowLoads = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuViewSep3 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuBackgroundColor = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSelect = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSelectNodes = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSelectFaces = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSelectElements = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSelectSep = New System.Windows.Forms.ToolStripSeparator
        Me.mnuSelectRectangle = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSelectCircle = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTapeMeasure = New System.Windows.Forms.ToolStripMenuItem
        Me.Elements = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAddNode = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAddElement = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuElementList = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEquationCurve = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuMeshTools = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenCracksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Laden = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTemplates = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSphere = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSemiEllipsoid = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTorisphere = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCircularPlate = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPlateWithCircHole = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPlateWithOctaHole = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPlateWithQuadHole = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOctagon = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCylinderNozzle = New System.Windows.Forms.ToolStripMenuItem
        Me.Tools = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCheckModel = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuComRegistration = New System.Windows.Forms.ToolStripMenuItem
        Me.toolbarModeler = New System.Windows.Forms.ToolStrip
        Me.btnSelectNodes = New System.Windows.Forms.ToolStripButton
        Me.btnSelectFaces = New System.Windows.Forms.ToolStripButton
        Me.btnSelectElements = New System.Windows.Forms.ToolStripButton
        Me.btnTapeMeasure = New System.Windows.Forms.ToolStripButton
        Me.BtnLoad = New System.Windows.Forms.ToolStripDropDownButton
        Me.toolbarPost = New System.Windows.Forms.ToolStrip
        Me.DeflectedButton = New System.Windows.Forms.ToolStripButton
        Me.btnDefUnDef = New System.Windows.Forms.ToolStripButton
        Me.btnVectorArrows = New System.Windows.Forms.ToolStripButton
        Me.btnAnimate = New System.Windows.Forms.ToolStripButton
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.Status = New System.Windows.Forms.ToolStripStatusLabel
        Me.tvManager = New System.Windows.Forms.TreeView
        Me.spltGraphicAndTime = New System.Windows.Forms.SplitContainer
        Me.pnlRender = New System.Windows.Forms.Panel
        Me.txtMovingInfo = New System.Windows.Forms.Label
        Me.cmdExitOpenCracks = New System.Windows.Forms.Button
        Me.graphTime = New ZedGraph.ZedGraphControl
        Me.cmdPlayPause = New System.Windows.Forms.Button
        Me.cmdTimeCursor = New System.Windows.Forms.Button
        Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog
        Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog
        Me.CommonDialog1Color = New System.Windows.Forms.ColorDialog
        Me.tmrAnimation = New System.Windows.Forms.Timer(Me.components)
        Me.mnuMain.SuspendLayout()
        Me.toolbarModeler.SuspendLayout()
        Me.toolbarPost.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.spltGraphicAndTime.Panel1.SuspendLayout()
        Me.spltGraphicAndTime.Panel2.SuspendLayout()
        Me.spltGraphicAndTime.SuspendLayout()
        Me.pnlRender.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuEdit, Me.mnuView, Me.mnuSelect, Me.Elements, Me.Laden, Me.mnuTemplates, Me.Tools})
        Me.mnuMain.Name = "mnuMain"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNew, Me.mnuOpen, Me.mnuImport, Me.mnuAddPicture, Me.Speichern, Me.mnuSaveAs, Me.mnuFileSep1, Me.mnuRecent1, Me.mnuRecent2, Me.mnuRecent3, Me.mnuRecent4, Me.mnuFileSep2, Me.mnuExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Text = "&File"
        '
        'mnuNew
        '
        Me.mnuNew.Name = "mnuNew"
        Me.mnuNew.Text = "&New"
        '
        'mnuOpen
        '
        Me.mnuOpen.Name = "mnuOpen"
        Me.mnuOpen.Text = "&Open..."
        '
        'mnuImport
        '
        Me.mnuImport.Name = "mnuImport"
        Me.mnuImport.Text = "&Import into model..."
        '
        'mnuAddPicture
        '
        Me.mnuAddPicture.Name = "mnuAddPicture"
        Me.mnuAddPicture.Text = "Add background &picture..."
        '
        'Speichern
        '
        Me.Speichern.Name = "Speichern"
        Me.Speichern.Text = "&Save"
        '
        'mnuSaveAs
        '
        Me.mnuSaveAs.Name = "mnuSaveAs"
        Me.mnuSaveAs.Text = "Save &as..."
        '
        'mnuFileSep1
        '
        Me.mnuFileSep1.Name = "mnuFileSep1"
        '
        'mnuRecent1
        '
        Me.mnuRecent1.Name = "mnuRecent1"
        Me.mnuRecent1.Text = ""
        Me.mnuRecent1.Visible = False
        '
        'mnuRecent2
        '
        Me.mnuRecent2.Name = "mnuRecent2"
        Me.mnuRecent2.Text = ""
        Me.mnuRecent2.Visible = False
        '
        'mnuRecent3
        '
        Me.mnuRecent3.Name = "mnuRecent3"
        Me.mnuRecent3.Text = ""
        Me.mnuRecent3.Visible = False
        '
        'mnuRecent4
        '
        Me.mnuRecent4.Name = "mnuRecent4"
        Me.mnuRecent4.Text = ""
        Me.mnuRecent4.Visible = False
        '
        'mnuFileSep2
        '
        Me.mnuFileSep2.Name = "mnuFileSep2"
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Text = "E&xit"
        '
        'mnuEdit
        '
        Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Undo, Me.Redo, Me.mnuDelete})
        Me.mnuEdit.Name = "mnuEdit"
        Me.mnuEdit.Text = "&Edit"
        '
        'Undo
        '
        Me.Undo.Image = Global.Lisa8.My.Resources.Resources.undo
        Me.Undo.Name = "Undo"
        Me.Undo.Text = "&Undo"
        '
        'Redo
        '
        Me.Redo.Image = Global.Lisa8.My.Resources.Resources.redo
        Me.Redo.Name = "Redo"
        Me.Redo.Text = "&Redo"
        '
        'mnuDelete
        '
        Me.mnuDelete.Image = Global.Lisa8.My.Resources.Resources.DeleteIcon
        Me.mnuDelete.Name = "mnuDelete"
        Me.mnuDelete.Text = "&Delete"
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Fit, Me.mnuViewSep1, Me.PanMouse, Me.RotateMouse, Me.ZoomWind, Me.mnuViewSep2, Me.BtnWireFrame, Me.BtnHiddenLine, Me.btnThickShells, Me.BtnShowElementNumbers, Me.btnElementAxes, Me.btnShowLoads, Me.mnuViewSep3, Me.mnuBackgroundColor})
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Text = "&View"
        '
        'Fit
        '
        Me.Fit.Image = Global.Lisa8.My.Resources.Resources.fit_all
        Me.Fit.Name = "Fit"
        Me.Fit.Text = "&Fit"
        '
        'mnuViewSep1
        '
        Me.mnuViewSep1.Name = "mnuViewSep1"
        '
        'PanMouse
        '
        Me.PanMouse.Name = "PanMouse"
        Me.PanMouse.Text = "&Pan"
        '
        'RotateMouse
        '
        Me.RotateMouse.Image = Global.Lisa8.My.Resources.Resources.rotate
        Me.RotateMouse.Name = "RotateMouse"
        Me.RotateMouse.Text = "&Rotate"
        '
        'ZoomWind
        '
        Me.ZoomWind.Image = Global.Lisa8.My.Resources.Resources.zoom
        Me.ZoomWind.Name = "ZoomWind"
        Me.ZoomWind.Text = "&Zoom"
        '
        'mnuViewSep2
        '
        Me.mnuViewSep2.Name = "mnuViewSep2"
        '
        'BtnWireFrame
        '
        Me.BtnWireFrame.Image = Global.Lisa8.My.Resources.Resources.wireframe
        Me.BtnWireFrame.Name = "BtnWireFrame"
        Me.BtnWireFrame.Text = "&Wire frame"
        '
        'BtnHiddenLine
        '
        Me.BtnHiddenLine.Image = Global.Lisa8.My.Resources.Resources.hidden_view
        Me.BtnHiddenLine.Name = "BtnHiddenLine"
        Me.BtnHiddenLine.Text = "&Hidden line"
        '
        'btnThickShells
        '
        Me.btnThickShells.Image = Global.Lisa8.My.Resources.Resources.ThickShells
        Me.btnThickShells.Name = "btnThickShells"
        Me.btnThickShells.Text = "&Thick shells"
        '
        'BtnShowElementNumbers
        '
        Me.BtnShowElementNumbers.Image = Global.Lisa8.My.Resources.Resources.Element_numbers
        Me.BtnShowElementNumbers.Name = "BtnShowElementNumbers"
        Me.BtnShowElementNumbers.Text = "&Element numbers"
        '
        'btnElementAxes
        '
        Me.btnElementAxes.Image = Global.Lisa8.My.Resources.Resources.element_axes
        Me.btnElementAxes.Name = "btnElementAxes"
        Me.btnElementAxes.Text = "Element &axes"
        '
        'btnShowLoads
        '
        Me.btnShowLoads.Image = Global.Lisa8.My.Resources.Resources.LoadsVisibility
        Me.btnShowLoads.Name = "btnShowLoads"
        Me.btnShowLoads.Text = "&Loads"
        '
        'mnuViewSep3
        '
        Me.mnuViewSep3.Name = "mnuViewSep3"
        '
        'mnuBackgroundColor
        '
        Me.mnuBackgroundColor.Name = "mnuBackgroundColor"
        Me.mnuBackgroundColor.Text = "&Background colour..."
        '
        'mnuSelect
        '
        Me.mnuSelect.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSelectNodes, Me.mnuSelectFaces, Me.mnuSelectElements, Me.mnuSelectSep, Me.mnuSelectRectangle, Me.mnuSelectCircle, Me.mnuTapeMeasure})
        Me.mnuSelect.Name = "mnuSelect"
        Me.mnuSelect.Text = "&Select"
        '
        'mnuSelectNodes
        '
        Me.mnuSelectNodes.Image = Global.Lisa8.My.Resources.Resources.selectNodes
        Me.mnuSelectNodes.Name = "mnuSelectNodes"
        Me.mnuSelectNodes.Text = "&Nodes"
        '
        'mnuSelectFaces
        '
        Me.mnuSelectFaces.Image = Global.Lisa8.My.Resources.Resources.selectFaces
        Me.mnuSelectFaces.Name = "mnuSelectFaces"
        Me.mnuSelectFaces.Text = "&Faces"
        '
        'mnuSelectElements
        '
        Me.mnuSelectElements.Image = Global.Lisa8.My.Resources.Resources.selectElements
        Me.mnuSelectElements.Name = "mnuSelectElements"
        Me.mnuSelectElements.Text = "&Elements"
        '
        'mnuSelectSep
        '
        Me.mnuSelectSep.Name = "mnuSelectSep"
        '
        'mnuSelectRectangle
        '
        Me.mnuSelectRectangle.Name = "mnuSelectRectangle"
        Me.mnuSelectRectangle.Text = "&Rectangle"
        '
        'mnuSelectCircle
        '
        Me.mnuSelectCircle.Name = "mnuSelectCircle"
        Me.mnuSelectCircle.Text = "&Circle"
        '
        'mnuTapeMeasure
        '
        Me.mnuTapeMeasure.Image = Global.Lisa8.My.Resources.Resources.TapeMeasureBright16x16
        Me.mnuTapeMeasure.Name = "mnuTapeMeasure"
        Me.mnuTapeMeasure.Text = "&Tape measure"
        '
        'Elements
        '
        Me.Elements.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddNode, Me.mnuAddElement, Me.mnuElementList, Me.mnuEquationCurve, Me.mnuMeshTools, Me.OpenCracksToolStripMenuItem})
        Me.Elements.Name = "Elements"
        Me.Elements.Text = "E&lements"
        '
        'mnuAddNode
        '
        Me.mnuAddNode.Image = Global.Lisa8.My.Resources.Resources.NewNode
        Me.mnuAddNode.Name = "mnuAddNode"
        Me.mnuAddNode.Text = "Add &node..."
        '
        'mnuAddElement
        '
        Me.mnuAddElement.Name = "mnuAddElement"
        Me.mnuAddElement.Text = "Add &element..."
        '
        'mnuElementList
        '
        Me.mnuElementList.Name = "mnuElementList"
        Me.mnuElementList.Text = "Element &list..."
        '
        'mnuEquationCurve
        '
        Me.mnuEquationCurve.Image = Global.Lisa8.My.Resources.Resources.CurveGen
        Me.mnuEquationCurve.Name = "mnuEquationCurve"
        Me.mnuEquationCurve.Text = "E&quation curve..."
        '
        'mnuMeshTools
        '
        Me.mnuMeshTools.Name = "mnuMeshTools"
        Me.mnuMeshTools.Text = "&Mesh tools"
        '
        'OpenCracksToolStripMenuItem
        '
        Me.OpenCracksToolStripMenuItem.Name = "OpenCracksToolStripMenuItem"
        Me.OpenCracksToolStripMenuItem.Text = "&Open cracks"
        '
        'Laden
        '
        Me.Laden.Name = "Laden"
        Me.Laden.Text = "&Loads"
        '
        'mnuTemplates
        '
        Me.mnuTemplates.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSphere, Me.mnuSemiEllipsoid, Me.mnuTorisphere, Me.mnuCircularPlate, Me.mnuPlateWithCircHole, Me.mnuPlateWithOctaHole, Me.mnuPlateWithQuadHole, Me.mnuOctagon, Me.mnuCylinderNozzle})
        Me.mnuTemplates.Name = "mnuTemplates"
        Me.mnuTemplates.Text = "&Templates"
        '
        'mnuSphere
        '
        Me.mnuSphere.Image = Global.Lisa8.My.Resources.Resources.Sphere
        Me.mnuSphere.Name = "mnuSphere"
        Me.mnuSphere.Tag = "Sphere"
        Me.mnuSphere.Text = "Sphere"
        '
        'mnuSemiEllipsoid
        '
        Me.mnuSemiEllipsoid.Image = Global.Lisa8.My.Resources.Resources.Semielypse
        Me.mnuSemiEllipsoid.Name = "mnuSemiEllipsoid"
        Me.mnuSemiEllipsoid.Tag = "Semi Ellipsoid"
        Me.mnuSemiEllipsoid.Text = "Semi ellipsoid"
        '
        'mnuTorisphere
        '
        Me.mnuTorisphere.Image = Global.Lisa8.My.Resources.Resources.Torisphere
        Me.mnuTorisphere.Name = "mnuTorisphere"
        Me.mnuTorisphere.Tag = "Torisphere"
        Me.mnuTorisphere.Text = "Torisphere"
        '
        'mnuCircularPlate
        '
        Me.mnuCircularPlate.Image = Global.Lisa8.My.Resources.Resources.CircPlate
        Me.mnuCircularPlate.Name = "mnuCircularPlate"
        Me.mnuCircularPlate.Tag = "CircularPlate"
        Me.mnuCircularPlate.Text = "Circular plate"
        '
        'mnuPlateWithCircHole
        '
        Me.mnuPlateWithCircHole.Image = Global.Lisa8.My.Resources.Resources.SquareWithCircHole
        Me.mnuPlateWithCircHole.Name = "mnuPlateWithCircHole"
        Me.mnuPlateWithCircHole.Tag = "PlateWithCircHole"
        Me.mnuPlateWithCircHole.Text = "Plate with circular hole"
        '
        'mnuPlateWithOctaHole
        '
        Me.mnuPlateWithOctaHole.Image = Global.Lisa8.My.Resources.Resources.SquareWithOctaHole
        Me.mnuPlateWithOctaHole.Name = "mnuPlateWithOctaHole"
        Me.mnuPlateWithOctaHole.Tag = "PlateWithOctaHole"
        Me.mnuPlateWithOctaHole.Text = "Plate with octagonal hole"
        '
        'mnuPlateWithQuadHole
        '
        Me.mnuPlateWithQuadHole.Image = Global.Lisa8.My.Resources.Resources.SquareWithQuadHole
        Me.mnuPlateWithQuadHole.Name = "mnuPlateWithQuadHole"
        Me.mnuPlateWithQuadHole.Tag = "PlateWithQuadHole"
        Me.mnuPlateWithQuadHole.Text = "Plate with square hole"
        '
        'mnuOctagon
        '
        Me.mnuOctagon.Image = Global.Lisa8.My.Resources.Resources.Octagon
        Me.mnuOctagon.Name = "mnuOctagon"
        Me.mnuOctagon.Tag = "Octagon"
        Me.mnuOctagon.Text = "Octagon"
        '
        'mnuCylinderNozzle
        '
        Me.mnuCylinderNozzle.Image = Global.Lisa8.My.Resources.Resources.NozzleOnCylindricalHead
        Me.mnuCylinderNozzle.Name = "mnuCylinderNozzle"
        Me.mnuCylinderNozzle.Text = "Cylinder with nozzle..."
        '
        'Tools
        '
        Me.Tools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCheckModel, Me.mnuComRegistration})
        Me.Tools.Name = "Tools"
        Me.Tools.Text = "T&ools"
        '
        'mnuCheckModel
        '
        Me.mnuCheckModel.Image = Global.Lisa8.My.Resources.Resources.error_checker
        Me.mnuCheckModel.Name = "mnuCheckModel"
        Me.mnuCheckModel.Text = "&Check model..."
        '
        'mnuComRegistration
        '
        Me.mnuComRegistration.Name = "mnuComRegistration"
        Me.mnuComRegistration.Text = "C&OM registration..."
        '
        'toolbarModeler
        '
        Me.toolbarModeler.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnSelectNodes, Me.btnSelectFaces, Me.btnSelectElements, Me.btnTapeMeasure, Me.BtnLoad})
        Me.toolbarModeler.Name = "toolbarModeler"
        '
        'btnSelectNodes
        '
        Me.btnSelectNodes.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSelectNodes.Image = Global.Lisa8.My.Resources.Resources.selectNodes
        Me.btnSelectNodes.Name = "btnSelectNodes"
        Me.btnSelectNodes.Text = "Select nodes"
        '
        'btnSelectFaces
        '
        Me.btnSelectFaces.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSelectFaces.Image = Global.Lisa8.My.Resources.Resources.selectFaces
        Me.btnSelectFaces.Name = "btnSelectFaces"
        Me.btnSelectFaces.Text = "Select faces"
        '
        'btnSelectElements
        '
        Me.btnSelectElements.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSelectElements.Image = Global.Lisa8.My.Resources.Resources.selectElements
        Me.btnSelectElements.Name = "btnSelectElements"
        Me.btnSelectElements.Text = "Select elements"
        '
        'btnTapeMeasure
        '
        Me.btnTapeMeasure.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTapeMeasure.Image = Global.Lisa8.My.Resources.Resources.TapeMeasureBright16x16
        Me.btnTapeMeasure.Name = "btnTapeMeasure"
        Me.btnTapeMeasure.Text = "Tape measure"
        '
        'BtnLoad
        '
        Me.BtnLoad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnLoad.Image = Global.Lisa8.My.Resources.Resources.LoadsAndConstraints
        Me.BtnLoad.Name = "BtnLoad"
        Me.BtnLoad.Text = "Loads and constraints"
        '
        'toolbarPost
        '
        Me.toolbarPost.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeflectedButton, Me.btnDefUnDef, Me.btnVectorArrows, Me.btnAnimate})
        Me.toolbarPost.Name = "toolbarPost"
        '
        'DeflectedButton
        '
        Me.DeflectedButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.DeflectedButton.Image = Global.Lisa8.My.Resources.Resources.Def
        Me.DeflectedButton.Name = "DeflectedButton"
        Me.DeflectedButton.Text = "Deformed"
        '
        'btnDefUnDef
        '
        Me.btnDefUnDef.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnDefUnDef.Image = Global.Lisa8.My.Resources.Resources.DefUnDef
        Me.btnDefUnDef.Name = "btnDefUnDef"
        Me.btnDefUnDef.Text = "Show undeformed"
        '
        'btnVectorArrows
        '
        Me.btnVectorArrows.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnVectorArrows.Image = Global.Lisa8.My.Resources.Resources.vector_arrows
        Me.btnVectorArrows.Name = "btnVectorArrows"
        Me.btnVectorArrows.Text = "Vector arrows"
        '
        'btnAnimate
        '
        Me.btnAnimate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnAnimate.Image = Global.Lisa8.My.Resources.Resources.animation2
        Me.btnAnimate.Name = "btnAnimate"
        Me.btnAnimate.Text = "Animate"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Status})
        Me.StatusStrip1.Name = "StatusStrip1"
        '
        'Status
        '
        Me.Status.Name = "Status"
        Me.Status.Spring = True
        Me.Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tvManager
        '
        Me.tvManager.Dock = System.Windows.Forms.DockStyle.Left
        Me.tvManager.HideSelection = False
        Me.tvManager.Name = "tvManager"
        Me.tvManager.Size = New System.Drawing.Size(240, 600)
        Me.tvManager.TabIndex = 0
        '
        'spltGraphicAndTime
        '
        Me.spltGraphicAndTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltGraphicAndTime.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.spltGraphicAndTime.Name = "spltGraphicAndTime"
        Me.spltGraphicAndTime.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.spltGraphicAndTime.Panel1.Controls.Add(Me.pnlRender)
        Me.spltGraphicAndTime.Panel2.Controls.Add(Me.cmdTimeCursor)
        Me.spltGraphicAndTime.Panel2.Controls.Add(Me.cmdPlayPause)
        Me.spltGraphicAndTime.Panel2.Controls.Add(Me.graphTime)
        Me.spltGraphicAndTime.Size = New System.Drawing.Size(760, 600)
        Me.spltGraphicAndTime.SplitterDistance = 470
        Me.spltGraphicAndTime.TabIndex = 1
        '
        'pnlRender
        '
        Me.pnlRender.BackColor = System.Drawing.Color.White
        Me.pnlRender.Controls.Add(Me.txtMovingInfo)
        Me.pnlRender.Controls.Add(Me.cmdExitOpenCracks)
        Me.pnlRender.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRender.Name = "pnlRender"
        Me.pnlRender.Size = New System.Drawing.Size(760, 470)
        Me.pnlRender.TabIndex = 0
        '
        'txtMovingInfo
        '
        Me.txtMovingInfo.BackColor = System.Drawing.SystemColors.Info
        Me.txtMovingInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMovingInfo.Name = "txtMovingInfo"
        Me.txtMovingInfo.Visible = False
        '
        'cmdExitOpenCracks
        '
        Me.cmdExitOpenCracks.Location = New System.Drawing.Point(8, 8)
        Me.cmdExitOpenCracks.Name = "cmdExitOpenCracks"
        Me.cmdExitOpenCracks.Size = New System.Drawing.Size(120, 25)
        Me.cmdExitOpenCracks.Text = "Exit open cracks"
        Me.cmdExitOpenCracks.UseVisualStyleBackColor = True
        Me.cmdExitOpenCracks.Visible = False
        '
        'graphTime
        '
        Me.graphTime.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.graphTime.Location = New System.Drawing.Point(0, 0)
        Me.graphTime.Name = "graphTime"
        Me.graphTime.Size = New System.Drawing.Size(760, 98)
        Me.graphTime.TabIndex = 0
        '
        'cmdPlayPause
        '
        Me.cmdPlayPause.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdPlayPause.Image = Global.Lisa8.My.Resources.Resources.playpausebutton
        Me.cmdPlayPause.Location = New System.Drawing.Point(0, 100)
        Me.cmdPlayPause.Name = "cmdPlayPause"
        Me.cmdPlayPause.Size = New System.Drawing.Size(24, 24)
        Me.cmdPlayPause.TabIndex = 1
        Me.cmdPlayPause.UseVisualStyleBackColor = True
        '
        'cmdTimeCursor
        '
        Me.cmdTimeCursor.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdTimeCursor.Image = Global.Lisa8.My.Resources.Resources.downarrowbutton
        Me.cmdTimeCursor.Location = New System.Drawing.Point(30, 108)
        Me.cmdTimeCursor.Name = "cmdTimeCursor"
        Me.cmdTimeCursor.Size = New System.Drawing.Size(16, 16)
        Me.cmdTimeCursor.TabIndex = 2
        Me.cmdTimeCursor.UseVisualStyleBackColor = True
        '
        'CommonDialog1Save
        '
        Me.CommonDialog1Save.Filter = "LISA 8 (*.liml)|*.liml|LISA 7 (*.liml)|*.liml|STL ASCII (*.stl)|*.stl|STL binary (*.stl)|*.stl" _
            & "|Gmsh (*.msh)|*.msh|VRML (*.wrl)|*.wrl|Bitmap picture (*.bmp)|*.bmp|PNG picture (*.png)|*.png"
        '
        'tmrAnimation
        '
        Me.tmrAnimation.Enabled = True
        Me.tmrAnimation.Interval = 40
        '
        'frmModel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 700)
        Me.Controls.Add(Me.spltGraphicAndTime)
        Me.Controls.Add(Me.tvManager)
        Me.Controls.Add(Me.toolbarPost)
        Me.Controls.Add(Me.toolbarModeler)
        Me.Controls.Add(Me.mnuMain)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Icon = Global.Lisa8.My.Resources.Resources.LisaIcon
        Me.MainMenuStrip = Me.mnuMain
        Me.Name = "frmModel"
        Me.Text = "LISA"
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.toolbarModeler.ResumeLayout(False)
        Me.toolbarModeler.PerformLayout()
        Me.toolbarPost.ResumeLayout(False)
        Me.toolbarPost.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.spltGraphicAndTime.Panel1.ResumeLayout(False)
        Me.spltGraphicAndTime.Panel2.ResumeLayout(False)
        Me.spltGraphicAndTime.ResumeLayout(False)
        Me.pnlRender.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddPicture As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Speichern As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuRecent1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRecent2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRecent3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRecent4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Undo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Redo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Fit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PanMouse As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RotateMouse As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZoomWind As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BtnWireFrame As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BtnHiddenLine As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnThickShells As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BtnShowElementNumbers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnElementAxes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnShowLoads As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewSep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuBackgroundColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectNodes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectFaces As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectElements As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectSep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSelectRectangle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectCircle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTapeMeasure As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Elements As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddNode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddElement As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuElementList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEquationCurve As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMeshTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenCracksToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Laden As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTemplates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSphere As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSemiEllipsoid As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTorisphere As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCircularPlate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPlateWithCircHole As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPlateWithOctaHole As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPlateWithQuadHole As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOctagon As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCylinderNozzle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Tools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCheckModel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuComRegistration As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolbarModeler As System.Windows.Forms.ToolStrip
    Friend WithEvents btnSelectNodes As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSelectFaces As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSelectElements As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnTapeMeasure As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnLoad As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents toolbarPost As System.Windows.Forms.ToolStrip
    Friend WithEvents DeflectedButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDefUnDef As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnVectorArrows As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnAnimate As System.Windows.Forms.ToolStripButton
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents Status As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tvManager As System.Windows.Forms.TreeView
    Friend WithEvents spltGraphicAndTime As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlRender As System.Windows.Forms.Panel
    Friend WithEvents txtMovingInfo As System.Windows.Forms.Label
    Friend WithEvents cmdExitOpenCracks As System.Windows.Forms.Button
    Friend WithEvents graphTime As ZedGraph.ZedGraphControl
    Friend WithEvents cmdPlayPause As System.Windows.Forms.Button
    Friend WithEvents cmdTimeCursor As System.Windows.Forms.Button
    Friend WithEvents CommonDialog1Open As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CommonDialog1Save As System.Windows.Forms.SaveFileDialog
    Friend WithEvents CommonDialog1Color As System.Windows.Forms.ColorDialog
    Friend WithEvents tmrAnimation As System.Windows.Forms.Timer
End Class
