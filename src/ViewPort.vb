' Drives the model window's 3D viewport and its time graph. RefreshAll runs once per refresh. It
' creates the XNA device through InitD3D, or re-creates or resets it, when the device is missing,
' the render panel has changed size, or the device awaits a reset. It then sets up the shared
' BasicEffect and render states, clears the screen, and lets Project and UIState draw before
' presenting. After that it rebuilds the manager tree when Project asks and renders the time
' graph. The ZedGraph methods share a LineObj tagged "cursor": InitializeGraph creates it,
' SetCursorPosition moves it and UpdateCursorButton lines a button up with it, so they find
' nothing to act on until InitializeGraph has run.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics

Class ViewPort

    ''' <summary>
    ''' Created on the first successful render and reused by every later call, so its lights and
    ''' settings are reassigned each time rather than rebuilt.
    ''' </summary>
    Private effect As Graphics.BasicEffect

    Public Sub RefreshAll()
        ' Drawing happens only if this ends up True. Each later assignment overwrites it, so a
        ' flag that needs rendering can be cancelled by a failed InitD3D, e.g. UIState sets True,
        ' then a resize calls InitD3D, which returns False, and nothing is drawn.
        Dim AllControlsReady As Boolean = False
        If UIState.DoesItNeedToRenderGraphics() Then AllControlsReady = True
        If Project.DoesItNeedToRenderGraphics() Then AllControlsReady = True
        ' Errors are cleared before drawing, so after this pass UIState holds only errors that
        ' AddGraphicsError recorded during it.
        UIState.ClearGraphicsErrors()
        If XnaDevice Is Nothing Then AllControlsReady = InitD3D(XnaDevice)
        ' The stored size is updated before InitD3D runs, so a panel going from 800x600 to
        ' 1024x600 triggers exactly one reset and no repeat on the next call.
        If Not GraphicsWidth = frmModel.pnlRender.ClientRectangle.Width Or
           Not GraphicsHeight = frmModel.pnlRender.ClientRectangle.Height Then
            GraphicsWidth = frmModel.pnlRender.ClientRectangle.Width
            GraphicsHeight = frmModel.pnlRender.ClientRectangle.Height
            AllControlsReady = InitD3D(XnaDevice)
        End If
        If XnaDevice IsNot Nothing Then
            ' NotReset means the device was lost and can now be reset; InitD3D performs that
            ' reset.
            If XnaDevice.GraphicsDeviceStatus = GraphicsDeviceStatus.NotReset Then
                AllControlsReady = InitD3D(XnaDevice)
            End If
        End If
        If AllControlsReady Then
            ' A DeviceLostException is swallowed on purpose: the next RefreshAll sees NotReset and
            ' reinitialises the device. Any other exception is stored through UIState instead of
            ' escaping the refresh.
            Try
                If effect Is Nothing Then
                    effect = New Graphics.BasicEffect(XnaDevice, Nothing)
                End If
                effect.VertexColorEnabled = True
                ' Ambient grey at 160 plus two directional lights, both along +Z, with light 0 at
                ' 204 grey and light 1 at 95 grey.
                effect.AmbientLightColor = New Graphics.Color(160, 160, 160).ToVector3
                effect.DirectionalLight0.DiffuseColor = New Graphics.Color(204, 204, 204).ToVector3
                effect.DirectionalLight0.Direction = New Vector3(0, 0, 1)
                effect.DirectionalLight0.Enabled = True
                effect.DirectionalLight1.DiffuseColor = New Graphics.Color(95, 95, 95).ToVector3
                effect.DirectionalLight1.Direction = New Vector3(0, 0, 1)
                XnaDevice.RenderState.DepthBufferEnable = True
                ' No culling, so triangles draw whichever way they face.
                XnaDevice.RenderState.CullMode = CullMode.None
                ' The small depth bias together with LessEqual lets primitives at the same depth
                ' as earlier ones still pass the depth test.
                XnaDevice.RenderState.DepthBias = 0.0005
                XnaDevice.RenderState.DepthBufferFunction = CompareFunction.LessEqual
                ' Pixels with alpha below 200 are discarded without blending, so texels that
                ' BitMapToTexture made transparent (alpha 0) vanish.
                XnaDevice.RenderState.AlphaFunction = CompareFunction.GreaterEqual
                XnaDevice.RenderState.ReferenceAlpha = 200
                XnaDevice.RenderState.AlphaTestEnable = True
                Dim ClearColor As New Graphics.Color
                ' The background colour comes from a different setting in post-processing mode,
                ' and its ARGB integer is used as the packed colour.
                If Project.IsPostPro Then 'post pro
                    ClearColor.PackedValue = My.Settings.BackgroundColorSolution.ToArgb
                Else
                    ClearColor.PackedValue = My.Settings.BackgroundColor.ToArgb
                End If
                ' Colour and depth are cleared together, with depth set to 1.0, the far plane, so
                ' the first geometry always passes LessEqual.
                XnaDevice.Clear(ClearOptions.Target Or ClearOptions.DepthBuffer, ClearColor, 1.0F, 0)
                ' Project draws first and UIState second, so UI overlays are drawn on top of the
                ' model at equal depth.
                Project.RenderGraphics(XnaDevice, effect)
                UIState.RenderGraphics(XnaDevice, effect)
                XnaDevice.Present()
            Catch ex As DeviceLostException
            Catch ex As Exception
                UIState.AddGraphicsError(ex)
            End Try
        End If
        ' The new ImageList is attached before the old one is disposed, so the tree never points
        ' at a disposed list.
        If Project.DoesItNeedToRefreshManager Then
            Dim oldImageList As ImageList = frmModel.tvManager.ImageList
            frmModel.tvManager.ImageList = New ImageList
            If oldImageList IsNot Nothing Then oldImageList.Dispose()
            frmModel.tvManager.ImageList.ColorDepth = ColorDepth.Depth32Bit
            frmModel.tvManager.ImageList.ImageSize = New Size(16, 16)
            frmModel.tvManager.ImageList.TransparentColor = System.Drawing.Color.Fuchsia
            ' Images are indexed by the order they are added: Blank is 0, materialIcon2b is 1 and
            ' TableResults is 25. Inserting an image in the middle shifts every later index that
            ' node ImageIndex values refer to.
            frmModel.tvManager.ImageList.Images.Add(My.Resources.Blank)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.materialIcon2b)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.PrePro)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.PostPro)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.SumReactions)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.NodeSelection)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.FaceSelection)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.ElementSelection)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.JigsawPiece)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.LoadsAndConstraints)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.geometry)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.FolderMaterials)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.FolderComponents)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.FolderNamedSelections)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.FolderSolution)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.FolderGeometry)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.FolderLoads)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.Lightning)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.FilePagePicture)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.InitialConditions)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.FolderInitialConditions)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.LoadAndConstraint)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.thermometer)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.gravity)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.loadcases)
            frmModel.tvManager.ImageList.Images.Add(My.Resources.TableResults)
            ' Repainting is suspended while the nodes are cleared and refilled, so the tree does
            ' not redraw for each node added.
            frmModel.tvManager.BeginUpdate()
            frmModel.tvManager.Nodes.Clear()
            frmModel.tvManager.Nodes.AddRange(Project.ManagerTreeNodes.ToArray)
            frmModel.tvManager.EndUpdate()
        End If
        ' render time graphs
        Project.RenderControls(frmModel.graphTime)
    End Sub

    ''' <summary>
    ''' Works on the caller's variable by reference, so creating a device assigns XnaDevice itself.
    ''' It returns False when there is no window handle, when the device is lost and cannot be reset
    ''' yet, or when creation or reset throws; RefreshAll then skips drawing and tries again on a
    ''' later call.
    ''' </summary>
    Private Function InitD3D(ByRef device As GraphicsDevice) As Boolean
        ' Setup presentation parameters and create the graphics device.
        Dim presentationParams As New PresentationParameters
        presentationParams.SwapEffect = SwapEffect.Discard
        presentationParams.EnableAutoDepthStencil = True
        ' The 16-bit depth buffer created here is the one RefreshAll enables and clears to 1.0.
        presentationParams.AutoDepthStencilFormat = DepthFormat.Depth16
        ' A zero width and height leave the back-buffer size to the device window, so a reset
        ' after a resize picks up the new panel size.
        presentationParams.BackBufferWidth = 0
        presentationParams.BackBufferHeight = 0
        presentationParams.DeviceWindowHandle = GraphicsWindow
        Try
            If device Is Nothing Then
                ' Without a window handle there is nothing to render into, so device creation is
                ' put off.
                If Not GraphicsWindow = Nothing Then
                    Dim adapter As GraphicsAdapter = GraphicsAdapter.Adapters(0)
                    device = New GraphicsDevice(adapter, Graphics.DeviceType.Hardware, GraphicsWindow, presentationParams)
                Else
                    Return False
                End If
            Else
                ' A lost device cannot be reset yet. Returning False leaves the retry to a later
                ' RefreshAll, once the status becomes NotReset.
                If device.GraphicsDeviceStatus = GraphicsDeviceStatus.Lost Then
                    Return False
                Else
                    device.Reset(presentationParams)
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
        ' make sure we got everything setup
        If device Is Nothing Then Return False
        ' load font (ghetto allert: move to D3D resources loading)
        If Tex_Font Is Nothing Then
            ' Textures are loaded only while they are Nothing, so resets reuse them and only the
            ' first successful call loads them.
            BitMapToTexture(device, My.Resources.fonttexture, Tex_Font, Color.White)
        End If
        If Tex_FontBold Is Nothing Then
            BitMapToTexture(device, My.Resources.fonttexturebold, Tex_FontBold, Color.White)
        End If
        If Tex_SelectedNodeCurrent Is Nothing Then
            BitMapToTexture(device, My.Resources.nodedotcurrentselection, Tex_SelectedNodeCurrent, Color.Fuchsia)
        End If
        If Tex_SelectedNodeNamed Is Nothing Then
            BitMapToTexture(device, My.Resources.nodedotnamedselection, Tex_SelectedNodeNamed, Color.Fuchsia)
        End If
        ' return success
        Return True
    End Function

    ''' <summary>
    ''' Copies the bitmap pixel by pixel into a row-major Color array, the layout SetData expects. A
    ''' 16x8 bitmap gives 128 entries, and pixel (i=3, j=2) lands at index 2*16+3 = 35.
    ''' </summary>
    Private Sub BitMapToTexture(ByVal device As GraphicsDevice, ByVal sourceBitMap As Bitmap, ByRef destinationTexture As Texture2D, ByVal transparentColor As Graphics.Color)
        ' now for a ghetto load: create a temp four byte array and then convert to texture
        Dim fontData(sourceBitMap.Width * sourceBitMap.Height - 1) As Graphics.Color
        Dim fontDataIndex As Integer = 0
        For j As Integer = 0 To sourceBitMap.Height - 1
            For i As Integer = 0 To sourceBitMap.Width - 1
                fontData(fontDataIndex).R = sourceBitMap.GetPixel(i, j).R
                fontData(fontDataIndex).G = sourceBitMap.GetPixel(i, j).G
                fontData(fontDataIndex).B = sourceBitMap.GetPixel(i, j).B
                ' Every pixel starts fully opaque; the bitmap's own alpha is ignored.
                fontData(fontDataIndex).A = 255
                ' The comparison covers all four channels, so a match needs an opaque
                ' transparentColor; White and Fuchsia as passed by InitD3D are opaque. Matching
                ' pixels get alpha 0, below the alpha test reference of 200.
                If fontData(fontDataIndex) = transparentColor Then
                    fontData(fontDataIndex).A = 0
                End If
                fontDataIndex += 1
            Next
        Next
        destinationTexture = New Texture2D(device, sourceBitMap.Width, sourceBitMap.Height)
        destinationTexture.SetData(fontData)
    End Sub

    Public Sub RenderToFile(ByRef FileName As String)
        If Not XnaDevice Is Nothing Then
            ' The texture takes the current viewport size and the display-mode format so it can
            ' receive a copy of the back buffer.
            Dim texture As Texture2D = New ResolveTexture2D(XnaDevice, GraphicsWidth, GraphicsHeight, 1,
                                         GraphicsAdapter.Adapters(0).CurrentDisplayMode.Format)
            XnaDevice.ResolveBackBuffer(texture)
            ' Lower-casing lets ".PNG" match as well. Extensions other than .bmp and .png write no
            ' file, but the texture is still disposed.
            Dim extension As String = System.IO.Path.GetExtension(FileName).ToLower
            If extension = ".bmp" Then
                ' save as bmp
                texture.Save(FileName, ImageFileFormat.Bmp)
            ElseIf extension = ".png" Then
                ' save as png
                texture.Save(FileName, ImageFileFormat.Png)
            End If
            texture.Dispose()
        End If
    End Sub


    ''' <summary>
    ''' Replaces every curve on the time graph with up to three new ones, red, green and blue. A
    ''' curve is added only when its label is non-empty, so an empty label drops its points even
    ''' when points are given.
    ''' </summary>
    Public Sub AddTimeGraphCurve(ByVal label1 As String,
                                 ByVal points1 As ZedGraph.PointPairList,
                                 Optional ByVal label2 As String = "",
                                 Optional ByVal points2 As ZedGraph.PointPairList = Nothing,
                                 Optional ByVal label3 As String = "",
                                 Optional ByVal points3 As ZedGraph.PointPairList = Nothing)
        With frmModel.graphTime.GraphPane
            ' replace any PointPairList.infinite with the current Max time (= LoadCase.Duration) , because we cannot evaluate x=infinite ! ( warning, testing equality with infinite is unstable, so we might better bypass this test and systematically r-spelace the not-measureable values by the max values)
            If points1 IsNot Nothing Then
                If points1.Count > 0 Then
                    ' Only the last point is checked. An infinite X there is overwritten in the
                    ' caller's list with the X-axis maximum, e.g. (+Inf, 5) becomes (1, 5) under
                    ' InitializeGraph's 0 to 1 range.
                    If Double.IsPositiveInfinity(points1(points1.Count - 1).X) Then points1(points1.Count - 1).X = .XAxis.Scale.Max
                End If
            End If
            If points2 IsNot Nothing Then
                If points2.Count > 0 Then
                    If Double.IsPositiveInfinity(points2(points2.Count - 1).X) Then points2(points2.Count - 1).X = .XAxis.Scale.Max
                End If
            End If
            If points3 IsNot Nothing Then
                If points3.Count > 0 Then
                    If Double.IsPositiveInfinity(points3(points3.Count - 1).X) Then points3(points3.Count - 1).X = .XAxis.Scale.Max
                End If
            End If
            ' now we can add the curves
            .CurveList.Clear()
            If label1 <> "" Then
                Dim thisCurve = .AddCurve(label1, points1, System.Drawing.Color.Red, ZedGraph.SymbolType.None)
                thisCurve.Line.IsAntiAlias = True
                thisCurve.Line.Width = 2
            End If
            If label2 <> "" Then
                Dim thisCurve = .AddCurve(label2, points2, System.Drawing.Color.Green, ZedGraph.SymbolType.None)
                thisCurve.Line.IsAntiAlias = True
                thisCurve.Line.Width = 2
            End If
            If label3 <> "" Then
                Dim thisCurve = .AddCurve(label3, points3, System.Drawing.Color.Blue, ZedGraph.SymbolType.None)
                thisCurve.Line.IsAntiAlias = True
                thisCurve.Line.Width = 2
            End If
            ' The Y axis is fully autoscaled while the X axis keeps its fixed range. AxisChange
            ' recomputes the scales from the new curves before Refresh redraws.
            .YAxis.Scale.MinAuto = True
            .YAxis.Scale.MaxAuto = True
            .YAxis.Scale.MajorStepAuto = True
            .YAxis.Scale.MinorStepAuto = True
            .YAxis.CrossAuto = True
            .YAxis.Scale.MagAuto = True
            .YAxis.Scale.FormatAuto = True
            .AxisChange()
            frmModel.graphTime.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Can be called again safely: curves are cleared and any earlier cursor is removed before a
    ''' new one is added, so the graph never holds two cursors.
    ''' </summary>
    Public Sub InitializeGraph()
        With frmModel.graphTime.GraphPane
            .CurveList.Clear()
            .Title.IsVisible = False
            ' For this example we'll change some of the plot characteristics from the defaults.
            ' Adjust the axis labels to be more generic.
            .XAxis.Title.Text = "time"
            ' The Y title is left empty because the curve labels in the legend name the plotted
            ' values.
            .YAxis.Title.Text = ""

            ' Remove the plot area border
            .Border.IsVisible = False

            ' Match Fill to Panel Color
            .Fill.Color = frmModel.spltGraphicAndTime.Panel2.BackColor

            ' Set the margins to 0 in order to maximize the drawing area.
            ' In ZedGraph, the margin is measured in points, so setting it
            ' to a value of 0 means that there will no margin.
            .Margin.Left = 0.0F
            .Margin.Right = 0.0F
            .Margin.Bottom = 0.0F
            .Margin.Top = 5.0F
            ' Move the legend location
            ' close to the graph
            .Legend.Position = ZedGraph.LegendPos.InsideTopRight
            ' Turn off the font scaling.  This means that the font will not be scaled to compensate for
            ' rescaling of the plot
            .IsFontsScaled = False
            .YAxis.Scale.FontSpec.Size = 9
            .YAxis.Title.FontSpec.Size = 9
            .YAxis.MinSpace = 50
            .Y2Axis.MinSpace = 10
            .XAxis.Scale.FontSpec.Size = 9
            .XAxis.Title.FontSpec.Size = 9
            .XAxis.MinSpace = 30
            .XAxis.MajorTic.IsOpposite = False
            .XAxis.MinorTic.IsOpposite = False
            ' Autoscaling on X is turned off with a 0 to 1 range, which AddTimeGraphCurve reads as
            ' the maximum time.
            .XAxis.Scale.MinAuto = False
            .XAxis.Scale.MaxAuto = False
            .XAxis.Scale.Min = 0
            .XAxis.Scale.Max = 1
            ' and setup the cursor object
            .GraphObjList.Remove(.GraphObjList("cursor"))
            Dim lineobj As New ZedGraph.LineObj
            lineobj.Tag = "cursor"
            ' X is in time units and Y in fractions of the chart. Zero width makes the line
            ' vertical, and a height of 2 from Y 0 covers more than the full chart height at the
            ' cursor's time.
            lineobj.Location.CoordinateFrame = ZedGraph.CoordType.XScaleYChartFraction
            lineobj.Location.Width = 0
            lineobj.Location.Y = 0
            lineobj.Location.Height = 2
            .GraphObjList.Add(lineobj)
            frmModel.graphTime.Refresh()
        End With
    End Sub

    Public Sub SetCursorPosition(ByVal positionTime As Double)
        Dim lineobj As ZedGraph.LineObj
        With frmModel.graphTime.GraphPane
            ' Looks the cursor up by its tag, so nothing moves before InitializeGraph has created
            ' it.
            lineobj = .GraphObjList("cursor")
            If lineobj IsNot Nothing Then
                ' No clamping is done: with the 0 to 1 axis, 0.5 puts the cursor mid-axis, and
                ' values outside the range put it off the axis.
                lineobj.Location.X = positionTime
                frmModel.graphTime.Refresh()
                UpdateCursorButton(frmModel)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Centres the cursor button on the cursor line. Graph Left 10, cursor pixel X 200 and button
    ''' width 20 give Left = 10 + 200 - 10 = 200. The button's bottom edge lines up with the
    ''' play/pause button's bottom edge.
    ''' </summary>
    Public Sub UpdateCursorButton(ByVal mainForm As frmModel)
        Dim lineobj As ZedGraph.LineObj
        With mainForm.graphTime.GraphPane
            lineobj = .GraphObjList("cursor")
            If lineobj IsNot Nothing Then
                ' A temporary Graphics lets the pane compute its chart rectangle before the cursor
                ' location is turned into pixels; it is disposed straight away.
                Dim cursorGraphics = mainForm.graphTime.CreateGraphics
                Dim ChartRectangle = .CalcChartRect(cursorGraphics)
                cursorGraphics.Dispose()
                mainForm.cmdTimeCursor.Left = mainForm.graphTime.Left + CInt(lineobj.Location.TransformTopLeft(mainForm.graphTime.GraphPane).X) - mainForm.cmdTimeCursor.Width \ 2
                mainForm.cmdTimeCursor.Top = mainForm.cmdPlayPause.Top + mainForm.cmdPlayPause.Height - mainForm.cmdTimeCursor.Height
            End If
        End With
    End Sub

End Class
