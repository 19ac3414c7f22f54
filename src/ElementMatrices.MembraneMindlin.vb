Partial Class ElementMatrices

#Region "Membrane (plane stress, plane strain, axisymmetric)"

    ''' <summary>
    ''' Stiffness of a 2D solid element with two dofs (u, v) per node. The theory follows the stress
    ''' recovery: axisymmetric when isAxi, otherwise plane strain when LastGeometric is 1 and plane
    ''' stress when it is not. Plane elements are integrated over the thickness FirstGeometric,
    ''' axisymmetric ones over one radian (weight r), because ApplyLoad divides axisymmetric loads by
    ''' 2π. dynamic and eigenvalue only name the calling analysis; the elastic stiffness is the same.
    ''' </summary>
    Private Shared Function StiffnessMembrane(ByVal thisElement As ElementWrapper, ByVal dynamic As Boolean, ByVal material As MaterialWrapper, ByVal isAxi As Boolean, ByVal eigenvalue As Boolean) As ElementMatrix
        Dim nNodes As Integer = thisElement.EType
        Dim theoryType As Integer
        If isAxi Then
            theoryType = 0
        ElseIf material(MaterialProp.LastGeometric) = 1.0# Then
            theoryType = 1
        Else
            theoryType = 2
        End If
        Dim D(,) As Double = MembraneElasticity(material, theoryType)
        Dim KM(2 * nNodes, 2 * nNodes), B(4, 2 * nNodes), XD(2, nNodes) As Double
        Dim F(nNodes), DNDR(nNodes), DNDS(nNodes) As Double
        Dim DET, RADIUS, GR, GS, W As Double

        For i As Integer = 1 To nNodes
            XD(1, i) = thisElement.GetX(i)
            XD(2, i) = thisElement.GetY(i)
        Next
        For gp As Integer = 1 To thisElement.NumberOfGaussianPoints()
            GR = thisElement.GP_R(gp)
            GS = thisElement.GP_S(gp)
            thisElement.ShapeFunctions(GR, GS, 0.0#, F)
            thisElement.ShapeFunctionDerivatives(GR, GS, 0.0#, DNDR, DNDS)
            Call STDM2D(F, DNDR, DNDS, XD, B, DET, RADIUS, theoryType, nNodes)
            ' |det J| makes the weight independent of the node winding.
            If isAxi Then
                W = thisElement.GaussWeight(gp) * Math.Abs(DET) * RADIUS
            Else
                W = thisElement.GaussWeight(gp) * Math.Abs(DET) * material(MaterialProp.FirstGeometric)
            End If
            AddBtDB(KM, B, D, 4, 2 * nNodes, W)
        Next

        Dim ESM As New ElementMatrix(nNodes, 2, thisElement.Links, True)
        For i As Integer = 1 To 2 * nNodes
            For j As Integer = i To 2 * nNodes
                ESM(i, j) = KM(i, j)
            Next
        Next
        Return ESM
    End Function

    ''' <summary>
    ''' 4x4 elastic matrix in the strain order xx, yy, xy (engineering), zz (hoop). theoryType 0
    ''' (axisymmetric) and 1 (plane strain) take the solid matrix of the material; for plane strain
    ''' row 4 is the out-of-plane stress. theoryType 2 (plane stress) takes the shell membrane
    ''' stiffness, or the pQ entries of an anisotropic plate as the Gauss point stresses do, and
    ''' leaves row and column 4 zero.
    ''' </summary>
    Private Shared Function MembraneElasticity(ByVal material As MaterialWrapper, ByVal theoryType As Integer) As Double(,)
        Dim D(4, 4) As Double
        If theoryType = 2 Then
            If material.MechanicalType = MechanicalPropertiesType.AnisotropicPlate Then
                D(1, 1) = material(MaterialProp.pQ11)
                D(1, 2) = material(MaterialProp.pQ12)
                D(1, 3) = material(MaterialProp.pQ13)
                D(2, 2) = material(MaterialProp.pQ22)
                D(2, 3) = material(MaterialProp.pQ23)
                D(3, 3) = material(MaterialProp.pQ33)
                D(2, 1) = D(1, 2)
                D(3, 1) = D(1, 3)
                D(3, 2) = D(2, 3)
            Else
                ' Membrane rows and columns 1, 2 and 6 are xx, yy and xy, as in SH_MEMB.
                Dim Q As PlateAndShellStiffness = material.ShellStiffness()
                Dim map() As Integer = {0, 1, 2, 6}
                For i As Integer = 1 To 3
                    For j As Integer = 1 To 3
                        D(i, j) = Q.Membrane(map(i), map(j))
                    Next
                Next
            End If
        Else
            ' ElasticityMatrix is ordered xx, yy, zz, xy, yz, zx.
            Dim C(,) As Double = material.ElasticityMatrix()
            Dim map() As Integer = {0, 1, 2, 4, 3}
            For i As Integer = 1 To 4
                For j As Integer = 1 To 4
                    D(i, j) = C(map(i), map(j))
                Next
            Next
        End If
        Return D
    End Function

    ''' <summary>
    ''' Strain-displacement matrix of a 2D element at one point. F, DNDP and DNDQ are the shape
    ''' functions and their R and S derivatives, XD(1, i) and XD(2, i) the x and y of node i. B gets
    ''' the rows xx, yy, xy (engineering shear) over the columns u1, v1, u2, v2 ..., and for ICASE 0
    ''' (axisymmetric) the hoop strain u/r in row 4; ICASE 1 (plane strain) and 2 (plane stress)
    ''' leave row 4 alone. Only the non-zero entries are written. DETJ returns the Jacobian
    ''' determinant and RADIUS the interpolated x of the point.
    ''' </summary>
    Public Shared Sub STDM2D(ByVal F() As Double, ByVal DNDP() As Double, ByVal DNDQ() As Double, ByVal XD(,) As Double, ByVal B(,) As Double, ByRef DETJ As Double, ByRef RADIUS As Double, ByVal ICASE As Integer, ByVal NNODE As Integer)
        Dim J11, J12, J21, J22, DNDX, DNDY As Double
        RADIUS = 0.0#
        For i As Integer = 1 To NNODE
            J11 += DNDP(i) * XD(1, i)
            J12 += DNDP(i) * XD(2, i)
            J21 += DNDQ(i) * XD(1, i)
            J22 += DNDQ(i) * XD(2, i)
            RADIUS += F(i) * XD(1, i)
        Next
        DETJ = J11 * J22 - J12 * J21
        For i As Integer = 1 To NNODE
            DNDX = (J22 * DNDP(i) - J12 * DNDQ(i)) / DETJ
            DNDY = (J11 * DNDQ(i) - J21 * DNDP(i)) / DETJ
            B(1, 2 * i - 1) = DNDX
            B(2, 2 * i) = DNDY
            B(3, 2 * i - 1) = DNDY
            B(3, 2 * i) = DNDX
            If ICASE = 0 Then
                ' At a point on the axis u/r tends to du/dr.
                If RADIUS = 0.0# Then
                    B(4, 2 * i - 1) = DNDX
                Else
                    B(4, 2 * i - 1) = F(i) / RADIUS
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Nodal stresses of a 2D element from the displacements displ (u, v per node) into
    ''' STRESS(row, node). theoryType is 0 axisymmetric, 1 plane strain, 2 plane stress. Rows 1 to 3
    ''' are xx, yy, xy and row 4 zz (the hoop stress when axisymmetric). Row 5 is the principal
    ''' angle for axisymmetric elements and Tresca otherwise, row 6 von Mises, rows 7 and 8 the
    ''' in-plane principal stresses. The free thermal strain uses the element's mean deltaT
    ''' (Nothing for none) and the alphas; it is subtracted before multiplying by the elastic
    ''' matrix, so the stress matches the prestress of the thermal load vector.
    ''' </summary>
    Public Shared Sub StressMembrane(ByVal Model As ModelData, ByVal thisElement As ElementWrapper, ByVal elemId As Integer, ByVal theoryType As Integer, ByVal Young As Double, ByVal Poisson As Double, _
                                     ByVal alphaX As Double, ByVal alphaY As Double, ByVal alphaZ As Double, ByVal displ() As Double, ByVal STRESS(,) As Double, ByVal X() As Double, ByVal Y() As Double, _
                                     ByVal material As MaterialWrapper, ByVal analysisType As ModelDataBase.AnalysisTypeType, ByVal deltaT() As Double)
        Dim nNodes As Integer = thisElement.EType
        Dim D(,) As Double = MembraneElasticity(material, theoryType)
        Dim B(4, 2 * nNodes), XD(2, nNodes) As Double
        Dim F(nNodes), DNDR(nNodes), DNDS(nNodes) As Double
        Dim THERMAL(4), STRAIN(4), SIG(4) As Double
        Dim DET, RADIUS, meanT, centre, radiusMohr As Double

        For i As Integer = 1 To nNodes
            XD(1, i) = X(i)
            XD(2, i) = Y(i)
            If deltaT IsNot Nothing Then meanT += deltaT(i) / nNodes
        Next
        THERMAL(1) = alphaX * meanT
        THERMAL(2) = alphaY * meanT
        THERMAL(4) = alphaZ * meanT

        ' Evaluated at each node's own natural coordinates, as the other nodal stress routines do.
        For K As Integer = 1 To nNodes
            thisElement.ShapeFunctions(thisElement.Node_R(K), thisElement.Node_S(K), 0.0#, F)
            thisElement.ShapeFunctionDerivatives(thisElement.Node_R(K), thisElement.Node_S(K), 0.0#, DNDR, DNDS)
            Call STDM2D(F, DNDR, DNDS, XD, B, DET, RADIUS, theoryType, nNodes)
            ' Row 4 of B is zero for plane elements, so plane strain keeps zz = 0 minus the thermal
            ' part.
            For i As Integer = 1 To 4
                STRAIN(i) = -THERMAL(i)
                For j As Integer = 1 To 2 * nNodes
                    STRAIN(i) += B(i, j) * displ(j)
                Next
            Next
            For i As Integer = 1 To 4
                SIG(i) = 0.0#
                For j As Integer = 1 To 4
                    SIG(i) += D(i, j) * STRAIN(j)
                Next
                STRESS(i, K) = SIG(i)
            Next
            If theoryType = 0 Then
                Call StressAxi(SIG(1), SIG(2), SIG(3), SIG(4), STRESS(5, K), STRESS(6, K), STRESS(7, K), STRESS(8, K))
            Else
                centre = 0.5 * (SIG(1) + SIG(2))
                radiusMohr = Math.Sqrt((0.5 * (SIG(1) - SIG(2))) ^ 2 + SIG(3) ^ 2)
                STRESS(7, K) = centre + radiusMohr
                STRESS(8, K) = centre - radiusMohr
                ' Tresca is the largest difference of the principal stresses, the third being 0.
                STRESS(5, K) = Math.Max(2 * radiusMohr, Math.Max(Math.Abs(STRESS(7, K)), Math.Abs(STRESS(8, K))))
                STRESS(6, K) = Math.Sqrt(SIG(1) ^ 2 + SIG(2) ^ 2 - SIG(1) * SIG(2) + 3 * SIG(3) ^ 2)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Derived values of an axisymmetric stress state SR (radial), SZ (axial), SRZ (shear) and SH
    ''' (hoop): the angle in degrees from the radial axis to the first principal direction in the
    ''' r-z plane, von Mises including the hoop stress, and the two principal stresses in the r-z
    ''' plane. For example SR = 100, SZ = 20, SRZ = 30 give 110 and 10.
    ''' </summary>
    Public Shared Sub StressAxi(ByVal SR As Double, ByVal SZ As Double, ByVal SRZ As Double, ByVal SH As Double, ByRef ANGLE As Double, ByRef VONMISES As Double, ByRef PRINCIPAL1 As Double, ByRef PRINCIPAL2 As Double)
        Dim centre As Double = 0.5 * (SR + SZ)
        Dim radiusMohr As Double = Math.Sqrt((0.5 * (SR - SZ)) ^ 2 + SRZ ^ 2)
        PRINCIPAL1 = centre + radiusMohr
        PRINCIPAL2 = centre - radiusMohr
        ANGLE = 0.5 * Math.Atan2(2 * SRZ, SR - SZ) * 180.0# / Math.PI
        VONMISES = Math.Sqrt(SR ^ 2 + SZ ^ 2 + SH ^ 2 - SR * SZ - SZ * SH - SH * SR + 3 * SRZ ^ 2)
    End Sub

#End Region

#Region "Generic element integrals"

    ''' <summary>
    ''' Returns the integral of Bᵀ·D·B over the element, (dofsPerNode·EType) square. With one dof per
    ''' node B holds the nDim gradient rows; with three (nStrains 6) it holds the solid strains xx,
    ''' yy, zz, xy, yz, zx with engineering shear, the order of ElasticityMatrix. nDim 2 integrates
    ''' over the area from X and Y times thickness, nDim 3 over the volume from X, Y and Z.
    ''' </summary>
    Private Shared Function GenericMatrix(ByVal ThisElement As ElementWrapper, ByVal D As LittleMatrix, ByVal dofsPerNode As Integer, ByVal nStrains As Integer, ByVal reducedIntegration As Boolean, _
                                          ByVal thickness As Double, ByVal nDim As Integer, ByVal X() As Double, ByVal Y() As Double, ByVal Z() As Double) As LittleMatrix
        Dim nNodes As Integer = ThisElement.EType
        Dim nCols As Integer = dofsPerNode * nNodes
        Dim KM(nCols, nCols), B(nStrains, nCols), DM(nStrains, nStrains) As Double
        Dim DN(3, nNodes), DNDR(nNodes), DNDS(nNodes), DNDT(nNodes) As Double
        Dim JAC(3, 3), JINV(3, 3) As Double
        Dim GR, GS, DET, W As Double
        Dim c As Integer

        For i As Integer = 1 To nStrains
            For j As Integer = 1 To nStrains
                DM(i, j) = D(i, j)
            Next
        Next
        For gp As Integer = 1 To ThisElement.NumberOfGaussianPoints(reducedIntegration)
            GR = ThisElement.GP_R(gp, reducedIntegration)
            GS = ThisElement.GP_S(gp, reducedIntegration)
            If nDim = 2 Then
                ThisElement.ShapeFunctionDerivatives(GR, GS, 0.0#, DNDR, DNDS)
                Call SH_Jacobian(DNDR, DNDS, DET, X, Y, nNodes, JINV, JAC)
                Call SH_MatrixMultiplyJinvD(DN, DNDR, DNDS, nNodes, JINV)
                W = ThisElement.GaussWeight(gp, reducedIntegration) * Math.Abs(DET) * thickness
            Else
                ThisElement.ShapeFunctionDerivatives(GR, GS, ThisElement.GP_T(gp), DNDR, DNDS, DNDT)
                DET = Jacobian3D(DNDR, DNDS, DNDT, X, Y, Z, nNodes, JINV)
                For i As Integer = 1 To nNodes
                    For idim As Integer = 1 To 3
                        DN(idim, i) = JINV(idim, 1) * DNDR(i) + JINV(idim, 2) * DNDS(i) + JINV(idim, 3) * DNDT(i)
                    Next
                Next
                W = ThisElement.GaussWeight(gp, reducedIntegration) * Math.Abs(DET)
            End If
            For i As Integer = 1 To nNodes
                If dofsPerNode = 1 Then
                    For idim As Integer = 1 To nDim
                        B(idim, i) = DN(idim, i)
                    Next
                Else
                    c = 3 * (i - 1)
                    B(1, c + 1) = DN(1, i)
                    B(2, c + 2) = DN(2, i)
                    B(3, c + 3) = DN(3, i)
                    B(4, c + 1) = DN(2, i)
                    B(4, c + 2) = DN(1, i)
                    B(5, c + 2) = DN(3, i)
                    B(5, c + 3) = DN(2, i)
                    B(6, c + 1) = DN(3, i)
                    B(6, c + 3) = DN(1, i)
                End If
            Next
            AddBtDB(KM, B, DM, nStrains, nCols, W)
        Next

        Dim result As New LittleMatrix(nCols, nCols)
        For i As Integer = 1 To nCols
            For j As Integer = 1 To nCols
                result(i, j) = KM(i, j)
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Consistent nodal forces of a solid element under its own weight (gravity True, the model's
    ''' gravity per unit mass) or under the centrifugal force (gravity False): density·ω² times the
    ''' distance from the rotation axis through the origin, the component along CentrifugalAxis (1 =
    ''' x, 2 = y, 3 = z) being 0. Three entries per node, node n at 3n-2 to 3n.
    ''' </summary>
    Private Shared Function GravityCentrifugalLoadVectorSolid(ByVal model As ModelData, ByVal ThisElement As ElementWrapper, ByVal density As Double, ByVal gravity As Boolean) As Double()
        Dim PL(60) As Double
        Dim nNodes As Integer = ThisElement.EType
        Dim X() As Double = ThisElement.GetAllX()
        Dim Y() As Double = ThisElement.GetAllY()
        Dim Z() As Double = ThisElement.GetAllZ()
        Dim F(nNodes), DNDR(nNodes), DNDS(nNodes), DNDT(nNodes), JINV(3, 3) As Double
        Dim GR, GS, GT, W, BX, BY, BZ As Double

        For gp As Integer = 1 To ThisElement.NumberOfGaussianPoints()
            GR = ThisElement.GP_R(gp)
            GS = ThisElement.GP_S(gp)
            GT = ThisElement.GP_T(gp)
            ThisElement.ShapeFunctions(GR, GS, GT, F)
            ThisElement.ShapeFunctionDerivatives(GR, GS, GT, DNDR, DNDS, DNDT)
            W = ThisElement.GaussWeight(gp) * Math.Abs(Jacobian3D(DNDR, DNDS, DNDT, X, Y, Z, nNodes, JINV)) * density
            If gravity Then
                BX = model.GPS_gravX
                BY = model.GPS_gravY
                BZ = model.GPS_gravZ
            Else
                BX = 0.0#
                BY = 0.0#
                BZ = 0.0#
                For i As Integer = 1 To nNodes
                    BX += F(i) * X(i) * model.AngularVelocity ^ 2
                    BY += F(i) * Y(i) * model.AngularVelocity ^ 2
                    BZ += F(i) * Z(i) * model.AngularVelocity ^ 2
                Next
                Select Case model.CentrifugalAxis
                    Case 1 : BX = 0.0#
                    Case 2 : BY = 0.0#
                    Case 3 : BZ = 0.0#
                End Select
            End If
            For i As Integer = 1 To nNodes
                PL(3 * i - 2) += F(i) * W * BX
                PL(3 * i - 1) += F(i) * W * BY
                PL(3 * i) += F(i) * W * BZ
            Next
        Next
        Return PL
    End Function

    ''' <summary>
    ''' Element mean of the gradient magnitude of a nodal field over a 2D element, nodeValues(i, 1)
    ''' holding node i's value. The Gauss points are weighted by their area.
    ''' </summary>
    Public Shared Function GradMagnitude(ByVal thisElement As ElementWrapper, ByVal nodeValues(,) As Double) As Double
        Dim nNodes As Integer = thisElement.EType
        Dim X() As Double = thisElement.GetAllX()
        Dim Y() As Double = thisElement.GetAllY()
        Dim DNDR(nNodes), DNDS(nNodes), DXY(2, nNodes), JINV(2, 2), JAC(2, 2) As Double
        Dim DET, GX, GY, W, sumW, sumG As Double

        For gp As Integer = 1 To thisElement.NumberOfGaussianPoints()
            thisElement.ShapeFunctionDerivatives(thisElement.GP_R(gp), thisElement.GP_S(gp), 0.0#, DNDR, DNDS)
            Call SH_Jacobian(DNDR, DNDS, DET, X, Y, nNodes, JINV, JAC)
            Call SH_MatrixMultiplyJinvD(DXY, DNDR, DNDS, nNodes, JINV)
            GX = 0.0#
            GY = 0.0#
            For i As Integer = 1 To nNodes
                GX += DXY(1, i) * nodeValues(i, 1)
                GY += DXY(2, i) * nodeValues(i, 1)
            Next
            W = thisElement.GaussWeight(gp) * Math.Abs(DET)
            sumG += W * Math.Sqrt(GX ^ 2 + GY ^ 2)
            sumW += W
        Next
        Return sumG / sumW
    End Function

    ''' <summary>
    ''' Adds factor·Bᵀ·D·B to KM, B having nStrains rows and nCols columns, all indexed from 1.
    ''' </summary>
    Private Shared Sub AddBtDB(ByVal KM(,) As Double, ByVal B(,) As Double, ByVal D(,) As Double, ByVal nStrains As Integer, ByVal nCols As Integer, ByVal factor As Double)
        Dim DB(nStrains, nCols) As Double
        Dim sum As Double
        For i As Integer = 1 To nStrains
            For c As Integer = 1 To nCols
                sum = 0.0#
                For j As Integer = 1 To nStrains
                    sum += D(i, j) * B(j, c)
                Next
                DB(i, c) = sum
            Next
        Next
        For row As Integer = 1 To nCols
            For c As Integer = 1 To nCols
                sum = 0.0#
                For i As Integer = 1 To nStrains
                    sum += B(i, row) * DB(i, c)
                Next
                KM(row, c) += sum * factor
            Next
        Next
    End Sub

    ''' <summary>
    ''' Jacobian of a solid element, rows the R, S and T derivatives of x, y and z. Puts its inverse
    ''' in JINV and returns its determinant.
    ''' </summary>
    Private Shared Function Jacobian3D(ByVal DNDR() As Double, ByVal DNDS() As Double, ByVal DNDT() As Double, ByVal X() As Double, ByVal Y() As Double, ByVal Z() As Double, ByVal nNodes As Integer, ByVal JINV(,) As Double) As Double
        Dim JAC(3, 3) As Double
        For i As Integer = 1 To nNodes
            JAC(1, 1) += DNDR(i) * X(i)
            JAC(1, 2) += DNDR(i) * Y(i)
            JAC(1, 3) += DNDR(i) * Z(i)
            JAC(2, 1) += DNDS(i) * X(i)
            JAC(2, 2) += DNDS(i) * Y(i)
            JAC(2, 3) += DNDS(i) * Z(i)
            JAC(3, 1) += DNDT(i) * X(i)
            JAC(3, 2) += DNDT(i) * Y(i)
            JAC(3, 3) += DNDT(i) * Z(i)
        Next
        Return CommonCode.InvertAndDet3x3(JAC, JINV)
    End Function

