''' <summary>
''' Vertices of element faces, beam solids and thick lines for the 3-D view. Every triangle is
''' wound so the right-hand rule points out of the element, as the face node tables are wound;
''' that is the side CullClockwiseFace keeps and the side the pick code's dot test accepts.
''' Vertex arrays are grown here whenever they are too small, so callers trim them afterwards.
'''
''' Contour textures: each facet gets one tile of faceSize x faceSize texels, placed as
''' FieldValueCollection.MakeFacetTexture paints it: facet k of a texture sits in tile column
''' k \ (256 \ faceSize) and tile row k Mod (256 \ faceSize). Inside a tile, s runs along the texel
''' columns (tu) and t along the rows (tv), both 0 to 1. The (s, t) given to each node below is
''' where MakeFacetTexture puts that node's value, so the colours land on the right nodes.
''' </summary>
Module ElementFacesForRendering

    ''' <summary>
    ''' Half the width of a thick line, in pixels.
    ''' </summary>
    Private Const ThickLinePixels As Single = 1.5

    ' Tile (s, t) of each face node, in FaceAnyNode order. Quad9 uses the Quad8 entries: its
    ' centre node is not drawn, as the contour does not read it either.
    Private ReadOnly Tri3S() As Single = {0, 1, 0}
    Private ReadOnly Tri3T() As Single = {1, 0, 0}
    Private ReadOnly Quad4S() As Single = {1, 1, 0, 0}
    Private ReadOnly Quad4T() As Single = {1, 0, 0, 1}
    Private ReadOnly Tri6S() As Single = {0, 0, 0, 0.5, 1, 0.5}
    Private ReadOnly Tri6T() As Single = {0, 0.5, 1, 0.5, 0, 0}
    Private ReadOnly Quad8S() As Single = {0, 0.5, 1, 1, 1, 0.5, 0, 0}
    Private ReadOnly Quad8T() As Single = {1, 1, 1, 0.5, 0, 0, 0, 0.5}

    ' Triangles as 0-based positions in a point list. Each keeps the list's winding: corners
    ' cut off one by one, then the middle. A quadrilateral is any four points in order.
    Private ReadOnly Tri3Triangles() As Integer = {0, 1, 2}
    Private ReadOnly Quad4Triangles() As Integer = {0, 1, 2, 0, 2, 3}
    Private ReadOnly Tri6Triangles() As Integer = {0, 1, 5, 1, 2, 3, 3, 4, 5, 1, 3, 5}
    Private ReadOnly Quad8Triangles() As Integer = {7, 0, 1, 1, 2, 3, 3, 4, 5, 5, 6, 7, 1, 3, 5, 1, 5, 7}

    ''' <summary>
    ''' Appends the triangles of one face and returns True when it wrote any.
    ''' Volume faces and the two lids of a flat element (faces 5 and 6) are one facet each. With
    ''' RenderedThickness the lids move half the thickness out along their own normal, and the
    ''' edge faces 1 to 4 become the sides, one facet each; without it the edge faces give nothing.
    ''' A line element draws its section (BeamSection): face 1 is the side, one facet per outline
    ''' segment, and faces 2 and 3 are the end caps at the first and last node, one facet per cap
    ''' piece. A section that is not drawn gives nothing.
    ''' With faceSize above 0 each facet takes the next tile (addResult counts them) and a facet
    ''' that opens a new texture stores its first vertex in firstVertexInTexture; faceSize 0 leaves
    ''' both alone and the texture coordinates 0. transparent reverses the winding, so the copy is
    ''' seen from behind the face.
    ''' </summary>
    Public Function MakeAnElementFace(ByVal model As ModelData, ByVal elemID As Integer, ByRef vertexIndex As Integer, ByVal faceSize As Integer,
                                      ByVal firstVertexInTexture() As Integer, ByRef addResult As Integer, ByVal color As Integer, ByVal faceID As Integer,
                                      ByRef vertices() As Direct3D.VertexPositionNormalColorTexture, ByVal transparent As Boolean) As Boolean
        Dim element As ElementWrapper = model.element(elemID)
        Dim firstVertex As Integer = vertexIndex

        If element.IsLine Then
            AddBeamFace(model, element, faceID, faceSize, firstVertexInTexture, addResult, color, vertices, vertexIndex, transparent)
        ElseIf element.IsFlat Then
            ' half is the step from the mid-surface to the front (face 5) side.
            Dim half As Microsoft.Xna.Framework.Vector3
            Dim thickness As Double = element.RenderedThickness
            If thickness <> 0 Then
                Dim nx, ny, nz As Double
                model.FaceNormal(elemID, 5, nx, ny, nz)
                half = Microsoft.Xna.Framework.Vector3.Multiply(Microsoft.Xna.Framework.Vector3.Normalize(New Microsoft.Xna.Framework.Vector3(nx, ny, nz)), CSng(thickness / 2))
            End If
            Select Case faceID
                Case 5
                    AddPolygonFace(model, element, faceID, half, faceSize, firstVertexInTexture, addResult, color, vertices, vertexIndex, transparent)
                Case 6
                    AddPolygonFace(model, element, faceID, Microsoft.Xna.Framework.Vector3.Multiply(half, -1), faceSize, firstVertexInTexture, addResult, color, vertices, vertexIndex, transparent)
                Case Else
                    If thickness <> 0 Then AddShellSide(model, element, faceID, half, faceSize, firstVertexInTexture, addResult, color, vertices, vertexIndex, transparent)
            End Select
        Else
            AddPolygonFace(model, element, faceID, New Microsoft.Xna.Framework.Vector3(0, 0, 0), faceSize, firstVertexInTexture, addResult, color, vertices, vertexIndex, transparent)
        End If

        Return vertexIndex > firstVertex
    End Function

    ''' <summary>
    ''' Draws a line element (LINE2, LINE3) as thick lines, a thin square tube along each segment
    ''' between consecutive nodes, 24 vertices each. Other shapes add nothing.
    ''' </summary>
    Public Sub MakeWireFrameLineElement(ByVal model As ModelData, ByRef vertices() As Direct3D.VertexPositionNormalColorTexture, ByRef n As Integer, ByVal elemID As Integer, ByVal color As Integer)
        Dim element As ElementWrapper = model.element(elemID)
        If Not element.IsLine Then Exit Sub
        For node As Integer = 1 To element.EType - 1
            AddThickLine(model, vertices, n, NodePosition(model, element(node)), NodePosition(model, element(node + 1)), color)
        Next
    End Sub

    ''' <summary>
    ''' The same segments as a line list, two vertices each.
    ''' </summary>
    Public Sub MakeWireFrameLineElement(ByVal model As ModelData, ByRef vertices() As Microsoft.Xna.Framework.Graphics.VertexPositionColor, ByRef n As Integer, ByVal elemID As Integer, ByVal color As Integer)
        Dim element As ElementWrapper = model.element(elemID)
        If Not element.IsLine Then Exit Sub
        For node As Integer = 1 To element.EType - 1
            If vertices Is Nothing OrElse n + 2 > vertices.Length Then ReDim Preserve vertices(2 * (n + 2))
            model.AddEdge(elemID, node, node + 1, vertices, n, color)
        Next
    End Sub

    ''' <summary>
    ''' Draws an edge face (Line2 or Line3 face shape) as thick lines through its face nodes in
    ''' order, 24 vertices per segment.
    ''' </summary>
    Public Sub MakeElementEdgeWithThickLine(ByVal model As ModelData, ByRef vertices() As Direct3D.VertexPositionNormalColorTexture, ByRef n As Integer, ByVal face As AFace, ByVal color As Integer)
        Dim element As ElementWrapper = model.element(face.ElemID)
        For k As Integer = 1 To element.NumFaceNodes(face.FaceID) - 1
            AddThickLine(model, vertices, n, NodePosition(model, element(element.FaceAnyNode(k, face.FaceID))),
                         NodePosition(model, element(element.FaceAnyNode(k + 1, face.FaceID))), color)
        Next
    End Sub

    ''' <summary>
    ''' Side of one facet's contour tile in texels: contourRes kept within 1 to 256, so that a
    ''' 256 x 256 texture holds at least one tile.
    ''' </summary>
    Public Function TexSideRes(ByVal contourRes As Integer, ByVal model As ModelData) As Integer
        Return Math.Max(1, Math.Min(256, contourRes))
    End Function

    ''' <summary>
    ''' The number of tiles MakeAnElementFace takes for this face: one for every face of a
    ''' volume or flat element, and for a line element the section's outline segments (face 1)
    ''' or cap pieces (faces 2 and 3).
    ''' </summary>
    Public Function NumberOfFacetsOnFace(ByVal element As ElementWrapper, ByVal faceID As Integer, ByVal material As MaterialWrapper) As Integer
        If Not element.IsLine Then Return 1
        Dim ys(), zs(), capY(), capZ() As Double
        Dim types() As Integer
        Dim corners As Integer = BeamSection(material, ys, zs, types, capY, capZ)
        If faceID = 1 Then Return corners
        Return capY.Length \ 4
    End Function

    ''' <summary>
    ''' Fills cornerType(0 To n) with the stress point (1 to 4) at each outline corner of the
    ''' section, 0 where there is none, and returns n, the number of outline segments; entry n is
    ''' corner 0 again. At most 25 segments (the circular tube).
    ''' </summary>
    Public Function BeamCornersStressPoints(ByRef cornerType() As Integer, ByVal material As MaterialWrapper) As Integer
        Dim ys(), zs(), capY(), capZ() As Double
        Dim types() As Integer
        Dim corners As Integer = BeamSection(material, ys, zs, types, capY, capZ)
        For i As Integer = 0 To types.Length - 1
            cornerType(i) = types(i)
        Next
        Return corners
    End Function

    ''' <summary>
    ''' Outline and end cap pieces of a beam section in the element's local y and z, the
    ''' principal centroidal axes BeamShapes uses for stresses; dimensions are read as
    ''' FieldValueCollection reads them for the stress points. The outline runs counter-clockwise
    ''' from y towards z and ends where it started; types gives the BeamShapes.Coords stress
    ''' point at each corner, or 0. Tubes go round the outside and then back round the inside the
    ''' other way, so the inner wall faces the hole (the step between is inside the wall). Cap
    ''' pieces are quadrilaterals, counter-clockwise, four entries each: C 3, T 2, L 2, I 3,
    ''' rectangle 1, rectangular tube 4, circular bar 5 and circular tube 12 (circles are 12-gons).
    ''' General sections are drawn as a square of their area. Returns the number of outline
    ''' segments, 0 (with empty arrays) for Plate and materials without a section.
    ''' </summary>
    Private Function BeamSection(ByVal material As MaterialWrapper, ByRef ys() As Double, ByRef zs() As Double, ByRef types() As Integer, ByRef capY() As Double, ByRef capZ() As Double) As Integer
        Dim shapeID As Integer
        Dim a, b, c, d, lo, hi As Double
        ys = New Double() {} : zs = New Double() {} : types = New Integer() {}
        capY = New Double() {} : capZ = New Double() {}

        Select Case material.GeometricType
            Case GeometricPropertiesType.CSection
                ' Legs c thick from y = 0 and y = b, a high; the web d thick joins them at z = a.
                shapeID = BeamShapes.SHAPE_C
                a = material(MaterialProp.Ca) : b = material(MaterialProp.Cb) : c = material(MaterialProp.Cc) : d = material(MaterialProp.Cd)
                ys = {0, c, c, b - c, b - c, b, b, 0, 0}
                zs = {0, 0, a - d, a - d, 0, 0, a, a, 0}
                types = {2, 0, 0, 0, 0, 3, 4, 1, 2}
                capY = {0, c, c, 0, c, b - c, b - c, c, b - c, b, b, b - c}
                capZ = {0, 0, a, a, a - d, a - d, a, a, 0, 0, a, a}
            Case GeometricPropertiesType.TSection
                ' Stem d long in y and b wide, centred on the flange, which is c thick and a wide.
                shapeID = BeamShapes.SHAPE_T
                a = material(MaterialProp.Ta) : b = material(MaterialProp.Tb) : c = material(MaterialProp.Tc) : d = material(MaterialProp.Td)
                lo = a / 2 - b / 2 : hi = a / 2 + b / 2
                ys = {0, d, d, d + c, d + c, d, d, 0, 0}
                zs = {lo, lo, 0, 0, a, a, hi, hi, lo}
                types = {2, 0, 0, 3, 4, 0, 0, 1, 2}
                capY = {0, d, d, 0, d, d + c, d + c, d}
                capZ = {lo, lo, hi, hi, 0, 0, a, a}
            Case GeometricPropertiesType.LSection
                ' One leg c thick and a high at y = 0, the other c thick and b long at z = a.
                shapeID = BeamShapes.SHAPE_L
                a = material(MaterialProp.La) : b = material(MaterialProp.Lb) : c = material(MaterialProp.Lc)
                ys = {0, c, c, b, b, 0, 0}
                zs = {0, 0, a - c, a - c, a, a, 0}
                types = {2, 0, 0, 3, 4, 1, 2}
                capY = {0, c, c, 0, c, b, b, c}
                capZ = {0, 0, a, a, a - c, a - c, a, a}
            Case GeometricPropertiesType.ISection
                ' Flanges c thick and b wide at y = 0 and y = a; the web is d thick and centred.
                shapeID = BeamShapes.SHAPE_I
                a = material(MaterialProp.Ia) : b = material(MaterialProp.Ib) : c = material(MaterialProp.Ic) : d = material(MaterialProp.Id)
                lo = b / 2 - d / 2 : hi = b / 2 + d / 2
                ys = {0, c, c, a - c, a - c, a, a, a - c, a - c, c, c, 0, 0}
                zs = {0, 0, lo, lo, 0, 0, b, b, hi, hi, b, b, 0}
                types = {2, 0, 0, 0, 0, 3, 4, 0, 0, 0, 0, 1, 2}
                capY = {0, c, c, 0, c, a - c, a - c, c, a - c, a, a, a - c}
                capZ = {0, 0, b, b, lo, lo, hi, hi, 0, 0, b, b}
            Case GeometricPropertiesType.RectangularBar, GeometricPropertiesType.UniformGeneralSection, GeometricPropertiesType.TaperedGeneralSection
                shapeID = BeamShapes.SHAPE_RECT
                If material.GeometricType = GeometricPropertiesType.RectangularBar Then
                    a = material(MaterialProp.Recta) : b = material(MaterialProp.Rectb)
                    types = {2, 3, 4, 1, 2}
                Else
                    ' General sections have no corner stress points.
                    a = Math.Sqrt(material.CalcArea1) : b = a
                    types = {0, 0, 0, 0, 0}
                End If
                ys = {0, a, a, 0, 0}
                zs = {0, 0, b, b, 0}
                capY = {0, a, a, 0}
                capZ = {0, 0, b, b}
            Case GeometricPropertiesType.RectangularTube
                ' Walls c thick; caps are the four wall pieces between outer and inner corners.
                shapeID = BeamShapes.SHAPE_BOX
                a = material(MaterialProp.Recta) : b = material(MaterialProp.Rectb) : c = material(MaterialProp.RectThickness)
                ys = {0, a, a, 0, 0, c, c, a - c, a - c, c}
                zs = {0, 0, b, b, 0, c, b - c, b - c, c, c}
                types = {2, 3, 4, 1, 2, 0, 0, 0, 0, 0}
                capY = {0, a, a - c, c, a, a, a - c, a - c, a, 0, c, a - c, 0, 0, c, c}
                capZ = {0, 0, c, c, 0, b, b - c, c, b, b, b - c, b - c, b, 0, c, b - c}
            Case GeometricPropertiesType.CircularBar, GeometricPropertiesType.UniformCircularTube
                ' Radius a about (a, a); corner k at k * 30 degrees from +y, so the stress points
                ' (top, left, bottom, right) are corners 3, 6, 9 and 0.
                a = material(MaterialProp.RoundOD) / 2
                Dim outerY(12), outerZ(12) As Double
                For k As Integer = 0 To 12
                    outerY(k) = a + a * Math.Cos(k * Math.PI / 6)
                    outerZ(k) = a + a * Math.Sin(k * Math.PI / 6)
                Next
                Dim outerTypes() As Integer = {4, 0, 0, 1, 0, 0, 2, 0, 0, 3, 0, 0, 4}
                If material.GeometricType = GeometricPropertiesType.CircularBar Then
                    shapeID = BeamShapes.SHAPE_ROUND_BAR
                    ys = outerY : zs = outerZ : types = outerTypes
                    ' Four pieces round the rim and the square through corners 0, 3, 6, 9.
                    Dim piece() As Integer = {0, 1, 2, 3, 3, 4, 5, 6, 6, 7, 8, 9, 9, 10, 11, 0, 0, 3, 6, 9}
                    ReDim capY(19), capZ(19)
                    For k As Integer = 0 To 19
                        capY(k) = outerY(piece(k)) : capZ(k) = outerZ(piece(k))
                    Next
                Else
                    ' Inner radius b; the inner corners run from 12 back to 0.
                    shapeID = BeamShapes.SHAPE_TUBE
                    b = material(MaterialProp.RoundID) / 2
                    ReDim ys(25), zs(25), types(25), capY(47), capZ(47)
                    For k As Integer = 0 To 12
                        ys(k) = outerY(k) : zs(k) = outerZ(k) : types(k) = outerTypes(k)
                        ys(25 - k) = a + b * Math.Cos(k * Math.PI / 6) : zs(25 - k) = a + b * Math.Sin(k * Math.PI / 6)
                    Next
                    For k As Integer = 0 To 11
                        capY(4 * k) = ys(k) : capZ(4 * k) = zs(k)
                        capY(4 * k + 1) = ys(k + 1) : capZ(4 * k + 1) = zs(k + 1)
                        capY(4 * k + 2) = ys(24 - k) : capZ(4 * k + 2) = zs(24 - k)
                        capY(4 * k + 3) = ys(25 - k) : capZ(4 * k + 3) = zs(25 - k)
                    Next
                End If
            Case Else
                Return 0
        End Select

        For k As Integer = 0 To ys.Length - 1
            BeamShapes.CornerToPrincipalCentroidal(shapeID, a, b, c, d, ys(k), zs(k))
        Next
        For k As Integer = 0 To capY.Length - 1
            BeamShapes.CornerToPrincipalCentroidal(shapeID, a, b, c, d, capY(k), capZ(k))
        Next
        Return ys.Length - 1
    End Function

    ''' <summary>
    ''' A beam face from its section: node j of the line sits at node position + y * local y +
    ''' z * local z. In face 1's tiles s is 1 at node 1 and 0 at the last node, and t is 1 at
    ''' corner i - 1 and 0 at corner i, as SolidBeamFaceTexture fills them. Cap tiles hold one
    ''' value, so their (s, t) only span the tile. Face 3 (last node) faces along the element,
    ''' face 2 (node 1) the other way.
    ''' </summary>
    Private Sub AddBeamFace(ByVal model As ModelData, ByVal element As ElementWrapper, ByVal faceID As Integer, ByVal faceSize As Integer,
                            ByVal firstVertexInTexture() As Integer, ByRef addResult As Integer, ByVal color As Integer,
                            ByRef vertices() As Direct3D.VertexPositionNormalColorTexture, ByRef vertexIndex As Integer, ByVal reverse As Boolean)
        Dim ys(), zs(), capY(), capZ() As Double
        Dim types() As Integer
        Dim corners As Integer = BeamSection(element.Material, ys, zs, types, capY, capZ)
        If corners = 0 Then Exit Sub

        Dim axes(3, 3) As Double
        ElementMatrices.OrientationTransformMatrixLine2(element, axes, True)
        Dim localY As New Microsoft.Xna.Framework.Vector3(axes(2, 1), axes(2, 2), axes(2, 3))
        Dim localZ As New Microsoft.Xna.Framework.Vector3(axes(3, 1), axes(3, 2), axes(3, 3))
        Dim tile As Microsoft.Xna.Framework.Vector3

        If faceID = 1 Then
            Dim offset(corners) As Microsoft.Xna.Framework.Vector3
            For k As Integer = 0 To corners
                offset(k) = Microsoft.Xna.Framework.Vector3.Multiply(localY, ys(k)) + Microsoft.Xna.Framework.Vector3.Multiply(localZ, zs(k))
            Next
            ' LINE3 nodes run 1, 2 (midside), 3 along the line.
            Dim segments As Integer = element.EType - 1
            For i As Integer = 1 To corners
                tile = NextTile(faceSize, firstVertexInTexture, addResult, vertexIndex)
                For j As Integer = 1 To segments
                    Dim p As Microsoft.Xna.Framework.Vector3 = NodePosition(model, element(j))
                    Dim q As Microsoft.Xna.Framework.Vector3 = NodePosition(model, element(j + 1))
                    Dim sp As Single = CSng(1 - (j - 1) / segments)
                    Dim sq As Single = CSng(1 - j / segments)
                    AddTriangles(vertices, vertexIndex, {p + offset(i - 1), p + offset(i), q + offset(i), q + offset(i - 1)},
                                 {sp, sp, sq, sq}, {1, 0, 0, 1}, Quad4Triangles, tile, color, reverse)
                Next
            Next
        ElseIf faceID = 2 Or faceID = 3 Then
            Dim endNode As Microsoft.Xna.Framework.Vector3 = NodePosition(model, element(element.FaceAnyNode(1, faceID)))
            Dim p(3) As Microsoft.Xna.Framework.Vector3
            For k As Integer = 0 To capY.Length - 1 Step 4
                For m As Integer = 0 To 3
                    p(m) = endNode + Microsoft.Xna.Framework.Vector3.Multiply(localY, capY(k + m)) + Microsoft.Xna.Framework.Vector3.Multiply(localZ, capZ(k + m))
                Next
                tile = NextTile(faceSize, firstVertexInTexture, addResult, vertexIndex)
                AddTriangles(vertices, vertexIndex, p, {0, 1, 1, 0}, {0, 0, 1, 1}, Quad4Triangles, tile, color, reverse Xor (faceID = 2))
            Next
        End If
    End Sub

    ''' <summary>
    ''' One facet from the face nodes of a volume face or a shell lid, moved by offset.
    ''' </summary>
    Private Sub AddPolygonFace(ByVal model As ModelData, ByVal element As ElementWrapper, ByVal faceID As Integer, ByVal offset As Microsoft.Xna.Framework.Vector3,
                               ByVal faceSize As Integer, ByVal firstVertexInTexture() As Integer, ByRef addResult As Integer, ByVal color As Integer,
                               ByRef vertices() As Direct3D.VertexPositionNormalColorTexture, ByRef vertexIndex As Integer, ByVal reverse As Boolean)
        Dim s(), t() As Single
        Dim triangles() As Integer
        Select Case element.FaceShape(faceID)
            Case FaceShapeType.Tri3 : s = Tri3S : t = Tri3T : triangles = Tri3Triangles
            Case FaceShapeType.Quad4 : s = Quad4S : t = Quad4T : triangles = Quad4Triangles
            Case FaceShapeType.Tri6 : s = Tri6S : t = Tri6T : triangles = Tri6Triangles
            Case FaceShapeType.Quad8, FaceShapeType.Quad9 : s = Quad8S : t = Quad8T : triangles = Quad8Triangles
            Case Else : Exit Sub
        End Select

        Dim p(s.Length - 1) As Microsoft.Xna.Framework.Vector3
        For k As Integer = 0 To s.Length - 1
            p(k) = NodePosition(model, element(element.FaceAnyNode(k + 1, faceID))) + offset
        Next
        Dim tile As Microsoft.Xna.Framework.Vector3 = NextTile(faceSize, firstVertexInTexture, addResult, vertexIndex)
        AddTriangles(vertices, vertexIndex, p, s, t, triangles, tile, color, reverse)
    End Sub

    ''' <summary>
    ''' One side facet of a thick shell along edge face faceID, from front (mid-surface + half)
    ''' to back (mid-surface - half). Tiles as ThickShellFaceTexture fills them: linear shells
    ''' have the edge's first node at s = 0 and second at s = 1, front at t = 0 and back at t = 1;
    ''' quadratic shells have the edge's nodes at t = 0, 0.5 and 1, back at s = 0 and front at s = 1.
    ''' </summary>
    Private Sub AddShellSide(ByVal model As ModelData, ByVal element As ElementWrapper, ByVal faceID As Integer, ByVal half As Microsoft.Xna.Framework.Vector3,
                             ByVal faceSize As Integer, ByVal firstVertexInTexture() As Integer, ByRef addResult As Integer, ByVal color As Integer,
                             ByRef vertices() As Direct3D.VertexPositionNormalColorTexture, ByRef vertexIndex As Integer, ByVal reverse As Boolean)
        Dim shape As FaceShapeType = element.FaceShape(faceID)
        If shape <> FaceShapeType.Line2 And shape <> FaceShapeType.Line3 Then Exit Sub
        Dim a As Microsoft.Xna.Framework.Vector3 = NodePosition(model, element(element.FaceAnyNode(1, faceID)))
        Dim b As Microsoft.Xna.Framework.Vector3 = NodePosition(model, element(element.FaceAnyNode(2, faceID)))
        Dim tile As Microsoft.Xna.Framework.Vector3 = NextTile(faceSize, firstVertexInTexture, addResult, vertexIndex)
        If shape = FaceShapeType.Line2 Then
            AddTriangles(vertices, vertexIndex, {a + half, a - half, b - half, b + half}, {0, 0, 1, 1}, {0, 1, 1, 0}, Quad4Triangles, tile, color, reverse)
        Else
            ' b is the midside node here and e the far end.
            Dim e As Microsoft.Xna.Framework.Vector3 = NodePosition(model, element(element.FaceAnyNode(3, faceID)))
            AddTriangles(vertices, vertexIndex, {a + half, a - half, b - half, b + half, e - half, e + half}, {1, 0, 0, 1, 0, 1}, {0, 0, 0.5, 0.5, 1, 1},
                         {0, 1, 2, 0, 2, 3, 3, 2, 4, 3, 4, 5}, tile, color, reverse)
        End If
    End Sub

    ''' <summary>
    ''' A square tube ThickLinePixels * 2 wide on screen (at the current zoom) from p to q, its four
    ''' sides facing outwards, so some side faces the viewer from any direction.
    ''' </summary>
    Private Sub AddThickLine(ByVal model As ModelData, ByRef vertices() As Direct3D.VertexPositionNormalColorTexture, ByRef n As Integer,
                             ByVal p As Microsoft.Xna.Framework.Vector3, ByVal q As Microsoft.Xna.Framework.Vector3, ByVal color As Integer)
        Dim along As Microsoft.Xna.Framework.Vector3 = Microsoft.Xna.Framework.Vector3.Normalize(q - p)
        ' u is across the line, away from the axis nearest to it; (u, w, along) is right-handed.
        Dim u As Microsoft.Xna.Framework.Vector3 = Microsoft.Xna.Framework.Vector3.Cross(along, New Microsoft.Xna.Framework.Vector3(1, 0, 0))
        If u.LengthSquared < 0.5 Then u = Microsoft.Xna.Framework.Vector3.Cross(along, New Microsoft.Xna.Framework.Vector3(0, 1, 0))
        u = Microsoft.Xna.Framework.Vector3.Multiply(Microsoft.Xna.Framework.Vector3.Normalize(u), ThickLinePixels * model.DisplayInfo.WorldUnitsPerPixel)
        Dim w As Microsoft.Xna.Framework.Vector3 = Microsoft.Xna.Framework.Vector3.Cross(along, u)
        ' Corners counter-clockwise about the line.
        Dim c() As Microsoft.Xna.Framework.Vector3 = {u + w, w - u, Microsoft.Xna.Framework.Vector3.Multiply(u + w, -1), u - w}
        For k As Integer = 0 To 3
            Dim k1 As Integer = (k + 1) Mod 4
            AddTriangles(vertices, n, {p + c(k), p + c(k1), q + c(k1), q + c(k)}, Quad4S, Quad4T, Quad4Triangles,
                         New Microsoft.Xna.Framework.Vector3(0, 0, 0), color, False)
        Next
    End Sub

    ''' <summary>
    ''' Takes the next contour tile for a facet whose first vertex is vertexIndex and returns it
    ''' as (tu, tv of its corner, size), in texture coordinates. faceSize 0 returns zeros and takes
    ''' nothing.
    ''' </summary>
    Private Function NextTile(ByVal faceSize As Integer, ByVal firstVertexInTexture() As Integer, ByRef addResult As Integer, ByVal vertexIndex As Integer) As Microsoft.Xna.Framework.Vector3
        If faceSize <= 0 Then Return New Microsoft.Xna.Framework.Vector3(0, 0, 0)
        Dim perSide As Integer = 256 \ faceSize
        Dim slot As Integer = addResult Mod (perSide * perSide)
        If slot = 0 Then firstVertexInTexture(addResult \ (perSide * perSide)) = vertexIndex
        addResult += 1
        Return New Microsoft.Xna.Framework.Vector3((slot \ perSide) * faceSize / 256.0F, (slot Mod perSide) * faceSize / 256.0F, faceSize / 256.0F)
    End Function

    ''' <summary>
    ''' Appends a triangle for each triple in triangles, which index p, s and t. Each triangle's
    ''' vertices share its normal; reverse swaps the last two corners, turning it round.
    ''' </summary>
    Private Sub AddTriangles(ByRef vertices() As Direct3D.VertexPositionNormalColorTexture, ByRef vertexIndex As Integer,
                             ByVal p() As Microsoft.Xna.Framework.Vector3, ByVal s() As Single, ByVal t() As Single, ByVal triangles() As Integer,
                             ByVal tile As Microsoft.Xna.Framework.Vector3, ByVal color As Integer, ByVal reverse As Boolean)
        If vertices Is Nothing OrElse vertexIndex + triangles.Length > vertices.Length Then
            ReDim Preserve vertices(2 * (vertexIndex + triangles.Length))
        End If
        For k As Integer = 0 To triangles.Length - 1 Step 3
            Dim corner() As Integer = {triangles(k), triangles(k + 1), triangles(k + 2)}
            If reverse Then corner = {triangles(k), triangles(k + 2), triangles(k + 1)}
            Dim normal As Microsoft.Xna.Framework.Vector3 = Microsoft.Xna.Framework.Vector3.Cross(p(corner(1)) - p(corner(0)), p(corner(2)) - p(corner(0)))
            ' A degenerate triangle keeps a zero normal rather than NaN.
            If normal.LengthSquared > 0 Then normal.Normalize()
            For Each i As Integer In corner
                vertices(vertexIndex).position = p(i)
                vertices(vertexIndex).normal = normal
                vertices(vertexIndex).color.PackedValue = CUInt(color)
                vertices(vertexIndex).tu = tile.X + s(i) * tile.Z
                vertices(vertexIndex).tv = tile.Y + t(i) * tile.Z
                vertexIndex += 1
            Next
        Next
    End Sub

    Private Function NodePosition(ByVal model As ModelData, ByVal node As Integer) As Microsoft.Xna.Framework.Vector3
        Return New Microsoft.Xna.Framework.Vector3(model.XGlobal(node, False), model.YGlobal(node, False), model.ZGlobal(node, False))
    End Function

End Module
