' Turns field values into colours for contour display and draws the colour key that explains them.
' Beam faces are split into facets, and each facet gets a small square tile of texels in a shared
' UInt32 texel array. Tile positions come from a running FaceNo counter that every
' MakeFacetTexture call moves forward by one. RenderColorKey draws coloured bands and then text
' labels whose range comes from RangeOfFieldValues. The rest fills tables and answers
' IFieldValueGroup queries from the Items dictionary and ActiveFieldValue.
Partial Friend Class FieldValueCollection : Implements IFieldValueGroup

    ''' <summary>
    ''' Writes contour tiles for one face of a solid-rendered beam element. It does nothing for
    ''' section types outside the list below or for a faceID other than 1 to 3. FaceNo is passed
    ''' ByRef so that each facet takes the next tile slot. The caller must pass the same minValue
    ''' and maxValue to every face so that colours match across the model.
    ''' </summary>
    Private Sub SolidBeamFaceTexture(ByVal Model As ModelData, ByVal Elem As Integer, ByVal Display As ViewSettings, ByVal ContourRes As Integer, ByRef FaceNo As Integer, ByRef TexUArray() As UInt32, ByVal faceID As Integer, ByVal minValue As Double, ByVal maxValue As Double, ByVal fvNode1 As Double, ByVal fvNode2 As Double, ByVal beamPoints As Boolean, ByVal material As MaterialWrapper)

        Dim FV1 As Double
        Dim FV2 As Double
        Dim FV3 As Double
        Dim FV4 As Double
        Dim NPoints As Integer
        Dim Value(0 To 25) As Double
        Dim CornerType(0 To 25) As Integer
        Dim NumberOfCorners As Integer
        Dim FaceShape As Integer
        Dim BeamFV1 As Double
        Dim BeamFV2 As Double
        Dim beamType As Integer
        Dim i As Integer
        Dim j As Integer

        NPoints = 25 + 1

        ' Every section type listed here needs BeamCornersStressPoints to return corner data. Any
        ' other type writes no texels and leaves FaceNo unchanged.
        If (material.GeometricType = GeometricPropertiesType.CSection Or
            material.GeometricType = GeometricPropertiesType.TSection Or
            material.GeometricType = GeometricPropertiesType.LSection Or
            material.GeometricType = GeometricPropertiesType.ISection Or
            material.GeometricType = GeometricPropertiesType.RectangularBar Or
            material.GeometricType = GeometricPropertiesType.RectangularTube Or
            material.GeometricType = GeometricPropertiesType.CircularBar Or
            material.GeometricType = GeometricPropertiesType.UniformCircularTube Or
            material.GeometricType = GeometricPropertiesType.UniformGeneralSection Or
            material.GeometricType = GeometricPropertiesType.Plate Or
            material.GeometricType = GeometricPropertiesType.TaperedGeneralSection) Then

            ' CornerType receives one entry per perimeter corner, and NumberOfCorners says how
            ' many of them are valid.
            NumberOfCorners = ElementFacesForRendering.BeamCornersStressPoints(CornerType, material)

            Select Case faceID
                Case 1
                    ' face 1 is the entire perimeter of the beam (circular cross section) note that the code in next function is for projectile view this face
                    ' cannot be handled in projectile view (It is on side view)
                    For i = 1 To NumberOfCorners
                        ' With beamPoints set, each corner shows the longitudinal stress point
                        ' matching its corner type. Third argument 2 goes to FV1/FV2 and argument
                        ' 1 to FV3/FV4. Without beamPoints, the plain node values are used
                        ' instead.
                        If beamPoints Then
                            ' Facet i joins corners i-1 and i. Corner type 0 gives the marker
                            ' value, which makes MakeFacetTexture treat the facet as a triangle.
                            ' Any type above 4 keeps whatever values the previous corner left
                            ' behind.
                            Select Case CornerType(i - 1 + 0)
                                Case 0
                                    FV1 = 1.0633823966279327E+37
                                    FV4 = 1.0633823966279327E+37
                                Case 1
                                    FV1 = Items(FieldValueType.StressLongitudinalPoint1).Value(Model, Elem, 2)
                                    FV4 = Items(FieldValueType.StressLongitudinalPoint1).Value(Model, Elem, 1)
                                Case 2
                                    FV1 = Items(FieldValueType.StressLongitudinalPoint2).Value(Model, Elem, 2)
                                    FV4 = Items(FieldValueType.StressLongitudinalPoint2).Value(Model, Elem, 1)
                                Case 3
                                    FV1 = Items(FieldValueType.StressLongitudinalPoint3).Value(Model, Elem, 2)
                                    FV4 = Items(FieldValueType.StressLongitudinalPoint3).Value(Model, Elem, 1)
                                Case 4
                                    FV1 = Items(FieldValueType.StressLongitudinalPoint4).Value(Model, Elem, 2)
                                    FV4 = Items(FieldValueType.StressLongitudinalPoint4).Value(Model, Elem, 1)
                            End Select

                            Select Case CornerType(i - 1 + 1)
                                Case 0
                                    FV2 = 1.0633823966279327E+37
                                    FV3 = 1.0633823966279327E+37
                                Case 1
                                    FV2 = Items(FieldValueType.StressLongitudinalPoint1).Value(Model, Elem, 2)
                                    FV3 = Items(FieldValueType.StressLongitudinalPoint1).Value(Model, Elem, 1)
                                Case 2
                                    FV2 = Items(FieldValueType.StressLongitudinalPoint2).Value(Model, Elem, 2)
                                    FV3 = Items(FieldValueType.StressLongitudinalPoint2).Value(Model, Elem, 1)
                                Case 3
                                    FV2 = Items(FieldValueType.StressLongitudinalPoint3).Value(Model, Elem, 2)
                                    FV3 = Items(FieldValueType.StressLongitudinalPoint3).Value(Model, Elem, 1)
                                Case 4
                                    FV2 = Items(FieldValueType.StressLongitudinalPoint4).Value(Model, Elem, 2)
                                    FV3 = Items(FieldValueType.StressLongitudinalPoint4).Value(Model, Elem, 1)
                            End Select
                        Else
                            ' FV1/FV2 come from node 2 and FV3/FV4 from node 1, so the colour
                            ' changes along the beam and not around it.
                            FV1 = fvNode2
                            FV2 = fvNode2
                            FV3 = fvNode1
                            FV4 = fvNode1
                        End If
                        ' Stress points fv1, fv2, fv3, fv4 are clockwise when TL
                        ' For face 1 compression side is in, hence the reverse order
                        FaceShape = 4
                        beamType = 1
                        ' The padding zeros fill out the eight-value parameter list, but only the
                        ' first FaceShape (4) values are read.
                        MakeFacetTexture(Display, FaceShape, FaceNo, TexUArray, ContourRes, minValue, maxValue, {FV1, FV2, FV3, FV4, 0#, 0#, 0#, 0#})
                    Next

                Case 2, 3
                    ' Face ID of 2 represents one side of the beam perimeter, this may still need to be handled in projectile
                    If beamPoints Then
                        BeamFV1 = 1.0633823966279327E+37
                        BeamFV2 = 1.0633823966279327E+37
                    Else
                        BeamFV1 = fvNode1
                        BeamFV2 = fvNode2
                    End If

                    ' beamType counts how many facets make up the end face of each section type.
                    ' Plate is not listed, so it stays 0 and the loops below draw nothing for it.
                    Select Case material.GeometricType
                        Case GeometricPropertiesType.CSection
                            beamType = 3
                        Case GeometricPropertiesType.TSection
                            beamType = 2
                        Case GeometricPropertiesType.LSection
                            beamType = 2
                        Case GeometricPropertiesType.ISection
                            beamType = 3
                        Case GeometricPropertiesType.RectangularBar, GeometricPropertiesType.UniformGeneralSection, GeometricPropertiesType.TaperedGeneralSection
                            beamType = 1
                        Case GeometricPropertiesType.RectangularTube
                            beamType = 4
                        Case GeometricPropertiesType.CircularBar
                            beamType = 5
                        Case GeometricPropertiesType.UniformCircularTube
                            beamType = 12
                    End Select

                    Select Case faceID
                        Case 2
                            For j = 1 To beamType
                                FaceShape = 4
                                MakeFacetTexture(Display, FaceShape, FaceNo, TexUArray, ContourRes, minValue, maxValue, {BeamFV1, BeamFV1, BeamFV1, BeamFV1, 0#, 0#, 0#, 0#})
                            Next

                        Case 3
                            For j = 1 To beamType
                                FaceShape = 4
                                MakeFacetTexture(Display, FaceShape, FaceNo, TexUArray, ContourRes, minValue, maxValue, {BeamFV2, BeamFV2, BeamFV2, BeamFV2, 0#, 0#, 0#, 0#})
                            Next
                    End Select
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Fills one ContourRes by ContourRes tile of TexUArray for a facet with FaceShape nodes (3, 4,
    ''' 6 or 8), using each node's field value. The tile is picked from FaceNo, and FaceNo is then
    ''' increased. Any other FaceShape still uses up a slot but writes no texels.
    ''' </summary>
    Private Shared Sub MakeFacetTexture(ByRef Display As ViewSettings, ByRef FaceShape As Integer, ByRef FaceNo As Integer,
                                        ByRef TexUArray() As UInt32, ByVal ContourRes As Integer,
                                        ByVal minValue As Double, ByVal maxValue As Double,
                                              ParamArray Value() As Double)

        Dim NodeValue(0 To 8) As Single
        Dim i As Integer
        Dim j As Integer
        Dim J1 As Integer
        Dim K As Integer
        Dim L As Integer
        Dim Ki As Single
        Dim KValue As Single
        Dim KzSum As Single
        Dim LSum As Single
        Dim QSum As Single
        Dim MSum As Single
        Dim NSum As Single
        Dim ia As Integer
        Dim kp As Integer
        Dim kpf As Integer
        Dim kpj As Single
        Dim kpi As Single
        Dim R As Single
        Dim VisColor() As UInt32
        Dim Q As Single
        Dim Offset As Integer
        Dim Step_Renamed As Integer

        ' Step is how many tiles fit along one 256-texel side. For example, ContourRes 16 gives
        ' Step 16, so 256 tiles fit on each 256 by 256 page. If ContourRes is 0 or less, Step is 1
        ' and the loops below do nothing.
        If ContourRes > 0 Then
            Step_Renamed = 256 \ ContourRes
        Else
            Step_Renamed = 1
        End If

        ' First define the color values
        VisColor = New UInt32(Display.NumberOfColors) {}
        For i = 0 To Display.NumberOfColors - 1
            VisColor(i) = Display.ColorOf(((i + 0.5) / Display.NumberOfColors), False)
        Next
        VisColor(Display.NumberOfColors) = &HFF000000UI

        ' Calculate basic variables
        R = CSng(maxValue - minValue)
        minValue = minValue - R * 0.001
        R = R * 1.002

        ' Set up node values
        For i = 1 To FaceShape
            NodeValue(i) = CSng(Value(i - 1))
        Next

        ' Deal with any triangles
        J1 = 0
        ' If both nodes on one edge hold the marker, the facet is really a triangle. The missing
        ' nodes copy the values from the opposite edge, and J1 records which edge it was. If all
        ' four nodes hold the marker, both tests pass and J1 ends up as 2.
        If (NodeValue(1) = 1.0633824E+37F And NodeValue(4) = 1.0633824E+37F) Then
            NodeValue(1) = NodeValue(2)
            NodeValue(4) = NodeValue(3)
            J1 = 1
        End If
        If (NodeValue(2) = 1.0633824E+37F And NodeValue(3) = 1.0633824E+37F) Then
            NodeValue(2) = NodeValue(1)
            NodeValue(3) = NodeValue(4)
            J1 = 2
        End If

        ' Convert node values to jp style variables
        For j = 1 To FaceShape
            If NodeValue(j) = 1.0633824E+37F Then
                NodeValue(j) = -100
            ElseIf NonZero(R) Then
                NodeValue(j) =
                    CSng((NodeValue(j) - minValue) / R)
            Else
                NodeValue(j) = 0.5!
            End If
        Next

        ' Get info about shape of face
        ia = CInt(FaceNo \ Math.Pow(Step_Renamed, 2))
        kp = CInt((FaceNo Mod Math.Pow(Step_Renamed, 2)) \ Step_Renamed)
        kpf = CInt(FaceNo Mod Math.Pow(Step_Renamed, 2) Mod Step_Renamed)
        Offset = ia * 256 * 256 + kpf * 256 * ContourRes + kp * ContourRes
        ' FaceNo goes up before any texels are written, so each call takes exactly one slot
        ' whatever the shape.
        FaceNo = FaceNo + 1

        ' In every case, kpj is the row and kpi is the column. Both are measured at texel centres,
        ' (index + 0.5) / ContourRes. Each tile row is 256 texels further on in TexUArray.
        Select Case FaceShape
            Case 3
                ' 3-Node triangular lamina
                For i = 0 To ContourRes - 1
                    kpj = CSng((i + 0.5) / ContourRes)
                    K = Offset + i * 256
                    KzSum = NodeValue(3) * kpj
                    ' Only the columns at or below the anti-diagonal are written, so the texels
                    ' form the lower-left triangle of the tile.
                    For L = 0 To ContourRes - 1 - i

                        kpi = CSng((L + 0.5) / ContourRes)

                        Q = NodeValue(1) * (1 - kpj - kpi)
                        ' R is reused as a scratch term here. The range it held is no longer
                        ' needed once the node values have been scaled.
                        R = NodeValue(2) * kpi
                        LSum = Q + R + KzSum
                        ' Get color here
                        ia = CInt(LSum * Display.NumberOfColors - 0.5)
                        If ia < 0 Then
                            ia = Display.NumberOfColors
                        End If
                        If ia > Display.NumberOfColors Then
                            ia = Display.NumberOfColors
                        End If
                        TexUArray(K + L) = VisColor(ia)

                    Next L

                Next i

            Case 4
                ' Four-Node rectangular lamina

                For i = 0 To ContourRes - 1
                    kpj = CSng((i + 0.5) / ContourRes)
                    K = Offset + (i * 256)
                    For L = 0 To ContourRes - 1

                        ' For a collapsed triangle, the rows beyond the first quarter (J1 = 1) or
                        ' before the last quarter (J1 = 2) are set to -100. This paints them in
                        ' the extra colour instead of interpolating.
                        If J1 = 1 And i > 0.25 * ContourRes Then
                            LSum = -100
                        ElseIf J1 = 2 And i < 0.75 * ContourRes Then
                            LSum = -100
                        Else

                            kpi = CSng((L + 0.5) / ContourRes)

                            ' Bilinear blend: node 2 is at row 0, column 0; node 3 at row 0 at the
                            ' far column; node 1 at the last row, column 0; and node 4 at the last
                            ' row at the far column.
                            Q = NodeValue(1) * kpj * (1 - kpi)
                            R = NodeValue(2) * (1 - kpj) * (1 - kpi)
                            KValue = NodeValue(3) * kpi * (1 - kpj)
                            Ki = NodeValue(4) * kpj * kpi


                            LSum = Q + R + KValue + Ki
                        End If

                        ' Get color here
                        ia = CInt(LSum * Display.NumberOfColors - 0.5)
                        If ia < 0 Then
                            ia = Display.NumberOfColors
                        End If
                        If ia > Display.NumberOfColors Then
                            ia = Display.NumberOfColors
                        End If
                        TexUArray(K + L) = VisColor(ia)

                    Next L

                Next i

            ' Quadratic triangle. As in the 3-node case, only the lower-left triangle of the tile
            ' is written. The node 5 term depends only on the row, so it is worked out once per
            ' row.
            Case 6
                ' Six-Node triangular lamina
                For i = 0 To ContourRes - 1
                    kpj = CSng((i + 0.5) / ContourRes)
                    K = Offset + (i * 256)
                    QSum = NodeValue(5) * kpj * (kpj + kpj - 1)
                    For j = 0 To ContourRes - 1 - i

                        kpi = CSng((j + 0.5) / ContourRes)

                        Q = NodeValue(1) * (1 - kpj - kpi) * ((1 - kpj - kpi) + (1 - kpj - kpi) - 1)
                        R = NodeValue(2) * 4 * kpi * (1 - kpj - kpi)
                        KzSum = NodeValue(3) * kpi * (kpi + kpi - 1)
                        Ki = NodeValue(4) * 4 * kpj * kpi
                        ' LSum holds the node 6 term for a moment before it is overwritten with
                        ' the full sum.
                        LSum = NodeValue(6) * 4 * (1 - kpj - kpi) * kpj

                        LSum = Q + R + KzSum + Ki + QSum + LSum

                        ' Get color here
                        ia = CInt(LSum * Display.NumberOfColors - 0.5)
                        If ia < 0 Then
                            ia = Display.NumberOfColors
                        End If
                        If ia > Display.NumberOfColors Then
                            ia = Display.NumberOfColors
                        End If
                        TexUArray(K + j) = VisColor(ia)

                    Next j

                Next i

            ' Eight-node tile. The products of kpj and kpi below weight each corner and mid-edge
            ' node across the whole square.
            Case 8
                ' Eight-Node rectangular lamina
                For i = 0 To ContourRes - 1
                    kpj = CSng((i + 0.5) / ContourRes)
                    K = Offset + (i * 256)
                    For j = 0 To ContourRes - 1

                        kpi = CSng((j + 0.5) / ContourRes)

                        Q = NodeValue(1) * (-kpj) * (1 - kpi) * (1 - 2 * (kpj - kpi))
                        R = NodeValue(2) * 4 * kpj * (1 - kpj) * (1 - kpi)
                        Ki = NodeValue(3) * (1 - kpj) * (1 - kpi) * (1 - 2 * (kpj + kpi))
                        KValue = NodeValue(4) * 4 * kpi * (1 - kpj) * (1 - kpi)
                        QSum = NodeValue(5) * (-kpi) * (1 - kpj) * (1 + 2 * (kpj - kpi))
                        LSum = NodeValue(6) * 4 * kpj * kpi * (1 - kpj)
                        MSum = NodeValue(7) * (-kpj) * kpi * (3 - 2 * (kpj + kpi))
                        NSum = NodeValue(8) * 4 * kpj * kpi * (1 - kpi)


                        LSum = Q + R + Ki + KValue + QSum + LSum + MSum + NSum

                        ' Get color here
                        ia = CInt(LSum * Display.NumberOfColors - 0.5)
                        If ia < 0 Then
                            ia = Display.NumberOfColors
                        End If
                        If ia > Display.NumberOfColors Then
                            ia = Display.NumberOfColors
                        End If
                        TexUArray(K + j) = VisColor(ia)

                    Next j

                Next i

        End Select

    End Sub

    ''' <summary>
    ''' Draws the legend in screen space: one 30 by 19 quad per colour band, with the highest band
    ''' at the top, then the value labels and captions. If ActiveFieldValue has no entry in Items,
    ''' it returns at once and changes no state.
    ''' </summary>
    Public Sub RenderColorKey(ByRef Display As ViewSettings,
                              ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice,
                              ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect,
                              Optional ByVal bottomText1 As String = "", Optional bottomText2 As String = "")

        Dim FA As FieldValueClass
        If Not Items.TryGetValue(ActiveFieldValue, FA) Then Exit Sub

        ' Each band needs six vertices, which make two triangles for one quad.
        Dim ColorPoint(0 To 6 * Display.NumberOfColors - 1) As Direct3D.VertexPositionNormalColor
        Dim i As Integer

        effect.World = Microsoft.Xna.Framework.Matrix.Identity
        effect.View = Microsoft.Xna.Framework.Matrix.Identity
        ' The identity view combined with this orthographic projection puts the origin at the
        ' centre of the screen. The positions below are therefore offsets from the half-width and
        ' half-height.
        effect.Projection = Microsoft.Xna.Framework.Matrix.CreateOrthographic(CommonCode.GraphicsWidth, CommonCode.GraphicsHeight, 0, 4000)
        ' Depth testing is turned off so the key draws over the model, and the light swap gives it
        ' a fixed facing direction. All three settings are put back at the end of the method.
        xnaDevice.RenderState.DepthBufferEnable = False
        effect.DirectionalLight1.Enabled = True
        effect.DirectionalLight0.Enabled = False

        For i = 0 To Display.NumberOfColors - 1

            ' Band i starts at 50 + 20 × (NumberOfColors - 1 - i) below the top edge and is 19
            ' units tall, leaving a 1-unit gap between bands. Its colour is the same band-midpoint
            ' colour MakeFacetTexture uses.
            ColorPoint(0 + 6 * i).position.X = -CommonCode.GraphicsWidth / 2 + 50
            ColorPoint(0 + 6 * i).position.Y = CommonCode.GraphicsHeight / 2 - (50 + 20 * (Display.NumberOfColors - 1 - i))
            ColorPoint(0 + 6 * i).position.Z = -0.1
            ColorPoint(0 + 6 * i).normal.Z = -1
            ColorPoint(0 + 6 * i).color.PackedValue = Display.ColorOf(((i + 0.5) / Display.NumberOfColors), False)

            ColorPoint(1 + 6 * i).position.X = -CommonCode.GraphicsWidth / 2 + 50 + 30
            ColorPoint(1 + 6 * i).position.Y = CommonCode.GraphicsHeight / 2 - (50 + 20 * (Display.NumberOfColors - 1 - i))
            ColorPoint(1 + 6 * i).position.Z = -0.1
            ColorPoint(1 + 6 * i).normal.Z = -1
            ColorPoint(1 + 6 * i).color.PackedValue = Display.ColorOf(((i + 0.5) / Display.NumberOfColors), False)

            ColorPoint(2 + 6 * i).position.X = -CommonCode.GraphicsWidth / 2 + 50 + 30
            ColorPoint(2 + 6 * i).position.Y = CommonCode.GraphicsHeight / 2 - (50 + 20 * (Display.NumberOfColors - 1 - i) - 20 + 1)
            ColorPoint(2 + 6 * i).position.Z = -0.1
            ColorPoint(2 + 6 * i).normal.Z = -1
            ColorPoint(2 + 6 * i).color.PackedValue = Display.ColorOf(((i + 0.5) / Display.NumberOfColors), False)

            ColorPoint(3 + 6 * i).position.X = -CommonCode.GraphicsWidth / 2 + 50
            ColorPoint(3 + 6 * i).position.Y = CommonCode.GraphicsHeight / 2 - (50 + 20 * (Display.NumberOfColors - 1 - i))
            ColorPoint(3 + 6 * i).position.Z = -0.1
            ColorPoint(3 + 6 * i).normal.Z = -1
            ColorPoint(3 + 6 * i).color.PackedValue = Display.ColorOf(((i + 0.5) / Display.NumberOfColors), False)

            ColorPoint(4 + 6 * i).position.X = -CommonCode.GraphicsWidth / 2 + 50 + 30
            ColorPoint(4 + 6 * i).position.Y = CommonCode.GraphicsHeight / 2 - (50 + 20 * (Display.NumberOfColors - 1 - i) - 20 + 1)
            ColorPoint(4 + 6 * i).position.Z = -0.1
            ColorPoint(4 + 6 * i).normal.Z = -1
            ColorPoint(4 + 6 * i).color.PackedValue = Display.ColorOf(((i + 0.5) / Display.NumberOfColors), False)

            ColorPoint(5 + 6 * i).position.X = -CommonCode.GraphicsWidth / 2 + 50
            ColorPoint(5 + 6 * i).position.Y = CommonCode.GraphicsHeight / 2 - (50 + 20 * (Display.NumberOfColors - 1 - i) - 20 + 1)
            ColorPoint(5 + 6 * i).position.Z = -0.1
            ColorPoint(5 + 6 * i).normal.Z = -1
            ColorPoint(5 + 6 * i).color.PackedValue = Display.ColorOf(((i + 0.5) / Display.NumberOfColors), False)

        Next

        Dim colorBuffer =
        New Microsoft.Xna.Framework.Graphics.VertexBuffer(xnaDevice,
                                                          GetType(Direct3D.VertexPositionNormalColor),
                                                          6 * Display.NumberOfColors,
                                                          Microsoft.Xna.Framework.Graphics.BufferUsage.None)

        colorBuffer.SetData(Of Direct3D.VertexPositionNormalColor)(ColorPoint)
        Direct3D.RenderAVertexBuffer(xnaDevice, effect, colorBuffer, Microsoft.Xna.Framework.Graphics.PrimitiveType.TriangleList, False)
        ' The buffer is created and disposed on every call, so nothing is kept between frames.
        colorBuffer.Dispose()

        Dim minValue As Double
        Dim maxValue As Double
        ' This combined range must match the one used to colour the model, or the labels will not
        ' line up with the colours.
        RangeOfFieldValues(Display, minValue, maxValue)

        ' The labels use the font texture, so texturing is switched on and vertex colours off only
        ' for this draw. Both are restored afterwards.
        Dim fieldValueBuffer = MakeFieldValues(Display, xnaDevice, minValue, maxValue, bottomText1, bottomText2)
        If fieldValueBuffer IsNot Nothing Then
            effect.TextureEnabled = True
            effect.VertexColorEnabled = False
            Dim vertexDeclaration = New Microsoft.Xna.Framework.Graphics.VertexDeclaration(xnaDevice, Microsoft.Xna.Framework.Graphics.VertexPositionNormalTexture.VertexElements)
            xnaDevice.VertexDeclaration = vertexDeclaration
            xnaDevice.Vertices(0).SetSource(fieldValueBuffer, 0, vertexDeclaration.GetVertexStrideSize(0))
            effect.Texture = Direct3D.Tex_Font
            ' The vertex count is found from the buffer size in bytes divided by the stride, which
            ' equals TextLength.
            Direct3D.DrawVertices(effect, Microsoft.Xna.Framework.Graphics.PrimitiveType.TriangleList, 0, fieldValueBuffer.SizeInBytes \ vertexDeclaration.GetVertexStrideSize(0))
            vertexDeclaration.Dispose()
            fieldValueBuffer.Dispose()
            effect.TextureEnabled = False
            effect.VertexColorEnabled = True
        End If

        effect.DirectionalLight1.Enabled = False
        effect.DirectionalLight0.Enabled = True

        xnaDevice.RenderState.DepthBufferEnable = True

    End Sub

    ''' <summary>
    ''' Builds one vertex buffer holding all legend text. Each label gets its own fixed block of 240
    ''' vertices. Blocks 0 to NumberOfColors hold the tick values, the next block holds the field
    ''' name, and the last two hold the optional bottom captions. Any slots left unused stay at
    ''' default values, so they draw as zero-area triangles.
    ''' </summary>
    Private Function MakeFieldValues(ByRef Display As ViewSettings,
                         xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByVal minValue As Double, ByVal maxValue As Double, bottomText1 As String, bottomText2 As String) As Microsoft.Xna.Framework.Graphics.VertexBuffer

        Dim VStr As String
        Dim tempText() As Microsoft.Xna.Framework.Graphics.VertexPositionNormalTexture
        Dim LStr As String

        Dim TextLength As Integer = 240 * (Display.NumberOfColors + 4)
        Dim TextPoint(0 To TextLength - 1) As Microsoft.Xna.Framework.Graphics.VertexPositionNormalTexture
        Dim i As Integer
        Dim j As Integer

        Dim dV As Double
        dV = maxValue - minValue
        For i = 0 To Display.NumberOfColors
            ' Label i sits at the boundary above band NumberOfColors - 1 - i, so label 0 shows the
            ' maximum. For example, with 10 colours, min 0 and max 50, label 2 reads 40.
            Dim FValue As Double = dV * (Display.NumberOfColors - i) / Display.NumberOfColors + minValue
            ' If the range is reversed, every label reads N/A. If it is zero, every label shows
            ' minValue.
            If dV < 0 Then
                VStr = "N/A"
            ElseIf dV = 0.0 Then
                VStr = minValue.ToString("G4")
            Else
                VStr = FValue.ToString("G4")
            End If
            tempText = Direct3D.MakeUntransformedText(VStr)
            ' Each label starts 10 units to the right of the colour bars. The text's Y is flipped
            ' because MakeUntransformedText measures downward.
            For j = 0 To UBound(tempText) - 1
                TextPoint(i * 240 + j).Position.X = tempText(j).Position.X - CommonCode.GraphicsWidth / 2 + 50 + 30 + 10
                TextPoint(i * 240 + j).Position.Y = -tempText(j).Position.Y + CommonCode.GraphicsHeight / 2 - 50 - 20 * i + 20 + 5
                TextPoint(i * 240 + j).Position.Z = -0.1
                TextPoint(i * 240 + j).TextureCoordinate.X = tempText(j).TextureCoordinate.X
                TextPoint(i * 240 + j).TextureCoordinate.Y = tempText(j).TextureCoordinate.Y
            Next

        Next

        ' The field name goes 45 units above the top band.
        i = Display.NumberOfColors + 1
        LStr = FieldValueName(ActiveFieldValue)
        tempText = Direct3D.MakeUntransformedText(LStr)
        For j = 0 To UBound(tempText) - 1
            TextPoint(i * 240 + j).Position.X = tempText(j).Position.X - CommonCode.GraphicsWidth / 2 + 50
            TextPoint(i * 240 + j).Position.Y = -tempText(j).Position.Y + CommonCode.GraphicsHeight / 2 - 50 + 40 + 5
            TextPoint(i * 240 + j).Position.Z = -0.1
            TextPoint(i * 240 + j).TextureCoordinate.X = tempText(j).TextureCoordinate.X
            TextPoint(i * 240 + j).TextureCoordinate.Y = tempText(j).TextureCoordinate.Y
        Next
        i += 1
        ' An empty caption leaves its block unused, but the following caption keeps its own fixed
        ' position.
        If (bottomText1 <> "") Then
            tempText = Direct3D.MakeUntransformedText(bottomText1)
            For j = 0 To UBound(tempText) - 1
                TextPoint(i * 240 + j).Position.X = tempText(j).Position.X - CommonCode.GraphicsWidth / 2 + 50
                TextPoint(i * 240 + j).Position.Y = -tempText(j).Position.Y + CommonCode.GraphicsHeight / 2 - 50 - 20 * Display.NumberOfColors
                TextPoint(i * 240 + j).Position.Z = -0.1
                TextPoint(i * 240 + j).TextureCoordinate.X = tempText(j).TextureCoordinate.X
                TextPoint(i * 240 + j).TextureCoordinate.Y = tempText(j).TextureCoordinate.Y
            Next
        End If
        i += 1
        If (bottomText2 <> "") Then
            tempText = Direct3D.MakeUntransformedText(bottomText2)
            For j = 0 To UBound(tempText) - 1
                TextPoint(i * 240 + j).Position.X = tempText(j).Position.X - CommonCode.GraphicsWidth / 2 + 50
                TextPoint(i * 240 + j).Position.Y = -tempText(j).Position.Y + CommonCode.GraphicsHeight / 2 - 50 - 20 * (Display.NumberOfColors + 1)
                TextPoint(i * 240 + j).Position.Z = -0.1
                TextPoint(i * 240 + j).TextureCoordinate.X = tempText(j).TextureCoordinate.X
                TextPoint(i * 240 + j).TextureCoordinate.Y = tempText(j).TextureCoordinate.Y
            Next
        End If
        Dim kp As Integer = Len(TextPoint(0))

        If TextLength > 0 Then
            Dim textBuffer As Microsoft.Xna.Framework.Graphics.VertexBuffer
            textBuffer = New Microsoft.Xna.Framework.Graphics.VertexBuffer(xnaDevice,
                                                                           GetType(Microsoft.Xna.Framework.Graphics.VertexPositionNormalTexture),
                                                                           TextLength, Microsoft.Xna.Framework.Graphics.BufferUsage.None)
            textBuffer.SetData(Of Microsoft.Xna.Framework.Graphics.VertexPositionNormalTexture)(TextPoint)
            Return textBuffer
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Finds one shared range for a group of related field values so the colour key fits all of
    ''' them. The four longitudinal stress points are combined together. Any other field value is
    ''' combined with its shell front, back and middle forms.
    ''' </summary>
    Public Sub RangeOfFieldValues(display As ViewSettings, ByRef minimum As Double, ByRef maximum As Double)

        If (ActiveFieldValue = FieldValueType.StressLongitudinalPoint1 Or
            ActiveFieldValue = FieldValueType.StressLongitudinalPoint2 Or
            ActiveFieldValue = FieldValueType.StressLongitudinalPoint3 Or
            ActiveFieldValue = FieldValueType.StressLongitudinalPoint4) Then

            minimum = Math.Min(Items(FieldValueType.StressLongitudinalPoint1).Minimum,
                               Items(FieldValueType.StressLongitudinalPoint2).Minimum)
            minimum = Math.Min(Items(FieldValueType.StressLongitudinalPoint3).Minimum,
                               minimum)
            minimum = Math.Min(Items(FieldValueType.StressLongitudinalPoint4).Minimum,
                               minimum)
            maximum = Math.Max(Items(FieldValueType.StressLongitudinalPoint1).Maximum,
                               Items(FieldValueType.StressLongitudinalPoint2).Maximum)
            maximum = Math.Max(Items(FieldValueType.StressLongitudinalPoint3).Maximum,
                               maximum)
            maximum = Math.Max(Items(FieldValueType.StressLongitudinalPoint4).Maximum,
                               maximum)

        Else

            minimum = Math.Min(Items(ShellFrontFieldValue(ActiveFieldValue)).Minimum,
                               Items(ShellBackFieldValue(ActiveFieldValue)).Minimum)
            minimum = Math.Min(Items(ShellMiddleFieldValue(ActiveFieldValue)).Minimum, minimum)
            maximum = Math.Max(Items(ShellFrontFieldValue(ActiveFieldValue)).Maximum,
                               Items(ShellBackFieldValue(ActiveFieldValue)).Maximum)
            maximum = Math.Max(Items(ShellMiddleFieldValue(ActiveFieldValue)).Maximum,
                               maximum)

        End If


    End Sub

    ''' <summary>
    ''' Returns True only when Items holds no entries.
    ''' </summary>
    Public Function IsEmpty() As Boolean

        ' later it may have other properties

        Return Items.Count = 0

    End Function

    ''' <summary>
    ''' Always False: nothing in this collection asks for the mesh to be rebuilt.
    ''' </summary>
    Public Function DoesItNeedToRebuildMesh(ByVal isDeformed As Boolean) As Boolean Implements IFieldValueGroup.DoesItNeedToRebuildMesh

        Return False

    End Function

    ''' <summary>
    ''' Does nothing. It exists only to satisfy IFieldValueGroup.
    ''' </summary>
    Public Sub RebuiltMesh() Implements IFieldValueGroup.RebuiltMesh
    End Sub


    ''' <summary>
    ''' Adds one column per field value requested by the table options, starting just after
    ''' columnOffset. Values are written below the rows the table already has. It always returns 1,
    ''' whatever number of columns it adds.
    ''' </summary>
    Public Function FillTable(ByVal table As TableData,
                              ByVal columnOffset As Integer) As Integer Implements IFieldValueGroup.FillTable

        Dim column As Integer
        column = columnOffset
        Dim rowOffset As Integer
        ' New values start one row past the existing NumberOfRows.
        rowOffset = table.NumberOfRows + 1 - 1

        For Each fieldValue In table.Options.GetFieldValues()

            column += 1
            ' The column header is the field value's name. The data then go into the rows below
            ' the existing ones.
            table(column) = CommonCode.FieldValueName(fieldValue)

            If Items.ContainsKey(fieldValue) Then
                Items(fieldValue).FillTable(table, column, rowOffset + 1)
            Else
                ' A requested field value that this collection lacks is filled with the marker
                ' value in every node row, so the column still has its full length.
                For row = 1 To table.Options.NumberOfAnyNodes
                    table.ValueAt(row + rowOffset, column) = 1.0633823966279327E+37
                Next
            End If

        Next

        ' If no columns were added but there are nodes, 0.0 is written to column 1 at row
        ' NumberOfAnyNodes past the current count.
        If (column = columnOffset) AndAlso (table.Options.NumberOfAnyNodes > 0) Then
            table.ValueAt(table.Options.NumberOfAnyNodes + table.NumberOfRows, 1) = 0.0
        End If

        Return 1

    End Function

    ''' <summary>
    ''' Returns the largest absolute value found in any one of the three components. This is not the
    ''' length of the combined vector: X 3 and Y 4 give 4, not 5. Components missing from Items are
    ''' skipped, and if none are present the result is 0.
    ''' </summary>
    Public Function MaximumDisplacement(ByVal XFieldValue As FieldValueType,
                                        ByVal YFieldValue As FieldValueType,
                                        ByVal ZFieldValue As FieldValueType) As Double Implements IFieldValueGroup.MaximumDisplacement

        Dim value = 0.0
        If Items.ContainsKey(XFieldValue) Then value = Math.Max(Items(XFieldValue).MaxAbsoluteValue(), value)
        If Items.ContainsKey(YFieldValue) Then value = Math.Max(Items(YFieldValue).MaxAbsoluteValue(), value)
        If Items.ContainsKey(ZFieldValue) Then value = Math.Max(Items(ZFieldValue).MaxAbsoluteValue(), value)
        Return value

    End Function

    ''' <summary>
    ''' Returns whichever field value currently drives the contour colours and the key.
    ''' </summary>
    Public Function ActiveFieldValueType() As FieldValueType Implements IFieldValueGroup.ActiveFieldValueType

        Return ActiveFieldValue

    End Function


End Class
