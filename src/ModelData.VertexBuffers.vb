' Builds the graphics vertex buffers used to draw the model: shaded outside faces, mesh edge lines
' for the current and undeformed shapes, wireframe line elements, number labels at nodes or
' element centres, and dots at nodes. Every builder works the same way. It sizes a CPU-side vertex
' array, either by counting first or by over-allocating. It fills the array in order while a
' running position advances, then trims the array to the filled length with ReDim Preserve.
' Finally it copies the array into a new VertexBuffer, or uses Nothing when no vertex was
' produced. Results are stored in Direct3D module fields or returned to the caller.
Imports Microsoft.Xna.Framework.Graphics

Partial Friend Class ModelData
    Inherits ModelDataBase
    ''' <summary>
    ''' Rebuilds Direct3D.VB_Surfaces, and in hidden-line mode also sets Direct3D.FacesPerTexture
    ''' and Direct3D.FirstVertexInTexture, which describe how the face vertices are split into
    ''' texture groups.
    ''' </summary>
    Sub CreateVertexBufferElements(ByVal xnaDevice As GraphicsDevice)
        'xnadevice is nothing unless direct3d is enabled
        If xnaDevice Is Nothing Then Exit Sub

        Dim face As AFace, select1 As AFace

        Dim ElemColor As Integer
        Dim AllVertices() As Direct3D.VertexPositionNormalColorTexture
        Dim NumberOfVertices, FaceSize, AddResult As Integer
        Dim ListOfFaces As ArrayList
        Dim NumberOfFacetsTotal, NumberOfTextures As Integer



        ' only create hidden line faces for the 3d shaded view
        If DisplayInfo.HiddenLine Then
            ListOfFaces = New ArrayList
            ListOfFaces = OutsideFaces()

            NumberOfVertices = 0
            ' FaceSize depends on the contour resolution, and it sets how many facets fit into one
            ' texture below.
            FaceSize = ElementFacesForRendering.TexSideRes(DisplayInfo.ContourRes, Me)

            'find out how many faces there are
            NumberOfFacetsTotal = 0
            ' The first pass only counts facets so that the number of textures can be known before
            ' any vertex is made. Its skip rule must stay identical to the one in the second pass,
            ' or the texture count will not match the faces actually built.
            For Each face In ListOfFaces
                'for some reason this is returning the body solid face when it is labeled as an outside face
                If element(face.ElemID).IsFlat AndAlso face.FaceID < 5 Then
                    If element(face.ElemID).RenderedThickness = 0 Then Continue For
                End If
                NumberOfFacetsTotal = NumberOfFacetsTotal + ElementFacesForRendering.NumberOfFacetsOnFace(element(face.ElemID), face.FaceID, element(face.ElemID).Material)
            Next
            ' Uses integer division before squaring. For example, a FaceSize of 16 gives 256 \ 16
            ' = 16, and 16 ^ 2 = 256 facets per texture.
            Direct3D.FacesPerTexture = CInt((256 \ FaceSize) ^ 2)
            ' Ceiling division with no floating point. With 600 facets and 256 per texture, (599 \
            ' 256) + 1 = 3 textures. With 0 facets, -1 \ 256 truncates to 0, so the result is
            ' still 1 texture.
            NumberOfTextures = CInt((NumberOfFacetsTotal - 1) \ Direct3D.FacesPerTexture) + 1
            ' Allocates NumberOfTextures + 1 slots: one start index per texture plus a final end
            ' slot, which is filled after the loop.
            ReDim Direct3D.FirstVertexInTexture(NumberOfTextures)
            ' Starting capacity of 10001 vertices. The face builder receives the array and the
            ' running NumberOfVertices, and the array is trimmed to the real count afterwards.
            ReDim AllVertices(10000)
            AddResult = 0

            For Each select1 In ListOfFaces
                'for some reason this is above returning solids with faceid 7 and no thickness
                If element(select1.ElemID).IsFlat AndAlso select1.FaceID < 5 Then
                    If element(select1.ElemID).RenderedThickness = 0 Then Continue For
                End If
                ' The element colour is packed as a 32-bit ARGB integer for the face builder.
                ElemColor = element(select1.ElemID).ElementColor.ToArgb()
                ' Appends the vertices of one face at NumberOfVertices and advances that count. It
                ' also receives FirstVertexInTexture and AddResult, which carry texture-group
                ' bookkeeping from one face to the next.
                ElementFacesForRendering.MakeAnElementFace(Me, select1.ElemID, NumberOfVertices, FaceSize, Direct3D.FirstVertexInTexture, AddResult, ElemColor, select1.FaceID, AllVertices, False)

            Next
            ' The end sentinel makes the vertices of texture t run from FirstVertexInTexture(t) up
            ' to FirstVertexInTexture(t + 1) - 1, including the last texture.
            Direct3D.FirstVertexInTexture(NumberOfTextures) = NumberOfVertices

            ' With zero vertices this becomes ReDim Preserve AllVertices(-1), an empty array, so
            ' the Length test below chooses Nothing.
            ReDim Preserve AllVertices(NumberOfVertices - 1)
            If AllVertices.Length > 0 Then
                'open graphics buffer and transfer vertices to it
                Direct3D.VB_Surfaces = New VertexBuffer(xnaDevice, GetType(Direct3D.VertexPositionNormalColorTexture), AllVertices.Length, BufferUsage.None)
                Direct3D.VB_Surfaces.SetData(Of Direct3D.VertexPositionNormalColorTexture)(AllVertices)
            Else 'if there are no vertices then leave buffer as nothing
                Direct3D.VB_Surfaces = Nothing
            End If
        Else
            Direct3D.VB_Surfaces = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Fills Vertices with line-list pairs, two vertices per element edge, for every visible
    ''' element. It runs in two passes. The first pass adds the required count to NumberOfVertices
    ''' and sizes the array, so callers must pass 0 in. The second pass writes the edges through
    ''' AddEdge. For each shape, the per-shape counts in the first pass must equal twice the number
    ''' of AddEdge calls in the second, or writes will run past the array or leave unfilled slots.
    ''' Line elements are included only when includeLine is True. Shapes not listed contribute
    ''' nothing in either pass.
    ''' </summary>
    Private Sub MakeElementEdges(ByRef Vertices() As VertexPositionColor, ByRef NumberOfVertices As Integer, ByVal lineColor As Integer, ByVal includeLine As Boolean)
        Dim currentElement As Integer
        Dim VertexPos As Integer

        'find how many vertices there will be
        For currentElement = 1 To NEGESGlobal
            If element(currentElement).Visible() Then
                Select Case element(currentElement).Shape
                    Case ShapeType.LINE2
                        If includeLine Then NumberOfVertices += 2
                    Case ShapeType.LINE3
                        If includeLine Then NumberOfVertices += 4
                    Case ShapeType.TRI3
                        NumberOfVertices += 6
                    Case ShapeType.TET4
                        NumberOfVertices += 12
                    Case ShapeType.QUAD4
                        NumberOfVertices += 8
                    Case ShapeType.PYR5
                        NumberOfVertices += 16
                    Case ShapeType.TRI6
                        NumberOfVertices += 12
                    Case ShapeType.WEDGE6
                        NumberOfVertices += 18
                    Case ShapeType.HEX8
                        NumberOfVertices += 24
                    Case ShapeType.QUAD8, ShapeType.QUAD9
                        NumberOfVertices += 16
                    Case ShapeType.TET10
                        NumberOfVertices += 24
                    Case ShapeType.PYR13
                        NumberOfVertices += 32
                    Case ShapeType.WEDGE15
                        NumberOfVertices += 36
                    Case ShapeType.HEX20
                        NumberOfVertices += 48
                End Select
            End If
        Next
        ' Sizes the array exactly. If no element contributes, upper bound -1 gives an empty array.
        ReDim Preserve Vertices(NumberOfVertices - 1)


        'fill in the vertices
        VertexPos = 0
        For currentElement = 1 To NEGESGlobal
            If element(currentElement).Visible() Then
                Select Case element(currentElement).Shape
                    Case ShapeType.LINE2
                        If includeLine Then AddEdge(currentElement, 1, 2, Vertices, VertexPos, lineColor)
                    Case ShapeType.LINE3
                        If includeLine Then
                            AddEdge(currentElement, 1, 2, Vertices, VertexPos, lineColor)
                            AddEdge(currentElement, 2, 3, Vertices, VertexPos, lineColor)
                        End If
                    Case ShapeType.TRI3
                        AddEdge(currentElement, 1, 2, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 3, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 1, Vertices, VertexPos, lineColor)
                    Case ShapeType.TET4
                        AddEdge(currentElement, 1, 2, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 3, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 1, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 1, 4, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 4, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 4, Vertices, VertexPos, lineColor)
                    Case ShapeType.QUAD4
                        AddEdge(currentElement, 1, 2, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 3, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 4, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 4, 1, Vertices, VertexPos, lineColor)
                    ' Four edges from the base corners to node 5, then the four base edges, for 8
                    ' edges and 16 vertices.
                    Case ShapeType.PYR5
                        AddEdge(currentElement, 1, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 4, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 1, 2, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 3, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 4, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 4, 1, Vertices, VertexPos, lineColor)
                    ' TRI6 is outlined as a six-node loop through all nodes, 1-2-3-4-5-6-1, so the
                    ' local numbering of its nodes decides where the outline bends.
                    Case ShapeType.TRI6
                        AddEdge(currentElement, 1, 2, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 3, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 4, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 4, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 5, 6, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 6, 1, Vertices, VertexPos, lineColor)
                    Case ShapeType.WEDGE6
                        AddEdge(currentElement, 1, 2, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 3, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 1, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 4, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 5, 6, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 6, 4, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 1, 4, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 6, Vertices, VertexPos, lineColor)
                    ' Edges 1-4 and 5-8 form two closed loops, then four edges join node k to node
                    ' k + 4.
                    Case ShapeType.HEX8
                        AddEdge(currentElement, 1, 2, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 3, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 4, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 4, 1, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 5, 6, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 6, 7, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 7, 8, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 8, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 1, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 6, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 7, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 4, 8, Vertices, VertexPos, lineColor)
                    ' QUAD8 and QUAD9 are drawn alike as an eight-node loop, so a ninth node is
                    ' never joined by an edge.
                    Case ShapeType.QUAD8, ShapeType.QUAD9
                        AddEdge(currentElement, 1, 2, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 3, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 4, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 4, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 5, 6, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 6, 7, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 7, 8, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 8, 1, Vertices, VertexPos, lineColor)
                    ' Each corner-to-corner edge is split at a mid-side node into two segments.
                    ' For example, corners 1 and 2 are joined through node 5, which gives 12
                    ' segments in all.
                    Case ShapeType.TET10
                        AddEdge(currentElement, 1, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 5, 2, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 6, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 6, 3, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 7, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 7, 1, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 10, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 10, 4, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 4, 8, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 8, 1, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 4, 9, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 9, 2, Vertices, VertexPos, lineColor)
                    ' Each of the 8 pyramid edges is drawn through its mid-side node. The first
                    ' eight segments run from the base corners to apex 5, and the last eight go
                    ' round the base.
                    Case ShapeType.PYR13
                        AddEdge(currentElement, 1, 10, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 10, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 11, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 11, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 12, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 12, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 4, 13, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 13, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 1, 6, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 6, 2, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 7, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 7, 3, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 8, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 8, 4, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 4, 9, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 9, 1, Vertices, VertexPos, lineColor)
                    ' Nine edges, each split into two segments: the 1-2-3 triangle through nodes
                    ' 7-9, the 4-5-6 triangle through nodes 13-15, and the three joining edges
                    ' through nodes 10-12.
                    Case ShapeType.WEDGE15
                        AddEdge(currentElement, 1, 7, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 7, 2, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 8, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 8, 3, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 9, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 9, 1, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 4, 13, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 13, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 5, 14, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 14, 6, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 6, 15, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 15, 4, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 1, 10, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 10, 4, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 11, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 11, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 12, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 12, 6, Vertices, VertexPos, lineColor)
                    ' Twelve edges, each split in two: the 1-4 loop through nodes 9-12, the 5-8
                    ' loop through nodes 17-20, and the joining edges through nodes 13-16.
                    Case ShapeType.HEX20
                        AddEdge(currentElement, 1, 9, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 9, 2, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 10, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 10, 3, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 11, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 11, 4, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 4, 12, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 12, 1, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 5, 17, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 17, 6, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 6, 18, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 18, 7, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 7, 19, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 19, 8, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 8, 20, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 20, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 2, 14, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 14, 6, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 1, 13, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 13, 5, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 4, 16, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 16, 8, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 3, 15, Vertices, VertexPos, lineColor)
                        AddEdge(currentElement, 15, 7, Vertices, VertexPos, lineColor)
                End Select
            End If
        Next currentElement
    End Sub
    ''' <summary>
    ''' Writes one edge as two consecutive vertices at VertexPos and VertexPos + 1, then advances
    ''' VertexPos by 2. The caller must have room for both slots. Local node numbers are mapped to
    ''' global node numbers through the element, and coordinates are read with the False argument.
    ''' </summary>
    Friend Sub AddEdge(ByVal Elem As Integer, ByVal LocalNode1 As Integer, ByVal LocalNode2 As Integer, ByRef Vertices() As VertexPositionColor, ByRef VertexPos As Integer, ByVal lineColor As Integer)
        Dim GlobalNode1 As Integer
        Dim GlobalNode2 As Integer

        GlobalNode1 = element(Elem)(LocalNode1)
        GlobalNode2 = element(Elem)(LocalNode2)

        ' The class default property Me(node, False) supplies the X coordinate, paired with
        ' YGlobal and ZGlobal for Y and Z.
        Vertices(VertexPos).Position.X = Me(GlobalNode1, False)
        Vertices(VertexPos).Position.Y = YGlobal(GlobalNode1, False)
        Vertices(VertexPos).Position.Z = ZGlobal(GlobalNode1, False)
        Vertices(VertexPos + 1).Position.X = Me(GlobalNode2, False)
        Vertices(VertexPos + 1).Position.Y = YGlobal(GlobalNode2, False)
        Vertices(VertexPos + 1).Position.Z = ZGlobal(GlobalNode2, False)

        ' The same packed colour value is given to both ends so the line is drawn in one colour.
        Vertices(VertexPos + 0).Color.PackedValue = CUInt(lineColor)
        Vertices(VertexPos + 1).Color.PackedValue = CUInt(lineColor)

        VertexPos = VertexPos + 2

    End Sub
    ''' <summary>
    ''' Rebuilds two line buffers. VB_Mesh holds the mesh edges, without line elements, in the mesh
    ''' colour, and is built while DeformEnabled is True. VB_Undeformed holds all edges, including
    ''' line elements, in the undeformed colour, and is built only when DisplayInfo.DefUnDef is set
    ''' and with DeformEnabled False. DeformEnabled is left False on exit.
    ''' </summary>
    Sub CreateVertexBufferElementEdges(ByVal xnaDevice As GraphicsDevice)
        'xnadevice is nothing unless direct3d is enabled
        If xnaDevice Is Nothing Then Exit Sub
        DeformEnabled = True
        Dim nvp As Integer = 0
        Dim AllVertices() As VertexPositionColor

        ' AllVertices starts as Nothing. MakeElementEdges sizes it through ReDim Preserve, which
        ' creates a new array when it receives Nothing.
        MakeElementEdges(AllVertices, nvp, DisplayInfo.MeshColor, False)

        'open graphics buffer and transfer vertices to it
        'if there are no vertices skip this step or the application will crash
        If nvp > 0 Then
            Direct3D.VB_Mesh = New VertexBuffer(xnaDevice, GetType(VertexPositionColor), nvp, BufferUsage.None)
            Direct3D.VB_Mesh.SetData(Of VertexPositionColor)(AllVertices)
        Else 'if there are no vertices then leave buffer as nothing
            Direct3D.VB_Mesh = Nothing
        End If

        DeformEnabled = False
        ' nvp must be reset because MakeElementEdges adds to the value it receives rather than
        ' overwriting it.
        nvp = 0


        If DisplayInfo.DefUnDef Then
            ' Reuses the same array. The new ReDim Preserve sets its exact size, and every slot is
            ' rewritten from position 0.
            MakeElementEdges(AllVertices, nvp, My.Settings.UndeformedColor.ToArgb(), True)
        End If

        ' When DefUnDef is off, nvp stays 0, so VB_Undeformed is cleared.
        If nvp > 0 Then
            Direct3D.VB_Undeformed = New VertexBuffer(xnaDevice, GetType(VertexPositionColor), nvp, BufferUsage.None)
            Direct3D.VB_Undeformed.SetData(Of VertexPositionColor)(AllVertices)
        Else 'if there are no vertices then leave buffer as nothing
            Direct3D.VB_Undeformed = Nothing
        End If


    End Sub
    ''' <summary>
    ''' Builds and returns a buffer of wireframe vertices for the visible elements of the given
    ''' model, or Nothing when none are produced. MakeWireFrameLineElement appends at nvp, which
    ''' starts at 0, and advances it.
    ''' </summary>
    Private Function WireFrameLineElements(ByVal model As ModelData, ByVal xnaDevice As GraphicsDevice, ByVal lineColor As Integer) As VertexBuffer
        Dim VB_THickness As VertexBuffer
        ' This local shadows the class member of the same name inside this function, so the model
        ' argument is used for element access here.
        Dim element As ElementWrapper
        Dim nvp As Integer
        ' Starting capacity of 101 vertices. The array and nvp are passed to the per-element
        ' builder, and the array is trimmed to nvp afterwards.
        Dim AllVertices(100) As Direct3D.VertexPositionNormalColorTexture

        For i As Integer = 1 To model.NEGESGlobal
            element = model.element(i)
            If element.Visible Then ElementFacesForRendering.MakeWireFrameLineElement(model, AllVertices, nvp, i, lineColor)
        Next

        ' With nvp still 0, this yields an empty array, and the Length test returns Nothing.
        ReDim Preserve AllVertices(nvp - 1)

        'open graphics buffer and transfer vertices to it
        If AllVertices.Length > 0 Then
            VB_THickness = New VertexBuffer(xnaDevice, GetType(Direct3D.VertexPositionNormalColorTexture), AllVertices.Length, BufferUsage.None)
            VB_THickness.SetData(Of Direct3D.VertexPositionNormalColorTexture)(AllVertices)
        Else 'if there are no vertices then leave buffer as nothing
            VB_THickness = Nothing
        End If

        Return VB_THickness
    End Function
    ''' <summary>
    ''' Builds textured quads that print each visible node number (NumberType 1) or element number
    ''' (NumberType 3) at that node, or at the element's average node position. It returns Nothing
    ''' when the model has no nodes or when nothing is visible. Each character uses 6 vertices
    ''' copied from a 40-character template built by MakeAText. Each copy is shifted to the label
    ''' position, and its texture X coordinate is offset to select the glyph.
    ''' </summary>
    Private Function MakeNumbers(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal xnaDevice As GraphicsDevice, ByRef NumberType As Integer) As VertexBuffer
        'NumberType 1=Nodes, 3=Element center
        Dim numberChar, tempSTring As String
        Dim i, j, NumberOfCharacters, VertexBufferPosition As Integer
        ' Holds one code per digit of the current number. Entries beyond the current number's
        ' length keep values from earlier, longer numbers but are never read.
        Dim TextChar(40) As Integer 'up to 40 character elements that can be combined to make the text
        Dim Vertices(), set1() As VertexPositionNormalTexture
        Dim AllVertices_VB As VertexBuffer
        Dim Model_Number, Model_Count, VerticesPerNumber As Integer
        Dim Valid As Boolean
        Dim NodeValue, YValue, ZValue As Double

        If Model.NNGESGlobal = 0 Then
            MakeNumbers = Nothing
            Exit Function
        End If

        ' Element labels loop over elements, and any other NumberType loops over nodes. The
        ' validity checks below handle only types 1 and 3.
        If NumberType = 3 Then
            Model_Count = Model.NEGESGlobal
        Else
            Model_Count = Model.NNGESGlobal
        End If

        Dim SampleText As String = "                                        "
        ' The string of 40 spaces makes MakeAText return 240 template vertices. The vertices for
        ' character j are set1(j * 6) through set1(j * 6 + 5), positioned relative to the origin.
        set1 = Direct3D.MakeAText(Display, SampleText, False)

        'initialize the buffer to the maximum possible size
        VertexBufferPosition = 0
        VerticesPerNumber = 240 'up to 40 characters with 6 vertices per character
        ' Worst case: every item visible and 240 vertices each, plus one spare slot. The array is
        ' trimmed to the used length later.
        ReDim Vertices(Model_Count * VerticesPerNumber)


        'for every node
        For Model_Number = 1 To Model_Count
            'For every printable node make character array
            If NumberType = 1 Then
                Valid = Model.NodeVisible(Model_Number)
            ElseIf NumberType = 3 Then
                Valid = Model.element(Model_Number).Visible
            End If

            'For every printable node make character array
            If Valid Then
                'Need to be able to handle Nodes number up to 999,999 (even bigger later)
                numberChar = LTrim(CStr(Model_Number))
                NumberOfCharacters = Len(numberChar)

                For j = 0 To NumberOfCharacters - 1
                    tempSTring = Mid(numberChar, j + 1, 1)
                    ' Each character code is taken relative to 32. For example, "7" has code 55,
                    ' which gives 23.
                    TextChar(j) = Asc(tempSTring) - 32
                Next

                'write the node numbers
                If NumberType = 3 Then
                    'Find average location of all nodes that define the element
                    NodeValue = 0
                    YValue = 0
                    ZValue = 0
                    For i = 1 To Model.element(Model_Number).EType
                        NodeValue += Model(Model.element(Model_Number)(i), True)
                        YValue += Model.YGlobal(Model.element(Model_Number)(i), True)
                        ZValue += Model.ZGlobal(Model.element(Model_Number)(i), True)
                    Next i
                    NodeValue /= Model.element(Model_Number).EType
                    YValue /= Model.element(Model_Number).EType
                    ZValue /= Model.element(Model_Number).EType
                Else
                    NodeValue = Model(Model_Number, True)
                    YValue = Model.YGlobal(Model_Number, True)
                    ZValue = Model.ZGlobal(Model_Number, True)
                End If

                ' Copies this number's character quads from the template and adds the label
                ' position to each vertex.
                For j = 0 To NumberOfCharacters - 1
                    For i = 0 To 5
                        Vertices(VertexBufferPosition) = set1(j * 6 + i)

                        Vertices(VertexBufferPosition).Position.X += NodeValue
                        Vertices(VertexBufferPosition).Position.Y += YValue
                        Vertices(VertexBufferPosition).Position.Z += ZValue

                        VertexBufferPosition += 1
                    Next i
                Next j

                ' The index steps back to the first vertex of this number, 6 × NumberOfCharacters
                ' before the current position. For "42", 12 vertices were just added. Digit "4"
                ' (code 20) has its texture X shifted by 9 × 20 / 1024, and digit "2" (code 18) by
                ' 9 × 18 / 1024.
                For j = 0 To NumberOfCharacters - 1
                    For i = 0 To 5
                        Vertices(VertexBufferPosition - 6 * NumberOfCharacters + i + j * 6).TextureCoordinate.X += (9 * TextChar(j)) / 1024
                    Next i
                Next j
            End If
        Next Model_Number

        i = VertexBufferPosition

        ' Trims to the vertices actually written. An empty result leads to Nothing below.
        ReDim Preserve Vertices(i - 1)
        If VertexBufferPosition > 0 Then
            'open graphics buffer and transfer vertices to it
            AllVertices_VB = New VertexBuffer(xnaDevice, GetType(VertexPositionNormalTexture), i, BufferUsage.None)
            AllVertices_VB.SetData(Of VertexPositionNormalTexture)(Vertices)
        Else 'if there are no vertices then leave buffer as nothing
            AllVertices_VB = Nothing
        End If

        MakeNumbers = AllVertices_VB
    End Function
    ''' <summary>
    ''' Returns a point-list buffer with one red vertex per visible node, or Nothing. Dots are
    ''' produced only while node selection, element adding or tape measuring is active.
    ''' </summary>
    Private Function MakeNodeDots(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal XnaDevice As GraphicsDevice) As VertexBuffer
        ' Sized for every node, which is the most this loop can write. With zero nodes, the bound
        ' -1 gives an empty array.
        Dim Vertices(Model.NNGESGlobal - 1) As VertexPositionColor
        Dim VertexBufferPosition As Integer
        Dim Model_Number As Integer
        Dim AllVertices_VB As VertexBuffer

        'initialize the buffer to the maximum possible size
        VertexBufferPosition = 0

        ' Or is not short-circuiting, so all three conditions are evaluated each time.
        If (NamedSelections.CurrentType(Me) = SelectionType.Nodes) Or CommonCode.UIState.MouseMode = MouseModeType.AddElement Or CommonCode.UIState.MouseMode = MouseModeType.TapeMeasure Then
            'for every possible visible node
            For Model_Number = 1 To Model.NNGESGlobal
                If Model.NodeVisible(Model_Number) Then
                    With Vertices(VertexBufferPosition)
                        .Position.X = Model(Model_Number, False)
                        .Position.Y = Model.YGlobal(Model_Number, False)
                        .Position.Z = Model.ZGlobal(Model_Number, False)
                    End With
                    Vertices(VertexBufferPosition).Color.PackedValue = &HFFFF0000UI 'red

                    VertexBufferPosition = VertexBufferPosition + 1
                End If
            Next
        End If

        ' Trims to the nodes actually written. The array becomes empty when the mode test failed
        ' or no node was visible, and the result is then Nothing.
        ReDim Preserve Vertices(VertexBufferPosition - 1)
        If VertexBufferPosition > 0 Then
            'open graphics buffer and transfer vertices to it
            AllVertices_VB = New VertexBuffer(XnaDevice, GetType(VertexPositionColor), VertexBufferPosition, BufferUsage.Points)
            AllVertices_VB.SetData(Of VertexPositionColor)(Vertices)
        Else 'if there are no vertices then leave buffer as nothing
            AllVertices_VB = Nothing
        End If

        MakeNodeDots = AllVertices_VB

    End Function

End Class
