Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics

Module Direct3D
    ''' <summary>
    ''' Vertex layout with position, normal, packed colour and one pair of texture coordinates.
    ''' RenderAVertexBuffer uses it whenever combinedColorTexture is set. The offsets in
    ''' VertexElements are hard-coded from this field order, so reordering or adding fields means
    ''' updating VertexElements and SizeInBytes together.
    ''' </summary>
    Public Structure VertexPositionNormalColorTexture
        Public position As Vector3
        Public normal As Vector3
        Public color As Color
        ''' <summary>
        ''' tu and tv are read by the GPU as one Vector2 at offset 28.
        ''' </summary>
        Public tu As Single
        Public tv As Single
        ''' <summary>
        ''' 12 bytes of position, 12 bytes of normal, 4 bytes of packed colour and 4 + 4 bytes of
        ''' texture coordinates give 36, the stride of this layout.
        ''' </summary>
        Public Shared Function SizeInBytes() As Integer
            Return 36
        End Function
        ''' <summary>
        ''' Offsets follow the fields: position 0, normal 12, colour 24, texture coordinates 28.
        ''' </summary>
        Public Shared Function VertexElements() As VertexElement()
            Return New VertexElement() { _
                New VertexElement(0, 0, VertexElementFormat.Vector3, VertexElementMethod.Default, VertexElementUsage.Position, 0), _
                New VertexElement(0, 12, VertexElementFormat.Vector3, VertexElementMethod.Default, VertexElementUsage.Normal, 0), _
                New VertexElement(0, 24, VertexElementFormat.Color, VertexElementMethod.Default, VertexElementUsage.Color, 0), _
                New VertexElement(0, 28, VertexElementFormat.Vector2, VertexElementMethod.Default, VertexElementUsage.TextureCoordinate, 0)}
        End Function
    End Structure
    ''' <summary>
    ''' Same layout as the textured variant but without texture coordinates. RenderAVertexBuffer
    ''' uses it for triangle lists, and MakeSphere, MakeArrowHead and MakeDisk fill arrays of it.
    ''' </summary>
    Public Structure VertexPositionNormalColor
        Public position As Vector3
        Public normal As Vector3
        Public color As Color
        Public Shared Function SizeInBytes() As Integer
            Return 28 '(3+3+1)*4
        End Function
        ''' <summary>
        ''' Offsets follow the field order: position at 0, normal at 12 and the 4-byte colour at 24,
        ''' which ends exactly at the 28-byte size.
        ''' </summary>
        Public Shared Function VertexElements() As VertexElement()
            Return New VertexElement() { _
                New VertexElement(0, 0, VertexElementFormat.Vector3, VertexElementMethod.Default, VertexElementUsage.Position, 0), _
                New VertexElement(0, 12, VertexElementFormat.Vector3, VertexElementMethod.Default, VertexElementUsage.Normal, 0), _
                New VertexElement(0, 24, VertexElementFormat.Color, VertexElementMethod.Default, VertexElementUsage.Color, 0)}
        End Function
    End Structure

    Public Const MAXTEXTVERTICES As Short = 240 '40 chars * 6 vertices/char

    ''' <summary>
    ''' Size of one glyph cell in the font texture. MakeUntransformedText makes each character quad
    ''' this size and steps each next character 9 units to the right.
    ''' </summary>
    Public Const CHR_WIDTH As Short = 9
    Public Const CHR_HEIGHT As Short = 13
    ''' <summary>
    ''' Pixel size of the font texture. Dividing by it gives each glyph cell a width of CHR_WIDTH /
    ''' FONT_WIDTH = 9/1024 and a height of CHR_HEIGHT / FONT_HEIGHT = 13/16 in texture coordinates.
    ''' </summary>
    Public Const FONT_WIDTH As Short = 1024
    Public Const FONT_HEIGHT As Short = 16

    Public Tex_Font As Texture2D
    Public Tex_FontBold As Texture2D

    Public Tex_SelectedNodeCurrent As Texture2D
    Public Tex_SelectedNodeNamed As Texture2D

    Public VB_Mesh As VertexBuffer
    Public VB_Undeformed As VertexBuffer
    Public VB_Surfaces As VertexBuffer

    Public ContourPlotTextures() As Texture2D
    Public FacesPerTexture As Integer
    Public FirstVertexInTexture() As Integer

    ''' <summary>
    ''' Returns the MakeUntransformedText layout of Text, placed beside the screen position of the
    ''' world origin and converted back into world space. Only the first MyLen vertices (six per
    ''' character, at most 40 characters) are moved. The rest of the returned array keeps its
    ''' default values.
    ''' </summary>
    Public Function MakeAText(ByRef Display As ViewSettings, ByRef Text As String, ByRef UpABit As Boolean) As VertexPositionNormalTexture()
        Dim MyText(MAXTEXTVERTICES) As VertexPositionNormalTexture
        Dim MyChar(40) As Integer
        Dim MyLen As Integer = Math.Min(Len(Text) * 6, MAXTEXTVERTICES)

        Dim UpBy As Integer
        Dim index As Integer, i As Integer
        Dim V As VertexPositionNormalTexture
        Dim Temp As Vector3
        Dim temp2 As Vector3

        ' Temp is never assigned, so this projects the zero vector. temp2 receives its projected
        ' position, which becomes the anchor for every glyph vertex.
        Display.ProjectPoint(Temp, temp2)
        ' Replaces the array allocated above with the glyph layout, whose positions are in glyph
        ' units relative to the start of the text.
        MyText = MakeUntransformedText(Text)
        ' Each pass moves one triangle (three vertices), so MyLen / 3 passes cover all six
        ' vertices of every character. i starts at 0 and steps by 3.
        For index = 1 To MyLen / 3
            ' With UpABit the glyphs are shifted by -16 in Y, otherwise by +3. The X shift is
            ' always 3. For example, an anchor projected to (200, 150) puts the first glyph corner
            ' (-0.5, -0.5) at (202.5, 133.5) with UpABit, or at (202.5, 152.5) without it.
            If UpABit = True Then
                UpBy = -16
            Else
                UpBy = 3
            End If

            MyText(0 + i).Position.X = MyText(0 + i).Position.X + temp2.X + 3
            MyText(0 + i).Position.Y = MyText(0 + i).Position.Y + temp2.Y + UpBy
            MyText(0 + i).Position.Z = MyText(0 + i).Position.Z + temp2.Z

            MyText(1 + i).Position.X = MyText(1 + i).Position.X + temp2.X + 3
            MyText(1 + i).Position.Y = MyText(1 + i).Position.Y + temp2.Y + UpBy
            MyText(1 + i).Position.Z = MyText(1 + i).Position.Z + temp2.Z

            MyText(2 + i).Position.X = MyText(2 + i).Position.X + temp2.X + 3
            MyText(2 + i).Position.Y = MyText(2 + i).Position.Y + temp2.Y + UpBy
            MyText(2 + i).Position.Z = MyText(2 + i).Position.Z + temp2.Z
            i = i + 3
        Next index
        ' Each shifted vertex is unprojected in place. The returned positions are therefore in
        ' world space, all taken at the projected anchor's Z.
        For index = 0 To MyLen - 1
            Dim Ind As Integer = index
            Display.UnProject(MyText(Ind).Position, MyText(Ind).Position)
        Next
        Return MyText
    End Function

    '' Render a vertex buffer, i.e. draw contours, undeformed elements, deformed elements and rigid links
    Public Sub RenderAVertexBuffer(ByVal xnaDevice As GraphicsDevice, ByVal effect As BasicEffect, ByVal vertices As VertexBuffer, ByVal shapeType As PrimitiveType, Optional ByVal combinedColorTexture As Boolean = False)

        ' The declaration must describe the vertex type the buffer was filled with.
        ' combinedColorTexture selects the textured layout whatever shapeType is. Otherwise points
        ' and lines use VertexPositionColor and triangles use VertexPositionNormalColor. Any other
        ' primitive type throws before anything is drawn, even when vertices is Nothing.
        Dim declaration() As VertexElement
        If combinedColorTexture Then
            declaration = VertexPositionNormalColorTexture.VertexElements()
        Else
            Select Case shapeType
                Case PrimitiveType.PointList
                    declaration = VertexPositionColor.VertexElements
                    ' The point size of 4 is set in device state and stays set after this call.
                    ' DrawVertices sets the same value again for point lists.
                    xnaDevice.RenderState.PointSize = 4

                Case PrimitiveType.LineList
                    declaration = VertexPositionColor.VertexElements

                Case PrimitiveType.TriangleList
                    declaration = VertexPositionNormalColor.VertexElements()
                Case Else
                    Throw New Exception("E268923")
            End Select
        End If

        ' A Nothing buffer draws nothing. This lets callers pass on the Nothing that
        ' CreateWireframeArrows or VertexBufferTemperatures can return.
        If vertices IsNot Nothing Then
            ' The declaration exists only for this draw and is disposed once DrawVertices returns.
            Using decl = New VertexDeclaration(xnaDevice, declaration)
            xnaDevice.VertexDeclaration = decl
            xnaDevice.Vertices(0).SetSource(vertices, 0, decl.GetVertexStrideSize(0))
            ' The vertex count is the buffer size divided by the stride. For example, a 2688-byte
            ' triangle buffer with the 28-byte stride holds 96 vertices, which DrawVertices draws
            ' as 32 triangles.
            DrawVertices(effect, shapeType, 0, vertices.SizeInBytes \ decl.GetVertexStrideSize(0))
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Draws vertexCount vertices starting at startVertex, once for every pass of the effect. It
    ''' uses whatever vertex source and declaration are already set on XnaDevice rather than a
    ''' passed-in device, so callers must set those first on that same device.
    ''' </summary>
    Public Sub DrawVertices(ByVal effect As BasicEffect, ByVal shapeType As PrimitiveType, ByVal startVertex As Integer, ByVal vertexCount As Integer)
        ' polygonCount is the number of vertices per primitive: 1 for a point, 2 for a line, 3 for
        ' a triangle. Integer division by it gives the primitive count, so 16 line-list vertices
        ' draw 8 lines. Leftover vertices that do not fill a whole primitive are ignored.
        Dim polygonCount As Integer
        Select Case shapeType
            Case PrimitiveType.PointList
                polygonCount = 1
                XnaDevice.RenderState.PointSize = 4

            Case PrimitiveType.LineList
                polygonCount = 2
            Case PrimitiveType.TriangleList
                polygonCount = 3
            Case Else
                Throw New Exception("E268923")
        End Select
        ' The nested Try/Finally blocks keep effect.Begin/End and each pass.Begin/End paired even
        ' when a draw throws.
        effect.Begin()
        Try
            For Each pass In effect.CurrentTechnique.Passes
                pass.Begin()
                Try
                    ' Point filtering on sampler 0 samples the nearest texel. Textures such as the
                    ' 9-pixel-wide glyph cells are then drawn without blending in texels from
                    ' neighbouring cells.
                    XnaDevice.SamplerStates(0).MagFilter = TextureFilter.Point
                    XnaDevice.SamplerStates(0).MinFilter = TextureFilter.Point
                    XnaDevice.DrawPrimitives(shapeType, startVertex, vertexCount \ polygonCount)
                Catch Existing As OutOfVideoMemoryException
                    ' An out-of-video-memory failure is handed to UIState.AddGraphicsError and the
                    ' remaining passes still run. Any other exception propagates, after the pass
                    ' and the effect have been ended.
                    UIState.AddGraphicsError(Existing)
                Finally
                    pass.End()
                End Try
            Next
        Finally
            effect.End()
        End Try
    End Sub

    ''' <summary>
    ''' Appends one triangle at VertexIndex and advances the caller's index by 3. Vertices must
    ''' already have at least VertexIndex + 3 elements. The triangle-based shape builders below call
    ''' it once per face.
    ''' </summary>
    Public Sub MakeLittleTriangle(ByRef Vertices() As VertexPositionNormalColor, ByRef VertexIndex As Integer, ByRef Vertex1 As VertexPositionNormalColor, ByRef Vertex2 As VertexPositionNormalColor, ByRef Vertex3 As VertexPositionNormalColor)
        ' Assign values of the 3 vertices to the appropriate array elements
        Vertices(0 + VertexIndex) = Vertex1
        Vertices(1 + VertexIndex) = Vertex2
        Vertices(2 + VertexIndex) = Vertex3
        VertexIndex = VertexIndex + 3
    End Sub

    ''' <summary>
    ''' Lays out up to 40 characters of Text as two triangles each, in glyph units with Z 0.
    ''' Character k spans x from 9k - 0.5 to 9k + 8.5 and y from -0.5 to 12.5. Texture coordinates
    ''' start at the first glyph cell and are then moved right by one cell per character code above
    ''' 32. Vertices beyond six per character keep their default values.
    ''' </summary>
    Public Function MakeUntransformedText(ByRef Text As String) As VertexPositionNormalTexture()
        Dim MyText(MAXTEXTVERTICES) As VertexPositionNormalTexture
        Dim MyChar(40) As Integer

        Dim T As String
        Dim i As Integer
        ' Text beyond 40 characters is dropped, which keeps the layout within the 240-vertex
        ' array.
        Dim L As Integer = Math.Min(Len(Text), 40)
        Dim MyLen As Integer = L * 6

        Dim index As Integer
        Dim V1 As VertexPositionNormalTexture
        Dim V2 As VertexPositionNormalTexture
        Dim V3 As VertexPositionNormalTexture

        ' The test index / 2 <> index \ 2 is true only for odd index, because floating division
        ' keeps the half. Odd passes build the triangle (-0.5, -0.5), (-0.5, 12.5), (8.5, -0.5).
        ' Even passes build (8.5, -0.5), (-0.5, 12.5), (8.5, 12.5). Together the two cover one 9
        ' by 13 cell.
        For index = 1 To MyLen / 3
            If index / 2 <> index \ 2 Then
                V1.Position.X = -0.5
                V1.Position.Y = -0.5
                V2.Position.X = -0.5
                V2.Position.Y = 12.5
                V3.Position.X = 8.5
                V3.Position.Y = -0.5
                V1.TextureCoordinate.X = 0
                V1.TextureCoordinate.Y = 0
                V2.TextureCoordinate.X = 0
                ' v runs from 0 to 13/16 because a glyph is 13 of the texture's 16 rows. u runs
                ' from 0 to 9/1024, one cell of the font strip.
                V2.TextureCoordinate.Y = 13.0! / 16.0!
                V3.TextureCoordinate.X = 9.0! / 1024.0!
                V3.TextureCoordinate.Y = 0
            Else
                V1.Position.X = 8.5
                V1.Position.Y = -0.5
                V2.Position.X = -0.5
                V2.Position.Y = 12.5
                V3.Position.X = 8.5
                V3.Position.Y = 12.5
                V1.TextureCoordinate.X = 9.0! / 1024.0!
                V1.TextureCoordinate.Y = 0
                V2.TextureCoordinate.X = 0
                V2.TextureCoordinate.Y = 13.0! / 16.0!
                V3.TextureCoordinate.X = 9.0! / 1024.0!
                V3.TextureCoordinate.Y = 13.0! / 16.0!
            End If
            ' (index - 1) \ 2 is the character number. Triangles 1 and 2 stay at offset 0,
            ' triangles 3 and 4 move 9 units right, and triangles 5 and 6 move 18.
            V1.Position.X = V1.Position.X + CHR_WIDTH * ((index - 1) \ 2)
            V2.Position.X = V2.Position.X + CHR_WIDTH * ((index - 1) \ 2)
            V3.Position.X = V3.Position.X + CHR_WIDTH * ((index - 1) \ 2)
            V1.Position.Z = 0
            V2.Position.Z = 0
            V3.Position.Z = 0

            MyText(0 + i) = V1
            MyText(1 + i) = V2
            MyText(2 + i) = V3
            i = i + 3
        Next index
        ' Character codes are stored relative to the space character. A space maps to cell 0, and
        ' "A" (code 65) maps to cell 33.
        For index = 0 To L - 1
            T = Mid(Text, index + 1, 1)
            MyChar(index) = Asc(T) - 32
        Next index

        ' Each of the six vertices of character k has its u moved by 9 * cell / 1024. For "A" the
        ' shift is 297/1024, so its quad samples u from 297/1024 to 306/1024.
        For index = 0 To L - 1
            For CharIndex As Integer = 0 To 5
                MyText(index * 6 + CharIndex).TextureCoordinate.X = MyText(index * 6 + CharIndex).TextureCoordinate.X + CHR_WIDTH * MyChar(index) / FONT_WIDTH
            Next
        Next index
        Return MyText
    End Function
    ''' <summary>
    ''' Appends 32 triangles (96 vertices) to Vertices at VertexIndex and returns 96. The caller's
    ''' array needs room for all of them beyond VertexIndex. Each vertex keeps its own normal, taken
    ''' from its position, so shading varies smoothly across faces.
    ''' </summary>
    Public Function MakeSphere(ByRef Vertices() As VertexPositionNormalColor, ByRef VertexIndex As Integer) As Integer
        ' creates a little sphere
        ' sets up a unit sphere, with normals, ready for render with standard (non-scaled) world matrix

        Dim Temp(18) As VertexPositionNormalColor
        ' Temp(1) to Temp(18) hold the points. Points 1 to 8 lie on the equator at 45 degree steps
        ' starting at 22.5 degrees (cos 22.5° ≈ 0.924, sin ≈ 0.383). Points 9 to 12 form a ring on
        ' the x and y axes at z = +0.707, and points 13 to 16 the same ring at z = -0.707. Points
        ' 17 and 18 are the poles.
        Dim facenum As Integer
        Dim Vertex1 As VertexPositionNormalColor
        Dim Vertex2 As VertexPositionNormalColor
        Dim Vertex3 As VertexPositionNormalColor
        Dim index As Integer

        ' Set up the geometry for the sphere, and point the normals inward
        Temp(1).position.X = 0.9238795
        Temp(1).position.Y = 0.38268346
        Temp(1).position.Z = 0
        Temp(2).position.X = 0.3826833
        Temp(2).position.Y = 0.92387956
        Temp(2).position.Z = 0
        Temp(3).position.X = -0.38268363
        Temp(3).position.Y = 0.92387944
        Temp(3).position.Z = 0
        Temp(4).position.X = -0.9238796
        Temp(4).position.Y = 0.38268328
        Temp(4).position.Z = 0
        Temp(5).position.X = -0.9238796
        Temp(5).position.Y = -0.38268328
        Temp(5).position.Z = 0
        Temp(6).position.X = -0.38268363
        Temp(6).position.Y = -0.92387944
        Temp(6).position.Z = 0
        Temp(7).position.X = 0.3826833
        Temp(7).position.Y = -0.92387956
        Temp(7).position.Z = 0
        Temp(8).position.X = 0.9238795
        Temp(8).position.Y = -0.38268346
        Temp(8).position.Z = 0
        Temp(9).position.X = 0.707
        Temp(9).position.Y = 0
        Temp(9).position.Z = 0.707
        Temp(10).position.X = 0
        Temp(10).position.Y = 0.707
        Temp(10).position.Z = 0.707
        Temp(11).position.X = -0.707
        Temp(11).position.Y = 0
        Temp(11).position.Z = 0.707
        Temp(12).position.X = 0
        Temp(12).position.Y = -0.707
        Temp(12).position.Z = 0.707
        Temp(13).position.X = 0.707
        Temp(13).position.Y = 0
        Temp(13).position.Z = -0.707
        Temp(14).position.X = 0
        Temp(14).position.Y = 0.707
        Temp(14).position.Z = -0.707
        Temp(15).position.X = -0.707
        Temp(15).position.Y = 0
        Temp(15).position.Z = -0.707
        Temp(16).position.X = 0
        Temp(16).position.Y = -0.707
        Temp(16).position.Z = -0.707
        Temp(17).position.X = 0
        Temp(17).position.Y = 0
        Temp(17).position.Z = 1
        Temp(18).position.X = 0
        Temp(18).position.Y = 0
        Temp(18).position.Z = -1

        ' Set up the normals from the positions.  Everything is already of unit length, so we don't need to scale
        ' (since this routine is designed to be used pre-scaled, and with the rotation matrix part but not the translation part
        ' for the world matrix).
        For index = 1 To 18
            Temp(index).normal.X = -Temp(index).position.X
            Temp(index).normal.Y = -Temp(index).position.Y
            Temp(index).normal.Z = -Temp(index).position.Z
        Next index

        ' Faces 1 to 12 join the equator to the upper ring, and faces 13 to 16 fan from that ring
        ' to the top pole, Temp(17). Faces 17 to 32 repeat the same pattern with the lower ring,
        ' points 13 to 16, and the bottom pole, Temp(18).
        For facenum = 1 To 32
            Select Case facenum
                Case 1
                    Vertex1 = Temp(1)
                    Vertex2 = Temp(9)
                    Vertex3 = Temp(8)
                Case 2
                    Vertex1 = Temp(1)
                    Vertex2 = Temp(10)
                    Vertex3 = Temp(9)
                Case 3
                    Vertex1 = Temp(1)
                    Vertex2 = Temp(2)
                    Vertex3 = Temp(10)
                Case 4
                    Vertex1 = Temp(2)
                    Vertex2 = Temp(3)
                    Vertex3 = Temp(10)
                Case 5
                    Vertex1 = Temp(3)
                    Vertex2 = Temp(4)
                    Vertex3 = Temp(10)
                Case 6
                    Vertex1 = Temp(4)
                    Vertex2 = Temp(11)
                    Vertex3 = Temp(10)
                Case 7
                    Vertex1 = Temp(5)
                    Vertex2 = Temp(11)
                    Vertex3 = Temp(4)
                Case 8
                    Vertex1 = Temp(5)
                    Vertex2 = Temp(12)
                    Vertex3 = Temp(11)
                Case 9
                    Vertex1 = Temp(5)
                    Vertex2 = Temp(6)
                    Vertex3 = Temp(12)
                Case 10
                    Vertex1 = Temp(6)
                    Vertex2 = Temp(7)
                    Vertex3 = Temp(12)
                Case 11
                    Vertex1 = Temp(7)
                    Vertex2 = Temp(8)
                    Vertex3 = Temp(12)
                Case 12
                    Vertex1 = Temp(8)
                    Vertex2 = Temp(9)
                    Vertex3 = Temp(12)
                Case 13
                    Vertex1 = Temp(9)
                    Vertex2 = Temp(10)
                    Vertex3 = Temp(17)
                Case 14
                    Vertex1 = Temp(10)
                    Vertex2 = Temp(11)
                    Vertex3 = Temp(17)
                Case 15
                    Vertex1 = Temp(11)
                    Vertex2 = Temp(12)
                    Vertex3 = Temp(17)
                Case 16
                    Vertex1 = Temp(12)
                    Vertex2 = Temp(9)
                    Vertex3 = Temp(17)
                Case 17
                    Vertex1 = Temp(1)
                    Vertex2 = Temp(13)
                    Vertex3 = Temp(8)
                Case 18
                    Vertex1 = Temp(1)
                    Vertex2 = Temp(14)
                    Vertex3 = Temp(13)
                Case 19
                    Vertex1 = Temp(1)
                    Vertex2 = Temp(2)
                    Vertex3 = Temp(14)
                Case 20
                    Vertex1 = Temp(2)
                    Vertex2 = Temp(3)
                    Vertex3 = Temp(14)
                Case 21
                    Vertex1 = Temp(3)
                    Vertex2 = Temp(4)
                    Vertex3 = Temp(14)
                Case 22
                    Vertex1 = Temp(4)
                    Vertex2 = Temp(15)
                    Vertex3 = Temp(14)
                Case 23
                    Vertex1 = Temp(5)
                    Vertex2 = Temp(15)
                    Vertex3 = Temp(4)
                Case 24
                    Vertex1 = Temp(5)
                    Vertex2 = Temp(16)
                    Vertex3 = Temp(15)
                Case 25
                    Vertex1 = Temp(5)
                    Vertex2 = Temp(6)
                    Vertex3 = Temp(16)
                Case 26
                    Vertex1 = Temp(6)
                    Vertex2 = Temp(7)
                    Vertex3 = Temp(16)
                Case 27
                    Vertex1 = Temp(7)
                    Vertex2 = Temp(8)
                    Vertex3 = Temp(16)
                Case 28
                    Vertex1 = Temp(8)
                    Vertex2 = Temp(13)
                    Vertex3 = Temp(16)
                Case 29
                    Vertex1 = Temp(13)
                    Vertex2 = Temp(14)
                    Vertex3 = Temp(18)
                Case 30
                    Vertex1 = Temp(14)
                    Vertex2 = Temp(15)
                    Vertex3 = Temp(18)
                Case 31
                    Vertex1 = Temp(15)
                    Vertex2 = Temp(16)
                    Vertex3 = Temp(18)
                Case 32
                    Vertex1 = Temp(16)
                    Vertex2 = Temp(13)
                    Vertex3 = Temp(18)
            End Select
            ' Every vertex gets the same packed colour, replacing whatever colour Temp held.
            Vertex1.color.PackedValue = 4278255360UI
            Vertex2.color.PackedValue = 4278255360UI
            Vertex3.color.PackedValue = 4278255360UI
            MakeLittleTriangle(Vertices, VertexIndex, Vertex1, Vertex2, Vertex3)
        Next facenum
        ' The returned count equals the vertices appended, which is also how far VertexIndex
        ' moved.
        Return 32 * 3
    End Function

    ''' <summary>
    ''' Appends a closed octagon in the z = 0 plane as a line list of 8 segments (16 vertices) and
    ''' returns 16. Points lie at (±1, ±0.41421) and (±0.41421, ±1) times CircleRadius. Since
    ''' 0.41421 is tan 22.5°, every side lies at distance CircleRadius from the centre. With radius
    ''' 2 the first segment runs from (2, 0.828) to (0.828, 2). Colour and Z keep their default
    ''' values.
    ''' </summary>
    Public Function MakeCircle(ByRef Vertices() As VertexPositionColor, ByRef VertexIndex As Integer, ByRef CircleRadius As Single) As Integer
        Dim Temp(9) As VertexPositionColor
        Dim index As Integer

        Temp(1).Position.X = 1 * CircleRadius
        Temp(1).Position.Y = 0.41421 * CircleRadius
        Temp(2).Position.X = 0.41421 * CircleRadius
        Temp(2).Position.Y = 1 * CircleRadius
        Temp(3).Position.X = -0.41421 * CircleRadius
        Temp(3).Position.Y = 1 * CircleRadius
        Temp(4).Position.X = -1 * CircleRadius
        Temp(4).Position.Y = 0.41421 * CircleRadius
        Temp(5).Position.X = -1 * CircleRadius
        Temp(5).Position.Y = -0.41421 * CircleRadius
        Temp(6).Position.X = -0.41421 * CircleRadius
        Temp(6).Position.Y = -1 * CircleRadius
        Temp(7).Position.X = 0.41421 * CircleRadius
        Temp(7).Position.Y = -1 * CircleRadius
        Temp(8).Position.X = 1 * CircleRadius
        Temp(8).Position.Y = -0.41421 * CircleRadius
        ' Temp(9) repeats Temp(1), so the last segment, from point 8 to point 9, closes the loop.
        Temp(9).Position.X = 1 * CircleRadius
        Temp(9).Position.Y = 0.41421 * CircleRadius

        ' Each pass writes segment (index, index + 1) as its own vertex pair. Shared corners
        ' therefore appear twice, as a line list requires.
        For index = 1 To 8
            Vertices(0 + VertexIndex) = Temp(index)
            Vertices(1 + VertexIndex) = Temp(index + 1)
            VertexIndex = VertexIndex + 2
        Next index

        Return 16
    End Function

    ''' <summary>
    ''' Writes one 6-unit segment from the origin along -x and returns 2. Only positions are set, so
    ''' these vertices keep whatever colour they already held in the caller's array.
    ''' </summary>
    Public Function MakeSimpleLine(ByRef Vertices() As VertexPositionColor, ByRef VertexIndex As Integer) As Integer
        Vertices(0 + VertexIndex).Position.X = 0
        Vertices(0 + VertexIndex).Position.Y = 0
        Vertices(0 + VertexIndex).Position.Z = 0
        Vertices(1 + VertexIndex).Position.X = -6
        Vertices(1 + VertexIndex).Position.Y = 0
        Vertices(1 + VertexIndex).Position.Z = 0
        VertexIndex = VertexIndex + 2
        Return 2
    End Function

    ''' <summary>
    ''' Appends an arrow as a line list of 4 segments (8 vertices) and returns 8. The shaft runs
    ''' from (18, 0, 0) to the tip at the origin. Three barbs run from the tip to points at x = 8,
    ''' spaced 120 degrees apart on a radius-4 circle around the x axis: (4, 0) and (-2, ±3.464) in
    ''' y and z. The arrow points toward -x with its tip at the origin, which CreateWireframeArrows
    ''' relies on when it rotates and places it.
    ''' </summary>
    Public Function MakeFaceLoadArrow(ByRef Vertices() As VertexPositionColor, ByRef VertexIndex As Integer) As Integer
        Dim Temp(5) As VertexPositionColor

        Temp(1).Position.X = 18
        Temp(1).Position.Y = 0
        Temp(1).Position.Z = 0
        Temp(1).Color.PackedValue = 4278255360UI
        Temp(2).Position.X = 0
        Temp(2).Position.Y = 0
        Temp(2).Position.Z = 0
        Temp(2).Color.PackedValue = 4278255360UI
        Temp(3).Position.X = 8
        Temp(3).Position.Y = 4
        Temp(3).Position.Z = 0
        Temp(3).Color.PackedValue = 4278255360UI
        Temp(4).Position.X = 8
        Temp(4).Position.Y = -2
        Temp(4).Position.Z = 3.4641051
        Temp(4).Color.PackedValue = 4278255360UI
        Temp(5).Position.X = 8
        Temp(5).Position.Y = -2
        Temp(5).Position.Z = -3.4641051
        Temp(5).Color.PackedValue = 4278255360UI

        ' The shaft is written first, then the barbs to Temp(4) and Temp(5), then the barb to
        ' Temp(3). Each pair of vertices forms one line.
        Vertices(0 + VertexIndex) = Temp(1)
        Vertices(1 + VertexIndex) = Temp(2)

        Vertices(2 + VertexIndex) = Temp(2)
        Vertices(3 + VertexIndex) = Temp(4)
        Vertices(4 + VertexIndex) = Temp(2)
        Vertices(5 + VertexIndex) = Temp(5)

        Vertices(6 + VertexIndex) = Temp(2)
        Vertices(7 + VertexIndex) = Temp(3)

        VertexIndex = VertexIndex + 8
        Return 8
    End Function

    ''' <summary>
    ''' Appends a four-sided pyramid with its apex at the origin and an open square base at x = 8,
    ''' with corners (±3, ±3) in y and z. That is 4 triangles, 12 vertices, and the function returns
    ''' 12.
    ''' </summary>
    Public Function MakeArrowHead(ByRef Vertices() As VertexPositionNormalColor, ByRef VertexIndex As Integer) As Integer
        Dim normal As Vector3
        Dim temp1 As VertexPositionNormalColor
        Dim temp2 As VertexPositionNormalColor
        Dim temp3 As VertexPositionNormalColor
        For index As Integer = 1 To 4
            Select Case index
                Case 1
                    temp1.position.X = 0
                    temp1.position.Y = 0
                    temp1.position.Z = 0
                    temp2.position.X = 8
                    temp2.position.Y = 3
                    temp2.position.Z = 3
                    temp3.position.X = 8
                    temp3.position.Y = -3
                    temp3.position.Z = 3
                Case 2
                    temp1.position.X = 0
                    temp1.position.Y = 0
                    temp1.position.Z = 0
                    temp2.position.X = 8
                    temp2.position.Y = 3
                    temp2.position.Z = -3
                    temp3.position.X = 8
                    temp3.position.Y = 3
                    temp3.position.Z = 3
                Case 3
                    temp1.position.X = 0
                    temp1.position.Y = 0
                    temp1.position.Z = 0
                    temp2.position.X = 8
                    temp2.position.Y = -3
                    temp2.position.Z = -3
                    temp3.position.X = 8
                    temp3.position.Y = 3
                    temp3.position.Z = -3
                Case 4
                    temp1.position.X = 0
                    temp1.position.Y = 0
                    temp1.position.Z = 0
                    temp2.position.X = 8
                    temp2.position.Y = -3
                    temp2.position.Z = 3
                    temp3.position.X = 8
                    temp3.position.Y = -3
                    temp3.position.Z = -3
            End Select
            ' Flat shading: each triangle gets one normal, the cross product of the two edges
            ' leaving vertex 1. For face 1, (0,0,0) - (8,3,3) = (-8,-3,-3) and (0,0,0) - (8,-3,3)
            ' = (-8,3,-3). Their cross product is (18, 0, -48), which normalises to about (0.351,
            ' 0, -0.936).
            Dim zed1 As Vector3
            Dim zed2 As Vector3
            zed1 = Vector3.Subtract(temp1.position, temp2.position)
            zed2 = Vector3.Subtract(temp1.position, temp3.position)
            normal = Vector3.Cross(zed1, zed2)
            normal = Vector3.Normalize(normal)
            temp1.normal = normal
            temp2.normal = normal
            temp3.normal = normal
            ' All three vertices share one packed colour, set again on each pass.
            temp1.color.PackedValue = &HFFEE1010UI
            temp2.color.PackedValue = &HFFEE1010UI
            temp3.color.PackedValue = &HFFEE1010UI

            MakeLittleTriangle(Vertices, VertexIndex, temp1, temp2, temp3)
        Next index
        Return 4 * 3
    End Function

    ''' <summary> 
    ''' Arrows to represent the forces at the nodes 
    ''' </summary> 
    Public Function CreateWireframeArrows(ByRef Display As ViewSettings, _
                                          ByRef Model As ModelData, _
                                          ByVal xnaDevice As GraphicsDevice, _
                                          ByVal faces As List(Of AFace), _
                                          ByVal forces As List(Of Vector3)) As VertexBuffer
        ' Builds one line-list arrow per face whose element is visible, pointing along that face's
        ' force and ending at the face centre. All arrows go into one VertexPositionColor buffer,
        ' or Nothing is returned when no face is visible. forces must be parallel to faces,
        ' because aNum advances for every face, visible or not. A zero ZoomFactor returns Nothing
        ' at once, since arrow sizes are divided by half of it.
        If Display.ZoomFactor = 0 Then Return Nothing

        Dim DirVect As Vector3
        Dim index As Integer
        Dim RotAngle As Double
        Dim X, Y, Z As Single
        Dim TransMat As Matrix
        Dim NumberPerArrow As Integer
        Dim NumberOfArrows As Integer
        Dim newBuffer As VertexBuffer
        Dim ArrowsPointer As Integer
        Dim aNum As Integer
        Dim ShapePointsArray() As VertexPositionColor
        Dim NumItems As Integer
        Dim SrcDir, RotVect As Vector3
        Dim NextNode As AFace
        Dim arrow As AFace
        Dim NodeX, NodeY, NodeZ As Double
        Dim AreaX, AreaY, AreaZ As Double
        Dim Thickness As Single
        Dim direction As Vector3

        ' count the arrows of the visible elements
        For Each arrow In faces
            ' Counting first lets the array be sized at exactly NumberPerArrow vertices per
            ' visible face.
            If Model.element(arrow.ElemID).Visible Then NumberOfArrows += 1
        Next

        ReDim ShapePointsArray(100)

        ' This probe call into the scratch array returns the per-arrow vertex count (8). It also
        ' advances ArrowsPointer, which is why ArrowsPointer is reset to 0 before the real pass.
        NumberPerArrow = MakeFaceLoadArrow(ShapePointsArray, ArrowsPointer)
        ' With no visible faces this becomes ShapePointsArray(-1), an empty array. UBound is then
        ' -1 and the function returns Nothing.
        ReDim Preserve ShapePointsArray(NumberOfArrows * NumberPerArrow - 1)

        ArrowsPointer = 0
        aNum = 0
        For Each NextNode In faces
            If Model.element(NextNode.ElemID).Visible Then
                ' The arrow template points toward -x, so the rotation target is the negated
                ' force. After rotation the shaft lies on the side opposite the force, and the
                ' arrow points along the force into the face centre. A zero force falls back to
                ' (-1, 0, 0), which draws the arrow pointing along +x.
                DirVect.X = -forces(aNum).X
                DirVect.Y = -forces(aNum).Y
                DirVect.Z = -forces(aNum).Z

                If (DirVect.Length <> 0) Then
                    DirVect.Normalize()
                Else
                    DirVect = New Vector3(-1, 0, 0)
                End If
                ' Each call appends 8 vertices and advances ArrowsPointer. The range ArrowsPointer
                ' - NumItems to ArrowsPointer - 1 is therefore this arrow's vertices.
                NumItems = MakeFaceLoadArrow(ShapePointsArray, ArrowsPointer)

                For Index = ArrowsPointer - NumItems To ArrowsPointer - 1
                    ' Coordinates are divided by ZoomFactor / 2. With ZoomFactor 4 the 18-unit
                    ' shaft becomes 9 units long.
                    ShapePointsArray(Index).Position.X = ShapePointsArray(Index).Position.X / (Display.ZoomFactor / 2)
                    ShapePointsArray(Index).Position.Y = ShapePointsArray(Index).Position.Y / (Display.ZoomFactor / 2)
                    ShapePointsArray(Index).Position.Z = ShapePointsArray(Index).Position.Z / (Display.ZoomFactor / 2)
                Next Index

                SrcDir.X = 1
                SrcDir.Y = 0
                SrcDir.Z = 0

                ' +x is rotated onto DirVect about their cross product, by the angle taken from
                ' their dot product. When DirVect is parallel to x the cross product is zero, and
                ' setting Y = 1 turns it into the y axis. For (1, 0, 0) the angle is 0; for (-1,
                ' 0, 0) it is π, a half turn about y.
                RotVect = Vector3.Cross(SrcDir, DirVect)
                If RotVect.Length = 0 Then RotVect.Y = 1
                RotVect.Normalize()

                RotAngle = ArcCos(Vector3.Dot(SrcDir, DirVect))
                TransMat = Matrix.CreateFromAxisAngle(RotVect, RotAngle)
                For Index = ArrowsPointer - NumItems To ArrowsPointer - 1
                    ShapePointsArray(Index).Position = Vector3.Transform(ShapePointsArray(Index).Position, TransMat)
                Next Index

                ' Now move the arrow so that it starts at the face centre
                Model.element(NextNode.ElemID).ElementFaceCenter(NextNode.FaceID, NodeX, NodeY, NodeZ)

                ' Translation must come after the rotation, because the rotation matrix turns
                ' about the origin, where the arrow tip sits.
                For Index = ArrowsPointer - NumItems To ArrowsPointer - 1
                    ShapePointsArray(Index).Position.X += NodeX
                    ShapePointsArray(Index).Position.Y += NodeY
                    ShapePointsArray(Index).Position.Z += NodeZ
                Next Index

                ' If the element is flat then move the arrow so that it starts at the surface.
                If Model.element(NextNode.ElemID).IsFlat And (CType(NextNode.FaceID, AFace.FaceNumbering) = AFace.FaceNumbering.Bottom Or CType(NextNode.FaceID, AFace.FaceNumbering) = AFace.FaceNumbering.Top) Then
                    ' For flat elements on a top or bottom face, the arrow is offset by half of
                    ' RenderedThickness along the normalised face normal. For example, thickness 2
                    ' and normal (0, 0, 5) shift the arrow by (0, 0, 1). A thickness of zero or
                    ' less leaves it at the face centre.
                    Thickness = Model.element(NextNode.ElemID).RenderedThickness
                    If Thickness > 0 Then
                        Model.FaceNormal(NextNode.ElemID, NextNode.FaceID, AreaX, AreaY, AreaZ)
                        direction = New Vector3(AreaX, AreaY, AreaZ)
                        direction.Normalize()

                        For Index = ArrowsPointer - NumItems To ArrowsPointer - 1
                            ShapePointsArray(Index).Position.X += Thickness / 2 * direction.X
                            ShapePointsArray(Index).Position.Y += Thickness / 2 * direction.Y
                            ShapePointsArray(Index).Position.Z += Thickness / 2 * direction.Z
                        Next Index
                    End If
                End If
            End If
            ' aNum counts every face, including hidden ones, so it stays aligned with forces.
            aNum += 1
        Next

        ' The buffer is sized from the array, which holds exactly the vertices of the arrows
        ' written.
        If UBound(ShapePointsArray) >= 0 Then
            newBuffer = New VertexBuffer(xnaDevice, GetType(VertexPositionColor), UBound(ShapePointsArray) + 1, BufferUsage.None)
            newBuffer.SetData(Of VertexPositionColor)(ShapePointsArray)
        Else
            newBuffer = Nothing
        End If

        Return newBuffer

    End Function

    ''' <summary>
    ''' Appends 16 triangles (48 vertices) and returns 48. Cases 2, 3 and 5 run from the origin to
    ''' three points at x = 15 on a unit circle, forming a thin stem. Cases 7 to 16 fan ten
    ''' triangles around (15, 0, 0) to rim points on a radius-4 circle at 36 degree steps in the
    ''' plane x = 15. Normals and colour are set as in MakeArrowHead.
    ''' </summary>
    Public Function MakeDisk(ByRef Vertices() As VertexPositionNormalColor, ByRef VertexIndex As Integer) As Integer
        Dim normal As Vector3
        Dim temp1 As VertexPositionNormalColor
        Dim temp2 As VertexPositionNormalColor
        Dim temp3 As VertexPositionNormalColor
        For index As Integer = 1 To 16
            Select Case index
                Case 1
                    temp1.position.X = 0
                    temp1.position.Y = 0
                    temp1.position.Z = 0
                    temp2.position.X = 15
                    temp2.position.Y = -0.5
                    temp2.position.Z = 0.866
                    temp3.position.X = 0
                    temp3.position.Y = 0
                    temp3.position.Z = 0
                Case 2
                    temp1.position.X = 0
                    temp1.position.Y = 0
                    temp1.position.Z = 0
                    temp2.position.X = 15
                    temp2.position.Y = -0.5
                    temp2.position.Z = 0.866
                    temp3.position.X = 15
                    temp3.position.Y = -0.5
                    temp3.position.Z = -0.866
                Case 3
                    temp1.position.X = 0
                    temp1.position.Y = 0
                    temp1.position.Z = 0
                    temp2.position.X = 15
                    temp2.position.Y = 1
                    temp2.position.Z = 0
                    temp3.position.X = 15
                    temp3.position.Y = -0.5
                    temp3.position.Z = 0.866
                Case 4
                    temp1.position.X = 15
                    temp1.position.Y = -0.5
                    temp1.position.Z = 0.866
                    temp2.position.X = 0
                    temp2.position.Y = 0
                    temp2.position.Z = 0
                    temp3.position.X = 0
                    temp3.position.Y = 0
                    temp3.position.Z = 0
                Case 5
                    temp1.position.X = 0
                    temp1.position.Y = 0
                    temp1.position.Z = 0
                    temp2.position.X = 15
                    temp2.position.Y = -0.5
                    temp2.position.Z = -0.866
                    temp3.position.X = 15
                    temp3.position.Y = 1
                    temp3.position.Z = 0
                Case 6
                    temp1.position.X = 15
                    temp1.position.Y = 1
                    temp1.position.Z = 0
                    temp2.position.X = 0
                    temp2.position.Y = 0
                    temp2.position.Z = 0
                    temp3.position.X = 0
                    temp3.position.Y = 0
                    temp3.position.Z = 0
                Case 7
                    temp1.position.X = 15
                    temp1.position.Y = 0
                    temp1.position.Z = 0
                    temp2.position.X = 15
                    temp2.position.Y = 4
                    temp2.position.Z = 0
                    temp3.position.X = 15
                    temp3.position.Y = 3.2360692
                    temp3.position.Z = 2.3511393
                Case 8
                    temp1.position.X = 15
                    temp1.position.Y = 0
                    temp1.position.Z = 0
                    temp2.position.X = 15
                    temp2.position.Y = 3.2360692
                    temp2.position.Z = 2.3511393
                    temp3.position.X = 15
                    temp3.position.Y = 1.2360721
                    temp3.position.Z = 3.8042247
                Case 9
                    temp1.position.X = 15
                    temp1.position.Y = 0
                    temp1.position.Z = 0
                    temp2.position.X = 15
                    temp2.position.Y = 1.2360721
                    temp2.position.Z = 3.8042247
                    temp3.position.X = 15
                    temp3.position.Y = -1.2360619
                    temp3.position.Z = 3.804228
                Case 10
                    temp1.position.X = 15
                    temp1.position.Y = 0
                    temp1.position.Z = 0
                    temp2.position.X = 15
                    temp2.position.Y = -1.2360619
                    temp2.position.Z = 3.804228
                    temp3.position.X = 15
                    temp3.position.Y = -3.2360246
                    temp3.position.Z = 2.3512008
                Case 11
                    temp1.position.X = 15
                    temp1.position.Y = 0
                    temp1.position.Z = 0
                    temp2.position.X = 15
                    temp2.position.Y = -3.2360246
                    temp2.position.Z = 2.3512008
                    temp3.position.X = 15
                    temp3.position.Y = -4
                    temp3.position.Z = 0.00014122872
                Case 12
                    temp1.position.X = 15
                    temp1.position.Y = 0
                    temp1.position.Z = 0
                    temp2.position.X = 15
                    temp2.position.Y = -4
                    temp2.position.Z = 0.00014122872
                    temp3.position.X = 15
                    temp3.position.Y = -3.2361906
                    temp3.position.Z = -2.3509722
                Case 13
                    temp1.position.X = 15
                    temp1.position.Y = 0
                    temp1.position.Z = 0
                    temp2.position.X = 15
                    temp2.position.Y = -3.2361906
                    temp2.position.Z = -2.3509722
                    temp3.position.X = 15
                    temp3.position.Y = -1.2362785
                    temp3.position.Z = -3.8041577
                Case 14
                    temp1.position.X = 15
                    temp1.position.Y = 0
                    temp1.position.Z = 0
                    temp2.position.X = 15
                    temp2.position.Y = -1.2362785
                    temp2.position.Z = -3.8041577
                    temp3.position.X = 15
                    temp3.position.Y = 1.2358453
                    temp3.position.Z = -3.8042984
                Case 15
                    temp1.position.X = 15
                    temp1.position.Y = 0
                    temp1.position.Z = 0
                    temp2.position.X = 15
                    temp2.position.Y = 1.2358453
                    temp2.position.Z = -3.8042984
                    temp3.position.X = 15
                    temp3.position.Y = 3.2359197
                    temp3.position.Z = -2.351345
                Case 16
                    temp1.position.X = 15
                    temp1.position.Y = 0
                    temp1.position.Z = 0
                    temp2.position.X = 15
                    temp2.position.Y = 3.2359197
                    temp2.position.Z = -2.351345
                    temp3.position.X = 15
                    temp3.position.Y = 4
                    temp3.position.Z = 0
            End Select
            ' For fan case 7 the edges are (0, -4, 0) and (0, -3.236, -2.351). Their cross product
            ' is (9.404, 0, 0), so the fan faces have normal (1, 0, 0).
            Dim zed1 As Vector3
            Dim zed2 As Vector3
            zed1 = Vector3.Subtract(temp1.position, temp2.position)
            zed2 = Vector3.Subtract(temp1.position, temp3.position)
            normal = Vector3.Cross(zed1, zed2)
            normal = Vector3.Normalize(normal)
            temp1.normal = normal
            temp2.normal = normal
            temp3.normal = normal
            temp1.color.PackedValue = &HFFEE1010UI
            temp2.color.PackedValue = &HFFEE1010UI
            temp3.color.PackedValue = &HFFEE1010UI

            MakeLittleTriangle(Vertices, VertexIndex, temp1, temp2, temp3)
        Next index
        Return 16 * 3
    End Function


    ''' <summary>
    ''' Builds one textured glyph label per location, showing the matching entry of values converted
    ''' to Single and then to text. Returns the glyphs as one VertexPositionNormalTexture buffer, or
    ''' Nothing when locations is empty. values must have at least as many entries as locations.
    ''' </summary>
    Public Function VertexBufferTemperatures(ByRef Display As ViewSettings, _
                                             ByVal xnaDevice As GraphicsDevice, _
                                             ByVal locations As List(Of Vector3), _
                                             ByVal values As List(Of Double)) As VertexBuffer

        Dim MyT As String
        Dim LoopValues As Integer
        Dim MyCharPos(20) As Integer

        If locations.Count = 0 Then Return Nothing

        ' Twenty spaces give 20 glyph slots (120 vertices) laid out by MakeAText with UpABit True.
        ' Because a space is cell 0, these slots carry the base texture coordinates of the first
        ' cell, and each character's cell offset is added to them below.
        Dim OneChar() As VertexPositionNormalTexture = MakeAText(Display, "                    ", True)
        ' 120 is 20 characters times 6 vertices, the per-location bound used to size newVB.
        Dim VerticesPerValue As Integer = 120
        ' there is a bug in the caller of this subroutine which says that there is no text at all to display, so the +1 is a good idea.
        Dim newVB(locations.Count * VerticesPerValue) As VertexPositionNormalTexture
        Dim index As Integer
        Dim value As String
        Dim valueLoop As Integer
        Dim newValueIndex As Integer
        Dim VBIndex, newVBIndex As Integer

        For index = 1 To locations.Count
            ' For example, 12.5 becomes "12.5", four characters, which fill slots 0 to 3 (24
            ' vertices). LTrim removes any leading space the conversion produced.
            value = LTrim(CStr(CSng(values(index - 1))))
            valueLoop = Len(value)
            For aa = 0 To valueLoop - 1
                MyT = Mid(value, aa + 1, 1)
                ' Same code-minus-32 cell index as in MakeUntransformedText.
                MyCharPos(aa) = Asc(MyT) - 32
            Next aa

            For aa = 0 To valueLoop - 1
                For bb = 0 To 5
                    newVB(newVBIndex) = OneChar(aa * 6 + bb)
                    ' The slot positions from MakeAText are added to the location as vectors, so
                    ' every label has the same shape relative to its location.
                    newVB(newVBIndex).Position = newVB(newVBIndex).Position + locations(index - 1)
                    newVBIndex += 1
                Next
            Next
            ' Also change the texture coordinates

            For aa = 0 To valueLoop - 1
                For bb = 0 To 5
                    ' newVBIndex - 6 * valueLoop is the first vertex of this value, so the index
                    ' walks back over the 6 × valueLoop vertices just copied. For "12.5" written
                    ' first this covers vertices 0 to 23, and the "1" (cell 17) moves u by 9 × 17
                    ' / 1024.
                    newVB(newVBIndex - 6 * valueLoop + bb + aa * 6).TextureCoordinate.X = newVB(newVBIndex - 6 * valueLoop + bb + aa * 6).TextureCoordinate.X + CHR_WIDTH * MyCharPos(aa) / FONT_WIDTH
                Next
            Next aa

        Next index
        ' The array is trimmed to the vertices written, so the buffer size matches the vertex
        ' count drawn. When nothing was written, the trim gives an empty array and the function
        ' returns Nothing.
        VBIndex = newVBIndex
        ReDim Preserve newVB(VBIndex - 1)

        Dim newBuffer As VertexBuffer
        If VBIndex > 0 Then
            newBuffer = New VertexBuffer(xnaDevice, GetType(VertexPositionNormalTexture), VBIndex, BufferUsage.None)
            newBuffer.SetData(Of VertexPositionNormalTexture)(newVB)
        Else
            newBuffer = Nothing
        End If
        Return newBuffer
    End Function

End Module
