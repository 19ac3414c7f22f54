' Holds one project: the model being edited (MDLmodel), the solution model (GPHModel), CAD
' geometries and background pictures. IsPostPro chooses which model CurrentModel and
' CurrentViewSettings return. Files come in through the constructor, which picks a reader by
' extension. They go out through SaveToFile or SaveLimlFile, which write the same element order
' that ReadLimlFile reads. SaveForUndo, Undo and Redo swap deep copies of MDLmodel and Geometries
' through a ten-slot ring. ViewChanges flags are tested by the DoesItNeed methods and cleared by
' RenderControls, RenderGraphics and ManagerTreeNodes once they have redrawn.
Imports Microsoft.Xna.Framework.Graphics
Friend Class ProjectClass
    ''' <summary>
    ''' Backing value for IsPostPro; change it through that property so that view settings are
    ''' carried across and the redraw flags are raised.
    ''' </summary>
    Dim PostProActive As Boolean
    ''' <summary>
    ''' Ten paired slots (indices 0 to 9) of geometry and model snapshots; SaveForUndo, Undo and
    ''' Redo always write both arrays at the same index, so a slot's pair belongs together.
    ''' </summary>
    Dim UndoImageGeometry(9) As GeometryCollection
    Dim UndoImage(9) As ModelData
    ''' <summary>
    ''' Slot holding the state that the next Undo restores; Undo steps it backwards and Redo
    ''' forwards around the ring.
    ''' </summary>
    Dim UndoIndex As Integer
    ''' <summary>
    ''' Ring boundary: Undo stops when UndoIndex reaches it, so this slot never holds a restorable
    ''' state and at most nine steps can be undone.
    ''' </summary>
    Dim UndoInvalidIndex As Integer
    ''' <summary>
    ''' Newest slot written by SaveForUndo; Redo stops when UndoIndex reaches it.
    ''' </summary>
    Dim UndoTopIndex As Integer
    ''' <summary>
    ''' Constructed with this project passed in, the same way the undo copies are made with
    ''' DeepCopy(Me).
    ''' </summary>
    Dim Geometries As New GeometryCollection(Me)
    Dim _NodeExpanded As Boolean
    Dim _SaveFilename As String
    ''' <summary>
    ''' Unsaved-changes flag: set by SaveForUndo, cleared in this class only by a successful version
    ''' 8 .liml save, and read by PromptSaveChanges.
    ''' </summary>
    Public SaveChanges As Boolean
    ''' <summary>
    ''' Packed upper triangle of a symmetric 20 by 20 matrix for each element: 20*21/2 = 210 values,
    ''' stored element 1 first.
    ''' </summary>
    Dim _StressStiffness() As Double
    ''' <summary>
    ''' The False flag matches ReadLimlFile, which passes True only for the model read from the
    ''' solution element, that is GPHModel.
    ''' </summary>
    Public MDLmodel As New ModelData(False)
    Public GPHModel As New ModelData(True)
    Dim BackgroundPictures As New BackgroundPictureCollection
    ''' <summary>
    ''' Dirty flags for the views: RenderGraphics clears HeavyGraphics, LightGraphics and
    ''' MeshInterior, RenderControls clears Controls, and ManagerTreeNodes clears Manager.
    ''' </summary>
    Public ViewChanges As ViewInvalidation
    ''' <summary>
    ''' Raises the redraw flags so the first pass builds graphics, controls and the manager tree;
    ''' the undo ring starts empty, with all three indices at 0.
    ''' </summary>
    Public Sub New()
        ViewChanges.HeavyGraphics = True
        ViewChanges.Controls = True
        ViewChanges.Manager = True
        UndoIndex = 0
        UndoInvalidIndex = 0
        UndoTopIndex = 0
    End Sub
    ''' <summary>
    ''' Chooses a reader from the upper-cased extension. Only .liml sets SaveFileName, so every
    ''' other import starts without a project file; an unknown extension throws.
    ''' </summary>
    Public Sub New(ByRef FileName As String)
        Me.New()
        If FileName.ToUpper.EndsWith(".LIML") Then
            ' Stored as a full path so that UserPathify and the folder-based geometry and picture
            ' paths resolve against the project file's directory.
            SaveFileName = IO.Path.GetFullPath(FileName)
            ReadLimlFile(FileName)
        ElseIf FileName.ToUpper.EndsWith(".STL") Then
            ' Tries the binary STL reader first; any exception from it falls back to the ASCII
            ' reader, and that reader's own exceptions propagate.
            Try
                MDLmodel.ReadSTLBinaryFile(FileName)
            Catch
                MDLmodel.ReadSTLasciiFile(FileName)
            End Try
        ElseIf FileName.ToUpper.EndsWith(".COS") Then
            MDLmodel.ReadCOSMOS(FileName)
        ElseIf FileName.ToUpper().EndsWith(".VOL") Then
            ' These readers return a new model and may return Nothing, which is replaced by an
            ' empty model so MDLmodel is not left Nothing.
            MDLmodel = ModelData.ReadNetGenVolFile(FileName, Nothing, True)
            If MDLmodel Is Nothing Then
                MDLmodel = New ModelData(False)
            End If
        ElseIf FileName.ToUpper().EndsWith(".MSH") Then
            MDLmodel = ModelData.ReadGmshAsciiFile(FileName)
            If MDLmodel Is Nothing Then
                MDLmodel = New ModelData(False)
            End If
        ElseIf FileName.ToUpper().EndsWith(".STEP") Or FileName.ToUpper().EndsWith(".STP") _
                Or FileName.ToUpper().EndsWith(".IGES") Or FileName.ToUpper().EndsWith(".IGS") Then
            AddCadGeometry(FileName)
        Else
            Throw New Exception("E785064")
        End If
    End Sub
    ''' <summary>
    ''' Geometries are merged first because the dictionary their merge returns is passed to the
    ''' model merge along with the incoming model. Undo state and GPHModel are not merged.
    ''' </summary>
    Public Sub MergeFrom(ByVal incomingProject As ProjectClass)
        Dim GeomDict As New Dictionary(Of Integer, Integer)
        GeomDict = Geometries.MergeFrom(incomingProject.Geometries)
        MDLmodel.MergeFrom(incomingProject.MDLmodel, GeomDict)
        BackgroundPictures.MergeFrom(incomingProject.BackgroundPictures)
    End Sub
    ''' <summary>
    ''' Resolves a relative name against the project file's folder: with the project at
    ''' ...\proj\a.liml, "pic.png" becomes ...\proj\pic.png. An empty name gives "", a rooted name
    ''' comes back unchanged, and with no project file the name stays relative.
    ''' </summary>
    Public Function UserPathify(ByVal filename As String) As String
        If filename = "" Then Return ""
        If IO.Path.IsPathRooted(filename) Then Return filename
        If SaveFileName <> "" Then
            Dim dir As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(SaveFileName))
            Return IO.Path.Combine(dir, filename)
        Else
            Return filename
        End If
    End Function
    ''' <summary>
    ''' Setting it raises the Controls flag (RenderControls shows the file name in the window title)
    ''' and the Manager flag.
    ''' </summary>
    Public Property SaveFileName() As String
        Get
            Return _SaveFilename
        End Get
        Set(ByVal value As String)
            _SaveFilename = value
            ViewChanges.Controls = True
            ViewChanges.Manager = True
        End Set
    End Property
    ''' <summary>
    ''' The root element sets the format: liml8 is version 8 and liml is version 7. Any other root
    ''' leaves every part as constructed and raises no error. Geometry and picture files are located
    ''' from this file's folder. A solution child is read into GPHModel, and the navigator then
    ''' moves back to the root element; with no solution child, GPHModel is reset to an empty
    ''' solution model.
    ''' </summary>
    Private Sub ReadLimlFile(ByVal FileName As String)
        FileReadErrorReset()
        Dim version As Integer
        Dim xd As New Xml.XPath.XPathDocument(FileName)
        Dim xpiter As Xml.XPath.XPathNodeIterator
        Dim xpn As Xml.XPath.XPathNavigator
        xpn = xd.CreateNavigator()
        xpiter = xpn.Select("/")
        xpiter.Current.MoveToRoot()
        If xpiter.Current.MoveToChild("liml8", "") Then
            version = 8
        ElseIf xpiter.Current.MoveToChild("liml", "") Then
            version = 7
        Else
            version = 0
        End If
        If version > 0 Then
            Geometries.ReadLimlFile(xpiter, IO.Path.GetDirectoryName(FileName))
            BackgroundPictures.ReadLimlFile(xpiter, IO.Path.GetDirectoryName(FileName))
            MDLmodel = New ModelData(xpiter, False, version)
            If xpiter.Current.MoveToChild("solution", "") Then
                If HadAFileReadError > 0 Then
                    HadAFileReadError = 7
                End If
                GPHModel = New ModelData(xpiter, True, version)
                xpiter.Current.MoveToParent()
            Else
                GPHModel = New ModelData(True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes the elements in the order ReadLimlFile reads them: root, geometries, model, pictures,
    ''' then a solution element around GPHModel. The geometry and picture writers get SaveFileName's
    ''' folder, not fileName's; that is why SaveToFile sets SaveFileName before a version 8 save.
    ''' </summary>
    Public Sub SaveLimlFile(ByVal fileName As String, ByVal fileFormatVersion As LimlFormatVersion)
        Dim settings As New Xml.XmlWriterSettings()
        settings.Indent = True
        settings.ConformanceLevel = Xml.ConformanceLevel.Fragment
        Using writer As Xml.XmlWriter = Xml.XmlWriter.Create(fileName, settings)
            Select Case fileFormatVersion
                Case LimlFormatVersion.v7
                    writer.WriteStartElement("liml")
                Case LimlFormatVersion.v8
                    writer.WriteStartElement("liml8")
                Case Else
                    Throw New Exception("E927454")
            End Select
            ' Version 7 output contains no geometry or background picture elements.
            If fileFormatVersion = LimlFormatVersion.v8 Then
                Geometries.WriteLimlFile(writer, IO.Path.GetDirectoryName(SaveFileName))
            End If
            MDLmodel.WriteLimlFile(writer, fileFormatVersion)
            If fileFormatVersion = LimlFormatVersion.v8 Then
                BackgroundPictures.WriteLimlFile(writer, IO.Path.GetDirectoryName(SaveFileName))
            End If
            writer.WriteStartElement("solution")
            GPHModel.WriteLimlFile(writer, fileFormatVersion)
            writer.WriteEndElement()
            writer.WriteEndElement()
            writer.Close()
        End Using
    End Sub
    ''' <summary>
    ''' Writes by extension. The node limit is checked on MDLmodel for every format and also on
    ''' GPHModel for .liml; over the limit, nothing is written. Only a version 8 .liml save clears
    ''' SaveChanges.
    ''' </summary>
    Public Sub SaveToFile(ByVal FileName As String, Optional ByVal stlAscii As Boolean = True, Optional ByVal fileFormatVersion As LimlFormatVersion = LimlFormatVersion.v8)
        If MDLmodel.NNGESGlobal > NodeLimit() Then
            MsgBox("Program not registered. Can't save more than " & NodeLimit() & " nodes")
            Return
        End If
        Dim fileEnd As String = IO.Path.GetExtension(FileName).ToUpper()
        ' Both image formats are saved from the form's rendered picture.
        If fileEnd = ".BMP" Then
            frmModel.SavePicture(FileName)
        ElseIf fileEnd = ".PNG" Then
            frmModel.SavePicture(FileName)
        ElseIf fileEnd = ".MSH" Then
            MDLmodel.WriteGmshAsciiFile(FileName)
        ElseIf fileEnd = ".STL" Then
            If stlAscii Then
                MDLmodel.WriteSTLasciiFile(FileName)
            Else
                MDLmodel.WriteSTLBinaryFile(FileName)
            End If
            ' A project named after an STL file follows the new STL name; a .liml project name is
            ' kept.
            If Not SaveFileName Is Nothing Then
                If SaveFileName.ToLower.EndsWith(".stl") Then
                    SaveFileName = FileName
                End If
            End If
        ElseIf fileEnd = ".WRL" Then
            ' Unlike the other exports, this writes whichever model is current, pre- or
            ' post-processing.
            CurrentModel().SaveVRMLPrePro(FileName)
        ElseIf fileEnd = ".LIML" Then
            If GPHModel.NNGESGlobal > NodeLimit() Then
                MsgBox("Program not registered. Can't save more than " & NodeLimit() & " nodes")
                Return
            End If
            ' A version 7 save leaves SaveFileName and SaveChanges unchanged, so the project still
            ' counts as unsaved.
            If fileFormatVersion = LimlFormatVersion.v7 Then
                MsgBox("Some information such as time dependent loads cannot be saved in the LISA Version 7 format.", MsgBoxStyle.Exclamation)
                SaveLimlFile(FileName, fileFormatVersion)
            ElseIf fileFormatVersion = LimlFormatVersion.v8 Then
                ' SaveFileName must hold the new name before writing, since SaveLimlFile takes the
                ' geometry and picture folders from it. On failure the old name is restored and
                ' the exception is rethrown.
                Dim previousSaveFileName As String = SaveFileName
                SaveFileName = FileName
                Try
                    SaveLimlFile(FileName, fileFormatVersion)
                Catch
                    SaveFileName = previousSaveFileName
                    Throw
                End Try
                SaveChanges = False
            End If
        Else
            MsgBox("Cannot save this file format")
        End If
    End Sub
    ''' <summary>
    ''' Returns True when the caller may go on (no changes, a completed save, or No) and False for
    ''' Cancel or for a save that left changes pending.
    ''' </summary>
    Public Function PromptSaveChanges() As Boolean
        If SaveChanges Then
            Select Case MessageBox.Show("Save changes?", "LISA", MessageBoxButtons.YesNoCancel)
                Case Windows.Forms.DialogResult.Yes
                    frmModel.Speichern_Click(Nothing, Nothing)
                    ' Judged by the global Project's flag: if the save handler did not save,
                    ' SaveChanges is still True and this returns False.
                    Return Not Project.SaveChanges
                Case Windows.Forms.DialogResult.No
                    Return True
                Case Else
                    Return False
            End Select
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Allocates 210 zeroed values per element and discards earlier contents; 0 elements gives an
    ''' empty array.
    ''' </summary>
    Public Sub InitializeStressStiffness(ByVal NumberOfElements As Integer)
        ReDim _StressStiffness(NumberOfElements * 210 - 1)
    End Sub
    Public Function NumberOfStressStiffnessElements() As Integer
        If _StressStiffness Is Nothing Then Return 0
        ' An empty array has upper bound -1, so the count comes out as 0.
        Return (UBound(_StressStiffness) + 1) \ 210
    End Function
    ''' <summary>
    ''' Element, Row and Col are 1-based, with Row and Col from 1 to 20. Row r's entries start at
    ''' (42-r)(r-1)/2, the number of entries in rows 1 to r-1; that product is always even, so the
    ''' division is exact. Example: element 2, row 3, col 5 gives 210 + 39 + 2 = 251, and row 5, col
    ''' 3 reads the same slot.
    ''' </summary>
    Default Public Property StressStiffness(ByVal Element As Integer, ByVal Row As Integer, ByVal Col As Integer) As Double
        Get
            If Col >= Row Then
                Return _StressStiffness((Element - 1) * 210 + ((42 - Row) * (Row - 1)) / 2 + Col - Row)
            Else
                Return _StressStiffness((Element - 1) * 210 + ((42 - Col) * (Col - 1)) / 2 + Row - Col)
            End If
        End Get
        Set(ByVal value As Double)
            If _StressStiffness Is Nothing Then
                Throw New Exception("E632464")
            End If
            ' Only the upper triangle is stored, so a write with Col below Row changes nothing;
            ' that value is read from the mirrored slot.
            If Col >= Row Then
                _StressStiffness((Element - 1) * 210 + ((42 - Row) * (Row - 1)) / 2 + Col - Row) = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Geometry files are located from the project file's folder.
    ''' </summary>
    Public Sub AddCadGeometry(ByVal fileName As String)
        Geometries.Add(fileName, IO.Path.GetDirectoryName(SaveFileName))
    End Sub
    ''' <summary>
    ''' Call before changing MDLmodel or Geometries: it stores a copy of the present state in the
    ''' next slot, which Undo later swaps back in. Background pictures and GPHModel are not kept.
    ''' </summary>
    Public Sub SaveForUndo()
        SaveChanges = True
        UndoIndex += 1
        If UndoIndex > UBound(UndoImage) Then
            UndoIndex = 0
        End If
        ' When the ring wraps onto the boundary, the boundary moves one slot ahead and the oldest
        ' snapshot is dropped; after ten saves from a fresh start, UndoIndex is 0 and the boundary
        ' is 1.
        If UndoIndex = UndoInvalidIndex Then
            UndoInvalidIndex += 1
            If UndoInvalidIndex > UBound(UndoImage) Then
                UndoInvalidIndex = 0
            End If
        End If
        ' Saving after an Undo makes this slot the newest, which drops any redo states beyond it.
        UndoTopIndex = UndoIndex
        UndoImage(UndoIndex) = MDLmodel.DeepCopy()
        UndoImageGeometry(UndoIndex) = Geometries.DeepCopy(Me)
    End Sub
    ''' <summary>
    ''' Returns False with nothing changed when no snapshot is left. Otherwise it swaps the current
    ''' state with the snapshot at UndoIndex, so that slot now holds the state just left, ready for
    ''' Redo. It then steps back, wrapping from 0 to 9. Example from a fresh start: SaveForUndo puts
    ''' state A in slot 1; after editing to B, Undo restores A, leaves B in slot 1 and sets
    ''' UndoIndex to 0.
    ''' </summary>
    Public Function Undo() As Boolean
        If UndoIndex = UndoInvalidIndex Then
            Undo = False
        Else
            ' The selection is cleared before copying, so the stored redo state carries no
            ' selection.
            MDLmodel.ClearSelection()
            Dim TempGeometries As GeometryCollection
            Dim TempImageModel As ModelData
            TempImageModel = MDLmodel.DeepCopy()
            TempGeometries = Geometries.DeepCopy(Me)
            MDLmodel = UndoImage(UndoIndex)
            Geometries = UndoImageGeometry(UndoIndex)
            UndoImage(UndoIndex) = TempImageModel
            UndoImageGeometry(UndoIndex) = TempGeometries
            UndoIndex = UndoIndex - 1
            If UndoIndex < 0 Then
                UndoIndex = UBound(UndoImage)
            End If
            Undo = True
        End If
    End Function
    ''' <summary>
    ''' Mirror of Undo: returns False at the newest slot. Otherwise it swaps the current state with
    ''' the next slot (9 wraps to 0) and moves UndoIndex onto it. Continuing the Undo example, Redo
    ''' swaps B back in from slot 1 and leaves A there.
    ''' </summary>
    Public Function Redo() As Boolean
        If UndoIndex = UndoTopIndex Then
            Redo = False
        Else
            MDLmodel.ClearSelection()
            Dim TempGeometries As GeometryCollection
            Dim TempImageModel As ModelData
            TempImageModel = MDLmodel.DeepCopy()
            TempGeometries = Geometries.DeepCopy(Me)
            Dim TempIndex As Integer
            TempIndex = UndoIndex + 1
            If TempIndex > UBound(UndoImage) Then
                TempIndex = 0
            End If
            MDLmodel = UndoImage(TempIndex)
            Geometries = UndoImageGeometry(TempIndex)
            UndoImage(TempIndex) = TempImageModel
            UndoImageGeometry(TempIndex) = TempGeometries
            UndoIndex = TempIndex
            Redo = True
        End If
    End Function
    ''' <summary>
    ''' Builds the tree as the model's first node, the geometry node, the remaining model nodes, the
    ''' pictures and the solution nodes. The model's list must hold at least one node. The Manager
    ''' flag is cleared afterwards.
    ''' </summary>
    Public Function ManagerTreeNodes() As List(Of Windows.Forms.TreeNode)
        Dim ManagerTreeNodeList As New List(Of Windows.Forms.TreeNode)
        Dim modelNodes As List(Of Windows.Forms.TreeNode) = MDLmodel.ManagerTreeNodes(Me)
        ManagerTreeNodeList.Add(modelNodes(0))
        modelNodes.RemoveAt(0)
        ManagerTreeNodeList.Add(Geometries.ManagerTreeNode())
        ManagerTreeNodeList.AddRange(modelNodes)
        ManagerTreeNodeList.AddRange(BackgroundPictures.ManagerTreeNodes())
        ManagerTreeNodeList.AddRange(GPHModel.ManagerTreeNodes(Me))
        ViewChanges.Manager = False
        Return ManagerTreeNodeList
    End Function
    ''' <summary>
    ''' The window title, tool enabling, mouse-mode checks and floating note are updated only when
    ''' the project or UIState Controls flag is set. The deflection button and the status bar are
    ''' updated on every call, and the flags are cleared at the end.
    ''' </summary>
    Public Sub RenderControls(ByVal timeGraph As ZedGraph.ZedGraphControl)
        Dim curMod As ModelData = CurrentModel()
        If ViewChanges.Controls Or UIState.ViewChanges.Controls Then
            ' Layout is suspended on each top-level control while many properties change, then
            ' resumed below.
            For Each ctl As System.Windows.Forms.Control In frmModel.Controls
                ctl.SuspendLayout()
            Next
            If SaveFileName = "" Then
                frmModel.Text = "LISA"
            Else
                frmModel.Text = System.IO.Path.GetFileName(SaveFileName) & " - LISA"
            End If
            ' Post-processing disables the model-editing tools; crack-opening mode disables most
            ' tools in either mode.
            frmModel.toolbarPost.Enabled = IsPostPro
            frmModel.toolbarModeler.Enabled = Not IsPostPro And Not UIState.OpenCracks
            frmModel.mnuDelete.Enabled = Not IsPostPro And Not UIState.OpenCracks
            frmModel.Laden.Enabled = Not IsPostPro And Not UIState.OpenCracks
            frmModel.Elements.Enabled = Not IsPostPro And Not UIState.OpenCracks
            frmModel.BtnLoad.Enabled = Not IsPostPro And Not UIState.OpenCracks
            frmModel.Tools.Enabled = Not UIState.OpenCracks
            frmModel.Undo.Enabled = Not UIState.OpenCracks
            frmModel.Redo.Enabled = Not UIState.OpenCracks
            frmModel.tvManager.Enabled = Not UIState.OpenCracks
            frmModel.cmdExitOpenCracks.Visible = UIState.OpenCracks
            frmModel.btnAnimate.Enabled = Not Project.GPHModel.HasTime()
            frmModel.PanMouse.Checked = UIState.MouseMode = MouseModeType.Pan
            frmModel.RotateMouse.Checked = UIState.MouseMode = MouseModeType.Rotate
            frmModel.ZoomWind.Checked = UIState.MouseMode = MouseModeType.Zoom
            frmModel.mnuSelectRectangle.Checked = UIState.MouseMode = MouseModeType.SelectRectangle
            frmModel.mnuSelectCircle.Checked = UIState.MouseMode = MouseModeType.SelectCircle
            frmModel.mnuTapeMeasure.Checked = UIState.MouseMode = MouseModeType.TapeMeasure
            frmModel.btnTapeMeasure.Checked = UIState.MouseMode = MouseModeType.TapeMeasure
            frmModel.OpenCracksToolStripMenuItem.Checked = UIState.OpenCracks
            frmModel.txtMovingInfo.Visible = False
            ' Places the note 20 pixels right of and below the drag start point, then pulls it
            ' back inside the render panel: with a panel 500 wide and a note 120 wide at left 450,
            ' Left becomes min(450, 380) = 380.
            If UIState.NoteNearMouse <> "" Then
                frmModel.txtMovingInfo.Text = UIState.NoteNearMouse
                frmModel.txtMovingInfo.Size = frmModel.txtMovingInfo.GetPreferredSize(New System.Drawing.Size(400, 20))
                frmModel.txtMovingInfo.Left = frmModel.pnlRender.ClientRectangle.Left + UIState.MouseDragStartX + 20
                frmModel.txtMovingInfo.Top = frmModel.pnlRender.ClientRectangle.Top + UIState.MouseDragStartY + 20
                frmModel.txtMovingInfo.Left = Math.Min(frmModel.txtMovingInfo.Left, frmModel.pnlRender.Width - frmModel.txtMovingInfo.Width)
                frmModel.txtMovingInfo.Top = Math.Min(frmModel.txtMovingInfo.Top, frmModel.pnlRender.Height - frmModel.txtMovingInfo.Height)
                frmModel.txtMovingInfo.Visible = True
            End If
            For Each ctl As System.Windows.Forms.Control In frmModel.Controls
                ctl.ResumeLayout()
            Next
        End If
        frmModel.DeflectedButton.Checked = Not (CurrentModel().DeformFactor = 0)
        ' A graphics error takes priority over the solve time, which in turn takes priority over
        ' the element and node counts.
        If UIState.GraphicsError() <> "" Then
            ' Line breaks are removed and the XNA namespace is shortened so the message fits on
            ' one status line.
            Dim errorString As String = (UIState.GraphicsError()).Replace(vbCrLf, "")
            errorString = errorString.Replace("Microsoft.Xna.Framework.Graphics", "mxfg")
            frmModel.Status.Text = "Error: " & errorString
        ElseIf Not CurrentModel().SolveStats Is Nothing Then
            frmModel.Status.Text = "Solved at " & CurrentModel().SolveStats.StartTime.ToString("yyyy-MM-ddTHH:mm:ss.FF")
        Else
            frmModel.Status.Text = ("Elements: " & Str(CurrentModel().NEGESGlobal) _
                                   & "     Nodes:" _
                                   & Str(CurrentModel().NNGESGlobal) & "     ")
        End If
        curMod.RenderControls(timeGraph)
        CommonCode.UIState.ViewChanges.Controls = False
        ViewChanges.Controls = False
        MDLmodel.NamedSelections.ViewChanges.General = False
    End Sub
    ''' <summary>
    ''' Both models are checked in either mode, since the manager tree shows nodes from both.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean
        Return ViewChanges.Manager Or MDLmodel.DoesItNeedToRefreshManager() Or GPHModel.DoesItNeedToRefreshManager() _
            Or Geometries.DoesItNeedToRefreshManager() _
            Or BackgroundPictures.DoesItNeedToRefreshManager()
    End Function
    ''' <summary>
    ''' Only the current model is checked, because only that model is drawn.
    ''' </summary>
    Public Function DoesItNeedToRenderGraphics() As Boolean
        Return ViewChanges.HeavyGraphics Or ViewChanges.LightGraphics Or ViewChanges.MeshInterior _
            Or CurrentModel().DoesItNeedToRenderGraphics() _
            Or BackgroundPictures.DoesItNeedToRenderGraphics()
    End Function
    ''' <summary>
    ''' Draws the current model, then gives the effect that model's world, view and projection
    ''' matrices so background pictures share its camera, and finally clears the graphics flags.
    ''' </summary>
    Public Sub RenderGraphics(ByVal xnaDevice As GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect)
        CurrentModel().RenderGraphics(xnaDevice, effect)
        effect.World = CurrentModel().DisplayInfo.GetMatWorld()
        effect.View = CurrentModel().DisplayInfo.GetMatView()
        effect.Projection = CurrentModel().DisplayInfo.GetMatProj()
        BackgroundPictures.RenderGraphics(xnaDevice, effect)
        ViewChanges.HeavyGraphics = False
        ViewChanges.LightGraphics = False
        ViewChanges.MeshInterior = False
    End Sub
    Public Property IsPostPro() As Boolean
        Get
            Return PostProActive
        End Get
        Set(ByVal value As Boolean)
            ' Nothing happens when the mode does not change.
            If PostProActive <> value Then
                ViewChanges.HeavyGraphics = True
                ViewChanges.Controls = True
                PostProActive = value
                ' The model being entered takes the display settings of the one being left but
                ' keeps its own hidden-line, loads and thick-shell choices. Entering
                ' post-processing also keeps the deformed/undeformed choice; leaving it switches
                ' that choice off.
                If PostProActive Then
                    Dim p1 As Boolean = GPHModel.DisplayInfo.HiddenLine
                    Dim p2 As Boolean = GPHModel.DisplayInfo.ShowLoads
                    Dim p3 As Boolean = GPHModel.DisplayInfo.ThickShells
                    Dim p4 As Boolean = GPHModel.DisplayInfo.DefUnDef
                    GPHModel.DisplayInfo = MDLmodel.DisplayInfo.DeepCopy()
                    GPHModel.DisplayInfo.HiddenLine = p1
                    GPHModel.DisplayInfo.ShowLoads = p2
                    GPHModel.DisplayInfo.DefUnDef = p4
                    GPHModel.DisplayInfo.ThickShells = p3
                Else
                    Dim p1 As Boolean = MDLmodel.DisplayInfo.HiddenLine
                    Dim p2 As Boolean = MDLmodel.DisplayInfo.ShowLoads
                    Dim p3 As Boolean = MDLmodel.DisplayInfo.ThickShells
                    MDLmodel.DisplayInfo = GPHModel.DisplayInfo.DeepCopy()
                    MDLmodel.DisplayInfo.HiddenLine = p1
                    MDLmodel.DisplayInfo.ShowLoads = p2
                    MDLmodel.DisplayInfo.ThickShells = p3
                    MDLmodel.DisplayInfo.DefUnDef = False
                End If
                ' When post-processing starts, a polyline mouse mode is switched to rectangle
                ' selection.
                If PostProActive Then
                    Select Case UIState.MouseMode
                        Case MouseModeType.PolyLine
                            UIState.MouseMode = MouseModeType.SelectRectangle
                    End Select
                End If
                UIState.NoteNearMouse = ""
            End If
        End Set
    End Property
    Public Function CurrentViewSettings() As ViewSettings
        If IsPostPro Then
            Return GPHModel.DisplayInfo
        Else
            Return MDLmodel.DisplayInfo
        End If
    End Function
    Public Function CurrentModel() As ModelData
        If IsPostPro Then
            Return GPHModel
        Else
            Return MDLmodel
        End If
    End Function
    ''' <summary>
    ''' Picture files are located from the project file's folder.
    ''' </summary>
    Public Sub AddBackgroundPicture(ByVal fileName As String)
        BackgroundPictures.AddPicture(fileName, System.IO.Path.GetDirectoryName(SaveFileName))
    End Sub
    ''' <summary>
    ''' Turns a solved model into the solution: it takes GPHModel's display settings, its tables and
    ''' its current named-selection type, and gets an empty selection. All of this reads the old
    ''' GPHModel, so it must come before the last line replaces it.
    ''' </summary>
    Public Sub InstallSolution(ByVal fromModel As ModelData)
        fromModel.IsSolution = True
        fromModel.DisplayInfo = GPHModel.DisplayInfo
        fromModel.CopyTablesFrom(GPHModel)
        fromModel.ClearSelection()
        fromModel.NamedSelections.CurrentType(fromModel) = GPHModel.NamedSelections.CurrentType(GPHModel)
        GPHModel = fromModel
    End Sub
End Class
