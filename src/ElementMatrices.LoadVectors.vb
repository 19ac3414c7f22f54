' Builds equivalent nodal load vectors and boundary-condition matrices for finite elements and
' hands them to an equation system. Scalar body loads are integrated by Gauss quadrature over the
' element's shape functions for solids and planar or shell surfaces, or split by fixed fractions
' for line elements; Apply1DofBodyLoad chooses the routine by element shape and passes each node's
' share to ISolvable.ApplyLoad. Face pressures become one total force vector, which
' LoadVectorGeneralForce spreads over the face nodes in an array holding three slots per node. The
' c0/c1 boundary routines return an ElementMatrix for the c0 term and fill a caller's array with
' the c1 term. ApplyRobinBoundary applies that matrix and then the loads.
Partial Class ElementMatrices

    ''' <summary>
    ''' Integrates Q0 times each shape function over a solid element. At each Gauss point the 3x3
    ''' Jacobian is built from the shape derivatives and node coordinates, and its determinant
    ''' scales the weight. Results are added into column 1 of P1, so the caller must zero P1 first;
    ''' P1 must allow rows 1 to EType.
    ''' </summary>
    Public Shared Sub BodyLoad1dof3D(ByVal ThisElement As ElementWrapper, _
                    ByVal Q0 As Double, _
                    ByRef P1(,) As Double)
        'P1 returns the load vector for Thiselement with the 1dof per node body load Q0.
        'The calculation is done in one loop to save work space

        Dim Aj(3, 3), Detj, Shape(ThisElement.EType), DShapedR(ThisElement.EType), _
            DShapedS(ThisElement.EType), DShapedT(ThisElement.EType), J11, J12, _
            J13, J21, J22, J23, J31, J32, J33, Wdetj As Double
        Dim gp As Integer, I As Integer

        ' Each quadrature point adds weight * Q0 * N(I) * detJ to node I. If the shape functions
        ' sum to one at each point, the nodal loads sum to Q0 times the element volume.
        For gp = 1 To ThisElement.NumberOfGaussianPoints(False)
            ThisElement.ShapeFunctions(ThisElement.GP_R(gp, False), _
                ThisElement.GP_S(gp, False), ThisElement.GP_T(gp), Shape)
            ThisElement.ShapeFunctionDerivatives(ThisElement.GP_R(gp, False), _
                        ThisElement.GP_S(gp, False), _
                        ThisElement.GP_T(gp), _
                        DShapedR, _
                        DShapedS, DShapedT)
            Wdetj = ThisElement.GaussWeight(gp, False)
            J11 = 0.0#
            J12 = 0.0#
            J13 = 0.0#
            J21 = 0.0#
            J22 = 0.0#
            J23 = 0.0#
            J31 = 0.0#
            J32 = 0.0#
            J33 = 0.0#    'zero the jacobian components
            ' J11..J33 are sums of dN/dr, dN/ds, dN/dt times the node x, y or z. EType is used
            ' here as the node count.
            For I = 1 To ThisElement.EType
                'calculate the jacobian
                J11 = J11 + DShapedR(I) * ThisElement.GetX(I)
                J12 = J12 + DShapedS(I) * ThisElement.GetX(I)
                J13 = J13 + DShapedT(I) * ThisElement.GetX(I)
                J21 = J21 + DShapedR(I) * ThisElement.GetY(I)
                J22 = J22 + DShapedS(I) * ThisElement.GetY(I)
                J23 = J23 + DShapedT(I) * ThisElement.GetY(I)
                J31 = J31 + DShapedR(I) * ThisElement.GetZ(I)
                J32 = J32 + DShapedS(I) * ThisElement.GetZ(I)
                J33 = J33 + DShapedT(I) * ThisElement.GetZ(I)
            Next I
            ' Aj holds the transpose of the J terms, so Aj(1,2)=J21. A transpose has the same
            ' determinant, so Detj is unaffected.
            Aj(1, 1) = J11
            Aj(1, 2) = J21
            Aj(1, 3) = J31
            Aj(2, 1) = J12
            Aj(2, 2) = J22
            Aj(2, 3) = J32
            Aj(3, 1) = J13
            Aj(3, 2) = J23
            Aj(3, 3) = J33
            ' The return value of InvertAndDet3x3 is taken as the Jacobian determinant; Aj is
            ' overwritten by the call. A negative value would give loads of the opposite sign.
            Detj = CommonCode.InvertAndDet3x3(Aj, Aj)
            For I = 1 To ThisElement.EType
                P1(I, 1) = P1(I, 1) + Wdetj * Q0 * Shape(I) * Detj
            Next I
        Next gp
    End Sub
    ''' <summary>
    ''' Integrates a load per unit area over a planar element using the X and Y node coordinates
    ''' passed in, not those stored on the element. Each point adds weight * Q0 * N * detJ *
    ''' Thickness into LoadVector(I,1). The results accumulate, so the caller zeroes the array.
    ''' </summary>
    Public Shared Sub BodyLoad1dof2D(ByVal ThisElement As ElementWrapper, _
                        ByRef LoadVector(,) As Double, ByVal Q0 As Double, _
                        ByVal Thickness As Double, ByVal X() As Double, _
                        ByVal Y() As Double)
        Dim gp As Integer, I As Integer
        Dim Wdetj As Double, J11 As Double, J12 As Double, _
            J21 As Double, J22 As Double, Detj As Double
        Dim Dshaped1(ThisElement.EType), Dshaped2(ThisElement.EType), Shape(ThisElement.EType) As Double
        'Note Q0 is a load per unit area (if 1D the load per unit length)
        For gp = 1 To ThisElement.NumberOfGaussianPoints(False)
            Wdetj = ThisElement.GaussWeight(gp, False) 'returns the product of the Gauss weights
            ThisElement.ShapeFunctionDerivatives(ThisElement.GP_R(gp, False), ThisElement.GP_S(gp, False), _
                0.0#, Dshaped1, Dshaped2)
            ThisElement.ShapeFunctions(ThisElement.GP_R(gp, False), ThisElement.GP_S(gp, False), 0.0#, Shape)
            ' When Inverted reports true for these coordinates, the shape values and both
            ' derivative arrays all go through InvertNodeValues. Treating all three the same keeps
            ' the Jacobian and the weighting consistent.
            If ThisElement.Inverted(X, Y) Then
                ThisElement.InvertNodeValues(Shape)
                ThisElement.InvertNodeValues(Dshaped1)
                ThisElement.InvertNodeValues(Dshaped2)
            End If
            J11 = 0.0#
            J21 = 0.0#
            J22 = 0.0#
            J12 = 0.0#
            ' J11 and J12 are d(X,Y)/dr, and J21 and J22 are d(X,Y)/ds. Their 2x2 determinant
            ' gives the area scale at the point.
            For I = 1 To ThisElement.EType
                J11 = J11 + Dshaped1(I) * X(I)
                J12 = J12 + Dshaped1(I) * Y(I)
                J21 = J21 + Dshaped2(I) * X(I)
                J22 = J22 + Dshaped2(I) * Y(I)
            Next I
            Detj = J11 * J22 - J12 * J21
            For I = 1 To ThisElement.EType
                LoadVector(I, 1) = LoadVector(I, 1) + Wdetj * Q0 * Shape(I) * Detj * Thickness
            Next I
        Next gp
    End Sub
    ''' <summary>
    ''' Splits the total load Q0 * area * Length3D among the nodes of a line element. For LINE2 each
    ''' end gets half, with node 1 using A and node 2 using A2: Q0=2, A=3, A2=1, len=4 gives
    ''' P(1,1)=12 and P(2,1)=4. The parameters are ByRef but are only read.
    ''' </summary>
    Public Shared Sub BodyLoad1dofLine(ByVal ThisElement As ElementWrapper, _
                ByRef A As Double, ByRef A2 As Double, ByRef Q0 As Double, _
                            ByRef P(,) As Double)
        Dim len As Double = ThisElement.Length3D

        If ThisElement.Shape = ShapeType.LINE2 Then
            P(1, 1) = Q0 * A * len * 0.5
            P(2, 1) = Q0 * A2 * len * 0.5
        Else
            'Calculate the load vector for ThisElement with the uniform load Q0 (constant per unit area)
            P(1, 1) = Q0 * A * len * 1.0# / 6.0#
            P(2, 1) = Q0 * A * len * 4.0# / 6.0#
            P(3, 1) = Q0 * A * len * 1.0# / 6.0#
        End If
    End Sub
    ''' <summary>
    ''' Computes the load for one element into P1, indexed 1..20 in row order, then sends each
    ''' node's value to the equation system for the given dof. The per-shape routines accumulate, so
    ''' P1 starts at zero.
    ''' </summary>
    Public Shared Sub Apply1DofBodyLoad(ByVal model As ModelData, ByVal equations As ISolvable, _
             ByVal dof As PointLoadType, _
            ByVal value As Double, ByVal elemId As Integer)
        Dim Thiselement As ElementWrapper = model.Element(elemId)
        Dim material As MaterialWrapper = Thiselement.Material
        Dim P1(20, 1) As Double
        Array.Clear(P1, 0, P1.Length)
        Select Case Thiselement.Shape
            Case ShapeType.LINE2, ShapeType.LINE3
                ' For DCCurrent3D with an Extensive material, the line branch is left with P1
                ' still zero. The loop below then applies zero loads to the element's nodes.
                If model.AnalysisType = ModelDataBase.AnalysisTypeType.DCCurrent3D And material.EMType = ElectromagneticPropertiesType.Extensive Then
                    Exit Select
                End If
                Dim endarea As Double = material.CalcArea1
                Dim endArea2 As Double = material.CalcArea2
                BodyLoad1dofLine(Thiselement, endarea, endArea2, value, P1)
            Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                ' Planar models use global X and Y directly. Only ElectroStatic2D and
                ' PotentialFlow2D take the first geometric material property as thickness; other
                ' 2D analyses use 1.
                If model.Is2D Then
                    Dim i As Integer, X(9) As Double, Y(9) As Double
                    For i = 1 To Thiselement.EType
                        X(i) = Thiselement.GetX(i)
                        Y(i) = Thiselement.GetY(i)
                    Next i
                    If model.AnalysisType = ModelDataBase.AnalysisTypeType.ElectroStatic2D Or _
                        model.AnalysisType = ModelDataBase.AnalysisTypeType.PotentialFlow2D Then
                        BodyLoad1dof2D(Thiselement, P1, value, material(MaterialProp.FirstGeometric), X, Y)
                    Else
                        BodyLoad1dof2D(Thiselement, P1, value, 1.0#, X, Y)
                    End If
                Else  'it is a shell element
                    ' Surface elements in a 3D model are projected onto the in-plane axes given by
                    ' columns 1 and 2 of the orientation matrix. Local x is the dot product of the
                    ' node position with column 1, and local y uses column 2. The 2D integration
                    ' then runs in that plane with the first geometric property as thickness.
                    Dim i As Integer, X(9) As Double, Y(9) As Double, temp(3, 3) As Double
                    OrientationTransformMatrixShell(Thiselement, temp)
                    For i = 1 To Thiselement.EType
                        X(i) = temp(1, 1) * Thiselement.GetX(i) + temp(2, 1) * Thiselement.GetY(i) + _
                                    temp(3, 1) * Thiselement.GetZ(i)
                        Y(i) = temp(1, 2) * Thiselement.GetX(i) + temp(2, 2) * Thiselement.GetY(i) + _
                                    temp(3, 2) * Thiselement.GetZ(i)
                    Next i
                    BodyLoad1dof2D(Thiselement, P1, value, material(MaterialProp.FirstGeometric), X, Y)
                End If

            Case ShapeType.TET4, ShapeType.TET10, ShapeType.PYR5, ShapeType.PYR13, ShapeType.WEDGE6, _
                ShapeType.WEDGE15, ShapeType.HEX8, ShapeType.HEX20
                BodyLoad1dof3D(Thiselement, value, P1)
            ' Any shape not listed throws, so no load is applied for it.
            Case Else
                Throw New System.Exception("E235534")
        End Select
        Dim i2 As Integer
        ' Thiselement(i2) is passed to ApplyLoad as the target of the per-node load, one call per
        ' node in 1..EType.
        For i2 = 1 To Thiselement.EType
            equations.ApplyLoad(Thiselement(i2), dof, P1(i2, 1), 1)
        Next i2
    End Sub
    ''' <summary>
    ''' Integrates a uniform pressure over a plate face and returns a 28-slot array holding three
    ''' slots per node. Only the third slot of each node receives load: node j goes to index 3j, so
    ''' node 2 fills p(6). The array is new on each call, so nothing carries over between calls.
    ''' </summary>
    Public Shared Function SH_MINDLINPlatePressure(ByVal ThisElement As ElementWrapper, _
                            ByRef elemID As Integer, ByVal x() As Double, _
                            ByVal y() As Double, ByVal pressure As Double) As Double()
        Dim p(27) As Double
        Dim djac, wdetj As Double, shape(9) As Double
        Dim jac(2, 2), invjac(2, 2) As Double
        Dim gr(9), gs(9), dndx(9), dndy(9) As Double
        Dim k, j, gp, index, U As Integer
        index = ThisElement.EType
        For gp = 1 To ThisElement.NumberOfGaussianPoints(False)
            ' The derivatives must be computed before SH_Jacobian, which reads gr and gs and
            ' returns djac. djac then scales the Gauss weight.
            ThisElement.ShapeFunctionDerivatives(ThisElement.GP_R(gp, False), ThisElement.GP_S(gp, False), 0.0#, _
                gr, gs)
            SH_Jacobian(gr, gs, djac, x, y, index, jac, invjac)
            ThisElement.ShapeFunctions(ThisElement.GP_R(gp, False), ThisElement.GP_S(gp, False), 0.0#, _
                shape)
            wdetj = djac * ThisElement.GaussWeight(gp, False)
            For j = 1 To index
                p((j - 1) * 3 + 3) = p((j - 1) * 3 + 3) + shape(j) * pressure * wdetj
            Next j
        Next gp
        Return p
    End Function

    ''' <summary>
    ''' Converts a normal pressure on one face into a load array of 121 slots (0..120), three per
    ''' node. Volume faces and point faces get the pressure along the normalized face normal, times
    ''' the face area, and LoadVectorGeneralForce spreads that total force. If no branch matches,
    ''' the zero array is returned.
    ''' </summary>
    Public Shared Function LoadVectorForcePerAreaLocal(ByVal Model As ModelData, ByVal elemId As Integer, _
                ByVal faceId As Integer, ByVal pNormal As Double) As Double()
        Dim Thiselement As ElementWrapper = Model.Element(elemId)
        Dim P As Double(), length As Double
        Dim normalX As Double, normalY As Double, normalZ As Double
        P = New Double(120) {}
        ' For flat elements in 3D, faces 5 and 6 use the shell pressure routine. Face 5 keeps the
        ' sign of pNormal and face 6 reverses it.
        If Model.Is3D And Thiselement.IsFlat And (faceId = 5 Or faceId = 6) Then
            Dim ploading As Double
            If faceId = 5 Then
                ploading = pNormal
            ElseIf faceId = 6 Then
                ploading = -pNormal
            End If
            P = SH_MINDLINShellPressureLoadVector(Model, Thiselement, elemId, ploading)
        ElseIf Model.Is3D AndAlso (Thiselement.IsVolume Or Thiselement.FaceShape(faceId) = _
                        FaceShapeType.Point) Then
            ' The face normal is normalized and then scaled by pNormal and by the face area. For
            ' example, normal (0,0,2), pNormal 10 and area 3 give a total force of (0,0,30).
            Model.FaceNormal(elemId, faceId, normalX, normalY, normalZ)
            length = Math.Sqrt(normalX ^ 2 + normalY ^ 2 + normalZ ^ 2)
            normalX /= length
            normalY /= length
            normalZ /= length
            normalX *= pNormal
            normalY *= pNormal
            normalZ *= pNormal
            'convert to general by multiplying by area
            Dim area As Double = Thiselement.AreaOfFace(faceId, False)
            P = LoadVectorGeneralForce(Thiselement, faceId, normalX * area, normalY * area, normalZ * area)
        ElseIf (Model.Is2D Or Model.IsAxisymmetric) AndAlso (Thiselement.IsFlat Or _
                        Thiselement.FaceShape(faceId) = FaceShapeType.Point) Then
            ' In 2D and axisymmetric models the third normal component is read into J and
            ' discarded. The area is taken with the axisymmetric flag, and the z force is zero.
            Dim J As Double
            Model.FaceNormal(elemId, faceId, normalX, normalY, J)
            length = Math.Sqrt(normalX ^ 2 + normalY ^ 2)
            normalX = pNormal * normalX / length
            normalY = pNormal * normalY / length
            Dim area As Double = Thiselement.AreaOfFace(faceId, Model.IsAxisymmetric)
            P = LoadVectorGeneralForce(Thiselement, faceId, normalX * area, normalY * area, 0.0#)
        End If
        Return P
    End Function

    ''' <summary>
    ''' Spreads a total face force (pX0, pY0, pZ0) over the face nodes using fixed fractions for
    ''' each face shape. Element node n uses slots 3n-2, 3n-1 and 3n, so node 2 fills 4, 5 and 6.
    ''' Slot 0 stays unused, and 121 slots fit element nodes up to 40. Faces of any other shape
    ''' return all zeros.
    ''' </summary>
    Public Shared Function LoadVectorGeneralForce(ByVal thisElement As ElementWrapper, ByVal faceID As Integer, _
                                    ByVal pX0 As Double, ByVal pY0 As Double, ByVal pZ0 As Double) As Double()
        Dim C(120) As Double, NCORNERS(3) As Integer, _
            M1 As Integer, M2 As Integer, M3 As Integer, M4 As Integer

        NCORNERS(0) = thisElement.FaceCornerNode(1, faceID)
        If thisElement.FaceShape(faceID) = FaceShapeType.Line2 Or _
                thisElement.FaceShape(faceID) = FaceShapeType.Line3 Then
            NCORNERS(1) = thisElement.FaceCornerNode(2, faceID)
            'if it is a 2D edge of a planar element
            If thisElement.FaceShape(faceID) = FaceShapeType.Line2 Then
                ' A two-node edge gives each end half of the force.
                C((NCORNERS(0) * 3) - 2) = C((NCORNERS(0) * 3) - 2) + pX0 / 2
                C((NCORNERS(0) * 3) - 1) = C((NCORNERS(0) * 3) - 1) + pY0 / 2
                C((NCORNERS(0) * 3) - 0) = C((NCORNERS(0) * 3) - 0) + pZ0 / 2
                C((NCORNERS(1) * 3) - 2) = C((NCORNERS(1) * 3) - 2) + pX0 / 2
                C((NCORNERS(1) * 3) - 1) = C((NCORNERS(1) * 3) - 1) + pY0 / 2
                C((NCORNERS(1) * 3) - 0) = C((NCORNERS(1) * 3) - 0) + pZ0 / 2
            ElseIf thisElement.FaceShape(faceID) = FaceShapeType.Line3 Then
                'it is a 3 midpoint element face
                M1 = thisElement.FaceMidsideNode(1, faceID)
                ' A three-node edge gives 1/6 to each corner and 2/3 to the midside node; these
                ' shares sum to 1.
                C((NCORNERS(0) * 3) - 2) = C((NCORNERS(0) * 3) - 2) + pX0 / 6
                C((NCORNERS(0) * 3) - 1) = C((NCORNERS(0) * 3) - 1) + pY0 / 6
                C((NCORNERS(0) * 3) - 0) = C((NCORNERS(0) * 3) - 0) + pZ0 / 6
                C((M1 * 3) - 2) = C((M1 * 3) - 2) + pX0 * 2 / 3
                C((M1 * 3) - 1) = C((M1 * 3) - 1) + pY0 * 2 / 3
                C((M1 * 3) - 0) = C((M1 * 3) - 0) + pZ0 * 2 / 3
                C((NCORNERS(1) * 3) - 2) = C((NCORNERS(1) * 3) - 2) + pX0 / 6
                C((NCORNERS(1) * 3) - 1) = C((NCORNERS(1) * 3) - 1) + pY0 / 6
                C((NCORNERS(1) * 3) - 0) = C((NCORNERS(1) * 3) - 0) + pZ0 / 6
            End If
        ElseIf thisElement.FaceShape(faceID) = FaceShapeType.Point Then
            ' A point face puts the whole force on its single node.
            C((NCORNERS(0) * 3) - 2) = C((NCORNERS(0) * 3) - 2) + pX0
            C((NCORNERS(0) * 3) - 1) = C((NCORNERS(0) * 3) - 1) + pY0
            C((NCORNERS(0) * 3) - 0) = C((NCORNERS(0) * 3) - 0) + pZ0
        Else
            NCORNERS(1) = thisElement.FaceCornerNode(2, faceID)
            NCORNERS(2) = thisElement.FaceCornerNode(3, faceID)
            If thisElement.FaceShape(faceID) = FaceShapeType.Tri3 Then
                'take off table for triangle three nodes
                C((NCORNERS(0) * 3) - 2) = C((NCORNERS(0) * 3) - 2) + pX0 / 3
                C((NCORNERS(0) * 3) - 1) = C((NCORNERS(0) * 3) - 1) + pY0 / 3
                C((NCORNERS(0) * 3) - 0) = C((NCORNERS(0) * 3) - 0) + pZ0 / 3
                C((NCORNERS(1) * 3) - 2) = C((NCORNERS(1) * 3) - 2) + pX0 / 3
                C((NCORNERS(1) * 3) - 1) = C((NCORNERS(1) * 3) - 1) + pY0 / 3
                C((NCORNERS(1) * 3) - 0) = C((NCORNERS(1) * 3) - 0) + pZ0 / 3
                C((NCORNERS(2) * 3) - 2) = C((NCORNERS(2) * 3) - 2) + pX0 / 3
                C((NCORNERS(2) * 3) - 1) = C((NCORNERS(2) * 3) - 1) + pY0 / 3
                C((NCORNERS(2) * 3) - 0) = C((NCORNERS(2) * 3) - 0) + pZ0 / 3
            End If
            ' For a Tri6 face the corners get nothing and each midside node gets a third.
            If thisElement.FaceShape(faceID) = FaceShapeType.Tri6 Then
                M1 = thisElement.FaceMidsideNode(1, faceID)
                M2 = thisElement.FaceMidsideNode(2, faceID)
                M3 = thisElement.FaceMidsideNode(3, faceID)
                C((M1 * 3) - 2) = C((M1 * 3) - 2) + pX0 / 3
                C((M1 * 3) - 1) = C((M1 * 3) - 1) + pY0 / 3
                C((M1 * 3) - 0) = C((M1 * 3) - 0) + pZ0 / 3
                C((M2 * 3) - 2) = C((M2 * 3) - 2) + pX0 / 3
                C((M2 * 3) - 1) = C((M2 * 3) - 1) + pY0 / 3
                C((M2 * 3) - 0) = C((M2 * 3) - 0) + pZ0 / 3
                C((M3 * 3) - 2) = C((M3 * 3) - 2) + pX0 / 3
                C((M3 * 3) - 1) = C((M3 * 3) - 1) + pY0 / 3
                C((M3 * 3) - 0) = C((M3 * 3) - 0) + pZ0 / 3
            End If
            If thisElement.FaceShape(faceID) = FaceShapeType.Quad4 Then
                'load vector equivalent
                NCORNERS(3) = thisElement.FaceCornerNode(4, faceID)
                ' A Quad4 face gives a quarter of the force to each corner.
                C((NCORNERS(0) * 3) - 2) = C((NCORNERS(0) * 3) - 2) + pX0 / 4
                C((NCORNERS(0) * 3) - 1) = C((NCORNERS(0) * 3) - 1) + pY0 / 4
                C((NCORNERS(0) * 3)) = C((NCORNERS(0) * 3)) + pZ0 / 4
                C((NCORNERS(1) * 3) - 2) = C((NCORNERS(1) * 3) - 2) + pX0 / 4
                C((NCORNERS(1) * 3) - 1) = C((NCORNERS(1) * 3) - 1) + pY0 / 4
                C((NCORNERS(1) * 3)) = C((NCORNERS(1) * 3)) + pZ0 / 4
                C((NCORNERS(2) * 3) - 2) = C((NCORNERS(2) * 3) - 2) + pX0 / 4
                C((NCORNERS(2) * 3) - 1) = C((NCORNERS(2) * 3) - 1) + pY0 / 4
                C((NCORNERS(2) * 3)) = C((NCORNERS(2) * 3)) + pZ0 / 4
                C((NCORNERS(3) * 3) - 2) = C((NCORNERS(3) * 3) - 2) + pX0 / 4
                C((NCORNERS(3) * 3) - 1) = C((NCORNERS(3) * 3) - 1) + pY0 / 4
                C((NCORNERS(3) * 3)) = C((NCORNERS(3) * 3)) + pZ0 / 4
            End If
            If thisElement.FaceShape(faceID) = FaceShapeType.Quad8 Then
                NCORNERS(3) = thisElement.FaceCornerNode(4, faceID)
                M1 = thisElement.FaceMidsideNode(1, faceID)
                M2 = thisElement.FaceMidsideNode(2, faceID)
                M3 = thisElement.FaceMidsideNode(3, faceID)
                M4 = thisElement.FaceMidsideNode(4, faceID)
                ' A Quad8 face takes 1/12 away from each corner and adds 1/3 to each midside node.
                ' The net sum is -4/12 + 4/3 = 1, so the total force is kept.
                C((NCORNERS(0) * 3) - 2) = C((NCORNERS(0) * 3) - 2) - pX0 / 12
                C((NCORNERS(0) * 3) - 1) = C((NCORNERS(0) * 3) - 1) - pY0 / 12
                C((NCORNERS(0) * 3) - 0) = C((NCORNERS(0) * 3) - 0) - pZ0 / 12
                C((NCORNERS(1) * 3) - 2) = C((NCORNERS(1) * 3) - 2) - pX0 / 12
                C((NCORNERS(1) * 3) - 1) = C((NCORNERS(1) * 3) - 1) - pY0 / 12
                C((NCORNERS(1) * 3) - 0) = C((NCORNERS(1) * 3) - 0) - pZ0 / 12
                C((NCORNERS(2) * 3) - 2) = C((NCORNERS(2) * 3) - 2) - pX0 / 12
                C((NCORNERS(2) * 3) - 1) = C((NCORNERS(2) * 3) - 1) - pY0 / 12
                C((NCORNERS(2) * 3) - 0) = C((NCORNERS(2) * 3) - 0) - pZ0 / 12
                C((NCORNERS(3) * 3) - 2) = C((NCORNERS(3) * 3) - 2) - pX0 / 12
                C((NCORNERS(3) * 3) - 1) = C((NCORNERS(3) * 3) - 1) - pY0 / 12
                C((NCORNERS(3) * 3) - 0) = C((NCORNERS(3) * 3) - 0) - pZ0 / 12
                C((M1 * 3) - 2) = C((M1 * 3) - 2) + pX0 / 3
                C((M1 * 3) - 1) = C((M1 * 3) - 1) + pY0 / 3
                C((M1 * 3) - 0) = C((M1 * 3) - 0) + pZ0 / 3
                C((M2 * 3) - 2) = C((M2 * 3) - 2) + pX0 / 3
                C((M2 * 3) - 1) = C((M2 * 3) - 1) + pY0 / 3
                C((M2 * 3) - 0) = C((M2 * 3) - 0) + pZ0 / 3
                C((M3 * 3) - 2) = C((M3 * 3) - 2) + pX0 / 3
                C((M3 * 3) - 1) = C((M3 * 3) - 1) + pY0 / 3
                C((M3 * 3) - 0) = C((M3 * 3) - 0) + pZ0 / 3
                C((M4 * 3) - 2) = C((M4 * 3) - 2) + pX0 / 3
                C((M4 * 3) - 1) = C((M4 * 3) - 1) + pY0 / 3
                C((M4 * 3) - 0) = C((M4 * 3) - 0) + pZ0 / 3
            End If
        End If
        Return C
    End Function


    ''' <summary>
    ''' Adds the c0 matrix for one element face to the equations, then applies the c1 loads per
    ''' node. Aload has slots 0..20 and is filled by element node number.
    ''' </summary>
    Public Shared Sub ApplyRobinBoundary(ByVal model As ModelData, ByVal equations As ISolvable, _
                    ByVal dof As PointLoadType, ByVal thisElement As ElementWrapper, _
                    ByVal material As MaterialWrapper, ByVal c0 As Double, _
                    ByVal c1 As Double, ByVal faceId As Integer)
        Dim Aload(20) As Double
        Dim temp As ElementMatrix
        Dim Density As Double
        ' MagnetoStatic2D uses a thickness of 1; every other analysis uses the first geometric
        ' material property.
        If model.AnalysisType = ModelDataBase.AnalysisTypeType.MagnetoStatic2D Then
            Density = 1.0
        Else
            Density = material(MaterialProp.FirstGeometric)
        End If
        temp = RobinBoundaryGeneral(thisElement, faceId, _
                        Aload, _
                        Density, _
                        material.CalcArea1, material.CalcArea2, material.CalcPerimeter1, _
                        material.CalcPerimeter2, c0, c1, model.Is2D)
        equations.ApplyStiffnessMatrix(temp)
        Dim i As Integer
        For i = 1 To thisElement.EType
            equations.ApplyLoad(thisElement(i), dof, Aload(i), 1)
        Next i

    End Sub
    ''' <summary>
    ''' Chooses how to integrate the boundary terms from the element and face shape. The c0 term
    ''' becomes an ElementMatrix and -c1 becomes entries of P, indexed by element node; entries of P
    ''' outside the face are left as they were. AreaOutput returns the integrated size of the face.
    ''' </summary>
    Public Shared Function RobinBoundaryGeneral(ByVal Thiselement As ElementWrapper, ByVal FaceID As Integer, _
                      ByRef P() As Double, ByVal Thickness As Double, ByVal endArea1 As Double, _
                      ByVal endArea2 As Double, ByVal perimeter1 As Double, _
                      ByVal perimeter2 As Double, ByVal c0 As Double, _
                      ByVal c1 As Double, _
                      ByVal is2D As Boolean, Optional ByRef AreaOutput As Double = 0.0#) _
                      As ElementMatrix
        'P is the load vector for the element (can be produced by RobinBoundaryGeneral)
        'KU =P is the system of equations with the robin boundary conditions applied
        If Thiselement.Shape = ShapeType.LINE2 Then
            Dim dx, dy, dz As Double, length As Double
            Dim sM1Line2 As ElementMatrix
            sM1Line2 = New ElementMatrix(Thiselement.EType, 1, Thiselement.Links, False)
            Select Case FaceID    '1 (flat),2 (end1 area),3 (end 2area)
                Case 1    'perimeter of the line
                    dx = Thiselement.GetX(2) - Thiselement.GetX(1)
                    dy = Thiselement.GetY(2) - Thiselement.GetY(1)
                    dz = Thiselement.GetZ(2) - Thiselement.GetZ(1)
                    length = Math.Sqrt(dx ^ 2 + dy ^ 2 + dz ^ 2)
                    sM1Line2(1, 1) = ((3.0# * perimeter1 + perimeter2) * c0 * length / 12)
                    sM1Line2(1, 2) = ((perimeter1 + perimeter2) * c0 * length / 12)
                    sM1Line2(2, 1) = ((perimeter1 + perimeter2) * c0 * length / 12)
                    sM1Line2(2, 2) = ((perimeter1 + 3 * perimeter2) * c0 * length / 12)

                    ' The load is -c1 times the integral of N_i times the perimeter, which gives
                    ' (2p1+p2)L/6 at node 1. AreaOutput is the lateral area found from the average
                    ' perimeter.
                    P(1) = -c1 * (2.0# * perimeter1 + perimeter2) * length / 6.0#
                    P(2) = -c1 * (perimeter1 + 2.0# * perimeter2) * length / 6.0#
                    AreaOutput = (length * (perimeter1 + perimeter2) / 2.0#)
                Case 2    'end 1 area
                    ' End faces 2 and 3 act only on their own node, weighted by the end area. Any
                    ' other FaceID leaves the matrix zero and P unchanged.
                    sM1Line2(1, 1) = c0 * (endArea1)
                    P(1) = -(endArea1) * c1
                    AreaOutput = (endArea1)
                Case 3    'end 2 area
                    sM1Line2(2, 2) = c0 * (endArea2)
                    P(2) = -(endArea2) * c1
                    AreaOutput = (endArea2)
            End Select
            Return sM1Line2
        ElseIf Thiselement.FaceShape(FaceID) = FaceShapeType.Point Then
            Dim sM1Point As ElementMatrix
            sM1Point = New ElementMatrix(Thiselement.EType, 1, Thiselement.Links, False)
            ' A point face places c0*endArea1 on the diagonal of its one node and -c1*endArea1 in
            ' P for that node.
            sM1Point(Thiselement.FaceAnyNode(1, FaceID), Thiselement.FaceAnyNode(1, FaceID)) = c0 * (endArea1)
            P(Thiselement.FaceAnyNode(1, FaceID)) = -(endArea1) * c1
            AreaOutput = (endArea1)
            Return sM1Point

        ElseIf Thiselement.FaceShape(FaceID) = FaceShapeType.Line2 Or Thiselement.FaceShape(FaceID) = _
                            FaceShapeType.Line3 Then
            Return RobinBoundaryEdge(Thiselement, FaceID, P, Thickness, perimeter1, _
                c0, c1, is2D, AreaOutput)
        Else    'surface element:
            Return RobinBoundarySurface(Thiselement, FaceID, P, c0, c1, is2D, AreaOutput)
        End If

    End Function
    ''' <summary>
    ''' Integrates the c0 and c1 terms along one edge with 2- or 3-point Gauss rules. The edge nodes
    ''' are gathered in face order; the results are then scattered into element-node positions.
    ''' Edges that are not Line2 or Line3 leave nGp at 0, so the matrix, the P entries and
    ''' AreaOutput all come out zero.
    ''' </summary>
    Private Shared Function RobinBoundaryEdge(ByVal Thiselement As ElementWrapper, ByVal FaceID As Integer, _
                ByRef P() As Double, ByVal Thickness As Double, ByVal perimeter As Double, _
                ByVal c0 As Double, ByVal c1 As Double, ByVal is2D As Boolean, _
                Optional ByRef AreaOutput As Double = 0.0#) As ElementMatrix

        '2. Case a 2D element    (maybe a 3D shell element???)
        Dim ags(9) As Double, ShapeFaceID As ShapeType
        Dim gr(9), gs(9), waga(9) As Double
        Dim sM1Itself(Thiselement.EType, Thiselement.EType), Aload(Thiselement.EType) _
                As Double
        Dim SM1quad(Thiselement.EType, Thiselement.EType) As Double

        Dim j1 As Integer, nFaceNodes As Integer, _
            jw As Integer, dnds(9) As Double

        Dim j2, j3, i2 As Integer, I As Integer, _
                          n() As Integer, wg(9) As Double, _
                          nGp As Integer, dX As Double, dY As Double, dZ As Double, _
                          jacobianfactor As Double
        Dim faceX(9), faceY(9), faceZ(9) As Double

        ' n maps face node j1 to its element node number. The face coordinates come from that
        ' mapping, and in 2D z is forced to zero.
        nFaceNodes = Thiselement.NumFaceNodes(FaceID)
        ReDim n(nFaceNodes)
        For j1 = 1 To nFaceNodes
            n(j1) = Thiselement.FaceAnyNode(j1, FaceID)
            faceX(j1) = Thiselement.GetX(n(j1))
            faceY(j1) = Thiselement.GetY(n(j1))
            If Not is2D Then
                faceZ(j1) = Thiselement.GetZ(n(j1))
            Else
                faceZ(j1) = 0.0#
            End If
        Next j1

        ' For LINE3 elements the edge integral is weighted by the perimeter instead of the
        ' thickness.
        If Thiselement.Shape = ShapeType.LINE3 Then
            Thickness = perimeter
        End If
        'Find the gauss points and weights required for the surface integral
        Select Case Thiselement.FaceShape(FaceID)
            Case FaceShapeType.Line2
                ShapeFaceID = ShapeType.LINE2
                nGp = 2
                ' The Gauss points and weights map from [-1,1] onto [0,1], so the weights sum to
                ' 1. Line2 uses 0.5 ± 0.5/sqrt(3) with weights 1/2; Line3 uses the 3-point rule
                ' with weights 5/18, 8/18 and 5/18. The face shape functions are evaluated at
                ' these parameters.
                waga(1) = 0.5 - 0.5 / Math.Sqrt(3.0#)
                waga(2) = 0.5 + 0.5 / Math.Sqrt(3.0#)
                wg(1) = 0.5
                wg(2) = 0.5
            Case FaceShapeType.Line3
                ShapeFaceID = ShapeType.LINE3
                nGp = 3
                waga(1) = 0.112701665379258
                waga(2) = 0.5
                waga(3) = 0.887298334620741
                wg(1) = 0.277777777777778
                wg(2) = 0.444444444444444
                wg(3) = wg(1)
        End Select
        AreaOutput = 0.0#
        For jw = 1 To nGp
            Thiselement.ShapeFunctions(waga(jw), 0.0#, 0.0#, ags, ShapeFaceID)
            Thiselement.ShapeFunctionDerivatives(waga(jw), 0.0#, 0.0#, dnds, Nothing, _
                            Nothing, ShapeFaceID)
            dX = 0.0#
            dY = 0.0#
            dZ = 0.0#
            For j2 = 1 To nFaceNodes
                dX = dX + faceX(j2) * dnds(j2)
                dY = dY + faceY(j2) * dnds(j2)
                dZ = dZ + faceZ(j2) * dnds(j2)
            Next
            ' The weight times the length of the tangent d(x,y,z)/ds gives the arc length for each
            ' point. Summing it times Thickness gives AreaOutput, for example length times
            ' thickness on a straight edge.
            jacobianfactor = wg(jw) * Math.Sqrt(dX ^ 2 + dY ^ 2 + dZ ^ 2)
            AreaOutput = AreaOutput + jacobianfactor * Thickness
            For j2 = 1 To nFaceNodes
                Aload(j2) = Aload(j2) + jacobianfactor * ags(j2) * (-c1) * Thickness
                For j3 = 1 To nFaceNodes
                    sM1Itself(j2, j3) = sM1Itself(j2, j3) + jacobianfactor * ags(j2) _
                                            * ags(j3) * c0 * Thickness
                Next j3
            Next j2
        Next jw

        ' P is assigned rather than added at the edge nodes, so earlier values at those nodes are
        ' replaced.
        For j2 = 1 To nFaceNodes
            P(n(j2)) = Aload(j2)
        Next j2
        For j2 = 1 To nFaceNodes
            For j3 = 1 To nFaceNodes
                SM1quad(n(j2), n(j3)) = SM1quad(n(j2), n(j3)) + sM1Itself(j2, j3)
            Next j3
        Next j2
        ' The matrix is built from SM1quad, which is indexed by element node. Rows and columns for
        ' nodes off the edge stay zero.
        Dim tempEM As New ElementMatrix(Thiselement.EType, 1, Thiselement.Links, False)

        For i2 = 1 To Thiselement.EType
            For I = 1 To Thiselement.EType
                tempEM(i2, I) = SM1quad(i2, I)
            Next I
        Next i2
        Return tempEM
    End Function

End Class
