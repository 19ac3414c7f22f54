' Converts element nodal displacements into stresses for three kinds of element: plane stress,
' plane strain and axisymmetric membrane elements at their Gauss points, and 3D solid elements
' either at their nodes or at their Gauss points. Each routine first pulls the translational
' displacements out of PL. It then forms strains from shape function derivatives, through
' ElementMatrices.STDM2D in 2D or through an inverse Jacobian built here in 3D. A thermal part
' based on the mean nodal temperature is removed, and the result is multiplied by an elasticity
' matrix. Von Mises and principal values follow, with the 3D routines getting their principal
' stresses from StaticPrincStress3D. The Gauss point routines store results through
' GaussPointValue and SetGaussPointCoordinates, keyed by IELE and point index, while the nodal
' solid routine returns them in STRESL.
Partial Class FieldValueCollection
    Implements IFieldValueGroup

    ''' <summary>
    ''' Writes membrane, plane strain or axisymmetric stresses for element IELE at each Gauss point
    ''' into GaussPointValue, together with the point's location. PL supplies three nodal values per
    ''' node, of which only the first two are used.
    ''' </summary>
    Private Sub StaticStressGaussianPointsMembrane(ByVal ThisElement As ElementWrapper, ByRef IELE As Integer, ByRef youngs As Double, ByRef PR As Double, ByRef EXPANX As Double, ByRef EXPANY As Double, _
                                                       ByRef EXPANZ As Double, ByRef PL() As Double, ByVal material As MaterialWrapper, ByVal temperatures() As Double, ByVal isAxi As Boolean)
        ' This sub calculates the membrane element stress

        Dim JP, I_Renamed, J, K_Renamed, L, N, NDXX, NROW, II, JJ As Integer
        Dim SR(12), SS(12), S, DET, AREA As Double
        Dim G(1, 1), TI(1, 1), Q As Double
        Dim UQ(4), RE(4), DEX(24, 4), TR(24), TRT(4), ST(12, 2), D(3, 3) As Double
        Dim C(4, 4), QQ As Double
        Dim JT(1, 1) As Integer
        Dim STRS(4) As Double
        Dim EPS, E1, E2, QAX, Z1, EPSS, GPC, RZ, POISR, QX, QY, RP As Double
        Dim JTX As Object
        Dim T(2, 12) As Double
        Dim STR(4), UL(24), TRX(4), PRODF(4), VMQ, X, Y, THETA, S1, S2, QZ As Double
        Dim GAUSSPOINT(13, 13) As Double
        Dim NGP, NDEGFREE, NNN, ISHAPE, KK, KD, ET, EG As Integer
        Dim R, GCORD(4, 1) As Double
        Dim NSTRESS As Integer
        Dim SG(2, 12), TLQ(12), GTS46, X4, XL, BB(4, 24), PS(2) As Double
        Dim QR2X2, CX(5, 5) As Double
        Dim ICASE As Integer
        Dim S3, TQ, PROD, ANGL As Double

        ' PL holds three entries per node and UL keeps the first two: KK skips every multiple of
        ' three, so for a 4-node element UL(1..8) reads PL 1,2,4,5,7,8,10,11.
        KK = 0
        For I_Renamed = 1 To 2 * ThisElement.EType
            KK += 1
            If KK Mod 3.0# = 0.0# Then KK += 1
            UL(I_Renamed) = PL(KK)
        Next
        GTS46 = 0

        ' T gets the node coordinates for STDM2D, and GTS46 becomes the mean nodal temperature;
        ' for example, 10, 20, 30 and 40 on a 4-node element give 25.
        For I_Renamed = 1 To ThisElement.EType
            T(1, I_Renamed) = ThisElement.GetX(I_Renamed)
            T(2, I_Renamed) = ThisElement.GetY(I_Renamed)
            GTS46 = GTS46 + temperatures(I_Renamed) / ThisElement.EType
        Next
        If material(MaterialProp.LastGeometric) = 0.0# And GTS46 = 0.0# AndAlso (ThisElement.EType = 7 Or ThisElement.EType = 8) Then
            KK = -1
            For I_Renamed = 1 To ThisElement.EType
                KK = KK + 2
                SG(1, I_Renamed) = UL(KK)
                SG(2, I_Renamed) = UL(KK + 1)
            Next
        End If
        ' Thermal strain vector in the same row order as the stress components (xx, yy, xy, then a
        ' fourth one read only when isAxi); the shear row gets no thermal part.
        GCORD(1, 1) = EXPANX * GTS46
        GCORD(2, 1) = EXPANY * GTS46
        GCORD(3, 1) = 0.0#
        GCORD(4, 1) = EXPANZ * GTS46

        ' ICASE picks the constitutive law and is also passed to STDM2D: 0 when axisymmetric, 2
        ' (plane stress shell) when LastGeometric is zero, otherwise 1 (plane strain).
        If isAxi Then
            ICASE = 0
        Else
            If material(MaterialProp.LastGeometric) = 0.0# Then
                ICASE = 2 ' Shell
            Else
                ICASE = 1 ' Plane strain
            End If
        End If

        If ICASE = 0 Then
            ' Axisymmetric 4x4 law with the fourth component coupled to the in-plane normals;
            ' E=200 and PR=0.25 give a denominator of 1.25*0.5=0.625, so C11=C22=C44=240, the
            ' off-diagonals are 80 and C33=80. A PR of 0.5 divides by zero.
            C(1, 1) = youngs * (1.0# - PR) / ((1.0# + PR) * (1.0# - 2.0# * PR))
            C(1, 2) = youngs * PR / ((1.0# + PR) * (1.0# - 2.0# * PR))
            C(2, 1) = youngs * PR / ((1.0# + PR) * (1.0# - 2.0# * PR))
            C(2, 2) = youngs * (1.0# - PR) / ((1.0# + PR) * (1.0# - 2.0# * PR))
            C(3, 3) = youngs / (2 * (1.0# + PR))
            C(1, 4) = youngs * PR / ((1.0# + PR) * (1.0# - 2.0# * PR))
            C(2, 4) = youngs * PR / ((1.0# + PR) * (1.0# - 2.0# * PR))
            C(4, 1) = youngs * PR / ((1.0# + PR) * (1.0# - 2.0# * PR))
            C(4, 2) = youngs * PR / ((1.0# + PR) * (1.0# - 2.0# * PR))
            C(4, 4) = youngs * (1.0# - PR) / ((1.0# + PR) * (1.0# - 2.0# * PR))
        End If
        '***********************************************
        If ICASE = 1 Then ' plane strain
            ' Plane strain uses the same 3x3 block as the axisymmetric law; row and column 4 stay
            ' zero but are never read, because NSTRESS is 3 here.
            C(1, 1) = youngs * (1.0# - PR) / ((1.0# + PR) * (1.0# - 2.0# * PR))
            C(1, 2) = youngs * PR / ((1.0# + PR) * (1.0# - 2.0# * PR))
            C(2, 1) = youngs * PR / ((1.0# + PR) * (1.0# - 2.0# * PR))
            C(2, 2) = youngs * (1.0# - PR) / ((1.0# + PR) * (1.0# - 2.0# * PR))
            C(3, 3) = youngs / (2 * (1.0# + PR))
        End If
        '***********************************************
        If ICASE = 2 Then ' case of a shell
            ' Plane stress: with E=200 and PR=0.25, C11=C22=200/0.9375≈213.3, C12≈53.3 and C33=80.
            C(1, 1) = youngs / (1.0# - PR ^ 2)
            C(1, 2) = (PR * youngs) / (1.0# - PR ^ 2)
            C(2, 1) = (PR * youngs) / (1.0# - PR ^ 2)
            C(2, 2) = youngs / (1.0# - PR ^ 2)
            C(3, 3) = youngs / (2.0# * (1.0# + PR))
        End If

        ' For shells the isotropic matrix is replaced for two material types. An anisotropic plate
        ' gets a full symmetric 3x3 from the Q terms, including normal-shear coupling, and an
        ' orthotropic material gets its own terms; any other mechanical type keeps the isotropic
        ' values.
        If ICASE = 2 Then
            If material.MechanicalType = MechanicalPropertiesType.AnisotropicPlate Then
                C(1, 1) = material(MaterialProp.pQ11)
                C(1, 2) = material(MaterialProp.pQ12)
                C(1, 3) = material(MaterialProp.pQ13)
                C(2, 1) = C(1, 2)
                C(2, 2) = material(MaterialProp.pQ22)
                C(2, 3) = material(MaterialProp.pQ23)
                C(3, 1) = C(1, 3)
                C(3, 2) = C(2, 3)
                C(3, 3) = material(MaterialProp.pQ33)
            End If
            If material.MechanicalType = MechanicalPropertiesType.Orthotropic Then
                Dim EU_O, EV_O, NUUV_O, NUVU_O As Double
                EU_O = material(MaterialProp.YoungsModulusU)
                EV_O = material(MaterialProp.YoungsModulusV)
                NUUV_O = material(MaterialProp.PoissonRatioUV)
                ' The minor Poisson ratio follows from reciprocity: EU=100, EV=50 and
                ' PoissonRatioUV=0.3 give 0.15, then a denominator of 0.955, C11≈104.7, C12≈15.7
                ' and C22≈52.4.
                NUVU_O = (NUUV_O * EV_O) / EU_O
                'BEGINS AT LOCATION VI.13.COOK.PAGE.256
                C(1, 1) = EU_O / (1.0# - NUUV_O * NUVU_O)
                C(1, 2) = (NUVU_O * EU_O) / (1.0# - NUUV_O * NUVU_O)
                C(2, 1) = (NUVU_O * EU_O) / (1.0# - NUUV_O * NUVU_O)
                C(2, 2) = EV_O / (1.0# - NUUV_O * NUVU_O)
                C(3, 3) = material(MaterialProp.ShearModulusUV)
            End If
        End If

        ' ReDim clears GAUSSPOINT and sizes it to one column of NSTRESS stresses per Gauss point;
        ' every column is rewritten in the loop below.
        NGP = ThisElement.NumberOfGaussianPoints(False)
        NSTRESS = 3
        If isAxi Then NSTRESS = 4

        ReDim GAUSSPOINT(NSTRESS, NGP)

        For KK = 1 To NGP
            ' For QUAD4, output points 3 and 4 read element Gauss points 4 and 3, so the stored
            ' order differs from the element's own numbering. QUAD8 and QUAD9 use the order
            ' 1,2,3,6,9,8,7,4,5, and any other shape reads point KK directly.
            If ThisElement.Shape = ShapeType.QUAD4 Then
                Select Case KK
                    Case 1
                        R = ThisElement.GP_R(KK, False)
                        S = ThisElement.GP_S(KK, False)

                    Case 2
                        R = ThisElement.GP_R(KK, False)
                        S = ThisElement.GP_S(KK, False)

                    Case 3
                        R = ThisElement.GP_R(4, False)
                        S = ThisElement.GP_S(4, False)

                    Case 4
                        R = ThisElement.GP_R(3, False)
                        S = ThisElement.GP_S(3, False)

                End Select
            ElseIf ThisElement.Shape = ShapeType.QUAD8 Or ThisElement.Shape = ShapeType.QUAD9 Then
                Select Case KK
                    Case 1
                        R = ThisElement.GP_R(1, False)
                        S = ThisElement.GP_S(1, False)
                    Case 2
                        R = ThisElement.GP_R(2, False)
                        S = ThisElement.GP_S(2, False)
                    Case 3
                        R = ThisElement.GP_R(3, False)
                        S = ThisElement.GP_S(3, False)
                    Case 4
                        R = ThisElement.GP_R(6, False)
                        S = ThisElement.GP_S(6, False)
                    Case 5
                        R = ThisElement.GP_R(9, False)
                        S = ThisElement.GP_S(9, False)
                    Case 6
                        R = ThisElement.GP_R(8, False)
                        S = ThisElement.GP_S(8, False)
                    Case 7
                        R = ThisElement.GP_R(7, False)
                        S = ThisElement.GP_S(7, False)
                    Case 8
                        R = ThisElement.GP_R(4, False)
                        S = ThisElement.GP_S(4, False)

                    Case 9
                        R = ThisElement.GP_R(5, False)
                        S = ThisElement.GP_S(5, False)
                End Select
            Else
                R = ThisElement.GP_R(KK, False)
                S = ThisElement.GP_S(KK, False)
            End If

            ' TLQ receives the shape function values and SR and SS their r and s derivatives at
            ' this point; the third natural coordinate is fixed at zero for these plane elements.
            ThisElement.ShapeFunctions(R, S, 0, TLQ, Nothing)
            ThisElement.ShapeFunctionDerivatives(R, S, 0, SR, SS, Nothing, Nothing)

            ' When the element reports itself inverted, all three arrays pass through
            ' InvertNodeValues alike, so values and derivatives keep one common node order.
            If ThisElement.Inverted(Nothing, Nothing) Then
                ThisElement.InvertNodeValues(TLQ, Nothing)
                ThisElement.InvertNodeValues(SR, Nothing)
                ThisElement.InvertNodeValues(SS, Nothing)
            End If

            ' BB, as filled here for the chosen ICASE, maps the 2*EType displacements in UL to the
            ' strain components used below.
            Call ElementMatrices.STDM2D(TLQ, SR, SS, T, BB, EPS, DET, ICASE, ThisElement.EType)

            ' QR2X2 and QY are the xy coordinates
            QR2X2 = 0.0#
            ' The point's global position is interpolated from the node coordinates using the
            ' shape function values.
            QY = 0.0#

            For II = 1 To ThisElement.EType
                QR2X2 = QR2X2 + TLQ(II) * ThisElement.GetX(II)
                QY = QY + TLQ(II) * ThisElement.GetY(II)
            Next
            ' UQ is the mechanical strain, BB times displacement minus thermal strain; EXPANX=1e-5
            ' at a mean temperature of 25 removes 2.5e-4 from the xx strain.
            For II = 1 To NSTRESS
                UQ(II) = -GCORD(II, 1)
                For JJ = 1 To 2 * ThisElement.EType
                    UQ(II) = UQ(II) + BB(II, JJ) * UL(JJ)
                Next
            Next
            ' section 3.1 cook page 198
            For I_Renamed = 1 To NSTRESS
                ' Stress is C times UQ, summed over the NSTRESS components only, so the unused
                ' fourth row and column never enter the plane cases.
                GAUSSPOINT(I_Renamed, KK) = 0.0#
                For J = 1 To NSTRESS
                    GAUSSPOINT(I_Renamed, KK) = GAUSSPOINT(I_Renamed, KK) + C(I_Renamed, J) * UQ(J)
                Next
            Next I_Renamed
            If Not isAxi Then
                S1 = GAUSSPOINT(1, KK) 'pg 507
                S2 = GAUSSPOINT(2, KK)
                S3 = GAUSSPOINT(3, KK)
                ' Plane von Mises with the out-of-plane stress taken as zero; a uniaxial S1=100
                ' gives 100.
                VMQ = System.Math.Sqrt(S1 ^ 2 + S2 ^ 2 - S1 * S2 + 3 * S3 ^ 2)

                ' S1*S2 < S3^2 means the two in-plane principal stresses have opposite signs, so
                ' Tresca is their difference. Otherwise it is the larger magnitude, since the
                ' third principal stress is zero: S1=100 and S2=-50 give 150, while S1=100 and
                ' S2=50 give 75+25=100.
                If S1 * S2 < S3 ^ 2 Then
                    TQ = Math.Sqrt((S1 - S2) ^ 2 + 4.0# * S3 ^ 2)
                Else
                    TQ = Math.Abs(0.5 * (S1 + S2)) + Math.Sqrt((0.5 * (S1 - S2)) ^ 2 + S3 ^ 2)
                End If

                Dim QQX, QQY, S12, RQR As Double

                QQX = GAUSSPOINT(1, KK)
                QQY = GAUSSPOINT(2, KK)
                S12 = GAUSSPOINT(3, KK)

                ' RQR is the Mohr circle centre and Q its radius; the two principal values are
                ' centre plus and minus radius, so 100 and 50 with zero shear stay 100 and 50.
                RQR = 0.5 * (QQX + QQY)
                PROD = 0.5 * (QQX - QQY)

                Q = System.Math.Sqrt(PROD * PROD + S12 * S12)

                PRODF(2) = RQR + Q
                PRODF(3) = RQR - Q

                ' Plane elements store z as zero.
                SetGaussPointCoordinates(IELE, KK, QR2X2, QY, 0.0#)

                GaussPointValue(FieldValueType.StressXX, IELE, KK) = S1
                GaussPointValue(FieldValueType.StressYY, IELE, KK) = S2
                GaussPointValue(FieldValueType.StressXY, IELE, KK) = S3
                GaussPointValue(FieldValueType.StressTresca, IELE, KK) = TQ
                GaussPointValue(FieldValueType.StressVonMises, IELE, KK) = VMQ
                GaussPointValue(FieldValueType.StressPrincipal1, IELE, KK) = PRODF(2)
                GaussPointValue(FieldValueType.StressPrincipal2, IELE, KK) = PRODF(3)
            Else
                ' StressAxi takes the four components and returns the angle, von Mises and two
                ' principal values; no Tresca value is written in this branch.
                Call ElementMatrices.StressAxi(GAUSSPOINT(1, KK), GAUSSPOINT(2, KK), GAUSSPOINT(3, KK), GAUSSPOINT(4, KK), ANGL, VMQ, PRODF(2), PRODF(3))

                SetGaussPointCoordinates(IELE, KK, QR2X2, QY, 0.0#)

                GaussPointValue(FieldValueType.StressXX, IELE, KK) = GAUSSPOINT(1, KK)
                GaussPointValue(FieldValueType.StressYY, IELE, KK) = GAUSSPOINT(2, KK)
                GaussPointValue(FieldValueType.StressXY, IELE, KK) = GAUSSPOINT(3, KK)
                GaussPointValue(FieldValueType.StressZZ, IELE, KK) = GAUSSPOINT(4, KK)

                GaussPointValue(FieldValueType.Angle, IELE, KK) = ANGL

                GaussPointValue(FieldValueType.StressVonMises, IELE, KK) = VMQ
                GaussPointValue(FieldValueType.StressPrincipal1, IELE, KK) = PRODF(2)
                GaussPointValue(FieldValueType.StressPrincipal2, IELE, KK) = PRODF(3)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Evaluates 3D stress at each node's natural coordinates rather than at Gauss points and
    ''' returns it in STRESL, one column per node. Rows 1 to 6 hold the components, row 7 von Mises
    ''' and rows 8 to 10 the principal stresses, so STRESL needs at least 10 rows and EType columns.
    ''' </summary>
    Private Sub StaticStressSolid(ByVal ThisElement As ElementWrapper, ByRef IELE As Integer, ByRef X() As Double, ByRef Y() As Double, ByRef Z() As Double, ByRef TLOK() As Double, ByRef EXPANX As Double, _
                                  ByRef EXPANY As Double, ByRef EXPANZ As Double, ByRef EType As Integer, ByRef PL() As Double, ByRef STRESL(,) As Double, ByRef Elasticity(,) As Double, _
                                  ByRef YMX As Double, ByRef YMY As Double, ByRef YMZ As Double, ByRef NUEX As Double, ByRef NUEY As Double, ByRef NUEZ As Double, ByRef NDOF As Integer)

        Dim STRANL(,) As Double
        Dim G11(,) As Double
        Dim I_Renamed, K_Renamed, JM, JT As Integer
        Dim UL(3 * EType) As Double
        Dim XXX(6, 1) As Double
        Dim SAVE1(EType), SAVE2(EType), SAVE3(EType) As Double
        Dim PARA(3, 3), PR(3, 3) As Double
        Dim DNX(EType), DNY(EType), DNZ(EType) As Double
        Dim S1, S2, S3 As Double
        Dim STRESS(6) As Double
        Dim T(EType) As Double
        Dim SXC, SYC, SZC, SXY, SYZ, SZX, VMQ, QD, PROD, GTS46 As Double
        Dim X3R, X3S, X3T, Y3R, Y3S, Y3T, Z3R, Z3S, Z3T As Double

        Dim M, J, JJ As Integer

        ' With six values per node, the last three of each group are skipped: the Mod 6 test jumps
        ' JJ from 4 to 7 and from 10 to 13, so UL takes PL 1,2,3,7,8,9,13 and onward.
        If (NDOF = 3) Then
            For M = 1 To 3 * EType
                UL(M) = PL(M)
            Next
        Else
            JJ = 0
            For J = 1 To 3 * EType
                JJ += 1
                If JJ Mod 6 = 4 Then JJ += 3
                UL(J) = PL(JJ)
            Next

        End If

        ' Mean nodal temperature times expansion gives a thermal stress per direction of
        ' E*alpha*T/(1-2*nu); E=200, alpha=1e-5, T=25 and nu=0.25 give 0.1. The shear terms carry
        ' none.
        GTS46 = 0.0#
        For JM = 1 To EType
            GTS46 = GTS46 + TLOK(JM) / EType
        Next
        XXX(1, 1) = YMX * EXPANX * GTS46 / (1.0# - 2.0# * NUEX)
        XXX(2, 1) = YMY * EXPANY * GTS46 / (1.0# - 2.0# * NUEY)
        XXX(3, 1) = YMZ * EXPANZ * GTS46 / (1.0# - 2.0# * NUEZ)
        XXX(4, 1) = 0.0#
        XXX(5, 1) = 0.0#
        XXX(6, 1) = 0.0#
        PROD = 0.0#
        For JT = 1 To EType
            ' Shape function derivatives are evaluated at node JT's own natural coordinates, so
            ' each node gets its own Jacobian.
            ThisElement.ShapeFunctionDerivatives(ThisElement.Node_R(JT), ThisElement.Node_S(JT), ThisElement.Node_T(JT), SAVE1, SAVE2, SAVE3, Nothing)
            X3R = 0
            X3S = 0
            X3T = 0
            Y3R = 0
            Y3S = 0
            Y3T = 0

            Z3R = 0
            Z3S = 0
            Z3T = 0
            ' Each Jacobian row holds the derivatives of x, y and z along one natural direction,
            ' summed over all nodes.
            For I_Renamed = 1 To EType
                X3R = X3R + SAVE1(I_Renamed) * X(I_Renamed)
                X3S = X3S + SAVE2(I_Renamed) * X(I_Renamed)
                X3T = X3T + SAVE3(I_Renamed) * X(I_Renamed)
                Y3R = Y3R + SAVE1(I_Renamed) * Y(I_Renamed)
                Y3S = Y3S + SAVE2(I_Renamed) * Y(I_Renamed)
                Y3T = Y3T + SAVE3(I_Renamed) * Y(I_Renamed)

                Z3R = Z3R + SAVE1(I_Renamed) * Z(I_Renamed)
                Z3S = Z3S + SAVE2(I_Renamed) * Z(I_Renamed)
                Z3T = Z3T + SAVE3(I_Renamed) * Z(I_Renamed)
            Next
            ' The equations are contained in Cook page 50 - 51
            QD = 0.0#
            ' PARA is the Jacobian; InvertAndDet3x3 places its inverse in PR, which the derivative
            ' step below relies on.
            PARA(1, 1) = X3R
            PARA(1, 2) = Y3R
            PARA(1, 3) = Z3R
            PARA(2, 1) = X3S
            PARA(2, 2) = Y3S
            PARA(2, 3) = Z3S
            PARA(3, 1) = X3T
            PARA(3, 2) = Y3T
            PARA(3, 3) = Z3T

            'PARA 3BY3-----MATRIX IN EQ. 1.6.3
            CommonCode.InvertAndDet3x3(PARA, PR)

            ' G11 and STRANL are re-created, zeroed, for each node and released by Erase once the
            ' stress is found.
            ReDim G11(6, 3 * EType)
            ReDim STRANL(6, 1)
            For I_Renamed = 1 To EType   '----element shape functions arrangement
                ' Global x, y and z derivatives of each shape function are the inverse Jacobian
                ' times its natural derivatives.
                DNX(I_Renamed) = PR(1, 1) * SAVE1(I_Renamed) + PR(1, 2) * SAVE2(I_Renamed) + PR(1, 3) * SAVE3(I_Renamed)
                DNY(I_Renamed) = PR(2, 1) * SAVE1(I_Renamed) + PR(2, 2) * SAVE2(I_Renamed) + PR(2, 3) * SAVE3(I_Renamed)
                DNZ(I_Renamed) = PR(3, 1) * SAVE1(I_Renamed) + PR(3, 2) * SAVE2(I_Renamed) + PR(3, 3) * SAVE3(I_Renamed)
                ' Columns K, K+1 and K+2 are this node's x, y and z displacements; the rows are
                ' the normal strains x, y and z, then the shear strains xy, yz and zx.
                K_Renamed = I_Renamed * 3 - 2
                G11(1, K_Renamed) = DNX(I_Renamed)
                G11(1, K_Renamed + 1) = 0.0#
                G11(1, K_Renamed + 2) = 0.0#
                G11(2, K_Renamed) = 0.0#
                G11(2, K_Renamed + 1) = DNY(I_Renamed)
                G11(2, K_Renamed + 2) = 0.0#
                G11(3, K_Renamed) = 0.0#
                G11(3, K_Renamed + 1) = 0.0#
                G11(3, K_Renamed + 2) = DNZ(I_Renamed)
                G11(4, K_Renamed) = DNY(I_Renamed)
                G11(4, K_Renamed + 1) = DNX(I_Renamed)
                G11(4, K_Renamed + 2) = 0.0#
                G11(5, K_Renamed) = 0.0#
                G11(5, K_Renamed + 1) = DNZ(I_Renamed)
                G11(5, K_Renamed + 2) = DNY(I_Renamed)
                G11(6, K_Renamed) = DNZ(I_Renamed)
                G11(6, K_Renamed + 1) = 0.0#
                G11(6, K_Renamed + 2) = DNX(I_Renamed)

            Next

            ' sect. 3.1 cook pg. 198
            For I_Renamed = 1 To 6
                ' Strain is G11 times UL; QD starts at zero before the first row and is reset
                ' after each row.
                For J = 1 To 1
                    For K_Renamed = 1 To 3 * EType
                        QD = QD + G11(I_Renamed, K_Renamed) * UL(K_Renamed)
                    Next
                    STRANL(I_Renamed, J) = QD
                    QD = 0.0#
                Next
            Next

            ' Stress is Elasticity times strain minus the thermal stress, so Elasticity must use
            ' the same six-component order as G11.
            For I_Renamed = 1 To 6
                For J = 1 To 1
                    For K_Renamed = 1 To 6
                        QD = QD + Elasticity(I_Renamed, K_Renamed) * STRANL(K_Renamed, J)
                    Next
                    STRESS(I_Renamed) = QD - XXX(I_Renamed, 1)
                    QD = 0.0#
                Next
            Next
            Erase G11, STRANL
            For I_Renamed = 1 To 6
                STRESL(I_Renamed, JT) = STRESS(I_Renamed)
            Next
            SXC = STRESS(1)
            SYC = STRESS(2)
            SZC = STRESS(3)
            SXY = STRESS(4)
            SYZ = STRESS(5)
            SZX = STRESS(6)

            ' 3D von Mises: a uniaxial stress of 100 gives 100, and equal normal stresses with no
            ' shear give zero.
            VMQ = Math.Sqrt(SXC ^ 2 + SYC ^ 2 + SZC ^ 2 - (SXC * SYC + SYC * SZC + SXC * SZC) + 3 * (SXY ^ 2 + SYZ ^ 2 + SZX ^ 2))

            STRESL(7, JT) = VMQ

            '---Calculation of the 3-D principal stresses:
            Call StaticPrincStress3D(SXC, SYC, SZC, SZX, SXY, SYZ, S1, S2, S3)

            ' S1 to S3 come back from StaticPrincStress3D sorted from largest to smallest; note
            ' that the zx shear was passed in its xz slot, ahead of xy.
            STRESL(8, JT) = S1
            STRESL(9, JT) = S2
            STRESL(10, JT) = S3

            PROD += VMQ
        Next
    End Sub

    ''' <summary>
    ''' Performs the same strain and stress steps as StaticStressSolid, but at each Gauss point and
    ''' including GP_T. Results and the interpolated point location go to GaussPointValue and
    ''' SetGaussPointCoordinates under IELE and the point index.
    ''' </summary>
    Private Sub StaticStressSolidGaussianPoints(ByVal ThisElement As ElementWrapper, ByRef IELE As Integer, ByRef X() As Double, ByRef Y() As Double, ByRef Z() As Double, ByRef TLOK() As Double, ByRef EXPANX As Double, _
                                  ByRef EXPANY As Double, ByRef EXPANZ As Double, ByRef EType As Integer, ByRef PL() As Double, ByRef Elasticity(,) As Double, _
                                  ByRef YMX As Double, ByRef YMY As Double, ByRef YMZ As Double, ByRef NUEX As Double, ByRef NUEY As Double, ByRef NUEZ As Double, _
                                  ByRef NDOF As Integer)

        Dim G11(,) As Double
        Dim STRANL(,) As Double
        Dim I, K, L, JM, NGP, JT As Integer
        Dim STRAIN(6), SUM, SXC, SYC, SZC, SXY, SYZ, SZX, S1, S2, S3, QX, QY, QZ, VMQ As Double

        Dim RQR, PROD, Q As Double

        Dim M, J, JJ As Integer

        Dim TLQ(EType), PARA(3, 3), PR(3, 3), SAVE1(EType), SAVE2(EType), SAVE3(EType), XXX(6, 1), UL(3 * EType), QD As Double
        Dim DNX(EType), DNY(EType), DNZ(EType), STRESS(6) As Double
        Dim GTS46, X2X, Y2Y, Z2Z As Double
        Dim X3R, X3S, X3T, Y3R, Y3S, Y3T, Z3R, Z3S, Z3T As Double

        ' thermal stress subroutine

        If (NDOF = 3) Then
            For M = 1 To 3 * EType
                UL(M) = PL(M)
            Next
        Else
            ' The listed values skip the last three of each six per-node entries, the same pattern
            ' as the Mod 6 test in StaticStressSolid, written out for skips at JJ 4 through 52.
            JJ = 0
            For J = 1 To 3 * EType
                JJ = JJ + 1
                If (JJ = 4) Then JJ = JJ + 3
                If (JJ = 10) Then JJ = JJ + 3
                If (JJ = 16) Then JJ = JJ + 3
                If (JJ = 22) Then JJ = JJ + 3
                If (JJ = 28) Then JJ = JJ + 3
                If (JJ = 34) Then JJ = JJ + 3
                If (JJ = 40) Then JJ = JJ + 3
                If (JJ = 46) Then JJ = JJ + 3
                If (JJ = 52) Then JJ = JJ + 3
                UL(J) = PL(JJ)
            Next


        End If


        GTS46 = 0.0#
        For JM = 1 To EType
            GTS46 = GTS46 + TLOK(JM) / EType
        Next
        XXX(1, 1) = YMX * EXPANX * GTS46 / (1.0# - 2.0# * NUEX)
        XXX(2, 1) = YMY * EXPANY * GTS46 / (1.0# - 2.0# * NUEY)
        XXX(3, 1) = YMZ * EXPANZ * GTS46 / (1.0# - 2.0# * NUEZ)
        XXX(4, 1) = 0.0#
        XXX(5, 1) = 0.0#
        XXX(6, 1) = 0.0#
        QX = 0.0#

        NGP = ThisElement.NumberOfGaussianPoints(False)

        For JT = 1 To NGP


            ' Derivatives and shape function values are both taken at the Gauss point: the
            ' derivatives feed the Jacobian and the values locate the point.
            ThisElement.ShapeFunctionDerivatives(ThisElement.GP_R(JT, False), ThisElement.GP_S(JT, False), ThisElement.GP_T(JT), SAVE1, SAVE2, SAVE3, Nothing)

            ThisElement.ShapeFunctions(ThisElement.GP_R(JT, False), ThisElement.GP_S(JT, False), ThisElement.GP_T(JT), TLQ, Nothing)

            Q = ThisElement.GaussWeight(JT, False)

            X3R = 0
            X3S = 0
            X3T = 0
            Y3R = 0
            Y3S = 0
            Y3T = 0

            Z3R = 0
            Z3S = 0
            Z3T = 0

            X2X = 0.0#
            Y2Y = 0.0#
            Z2Z = 0.0#
            For I = 1 To EType
                X3R = X3R + SAVE1(I) * X(I)
                X3S = X3S + SAVE2(I) * X(I)
                X3T = X3T + SAVE3(I) * X(I)
                Y3R = Y3R + SAVE1(I) * Y(I)
                Y3S = Y3S + SAVE2(I) * Y(I)
                Y3T = Y3T + SAVE3(I) * Y(I)

                Z3R = Z3R + SAVE1(I) * Z(I)
                Z3S = Z3S + SAVE2(I) * Z(I)
                Z3T = Z3T + SAVE3(I) * Z(I)

                ' X2X, Y2Y and Z2Z interpolate the point's global location from the node
                ' coordinates.
                X2X = X2X + TLQ(I) * X(I)
                Y2Y = Y2Y + TLQ(I) * Y(I)
                Z2Z = Z2Z + TLQ(I) * Z(I)
            Next
            ' The equations are contained in Cook page 50 - 51
            QD = 0.0#
            PARA(1, 1) = X3R
            PARA(1, 2) = Y3R
            PARA(1, 3) = Z3R
            PARA(2, 1) = X3S
            PARA(2, 2) = Y3S
            PARA(2, 3) = Z3S
            PARA(3, 1) = X3T
            PARA(3, 2) = Y3T
            PARA(3, 3) = Z3T

            'PARA 3BY3-----MATRIX IN EQ. 1.6.3
            CommonCode.InvertAndDet3x3(PARA, PR)

            ' The arrays are re-created per Gauss point and released by Erase after the stress is
            ' computed.
            ReDim G11(6, 3 * EType)
            ReDim STRANL(6, 1)
            For I = 1 To EType  '----element shape functions arrangement

                DNX(I) = PR(1, 1) * SAVE1(I) + PR(1, 2) * SAVE2(I) + PR(1, 3) * SAVE3(I)
                DNY(I) = PR(2, 1) * SAVE1(I) + PR(2, 2) * SAVE2(I) + PR(2, 3) * SAVE3(I)
                DNZ(I) = PR(3, 1) * SAVE1(I) + PR(3, 2) * SAVE2(I) + PR(3, 3) * SAVE3(I)

                K = I * 3 - 2

                G11(1, K) = DNX(I)
                G11(1, K + 1) = 0.0#
                G11(1, K + 2) = 0.0#
                G11(2, K) = 0.0#
                G11(2, K + 1) = DNY(I)
                G11(2, K + 2) = 0.0#
                G11(3, K) = 0.0#
                G11(3, K + 1) = 0.0#
                G11(3, K + 2) = DNZ(I)
                G11(4, K) = DNY(I)
                G11(4, K + 1) = DNX(I)
                G11(4, K + 2) = 0.0#
                G11(5, K) = 0.0#
                G11(5, K + 1) = DNZ(I)
                G11(5, K + 2) = DNY(I)
                G11(6, K) = DNZ(I)
                G11(6, K + 1) = 0.0#
                G11(6, K + 2) = DNX(I)
            Next


            ' sect. 3.1 cook pg. 198
            For I = 1 To 6
                ' Strain is G11 times UL, then stress is Elasticity times strain minus the thermal
                ' vector, with QD reset after each row.
                For J = 1 To 1
                    For K = 1 To 3 * EType
                        QD = QD + G11(I, K) * UL(K)
                    Next
                    STRANL(I, J) = QD
                    QD = 0.0#
                Next J
            Next I
            For I = 1 To 6
                For J = 1 To 1
                    For K = 1 To 6
                        QD = QD + Elasticity(I, K) * STRANL(K, J)
                    Next
                    STRESS(I) = QD - XXX(I, 1)
                    QD = 0.0#
                Next J
            Next I
            Erase G11, STRANL

            SXC = STRESS(1)
            SYC = STRESS(2)
            SZC = STRESS(3)
            SXY = STRESS(4)
            SYZ = STRESS(5)
            SZX = STRESS(6)

            VMQ = Math.Sqrt(SXC ^ 2 + SYC ^ 2 + SZC ^ 2 - (SXC * SYC + SYC * SZC + SXC * SZC) + 3 * (SXY ^ 2 + SYZ ^ 2 + SZX ^ 2))

            '---Calculation of the 3-D principal stresses:
            Call StaticPrincStress3D(SXC, SYC, SZC, SZX, SXY, SYZ, S1, S2, S3)

            ' Coordinates are stored under the same IELE and JT keys as the stress values that
            ' follow.
            SetGaussPointCoordinates(IELE, JT, X2X, Y2Y, Z2Z)

            GaussPointValue(FieldValueType.StressXX, IELE, JT) = SXC
            GaussPointValue(FieldValueType.StressYY, IELE, JT) = SYC
            GaussPointValue(FieldValueType.StressZZ, IELE, JT) = SZC

            GaussPointValue(FieldValueType.StressXY, IELE, JT) = SXY
            GaussPointValue(FieldValueType.StressYZ, IELE, JT) = SYZ
            GaussPointValue(FieldValueType.StressZX, IELE, JT) = SZX

            GaussPointValue(FieldValueType.StressVonMises, IELE, JT) = VMQ

            GaussPointValue(FieldValueType.StressPrincipal1, IELE, JT) = S1
            GaussPointValue(FieldValueType.StressPrincipal2, IELE, JT) = S2
            GaussPointValue(FieldValueType.StressPrincipal3, IELE, JT) = S3


        Next
    End Sub

    ''' <summary>
    ''' Returns the three principal stresses of a symmetric stress tensor, sorted so that S1 &gt;=
    ''' S2 &gt;= S3, by solving its characteristic cubic.
    ''' </summary>
    Private Sub StaticPrincStress3D(ByRef SXX As Double, ByRef SYY As Double, ByRef SZZ As Double, _
                                     ByRef SXZ As Double, ByRef SXY As Double, ByRef SYZ As Double, _
                                     ByRef S1 As Double, ByRef S2 As Double, ByRef S3 As Double)

        ' solutuions of 3x3 models are alpha^3+a1*alpha^2+a2*alpha+a3=0
        ' Cardans Roos method page 151 Becke is called u^3+pu + q = 0

        Dim bccardano, omcardano, phicardano, uc, vc, pc, qc, Distc As Double
        Dim a As Double
        Dim b As Double ' = angle
        Dim c As Double ' = a2
        Dim e As Double ' = a3
        Dim a1 As Double
        Dim s4 As Double
        Dim s5 As Double
        Dim i As Double ' = discriminant
        Dim t1 As Double
        ' a1, s4 and s5 are the first, second and third invariants; the cubic is written as
        ' alpha^3 + a*alpha^2 + c*alpha + e, with a=-a1, c=s4 and e=-s5.
        a1 = SXX + SYY + SZZ
        s4 = SXX * SYY + SXX * SZZ + SYY * SZZ - SXY ^ 2 - SXZ ^ 2 - SYZ ^ 2
        s5 = SXX * SYY * SZZ - SXX * SYZ ^ 2 - SYY * SXZ ^ 2 - SZZ * SXY ^ 2 + 2.0# * SXY * SXZ * SYZ
        a = -a1
        c = s4
        e = -s5

        ' Substituting alpha = u - a/3 removes the square term, leaving u^3 + uc*u + vc = 0. Its
        ' discriminant i is zero or negative up to rounding for a symmetric tensor, whose three
        ' roots are all real.
        uc = c - a ^ 2 / 3.0#
        vc = e + (2 * a ^ 3 - 9 * a * c) / 27.0#
        i = vc ^ 2 / 4.0# + uc ^ 3 / 27.0#

        ' t1 and b are the modulus and the angle of a complex cube root w of -vc/2 plus sqrt(|i|)
        ' times the imaginary unit; pc and qc are its real and imaginary parts.
        t1 = CommonCode.CubeRoot(System.Math.Sqrt((-vc / 2.0#) ^ 2 + Math.Abs(i)))
        b = Math.Atan2(Math.Sqrt(Math.Abs(i)), -vc / 2.0#) / 3.0#

        pc = t1 * Math.Cos(b)
        qc = t1 * Math.Sin(b)
        ' The root is the real part of w - uc/(3w), shifted by -a/3. When w is zero, as for a
        ' hydrostatic 10,10,10 where uc=vc=0, the division is avoided and S1 = -a/3 = 10.
        If pc = 0.0# And qc = 0# Then
            S1 = -a / 3.0#
        Else
            ' Uniaxial SXX=100: a=-100, c=e=0, uc≈-3333.3, vc≈-74074, i≈0, t1≈33.33 and b=0, so S1
            ' = 33.33+33.33+33.33 = 100.
            S1 = pc - (uc * pc) / (3.0# * pc ^ 2 + 3.0# * qc ^ 2) - a / 3.0#
        End If
        ' The other two roots solve the quadratic left once S1 is removed: their sum is -a-S1, and
        ' this expression is its discriminant. It is clamped at zero so rounding cannot feed Sqrt
        ' a negative value; for the uniaxial case it is 0, giving S2=S3=0.
        i = Math.Max(-3.0# * S1 ^ 2 - 2.0# * a * S1 + a ^ 2 - 4.0# * c, 0)
        S2 = (-a - S1 + Math.Sqrt(i)) / 2.0#
        S3 = (-a - S1 - Math.Sqrt(i)) / 2.0#
        Dim SWAP As Double
        ' Three compare-and-swap steps order the roots largest first.
        If S1 < S2 Then
            SWAP = S1
            S1 = S2
            S2 = SWAP
        End If
        If S2 < S3 Then
            SWAP = S2
            S2 = S3
            S3 = SWAP
        End If
        If S1 < S2 Then
            SWAP = S1
            S1 = S2
            S2 = SWAP
        End If

    End Sub


End Class
