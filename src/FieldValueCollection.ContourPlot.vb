' Turns the collection's field values into graphics-device data for a results view, in three
' parts. The first builds a coloured vertex buffer with one arrow per visible node for a vector
' field. The second draws the surface vertex buffer, switching texture for each vertex range
' listed in Direct3D.FirstVertexInTexture. The third fills one shared pixel array, face by face,
' then splits it into 256x256 textures. The face helpers pass a single facet counter by reference
' down to MakeFacetTexture, so both passes over the outside faces must skip exactly the same
' faces. RenderContourPlot draws nothing until Direct3D.VB_Surfaces and
' Direct3D.ContourPlotTextures are both set.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
Partial Class FieldValueCollection
    Implements IFieldValueGroup

    ''' <summary>
    ''' Builds a VertexPositionColor buffer with 8 slots per visible node, filled with arrows from
    ''' MakeFaceLoadArrow that are scaled, rotated, coloured and moved onto their nodes. It returns
    ''' Nothing when ZoomFactor is zero, when the active field is not its own vector magnitude, or
    ''' when no node is visible. Colours come from the range of sourceOfMinAndMax, which need not be
    ''' this collection, so arrows can share a colour scale with another plot.
    ''' </summary>
    Private Function CreateVectorFieldArrows(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByVal sourceOfMinAndMax As FieldValueCollection) As VertexBuffer
        ' Indexed from 1 to NNGESGlobal like the node loops; slot 0 and hidden nodes keep the zero
        ' vector, which the draw loop skips by length.
        Dim vector(Model.NNGESGlobal) As Vector3
        Dim theta, min, max As Double

        Dim vba As VertexBuffer
        Dim arraySizeLoaded As Integer
        Dim arrayLoadPointer As Integer

        Dim faceLoadInformation As Integer
        Dim faceLoaded As Integer
        Dim faceArraySize As Integer

        Dim vp As VertexPositionColor()
        Dim loadpointer As Integer
        Dim arrowIterator As Integer
        Dim ArrowPointing As Vector3
        Dim rotAxis As Vector3
        Dim rotationMatrix As Matrix
        Dim dummy As Integer
        Dim vectormagnitud As FieldValueType
        Dim vectorX As FieldValueType
        Dim vectorY As FieldValueType
        Dim vectorZ As FieldValueType
        Dim colorIndex As Double

        ' Arrow geometry is divided by ZoomFactor further down, so a zero zoom gives no buffer
        ' instead of infinite coordinates.
        If Display.ZoomFactor = 0 Then
            CreateVectorFieldArrows = Nothing
            Exit Function
        End If

        arraySizeLoaded = 0
        ' Arrows are built only when the active field maps back to itself through VectorMag, that
        ' is, when it is a magnitude. Otherwise arraySizeLoaded stays 0 and the function returns
        ' Nothing.
        If VectorMag(ActiveFieldValue) = ActiveFieldValue Then

            vectorX = VectorXComponent(ActiveFieldValue)
            vectorY = VectorYComponent(ActiveFieldValue)
            vectorZ = VectorZComponent(ActiveFieldValue)
            vectormagnitud = VectorMag(ActiveFieldValue)
            sourceOfMinAndMax.RangeOfFieldValues(Display, min, max)
            ' The colour span is widened by 0.1% at each end. For example min 0 and max 10 give
            ' colorIndex 10.02 and min -0.01, so the field max maps to about 0.999 and the field
            ' min to about 0.001, which keeps colour lookups strictly inside 0..1.
            colorIndex = max - min
            min = min - colorIndex * 1 / 1000
            colorIndex = colorIndex * 1002 / 1000

            For dummy = 1 To Model.NNGESGlobal
                If Model.NodeVisible(dummy) Then
                    ' A node gets a vector if at least one of its three components differs from
                    ' the constant. Components equal to it are then treated as zero.
                    If Not (Me(vectorX, dummy) = 1.0633823966279327E+37) Or Not (Me(vectorY, dummy) = 1.0633823966279327E+37) Or Not (Me(vectorZ, dummy) = 1.0633823966279327E+37) Then

                        Dim USum As Double = Me(vectorX, dummy)
                        Dim VSum As Double = Me(vectorY, dummy)
                        Dim WSum As Double = Me(vectorZ, dummy)
                        If USum = 1.0633823966279327E+37 Then USum = 0
                        If VSum = 1.0633823966279327E+37 Then VSum = 0
                        If WSum = 1.0633823966279327E+37 Then WSum = 0

                        ' Components are divided by the range max, so the arrow length is relative
                        ' to it. Components (3,4,0) with max 10 give (0.3,0.4,0), length 0.5.
                        vector(dummy).X = CSng(USum / max)
                        vector(dummy).Y = CSng(VSum / max)
                        vector(dummy).Z = CSng(WSum / max)
                    End If
                End If
            Next

            'Count up the number of arrows to draw

            For dummy = 1 To Model.NNGESGlobal
                ' Every visible node reserves 8 vertices, even if it later draws no arrow. Unused
                ' slots keep default values (zero position and colour) and still go into the
                ' buffer.
                If Model.NodeVisible(dummy) Then arraySizeLoaded = arraySizeLoaded + 8
            Next

            ' vp has no array yet, so this only allocates it. With no visible nodes the bound is
            ' -1 and the array is empty.
            ReDim Preserve vp(arraySizeLoaded - 1)

            ' A range with max equal to min draws no arrows. The buffer of default vertices is
            ' still created below.
            If colorIndex > 0 Then
                For arrowIterator = 1 To Model.NNGESGlobal
                    ' Zero-length vectors are skipped: hidden nodes, nodes whose three components
                    ' all equal the constant, and real zero vectors. Skipping also keeps the
                    ' division in theta off a zero length.
                    If Not vector(arrowIterator).Length = 0 Then
                        'Count up the vertices required in each face (triangle)
                        faceLoadInformation = Direct3D.MakeFaceLoadArrow(vp, arrayLoadPointer)
                        'Take the array pointer before making the face to save the beginning pointer of where the face is numbered in the array.
                        faceArraySize = arrayLoadPointer - faceLoadInformation

                        ' MakeFaceLoadArrow advanced arrayLoadPointer by the count it returned, so
                        ' faceArraySize is the index of this arrow's first vertex. Each loop below
                        ' touches only that slice.
                        For faceLoaded = faceArraySize To arrayLoadPointer - 1
                            ' X is mirrored about 18 and then scaled: X by 3/ZoomFactor, Y and Z
                            ' by 1.6/ZoomFactor. A template X of 0 becomes 18 and then
                            ' 54/ZoomFactor.
                            vp(faceLoaded).Position.X = 18 - vp(faceLoaded).Position.X
                            vp(faceLoaded).Position.X = CSng(vp(faceLoaded).Position.X / Display.ZoomFactor * 2 * 1.5)
                            vp(faceLoaded).Position.Y = CSng(vp(faceLoaded).Position.Y / Display.ZoomFactor * 2 * 0.8)
                            vp(faceLoaded).Position.Z = CSng(vp(faceLoaded).Position.Z / Display.ZoomFactor * 2 * 0.8)
                        Next
                        'vp contains the vertices for the face of the arrow,
                        'this code makes the length of the arrow

                        For faceLoaded = faceArraySize To arrayLoadPointer - 1
                            ' Scales the whole template by the normalised length, so an arrow at
                            ' half the range max is drawn at half size.
                            vp(faceLoaded).Position.X = vp(faceLoaded).Position.X * vector(arrowIterator).Length
                            vp(faceLoaded).Position.Y = vp(faceLoaded).Position.Y * vector(arrowIterator).Length
                            vp(faceLoaded).Position.Z = vp(faceLoaded).Position.Z * vector(arrowIterator).Length
                            ' Nodes whose magnitude lies outside [min, max] have every vertex
                            ' collapsed to the origin. Rotation leaves them there and the
                            ' translation below puts them on the node, so the arrow shrinks to a
                            ' point.
                            If Me(vectormagnitud, arrowIterator) > max Or Me(vectormagnitud, arrowIterator) < min Then
                                vp(faceLoaded).Position.X = 0
                                vp(faceLoaded).Position.Y = 0
                                vp(faceLoaded).Position.Z = 0
                            End If
                        Next

                        ' The template points along +X. The rotation below turns +X onto the
                        ' node's vector.
                        ArrowPointing.X = 1
                        ArrowPointing.Y = 0
                        ArrowPointing.Z = 0

                        ' The cross product is zero when the vector is parallel or antiparallel to
                        ' +X. The Y axis is then used, so Normalize never sees a zero vector. For
                        ' (-0.5,0,0) theta is pi about Y, which flips the arrow to -X; for
                        ' (0.5,0,0) theta is 0.
                        rotAxis = Vector3.Cross(ArrowPointing, vector(arrowIterator))
                        If rotAxis.LengthSquared = 0 Then rotAxis.Y = 1
                        rotAxis.Normalize()

                        ' ArrowPointing has unit length, so dividing the dot product by the vector
                        ' length gives the cosine of the angle. For (0,0.5,0) the axis is +Z and
                        ' theta is pi/2, which turns +X to +Y.
                        theta = CommonCode.ArcCos(Vector3.Dot(ArrowPointing, vector(arrowIterator)) / vector(arrowIterator).Length)

                        'Turn vector to right orientation
                        rotationMatrix = Matrix.CreateFromAxisAngle(rotAxis, CSng(theta))

                        ' Rotation runs before the translation so the arrow turns about its own
                        ' origin, not about the model origin.
                        For dummy = faceArraySize To arrayLoadPointer - 1
                            vp(dummy).Position = Vector3.Transform(vp(dummy).Position, rotationMatrix)
                        Next

                        If colorIndex > 0 Then
                            ' Maps the magnitude into the widened span. With min -0.01 and
                            ' colorIndex 10.02, a magnitude of 5 gives 0.5. ColorOf's result
                            ' becomes the packed colour of every vertex of this arrow.
                            loadpointer = CInt(Display.ColorOf((Me(vectormagnitud, arrowIterator) - min) / colorIndex, True))
                        End If

                        For dummy = faceArraySize To arrayLoadPointer - 1
                            ' Moves the rotated arrow onto node arrowIterator using the model's
                            ' three coordinate lookups for that node.
                            vp(dummy).Position.X = CSng(vp(dummy).Position.X + Model(arrowIterator, False))
                            vp(dummy).Position.Y = CSng(vp(dummy).Position.Y + Model.YGlobal(arrowIterator, False))
                            vp(dummy).Position.Z = CSng(vp(dummy).Position.Z + Model.ZGlobal(arrowIterator, False))
                            vp(dummy).Color.PackedValue = CUInt(loadpointer)
                        Next

                    End If
                Next
            End If

        End If
        'Make vertex buffer
        If arraySizeLoaded > 0 Then
            ' The buffer is sized to all reserved slots (8 per visible node), not only to the
            ' vertices written, so unused slots are uploaded as well.
            vba = New VertexBuffer(xnaDevice, GetType(VertexPositionColor), arraySizeLoaded, BufferUsage.None)
            vba.SetData(vp)
        Else
            vba = Nothing
        End If
        Return vba
    End Function

    ''' <summary>
    ''' Draws Direct3D.VB_Surfaces as triangle lists, one contour texture per vertex range. It
    ''' switches the effect from vertex colour to texturing and switches it back at the end.
    ''' </summary>
    Private Sub RenderContourPlot(ByRef Display As ViewSettings, ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect)
        Dim vertexDeclaration As VertexDeclaration
        Dim d3dvertexElement As VertexElement()
        Dim Iterator As Integer

        ' Both the surface buffer and the texture set must exist. Otherwise the effect flags are
        ' left untouched.
        If Direct3D.VB_Surfaces Is Nothing Then Exit Sub
        If Direct3D.ContourPlotTextures Is Nothing Then Exit Sub

        effect.TextureEnabled = True
        effect.VertexColorEnabled = False

        ' The surfaces use the VertexPositionNormalColorTexture layout, so a matching declaration
        ' is built from its elements and its stride is used for the stream.
        d3dvertexElement = Direct3D.VertexPositionNormalColorTexture.VertexElements()

        'The VertexDeclaration extends GraphicsResource, so it is disposed once the surfaces have been drawn.

        vertexDeclaration = New VertexDeclaration(xnaDevice, d3dvertexElement)
        xnaDevice.VertexDeclaration = vertexDeclaration
        xnaDevice.Vertices(0).SetSource( _
                                Direct3D.VB_Surfaces, _
                                0, _
                                vertexDeclaration.GetVertexStrideSize(0))
        ' FirstVertexInTexture holds start indices plus one closing entry, so range i is [F(i),
        ' F(i+1)) and the loop stops one short of the last index. With F = {0, 300, 420}, texture
        ' 0 draws from 0 with a count of 300 and texture 1 draws from 300 with a count of 120.
        For Iterator = 0 To UBound(Direct3D.FirstVertexInTexture) - 1
            effect.Texture = Direct3D.ContourPlotTextures(Iterator)
            Direct3D.DrawVertices(effect, PrimitiveType.TriangleList, Direct3D.FirstVertexInTexture(Iterator), _
                Direct3D.FirstVertexInTexture(Iterator + 1) - Direct3D.FirstVertexInTexture(Iterator))
        Next
        ' The declaration is disposed only after every range has been drawn with it.
        vertexDeclaration.Dispose()
        ' Restores the flags set at entry so later colour-per-vertex drawing is not textured.
        effect.TextureEnabled = False
        effect.VertexColorEnabled = True
    End Sub

    ''' <summary>
    ''' Works in two passes over the model's outside faces. The first counts facets to size the
    ''' pixel array; the second writes each face's contour pixels through a shape-specific helper.
    ''' The array is then cut into 256x256 Color textures, in the order the faces were visited.
    ''' </summary>
    Private Function CreateTextures(ByVal model As ModelData, ByVal xnaDevice As GraphicsDevice, ByVal fieldValueSingle As FieldValueClass, ByVal BeamPoints As Boolean, ByVal minValue As Double, ByVal maxValue As Double) As Texture2D()
        Const TEXTUREDIM As Integer = 256
        Dim FaceIterator As Integer
        Dim outSideFaces As ArrayList
        Dim faceArray As AFace
        Dim TotalNumberOfPoints As Integer
        Dim contourRes As Integer
        Dim ElementsPerTexture As Integer
        Dim NoOfTextures As Integer
        Dim loadedIntoFace As Integer
        Dim facePointer As Integer
        Dim textureArray() As UInteger
        Dim thisElement As ElementWrapper
        Dim PlotTextures() As Texture2D

        outSideFaces = model.OutsideFaces()

        ' Side length, in pixels, of one facet's tile, taken from the display's contour
        ' resolution.
        contourRes = ElementFacesForRendering.TexSideRes(model.DisplayInfo.ContourRes, model)

        ' Counting pass. The skip rule here must match the one in the fill pass, or the facet
        ' count and the facets written disagree.
        For Each faceArray In outSideFaces
            'If rendering lids of plates we will ignore them as we have washed out all the field values of the shell lids.
            'and thet get sorted out in the pentrate and washout procedure.
            If model.element(faceArray.ElemID).IsFlat _
                AndAlso faceArray.FaceID < 5 _
                AndAlso model.element(faceArray.ElemID).RenderedThickness() = 0 Then

                ' Faces below 5 of flat elements with zero rendered thickness are left out of both
                ' passes.
                Continue For
            End If
            ' Each face adds the facet count NumberOfFacetsOnFace gives for its element, face and
            ' material.
            TotalNumberOfPoints = TotalNumberOfPoints + ElementFacesForRendering.NumberOfFacetsOnFace( _
                model.element(faceArray.ElemID), faceArray.FaceID, _
                model.element(faceArray.ElemID).Material)
        Next

        ' Facet tiles per texture, using integer division. contourRes 16 gives 16 tiles per side
        ' and 256 per texture; contourRes 20 gives 12 per side and 144, leaving a 16-pixel strip
        ' unused.
        ElementsPerTexture = CInt((TEXTUREDIM \ contourRes) ^ 2)
        ' Ceiling division. 300 facets at 256 per texture gives 299\256+1 = 2 textures. Zero
        ' facets gives -1\256+1 = 1, because VB integer division truncates toward zero.
        NoOfTextures = (TotalNumberOfPoints - 1) \ ElementsPerTexture + 1

        ' One flat UInteger pixel array holds all textures back to back, 65536 pixels each.
        ReDim textureArray(NoOfTextures * TEXTUREDIM * TEXTUREDIM - 1)
        facePointer = 0
        loadedIntoFace = 0

        For Each faceArray In outSideFaces
            ' Fill pass, with the same skip as the counting pass.
            If model.element(faceArray.ElemID).IsFlat _
                AndAlso faceArray.FaceID < 5 _
                AndAlso model.element(faceArray.ElemID).RenderedThickness() = 0 Then
                'pointers would be messed up if we didn't exit here
                Continue For
            End If

            thisElement = model.element(faceArray.ElemID)
            Select Case thisElement.Shape
                ' Beam elements render solid beam faces and receive the field values at element
                ' points 1 and 2.
                Case ShapeType.LINE2, ShapeType.LINE3
                    'Render solid beam faces (In reality the last faces of the solid beam (always Tri3)) 
                    SolidBeamFaceTexture(model, faceArray.ElemID, model.DisplayInfo, contourRes, loadedIntoFace, textureArray, _
                        faceArray.FaceID, minValue, maxValue, fieldValueSingle.Value(model, faceArray.ElemID, 1), fieldValueSingle.Value(model, faceArray.ElemID, 2), BeamPoints, thisElement.Material)
                ' Shell shapes are built from the front, middle and back layers of the active
                ' field, not from fieldValueSingle.
                Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                    'This methods are checked up to vs 30. Feb 08

                    ThickShellFaceTexture(model, faceArray.ElemID, model.DisplayInfo, contourRes, loadedIntoFace, textureArray, _
                        faceArray.FaceID, minValue, maxValue)
                Case Else
                    ' All other shapes read nodal values of fieldValueSingle for the face's own
                    ' nodes.
                    OrdinaryFaceTexture(model, fieldValueSingle, minValue, maxValue, thisElement, faceArray, contourRes, loadedIntoFace, _
                        textureArray)
            End Select
        Next

        ReDim PlotTextures(NoOfTextures - 1)

        'Creates the textures into Memory
        For FaceIterator = 0 To NoOfTextures - 1
            ' Single-level Color textures of TEXTUREDIM square. Each receives its own 65536-pixel
            ' slice.
            PlotTextures(FaceIterator) = New Texture2D(xnaDevice, _
                                                       TEXTUREDIM, _
                                                       TEXTUREDIM, 1, TextureUsage.None, SurfaceFormat.Color)

            ' Texture i reads from offset i*65536, so texture 1 starts at pixel 65536 of
            ' textureArray.
            PlotTextures(FaceIterator).SetData(Of UInteger)(textureArray, _
                                                    FaceIterator * TEXTUREDIM * TEXTUREDIM, _
                                                    TEXTUREDIM * TEXTUREDIM, SetDataOptions.None)
        Next

        CreateTextures = PlotTextures
    End Function

    ''' <summary>
    ''' Gathers fieldValueSingle at the face's nodes into an 8-slot array, in the order
    ''' MakeFacetTexture expects, and passes how many slots are used. Face shapes not listed here
    ''' make no MakeFacetTexture call.
    ''' </summary>
    Private Sub OrdinaryFaceTexture(ByVal model As ModelData, ByVal fieldValueSingle As FieldValueClass, ByVal minValue As Double, ByVal maxValue As Double, ByVal thisElement As ElementWrapper, ByVal faceThing As AFace, ByVal contourRes As Integer, ByRef faceNo As Integer, ByVal texUArray() As UInteger)
        Dim verticesOnFace As Integer
        Dim scalarValues() As Double

        ' The node order used is chosen by the face's shape, not by the element's shape.
        Select Case thisElement.FaceShape(faceThing.FaceID)
            Case FaceShapeType.Tri3
                verticesOnFace = 3
                ReDim scalarValues(7)
                ' Corner nodes are read in reverse, 3,2,1, which reverses the face's node order.
                scalarValues(0) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(3, faceThing.FaceID))
                scalarValues(1) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(2, faceThing.FaceID))
                scalarValues(2) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(1, faceThing.FaceID))
                MakeFacetTexture(model.DisplayInfo, verticesOnFace, faceNo, texUArray, contourRes, minValue, maxValue, scalarValues)
            Case FaceShapeType.Tri6
                verticesOnFace = 6
                ReDim scalarValues(7)
                ' The order starts at node 1 and then runs backwards 6,5,4,3,2, so corners and
                ' midside nodes alternate around the face.
                scalarValues(0) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(1, faceThing.FaceID))
                scalarValues(1) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(6, faceThing.FaceID))
                scalarValues(2) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(5, faceThing.FaceID))
                scalarValues(3) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(4, faceThing.FaceID))
                scalarValues(4) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(3, faceThing.FaceID))
                scalarValues(5) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(2, faceThing.FaceID))
                MakeFacetTexture(model.DisplayInfo, verticesOnFace, faceNo, texUArray, contourRes, minValue, maxValue, scalarValues)
            Case FaceShapeType.Quad4
                verticesOnFace = 4
                ReDim scalarValues(7)
                ' The four corners are read in reverse, 4,3,2,1.
                scalarValues(0) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(4, faceThing.FaceID))
                scalarValues(1) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(3, faceThing.FaceID))
                scalarValues(2) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(2, faceThing.FaceID))
                scalarValues(3) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(1, faceThing.FaceID))
                MakeFacetTexture(model.DisplayInfo, verticesOnFace, faceNo, texUArray, contourRes, minValue, maxValue, scalarValues)
            Case FaceShapeType.Quad8, FaceShapeType.Quad9
                verticesOnFace = 8
                ReDim scalarValues(7)
                ' Eight nodes are read in the order 1,8,7,...,2. A Quad9 face is treated like
                ' Quad8, so its centre node is not read.
                scalarValues(0) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(1, faceThing.FaceID))
                scalarValues(1) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(8, faceThing.FaceID))
                scalarValues(2) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(7, faceThing.FaceID))
                scalarValues(3) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(6, faceThing.FaceID))
                scalarValues(4) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(5, faceThing.FaceID))
                scalarValues(5) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(4, faceThing.FaceID))
                scalarValues(6) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(3, faceThing.FaceID))
                scalarValues(7) = fieldValueSingle.Value(model, faceThing.ElemID, thisElement.FaceAnyNode(2, faceThing.FaceID))
                MakeFacetTexture(model.DisplayInfo, verticesOnFace, faceNo, texUArray, contourRes, minValue, maxValue, scalarValues)
        End Select

    End Sub

    ''' <summary>
    ''' Builds values for one face of a shell shown with thickness from three layers of the active
    ''' field: front, middle and back (the back layer goes into ActualValue). Faces 1-4 are side
    ''' faces, rings of 8 values through the thickness. Face 5 uses only front values and face 6
    ''' only back values, with node counts matching the shell's shape. Face IDs not listed for a
    ''' shape make no MakeFacetTexture call.
    ''' </summary>
    Private Sub ThickShellFaceTexture(ByVal Model As ModelData, ByVal Elem As Integer, ByVal Display As ViewSettings, ByVal ContourRes As Integer, ByRef FaceNo As Integer, ByRef TexUArray As UInteger(), ByVal faceID As Integer, ByVal minValue As Double, ByVal maxValue As Double)
        Dim i As Integer
        Dim thisElement As ElementWrapper
        Dim frontFields As FieldValueClass
        Dim middleFields As FieldValueClass
        Dim backFields As FieldValueClass
        Dim frontValue() As Double
        Dim middleValue() As Double
        Dim ActualValue() As Double
        Dim ActualValue2() As Double

        thisElement = Model.element(Elem)
        ' The three layer collections come from Items, at indices that ShellFrontFieldValue,
        ' ShellMiddleFieldValue and ShellBackFieldValue give for the active field.
        frontFields = Items(ShellFrontFieldValue(ActiveFieldValue))
        middleFields = Items(ShellMiddleFieldValue(ActiveFieldValue))
        backFields = Items(ShellBackFieldValue(ActiveFieldValue))

        ' Layer arrays use 1-based node indices. Slots 1 to thisElement.EType are filled, and the
        ' array is sized to hold up to 9.
        ReDim frontValue(9)
        For i = 1 To thisElement.EType
            frontValue(i) = frontFields.Value(Model, Elem, i)
        Next
        ReDim middleValue(9)
        For i = 1 To thisElement.EType
            middleValue(i) = middleFields.Value(Model, Elem, i)
        Next
        ReDim ActualValue(9)
        For i = 1 To thisElement.EType
            ActualValue(i) = backFields.Value(Model, Elem, i)
        Next


        Select Case thisElement.Shape
            ' Linear triangle: faces 1-3 are the sides along edges 1-2, 2-3 and 3-1, and faces 5
            ' and 6 are the lids.
            Case ShapeType.TRI3
                Select Case faceID
                    ' Side ring: back, middle and front at the first node, the front edge
                    ' midpoint, then front, middle and back at the second node, and the back edge
                    ' midpoint.
                    Case 1
                        ReDim ActualValue2(7)
                        ActualValue2(0) = ActualValue(1)
                        ActualValue2(1) = middleValue(1)
                        ActualValue2(2) = frontValue(1)
                        ' A linear edge has no midside node, so its midpoint value is averaged.
                        ' front1 = 2 and front2 = 6 give 4.
                        ActualValue2(3) = (frontValue(1) + frontValue(2)) / 2
                        ActualValue2(4) = frontValue(2)
                        ActualValue2(5) = middleValue(2)
                        ActualValue2(6) = ActualValue(2)
                        ActualValue2(7) = (ActualValue(1) + ActualValue(2)) / 2

                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, _
                                                  minValue, maxValue, ActualValue2)

                    Case 2
                        ReDim ActualValue2(7)
                        ActualValue2(0) = ActualValue(2)
                        ActualValue2(1) = middleValue(2)
                        ActualValue2(2) = frontValue(2)
                        ActualValue2(3) = (frontValue(2) + frontValue(3)) / 2
                        ActualValue2(4) = frontValue(3)
                        ActualValue2(5) = middleValue(3)
                        ActualValue2(6) = ActualValue(3)
                        ActualValue2(7) = (ActualValue(2) + ActualValue(3)) / 2

                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, _
                                                  minValue, maxValue, ActualValue2)

                    Case 3
                        ReDim ActualValue2(7)
                        ActualValue2(0) = ActualValue(3)
                        ActualValue2(1) = middleValue(3)
                        ActualValue2(2) = frontValue(3)
                        ActualValue2(3) = (frontValue(3) + frontValue(1)) / 2
                        ActualValue2(4) = frontValue(1)
                        ActualValue2(5) = middleValue(1)
                        ActualValue2(6) = ActualValue(1)
                        ActualValue2(7) = (ActualValue(3) + ActualValue(1)) / 2

                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, _
                                                  minValue, maxValue, ActualValue2)

                    ' Front lid as 3 corners in the order 3,2,1.
                    Case 5
                        ReDim ActualValue2(7)
                        ActualValue2(0) = frontValue(3)
                        ActualValue2(1) = frontValue(2)
                        ActualValue2(2) = frontValue(1)
                        MakeFacetTexture(Display, 3, FaceNo, TexUArray, ContourRes, _
                                                  minValue, maxValue, ActualValue2)

                    ' Back lid in the order 1,2,3, opposite to the front lid.
                    Case 6
                        ReDim ActualValue2(7)
                        ActualValue2(0) = ActualValue(1)
                        ActualValue2(1) = ActualValue(2)
                        ActualValue2(2) = ActualValue(3)
                        MakeFacetTexture(Display, 3, FaceNo, TexUArray, ContourRes, _
                                                  minValue, maxValue, ActualValue2)
                End Select

            ' Quadratic triangle: each side face covers a corner-midside-corner edge (1-2-3,
            ' 3-4-5, 5-6-1), so the real midside values are used instead of averages.
            Case ShapeType.TRI6
                Select Case faceID
                    ' Ring order: back nodes 3,2,1, middle at 1, front nodes 1,2,3, then middle at
                    ' 3.
                    Case 1
                        ReDim ActualValue2(7)
                        ActualValue2(0) = ActualValue(3)
                        ActualValue2(1) = ActualValue(2)
                        ActualValue2(2) = ActualValue(1)
                        ActualValue2(3) = middleValue(1)
                        ActualValue2(4) = frontValue(1)
                        ActualValue2(5) = frontValue(2)
                        ActualValue2(6) = frontValue(3)
                        ActualValue2(7) = middleValue(3)

                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, _
                                              minValue, maxValue, ActualValue2)

                    Case 2
                        ReDim ActualValue2(7)
                        ActualValue2(0) = ActualValue(5)
                        ActualValue2(1) = ActualValue(4)
                        ActualValue2(2) = ActualValue(3)
                        ActualValue2(3) = middleValue(3)
                        ActualValue2(4) = frontValue(3)
                        ActualValue2(5) = frontValue(4)
                        ActualValue2(6) = frontValue(5)
                        ActualValue2(7) = middleValue(5)

                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, _
                                              minValue, maxValue, ActualValue2)

                    Case 3
                        ReDim ActualValue2(7)
                        ActualValue2(0) = ActualValue(1)
                        ActualValue2(1) = ActualValue(6)
                        ActualValue2(2) = ActualValue(5)
                        ActualValue2(3) = middleValue(5)
                        ActualValue2(4) = frontValue(5)
                        ActualValue2(5) = frontValue(6)
                        ActualValue2(6) = frontValue(1)
                        ActualValue2(7) = middleValue(1)

                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, _
                                              minValue, maxValue, ActualValue2)

                    ' Front lid with all six nodes in the order 1,6,5,4,3,2.
                    Case 5
                        ReDim ActualValue2(7)
                        ActualValue2(0) = frontValue(1)
                        ActualValue2(1) = frontValue(6)
                        ActualValue2(2) = frontValue(5)
                        ActualValue2(3) = frontValue(4)
                        ActualValue2(4) = frontValue(3)
                        ActualValue2(5) = frontValue(2)

                        MakeFacetTexture(Display, 6, FaceNo, TexUArray, ContourRes, _
                                              minValue, maxValue, ActualValue2)

                    ' Back lid with all six nodes in order 1 to 6.
                    Case 6
                        ReDim ActualValue2(7)
                        ActualValue2(0) = ActualValue(1)
                        ActualValue2(1) = ActualValue(2)
                        ActualValue2(2) = ActualValue(3)
                        ActualValue2(3) = ActualValue(4)
                        ActualValue2(4) = ActualValue(5)
                        ActualValue2(5) = ActualValue(6)

                        MakeFacetTexture(Display, 6, FaceNo, TexUArray, ContourRes, _
                                              minValue, maxValue, ActualValue2)
                End Select

            ' Linear quad: four side faces along edges 1-2, 2-3, 3-4 and 4-1. They use the same
            ' averaged midpoint pattern as the linear triangle.
            Case ShapeType.QUAD4
                Select Case faceID
                    Case 1
                        ReDim ActualValue2(7)
                        ActualValue2(0) = ActualValue(1)
                        ActualValue2(1) = middleValue(1)
                        ActualValue2(2) = frontValue(1)
                        ActualValue2(3) = (frontValue(1) + frontValue(2)) / 2
                        ActualValue2(4) = frontValue(2)
                        ActualValue2(5) = middleValue(2)
                        ActualValue2(6) = ActualValue(2)
                        ActualValue2(7) = (ActualValue(1) + ActualValue(2)) / 2

                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, _
                                              minValue, maxValue, ActualValue2)

                    Case 2
                        ReDim ActualValue2(7)
                        ActualValue2(0) = ActualValue(2)
                        ActualValue2(1) = middleValue(2)
                        ActualValue2(2) = frontValue(2)
                        ActualValue2(3) = (frontValue(2) + frontValue(3)) / 2
                        ActualValue2(4) = frontValue(3)
                        ActualValue2(5) = middleValue(3)
                        ActualValue2(6) = ActualValue(3)
                        ActualValue2(7) = (ActualValue(2) + ActualValue(3)) / 2

                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, _
                                              minValue, maxValue, ActualValue2)

                    Case 3
                        ReDim ActualValue2(7)
                        ActualValue2(0) = ActualValue(3)
                        ActualValue2(1) = middleValue(3)
                        ActualValue2(2) = frontValue(3)
                        ActualValue2(3) = (frontValue(3) + frontValue(4)) / 2
                        ActualValue2(4) = frontValue(4)
                        ActualValue2(5) = middleValue(4)
                        ActualValue2(6) = ActualValue(4)
                        ActualValue2(7) = (ActualValue(3) + ActualValue(4)) / 2

                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, _
                                              minValue, maxValue, ActualValue2)

                    ' The last side closes the loop from node 4 back to node 1.
                    Case 4
                        ReDim ActualValue2(7)
                        ActualValue2(0) = ActualValue(4)
                        ActualValue2(1) = middleValue(4)
                        ActualValue2(2) = frontValue(4)
                        ActualValue2(3) = (frontValue(4) + frontValue(1)) / 2
                        ActualValue2(4) = frontValue(1)
                        ActualValue2(5) = middleValue(1)
                        ActualValue2(6) = ActualValue(1)
                        ActualValue2(7) = (ActualValue(4) + ActualValue(1)) / 2

                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, _
                                              minValue, maxValue, ActualValue2)

                    ' Front lid as 4 corners, 4,3,2,1; the back lid follows in order 1 to 4.
                    Case 5
                        ReDim ActualValue2(7)
                        ActualValue2(0) = frontValue(4)
                        ActualValue2(1) = frontValue(3)
                        ActualValue2(2) = frontValue(2)
                        ActualValue2(3) = frontValue(1)

                        MakeFacetTexture(Display, 4, FaceNo, TexUArray, ContourRes, _
                                              minValue, maxValue, ActualValue2)

                    Case 6
                        ReDim ActualValue2(7)
                        ActualValue2(0) = ActualValue(1)
                        ActualValue2(1) = ActualValue(2)
                        ActualValue2(2) = ActualValue(3)
                        ActualValue2(3) = ActualValue(4)

                        MakeFacetTexture(Display, 4, FaceNo, TexUArray, ContourRes, _
                                              minValue, maxValue, ActualValue2)
                 End Select

            ' Quadratic quads. Side faces use the corner-midside-corner triples 1-2-3, 3-4-5,
            ' 5-6-7 and 7-8-1; Quad9 uses the same slots, so its ninth node is not used.
            Case ShapeType.QUAD8, ShapeType.QUAD9
                Select Case faceID
                    Case 1
                        ReDim ActualValue2(7)
                        ActualValue2(0) = ActualValue(3)
                        ActualValue2(1) = ActualValue(2)
                        ActualValue2(2) = ActualValue(1)
                        ActualValue2(3) = middleValue(1)
                        ActualValue2(4) = frontValue(1)
                        ActualValue2(5) = frontValue(2)
                        ActualValue2(6) = frontValue(3)
                        ActualValue2(7) = middleValue(3)

                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, _
                                              minValue, maxValue, ActualValue2)

                    Case 2
                        ReDim ActualValue2(7)
                        ActualValue2(0) = ActualValue(5)
                        ActualValue2(1) = ActualValue(4)
                        ActualValue2(2) = ActualValue(3)
                        ActualValue2(3) = middleValue(3)
                        ActualValue2(4) = frontValue(3)
                        ActualValue2(5) = frontValue(4)
                        ActualValue2(6) = frontValue(5)
                        ActualValue2(7) = middleValue(5)

                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, _
                                              minValue, maxValue, ActualValue2)

                    ' Third side: back 7,6,5, middle at 5, front 5,6,7, then middle at 7.
                    Case 3
                        ReDim ActualValue2(7)
                        ActualValue2(0) = ActualValue(7)
                        ActualValue2(1) = ActualValue(6)
                        ActualValue2(2) = ActualValue(5)
                        ActualValue2(3) = middleValue(5)
                        ActualValue2(4) = frontValue(5)
                        ActualValue2(5) = frontValue(6)
                        ActualValue2(6) = frontValue(7)
                        ActualValue2(7) = middleValue(7)

                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, _
                                                  minValue, maxValue, ActualValue2)

                    ' Fourth side wraps from node 7 through 8 back to node 1.
                    Case 4
                        ReDim ActualValue2(7)
                        ActualValue2(0) = ActualValue(1)
                        ActualValue2(1) = ActualValue(8)
                        ActualValue2(2) = ActualValue(7)
                        ActualValue2(3) = middleValue(7)
                        ActualValue2(4) = frontValue(7)
                        ActualValue2(5) = frontValue(8)
                        ActualValue2(6) = frontValue(1)
                        ActualValue2(7) = middleValue(1)

                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, _
                                             minValue, maxValue, ActualValue2)

                    ' Front lid: all 8 front nodes in the order 1,8,7,...,2.
                    Case 5
                        ReDim ActualValue2(7)
                        ActualValue2(0) = frontValue(1)
                        ActualValue2(1) = frontValue(8)
                        ActualValue2(2) = frontValue(7)
                        ActualValue2(3) = frontValue(6)
                        ActualValue2(4) = frontValue(5)
                        ActualValue2(5) = frontValue(4)
                        ActualValue2(6) = frontValue(3)
                        ActualValue2(7) = frontValue(2)

                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, _
                                         minValue, maxValue, ActualValue2)

                    ' Back lid: all 8 back nodes in order 1 to 8, opposite to the front lid.
                    Case 6
                        ReDim ActualValue2(7)
                        ActualValue2(0) = ActualValue(1)
                        ActualValue2(1) = ActualValue(2)
                        ActualValue2(2) = ActualValue(3)
                        ActualValue2(3) = ActualValue(4)
                        ActualValue2(4) = ActualValue(5)
                        ActualValue2(5) = ActualValue(6)
                        ActualValue2(6) = ActualValue(7)
                        ActualValue2(7) = ActualValue(8)

                        MakeFacetTexture(Display, 8, FaceNo, TexUArray, ContourRes, _
                                                  minValue, maxValue, ActualValue2)
                End Select
        End Select

    End Sub

End Class