#End Region

#Region "Mindlin shell"

    ''' <summary>
    ''' Moves the node coordinates into the shell's local axes in place: x, y and z become their
    ''' components along columns 1, 2 and 3 of T, as built by OrientationTransformMatrixShell.
    ''' </summary>
    Public Shared Sub SH_TRANSFM(ByVal ThisElement As ElementWrapper, ByVal X() As Double, ByVal Y() As Double, ByVal Z() As Double, ByVal T(,) As Double)
        Dim XO, YO, ZO As Double
        For i As Integer = 1 To ThisElement.EType
            XO = X(i)
            YO = Y(i)
            ZO = Z(i)
            X(i) = T(1, 1) * XO + T(2, 1) * YO + T(3, 1) * ZO
            Y(i) = T(1, 2) * XO + T(2, 2) * YO + T(3, 2) * ZO
            Z(i) = T(1, 3) * XO + T(2, 3) * YO + T(3, 3) * ZO
        Next
    End Sub

    ''' <summary>
    ''' Jacobian of a flat element in its plane, JAC(1, ·) the R derivatives and JAC(2, ·) the S
    ''' derivatives of x and y. JINV gets its inverse and DETJ its determinant.
    ''' </summary>
    Public Shared Sub SH_Jacobian(ByVal DNDR() As Double, ByVal DNDS() As Double, ByRef DETJ As Double, ByVal X() As Double, ByVal Y() As Double, ByVal NNODE As Integer, ByVal JINV(,) As Double, ByVal JAC(,) As Double)
        Array.Clear(JAC, 0, JAC.Length)
        For i As Integer = 1 To NNODE
            JAC(1, 1) += DNDR(i) * X(i)
            JAC(1, 2) += DNDR(i) * Y(i)
            JAC(2, 1) += DNDS(i) * X(i)
            JAC(2, 2) += DNDS(i) * Y(i)
        Next
        DETJ = CommonCode.InvertAndDet2x2(JAC, JINV)
    End Sub

    ''' <summary>
    ''' Turns R and S derivatives into x and y derivatives: DXY(1, i) = dNi/dx, DXY(2, i) = dNi/dy.
    ''' </summary>
    Public Shared Sub SH_MatrixMultiplyJinvD(ByVal DXY(,) As Double, ByVal DNDR() As Double, ByVal DNDS() As Double, ByVal NNODE As Integer, ByVal JINV(,) As Double)
        For i As Integer = 1 To NNODE
            DXY(1, i) = JINV(1, 1) * DNDR(i) + JINV(1, 2) * DNDS(i)
            DXY(2, i) = JINV(2, 1) * DNDR(i) + JINV(2, 2) * DNDS(i)
        Next
    End Sub

    ''' <summary>
    ''' Adds the Mindlin plate bending stiffness, Bending rows and columns 1, 2 and 6 against the
    ''' curvatures xx, yy, xy, to the w, θx and θy dofs (3 to 5 of six per node) of KSTIFF.
    ''' </summary>
    Private Shared Sub SH_MINDLINPlateBending(ByVal ThisElement As ElementWrapper, ByVal KSTIFF(,) As Double, ByVal Stiffness As PlateAndShellStiffness, ByVal X() As Double, ByVal Y() As Double, ByVal reducedIntegration As Boolean)
        Call SH_MINDLINPlate(ThisElement, KSTIFF, Stiffness, X, Y, reducedIntegration, True)
    End Sub

    ''' <summary>
    ''' Adds the Mindlin plate transverse shear stiffness, Shear rows and columns 4 and 5 against the
    ''' shear strains xz and yz, to the w, θx and θy dofs of KSTIFF.
    ''' </summary>
    Private Shared Sub SH_MINDLINPlateShear(ByVal ThisElement As ElementWrapper, ByVal KSTIFF(,) As Double, ByVal Stiffness As PlateAndShellStiffness, ByVal X() As Double, ByVal Y() As Double, ByVal reducedIntegration As Boolean)
        Call SH_MINDLINPlate(ThisElement, KSTIFF, Stiffness, X, Y, reducedIntegration, False)
    End Sub

    ''' <summary>
    ''' X and Y are the local coordinates from SH_TRANSFM. The rotations act as u = z·θy and v =
    ''' -z·θx, as in the plate stress recovery, so the curvatures are dθy/dx, -dθx/dy and dθy/dy -
    ''' dθx/dx and the shear strains dw/dx + θy and dw/dy - θx. Like SH_MEMB only the node blocks
    ''' with J1 ≥ I1 are added; the caller mirrors the rest.
    ''' </summary>
    Private Shared Sub SH_MINDLINPlate(ByVal ThisElement As ElementWrapper, ByVal KSTIFF(,) As Double, ByVal Stiffness As PlateAndShellStiffness, ByVal X() As Double, ByVal Y() As Double, ByVal reducedIntegration As Boolean, ByVal bending As Boolean)
        Dim nNodes As Integer = ThisElement.EType
        Dim nStrains As Integer
        If bending Then nStrains = 3 Else nStrains = 2
        Dim D(nStrains, nStrains), B(nStrains, 3 * nNodes), KP(3 * nNodes, 3 * nNodes) As Double
        Dim F(nNodes), DNDR(nNodes), DNDS(nNodes), DXY(2, nNodes), JINV(2, 2), JAC(2, 2) As Double
        Dim GR, GS, DETJ As Double
        Dim c As Integer

        If bending Then
            Dim map() As Integer = {0, 1, 2, 6}
            For i As Integer = 1 To 3
                For j As Integer = 1 To 3
                    D(i, j) = Stiffness.Bending(map(i), map(j))
                Next
            Next
        Else
            D(1, 1) = Stiffness.Shear(4, 4)
            D(1, 2) = Stiffness.Shear(4, 5)
            D(2, 1) = Stiffness.Shear(5, 4)
            D(2, 2) = Stiffness.Shear(5, 5)
        End If

        For gp As Integer = 1 To ThisElement.NumberOfGaussianPoints(reducedIntegration)
            GR = ThisElement.GP_R(gp, reducedIntegration)
            GS = ThisElement.GP_S(gp, reducedIntegration)
            ThisElement.ShapeFunctions(GR, GS, 0.0#, F)
            ThisElement.ShapeFunctionDerivatives(GR, GS, 0.0#, DNDR, DNDS)
            Call SH_Jacobian(DNDR, DNDS, DETJ, X, Y, nNodes, JINV, JAC)
            Call SH_MatrixMultiplyJinvD(DXY, DNDR, DNDS, nNodes, JINV)
            ' Columns per node are w, θx, θy.
            For i As Integer = 1 To nNodes
                c = 3 * (i - 1)
                If bending Then
                    B(1, c + 3) = DXY(1, i)
                    B(2, c + 2) = -DXY(2, i)
                    B(3, c + 2) = -DXY(1, i)
                    B(3, c + 3) = DXY(2, i)
                Else
                    B(1, c + 1) = DXY(1, i)
                    B(1, c + 3) = F(i)
                    B(2, c + 1) = DXY(2, i)
                    B(2, c + 2) = -F(i)
                End If
            Next
            AddBtDB(KP, B, D, nStrains, 3 * nNodes, ThisElement.GaussWeight(gp, reducedIntegration) * DETJ)
        Next

        For I1 As Integer = 1 To nNodes
            For J1 As Integer = I1 To nNodes
                For a As Integer = 1 To 3
                    For b2 As Integer = 1 To 3
                        KSTIFF((I1 - 1) * 6 + 2 + a, (J1 - 1) * 6 + 2 + b2) += KP((I1 - 1) * 3 + a, (J1 - 1) * 3 + b2)
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Takes a shell stiffness from local to global axes: every 3x3 block (translations or
    ''' rotations of a node) of KSTIFF becomes T·K·Tᵀ.
    ''' </summary>
    Private Shared Sub SH_UntransformK(ByVal KSTIFF(,) As Double, ByVal T(,) As Double)
        Dim TK(3, 3) As Double
        Dim R0, C0 As Integer
        For IB As Integer = 0 To UBound(KSTIFF, 1) \ 3 - 1
            For JB As Integer = 0 To UBound(KSTIFF, 2) \ 3 - 1
                R0 = 3 * IB
                C0 = 3 * JB
                For i As Integer = 1 To 3
                    For j As Integer = 1 To 3
                        TK(i, j) = T(i, 1) * KSTIFF(R0 + 1, C0 + j) + T(i, 2) * KSTIFF(R0 + 2, C0 + j) + T(i, 3) * KSTIFF(R0 + 3, C0 + j)
                    Next
                Next
                For i As Integer = 1 To 3
                    For j As Integer = 1 To 3
                        KSTIFF(R0 + i, C0 + j) = TK(i, 1) * T(j, 1) + TK(i, 2) * T(j, 2) + TK(i, 3) * T(j, 3)
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Rotates the first NDOF entries of V, three at a time: IDIR 1 takes global components to the
    ''' local axes (Tᵀ·v), any other value takes local components to global (T·v).
    ''' </summary>
    Public Shared Sub SH_TRANSVECT(ByVal NDOF As Integer, ByVal V() As Double, ByVal T(,) As Double, ByVal IDIR As Integer)
        Dim A1, A2, A3 As Double
        For i As Integer = 1 To NDOF - 2 Step 3
            A1 = V(i)
            A2 = V(i + 1)
            A3 = V(i + 2)
            If IDIR = 1 Then
                V(i) = T(1, 1) * A1 + T(2, 1) * A2 + T(3, 1) * A3
                V(i + 1) = T(1, 2) * A1 + T(2, 2) * A2 + T(3, 2) * A3
                V(i + 2) = T(1, 3) * A1 + T(2, 3) * A2 + T(3, 3) * A3
            Else
                V(i) = T(1, 1) * A1 + T(1, 2) * A2 + T(1, 3) * A3
                V(i + 1) = T(2, 1) * A1 + T(2, 2) * A2 + T(2, 3) * A3
                V(i + 2) = T(3, 1) * A1 + T(3, 2) * A2 + T(3, 3) * A3
            End If
        Next
    End Sub

    ''' <summary>
    ''' Global nodal forces of a shell under a pressure along its local normal (column 3 of the
    ''' orientation matrix), three entries per node, node n at 3n-2 to 3n.
    ''' </summary>
    Private Shared Function SH_MINDLINShellPressureLoadVector(ByVal Model As ModelData, ByVal Thiselement As ElementWrapper, ByVal elemId As Integer, ByVal pressure As Double) As Double()
        Dim T(3, 3) As Double
        Dim XL() As Double = Thiselement.GetAllX()
        Dim YL() As Double = Thiselement.GetAllY()
        Dim ZL() As Double = Thiselement.GetAllZ()
        Call OrientationTransformMatrixShell(Thiselement, T)
        Call SH_TRANSFM(Thiselement, XL, YL, ZL, T)
        Dim P() As Double = SH_MINDLINPlatePressure(Thiselement, elemId, XL, YL, pressure)
        Call SH_TRANSVECT(3 * Thiselement.EType, P, T, 0)
        Return P
    End Function

#End Region

End Class
