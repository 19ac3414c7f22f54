' Holds the interactive view state (mouse mode, drag origin, rubber-band selection shape, a
' floating number label and the latest graphics error) and draws the 2D overlay for it with XNA.
' Setters that change what is shown raise flags in ViewChanges: overlay values set LightGraphics,
' mode and note changes set Controls, and OpenCracks also sets HeavyGraphics.
' DoesItNeedToRenderGraphics reports the LightGraphics flag, and RenderGraphics draws the rubber
' band and then the number label before clearing that flag. As a result, the overlay is redrawn
' only after some overlay value was assigned. Overlay coordinates have their origin at the
' top-left of the graphics area with Y growing downward, and they are converted to a centered
' orthographic space only while vertices are built.
Imports Microsoft.Xna.Framework

Friend Class UIStateClass
    Private _MouseMode As MouseModeType
    Public ClickedNode As Integer
    Private _NoteNearMouse As String
    Private _RubberBandShape As RUBBERBAND
    Private _RubberBandX2 As Double
    Private _RubberBandY2 As Double
    Private _RubberBandRadius As Double
    ''' <summary>
    ''' The drag start point is also the rubber band's first point: RubberBandX1 and RubberBandY1
    ''' return these fields, and the circle uses them as its center.
    ''' </summary>
    Public MouseDragStartX As Single
    Public MouseDragStartY As Single
    Public MouseDragPreviousY As Single
    Private _OpenCracks As Boolean
    Public InADrag As Boolean
    Public ClickedOnTriad As Boolean
    Private GraphicsErrors As New List(Of String)
    ''' <summary>
    ''' This initial value acts as a marker. RenderTapeMeasureNumber draws nothing while
    ''' NumberInFront equals exactly this value, so assigning it back hides the label.
    ''' </summary>
    Private _NumberInFront As Single = 1.0633824E+37F
    Private _NumberInFrontX As Double
    Private _NumberInFrontY As Double
    ''' <summary>
    ''' These are redraw flags that the setters below raise and that RenderGraphics clears for
    ''' LightGraphics once the overlay has been drawn.
    ''' </summary>
    Public ViewChanges As ViewInvalidation

    Public Property NumberInFront() As Single
        Get
            Return _NumberInFront
        End Get
        Set(ByVal value As Single)
            ' The flag is raised on every assignment, even when the value is unchanged, so the
            ' label is redrawn on the next pass.
            ViewChanges.LightGraphics = True
            _NumberInFront = value
        End Set
    End Property

    Public Property NumberInFrontX() As Double
        Get
            Return _NumberInFrontX
        End Get
        Set(ByVal value As Double)
            ViewChanges.LightGraphics = True
            _NumberInFrontX = value
        End Set
    End Property

    Public Property NumberInFrontY() As Double
        Get
            Return _NumberInFrontY
        End Get
        Set(ByVal value As Double)
            ViewChanges.LightGraphics = True
            _NumberInFrontY = value
        End Set
    End Property

    Public Property MouseMode() As MouseModeType
        Get
            Return _MouseMode
        End Get
        Set(ByVal value As MouseModeType)
            ' Controls is flagged only on a real change, but RefreshAll runs on every assignment,
            ' including one that repeats the current mode.
            If _MouseMode <> value Then
                ViewChanges.Controls = True
            End If
            _MouseMode = value
            WindowView.RefreshAll()
        End Set
    End Property
    Public Sub SelectRectangleOrCircle()
        ' An existing circle or rectangle selection mode is kept, and any other mode switches to
        ' rectangle selection.
        If MouseMode <> MouseModeType.SelectCircle And MouseMode <> MouseModeType.SelectRectangle Then
            MouseMode = MouseModeType.SelectRectangle
        Else
            ' The setter is not invoked on this branch, so the refresh is done here to give the
            ' same visible effect as the other branch.
            WindowView.RefreshAll()
        End If
    End Sub
    Public Sub AddClick(ByVal X As Double, ByVal Y As Double)
        ' ClickedNode is overwritten with whatever frmModel.PickNode returns for the point. No
        ' check is made on the result here.
        ClickedNode = frmModel.PickNode(X, Y)
    End Sub
    Public Sub ClearGraphicsErrors()
        GraphicsErrors.Clear()
    End Sub
    Public Sub AddGraphicsError(ByVal e As Exception)
        ' Running out of video memory is stored as a short message, while any other exception
        ' keeps its full ToString text, including the stack trace.
        If TypeOf e Is Graphics.OutOfVideoMemoryException Then
            GraphicsErrors.Add("Out of video memory")
        Else
            GraphicsErrors.Add(e.ToString)
        End If
    End Sub
    ''' <summary>
    ''' Only the most recent message is returned, or an empty string when the list is empty. Older
    ''' entries stay until ClearGraphicsErrors.
    ''' </summary>
    Public Function GraphicsError() As String
        If GraphicsErrors.Count > 0 Then
            Return GraphicsErrors(GraphicsErrors.Count - 1)
        Else
            Return ""
        End If
    End Function

    Public Property RubberBandShape() As RUBBERBAND
        Get
            Return _RubberBandShape
        End Get
        Set(ByVal value As RUBBERBAND)
            _RubberBandShape = value
            ViewChanges.LightGraphics = True
        End Set
    End Property
    ''' <summary>
    ''' This property is read-only and derived. To move the rubber band's first corner, change
    ''' MouseDragStartX instead.
    ''' </summary>
    Public ReadOnly Property RubberBandX1() As Double
        Get
            Return MouseDragStartX
        End Get
    End Property
    Public ReadOnly Property RubberBandY1() As Double
        Get
            Return MouseDragStartY
        End Get
    End Property
    Public Property RubberBandX2() As Double
        Get
            Return _RubberBandX2
        End Get
        Set(ByVal value As Double)
            _RubberBandX2 = value
            ViewChanges.LightGraphics = True
        End Set
    End Property
    Public Property RubberBandY2() As Double
        Get
            Return _RubberBandY2
        End Get
        Set(ByVal value As Double)
            _RubberBandY2 = value
            ViewChanges.LightGraphics = True
        End Set
    End Property
    Public Property RubberBandRadius() As Double
        Get
            Return _RubberBandRadius
        End Get
        Set(ByVal value As Double)
            _RubberBandRadius = value
            ViewChanges.LightGraphics = True
        End Set
    End Property
    Public Property NoteNearMouse() As String
        Get
            Return _NoteNearMouse
        End Get
        Set(ByVal value As String)
            _NoteNearMouse = value
            ' Controls is flagged on every assignment, even when the same note is set again.
            ViewChanges.Controls = True
        End Set
    End Property
    Public Property OpenCracks() As Boolean
        Get
            Return _OpenCracks
        End Get
        Set(ByVal value As Boolean)
            ' A real change flags both the controls and the heavy graphics, and reassigning the
            ' same value flags nothing.
            If _OpenCracks <> value Then
                ViewChanges.Controls = True
                ViewChanges.HeavyGraphics = True
            End If
            _OpenCracks = value
        End Set
    End Property
    ''' <summary>
    ''' Only LightGraphics is checked here. Controls and HeavyGraphics changes alone do not trigger
    ''' this overlay pass.
    ''' </summary>
    Public Function DoesItNeedToRenderGraphics() As Boolean
        If ViewChanges.LightGraphics Then Return True
        Return False
    End Function

    Public Sub RenderGraphics(ByVal xnaDevice As Graphics.GraphicsDevice, ByRef effect As Graphics.BasicEffect)
        Dim VertexBufferRubberband As Microsoft.Xna.Framework.Graphics.VertexBuffer
        Dim VertexCountRubberband As Integer = 0
        Dim Vertices() As Graphics.VertexPositionColor
        Dim VertexIndex As Integer = 0
        ' Each shape gets an array sized to exactly the vertex count its builder writes: 8 for a
        ' rectangle, 80 for a circle and 2 for a line. When the shape is None, the count stays 0.
        If UIState.RubberBandShape <> RUBBERBAND.None Then
            If UIState.RubberBandShape = RUBBERBAND.Rectangle Then
                ReDim Vertices(8 - 1)
                VertexCountRubberband = MakeRubberBandRectangle(Vertices, VertexIndex)
            ElseIf UIState.RubberBandShape = RUBBERBAND.Circle Then
                ReDim Vertices(80 - 1)
                VertexCountRubberband = MakeRubberBandCircle(Vertices, VertexIndex)
            ElseIf UIState.RubberBandShape = RUBBERBAND.Line Then
                ReDim Vertices(1)
                VertexCountRubberband = MakeRubberBandLine(Vertices, VertexIndex)
            End If
            ' This maps top-left, Y-down coordinates into the centered orthographic space. For
            ' example, with an 800 by 600 area, the point (100, 50) becomes (-300, 250), and Z of
            ' -0.1 places it within the 0 to 4000 depth range.
            For I As Integer = 0 To VertexCountRubberband - 1
                Vertices(I).Position.Z = -0.1
                Vertices(I).Position.X += -GraphicsWidth / 2
                Vertices(I).Position.Y = GraphicsHeight / 2 - Vertices(I).Position.Y
                Vertices(I).Color.PackedValue = &HFF888800UI
            Next
        End If
        ' A buffer is built only when vertices were produced. With no shape, the buffer stays
        ' Nothing.
        If VertexCountRubberband > 0 Then
            VertexBufferRubberband = New Microsoft.Xna.Framework.Graphics.VertexBuffer(xnaDevice, GetType(Graphics.VertexPositionColor), VertexCountRubberband, Graphics.BufferUsage.None)
            VertexBufferRubberband.SetData(Vertices)
        Else
            VertexBufferRubberband = Nothing
        End If
        effect.World = Matrix.Identity
        effect.View = Matrix.Identity
        ' The identity world and view together with this projection make one unit equal one pixel,
        ' with the origin at the center of the graphics area.
        effect.Projection = Matrix.CreateOrthographic(GraphicsWidth, GraphicsHeight, 0, 4000)
        effect.LightingEnabled = False
        ' The depth test is turned off so the overlay shows over the model whatever its depth.
        ' Afterwards it is turned back on, and lighting is re-enabled.
        xnaDevice.RenderState.DepthBufferEnable = False
        Direct3D.RenderAVertexBuffer(xnaDevice, effect, VertexBufferRubberband, Graphics.PrimitiveType.LineList, False)
        ' The buffer is created and disposed on every call, so nothing is kept between frames.
        If VertexBufferRubberband IsNot Nothing Then VertexBufferRubberband.Dispose()
        xnaDevice.RenderState.DepthBufferEnable = True
        effect.LightingEnabled = True

        RenderTapeMeasureNumber(xnaDevice, effect)
        ' The flag is cleared only after both the rubber band and the label have been drawn.
        ViewChanges.LightGraphics = False
    End Sub

    ''' <summary>
    ''' Draws NumberInFront as text on a filled box centered on (NumberInFrontX, NumberInFrontY), in
    ''' the same top-left, Y-down coordinates as the rubber band.
    ''' </summary>
    Private Sub RenderTapeMeasureNumber(ByVal xnaDevice As Graphics.GraphicsDevice, ByRef effect As Graphics.BasicEffect)
        Dim Vertices(6 - 1) As Direct3D.VertexPositionNormalColor
        Dim I As Integer
        effect.World = Matrix.Identity
        effect.View = Matrix.Identity
        effect.Projection = Matrix.CreateOrthographic(GraphicsWidth, GraphicsHeight, 0, 4000)
        xnaDevice.RenderState.DepthBufferEnable = False

        If NumberInFront <> 1.0633824E+37F Then
            ' CStr formats with the current culture, so the decimal separator, and with it the box
            ' width, can differ between machines.
            Dim strNum As String = CStr(NumberInFront)
            For I = 0 To 6 - 1
                Vertices(I).position.Z = -0.1F
                Vertices(I).normal.Z = -1.0F
                Vertices(I).color = Microsoft.Xna.Framework.Graphics.Color.Goldenrod
            Next I
            ' The box allows 9 units per character and 13 units of height, plus 2 units of padding
            ' at the sides and bottom. For "12.5" at center cx, the box runs from cx-20 to cx+20
            ' horizontally and from cy-8.5 to cy+6.5 vertically. Vertices 0-2 and 3-5 form two
            ' triangles covering it.
            Vertices(0).position.X = CSng(-GraphicsWidth / 2 + NumberInFrontX - 9 * strNum.Length / 2 - 2)
            Vertices(0).position.Y = CSng(GraphicsHeight / 2 - NumberInFrontY - 13 / 2 - 2)
            Vertices(1).position.X = CSng(-GraphicsWidth / 2 + NumberInFrontX + 9 * strNum.Length / 2 + 2)
            Vertices(1).position.Y = CSng(GraphicsHeight / 2 - NumberInFrontY - 13 / 2 - 2)
            Vertices(2).position.X = CSng(-GraphicsWidth / 2 + NumberInFrontX + 9 * strNum.Length / 2 + 2)
            Vertices(2).position.Y = CSng(GraphicsHeight / 2 - NumberInFrontY + 13 / 2)
            Vertices(3).position.X = CSng(-GraphicsWidth / 2 + NumberInFrontX - 9 * strNum.Length / 2 - 2)
            Vertices(3).position.Y = CSng(GraphicsHeight / 2 - NumberInFrontY - 13 / 2 - 2)
            Vertices(4).position.X = CSng(-GraphicsWidth / 2 + NumberInFrontX + 9 * strNum.Length / 2 + 2)
            Vertices(4).position.Y = CSng(GraphicsHeight / 2 - NumberInFrontY + 13 / 2)
            Vertices(5).position.X = CSng(-GraphicsWidth / 2 + NumberInFrontX - 9 * strNum.Length / 2 - 2)
            Vertices(5).position.Y = CSng(GraphicsHeight / 2 - NumberInFrontY + 13 / 2)
            Dim vb As New Microsoft.Xna.Framework.Graphics.VertexBuffer(xnaDevice, GetType(Direct3D.VertexPositionNormalColor), 6, Graphics.BufferUsage.None)
            vb.SetData(Vertices)
            ' The box is drawn before the text so the glyphs land on top of it, since depth
            ' testing is off.
            Direct3D.RenderAVertexBuffer(xnaDevice, effect, vb, Microsoft.Xna.Framework.Graphics.PrimitiveType.TriangleList, False)
            vb.Dispose()

            Dim TheseVertices() As Graphics.VertexPositionNormalTexture
            TheseVertices = Direct3D.MakeUntransformedText(strNum)
            For I = 0 To UBound(TheseVertices) - 1
                ' The text starts at the box's inner left edge, and its Y is flipped, with its top
                ' at cy+6.5 like the box.
                TheseVertices(I).Position.X = TheseVertices(I).Position.X - GraphicsWidth / 2 + NumberInFrontX - 9 * strNum.Length / 2
                TheseVertices(I).Position.Y = -TheseVertices(I).Position.Y + GraphicsHeight / 2 - NumberInFrontY + 13 / 2
                TheseVertices(I).Position.Z = -0.1F

            Next I
            Dim FontVertexBuffer As New Microsoft.Xna.Framework.Graphics.VertexBuffer(xnaDevice, GetType(Graphics.VertexPositionNormalTexture), UBound(TheseVertices) + 1, Graphics.BufferUsage.None)
            FontVertexBuffer.SetData(TheseVertices)
            If FontVertexBuffer IsNot Nothing Then
                ' The effect is switched to textured, non-vertex-colored drawing for the font,
                ' then restored to vertex colors with texturing off.
                effect.TextureEnabled = True
                effect.VertexColorEnabled = False
                Dim FontVertexDeclaration As New Microsoft.Xna.Framework.Graphics.VertexDeclaration(xnaDevice, Graphics.VertexPositionNormalTexture.VertexElements)
                xnaDevice.VertexDeclaration = FontVertexDeclaration
                xnaDevice.Vertices(0).SetSource(FontVertexBuffer, 0, FontVertexDeclaration.GetVertexStrideSize(0))
                effect.Texture = Direct3D.Tex_FontBold
                ' The vertex count is recovered from the buffer size divided by the declaration's
                ' stride.
                Direct3D.DrawVertices(effect, Microsoft.Xna.Framework.Graphics.PrimitiveType.TriangleList, 0, FontVertexBuffer.SizeInBytes \ FontVertexDeclaration.GetVertexStrideSize(0))
                effect.TextureEnabled = False
                effect.VertexColorEnabled = True
                FontVertexDeclaration.Dispose()
            End If
            FontVertexBuffer.Dispose()
        End If

        xnaDevice.RenderState.DepthBufferEnable = True
    End Sub
    ''' <summary>
    ''' Builds four corners from the drag start and the current end point. For example, a start of
    ''' (10,20) and an end of (50,60) give corners (10,20), (10,60), (50,60) and (50,20).
    ''' </summary>
    Private Function MakeRubberBandRectangle(ByRef Vertices() As Graphics.VertexPositionColor, ByRef VertexIndex As Integer) As Integer
        Dim LocalVertices(4) As Graphics.VertexPositionColor
        LocalVertices(1).Position.X = CSng(UIState.RubberBandX1)
        LocalVertices(1).Position.Y = CSng(UIState.RubberBandY1)
        LocalVertices(2).Position.X = CSng(UIState.RubberBandX1)
        LocalVertices(2).Position.Y = CSng(UIState.RubberBandY2)
        LocalVertices(3).Position.X = CSng(UIState.RubberBandX2)
        LocalVertices(3).Position.Y = CSng(UIState.RubberBandY2)
        LocalVertices(4).Position.X = CSng(UIState.RubberBandX2)
        LocalVertices(4).Position.Y = CSng(UIState.RubberBandY1)

        ' LineList needs each edge as its own pair of endpoints, so every corner is written twice,
        ' for 8 vertices and 4 closed edges. VertexIndex is advanced past them.
        Vertices(VertexIndex + 0) = LocalVertices(1)
        Vertices(VertexIndex + 1) = LocalVertices(2)
        Vertices(VertexIndex + 2) = LocalVertices(2)
        Vertices(VertexIndex + 3) = LocalVertices(3)
        Vertices(VertexIndex + 4) = LocalVertices(3)
        Vertices(VertexIndex + 5) = LocalVertices(4)
        Vertices(VertexIndex + 6) = LocalVertices(4)
        Vertices(VertexIndex + 7) = LocalVertices(1)
        VertexIndex += 8
        Return 8
    End Function
    ''' <summary>
    ''' Approximates the circle with 40 chords, each stored as a separate endpoint pair for
    ''' LineList. For example, with center (100,100) and radius 10, the first chord runs from angle
    ''' 0 to 9 degrees: (110,100) to about (109.88,101.56).
    ''' </summary>
    Private Function MakeRubberBandCircle(ByRef Vertices() As Graphics.VertexPositionColor, ByRef VertexIndex As Integer) As Integer
        Dim theta1 As Double, theta2 As Double
        For Count As Integer = 1 To 40
            theta1 = (Count - 1) / 40 * 2 * Math.PI
            theta2 = Count / 40 * 2 * Math.PI
            Vertices(VertexIndex + Count * 2 - 2).Position.X = CSng(UIState.RubberBandX1 + UIState.RubberBandRadius * Math.Cos(theta1))
            Vertices(VertexIndex + Count * 2 - 2).Position.Y = CSng(UIState.RubberBandY1 + UIState.RubberBandRadius * Math.Sin(theta1))
            Vertices(VertexIndex + Count * 2 - 1).Position.X = CSng(UIState.RubberBandX1 + UIState.RubberBandRadius * Math.Cos(theta2))
            Vertices(VertexIndex + Count * 2 - 1).Position.Y = CSng(UIState.RubberBandY1 + UIState.RubberBandRadius * Math.Sin(theta2))
        Next
        VertexIndex += 40 * 2
        Return 40 * 2
    End Function
    ''' <summary>
    ''' Emits one segment from the drag start to the current end point as two vertices, which fills
    ''' the 2-element array sized in RenderGraphics.
    ''' </summary>
    Private Function MakeRubberBandLine(ByRef Vertices() As Graphics.VertexPositionColor, ByRef VertexIndex As Integer) As Integer
        Dim LocalVertices(3 - 1) As Graphics.VertexPositionColor
        LocalVertices(1).Position.X = CSng(UIState.RubberBandX1)
        LocalVertices(1).Position.Y = CSng(UIState.RubberBandY1)
        LocalVertices(2).Position.X = CSng(UIState.RubberBandX2)
        LocalVertices(2).Position.Y = CSng(UIState.RubberBandY2)
        Vertices(VertexIndex + 0) = LocalVertices(1)
        Vertices(VertexIndex + 1) = LocalVertices(2)
        VertexIndex += 2
        Return 2
    End Function
End Class
