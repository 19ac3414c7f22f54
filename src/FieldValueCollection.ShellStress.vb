' Computes shell and solid post-processing results into this field-value collection: Mindlin shell
' stresses, stress-stiffness matrices, nodal gradients, nodal averages and vector magnitudes. For
' shells, SH_MINDLINShellStress puts coordinates and displacements into the element frame, packs
' the in-plane part for SH_STRES2D and the bending part for SH_MINDLINPlateStress, then combines
' both sets of resultants per node into face, principal and von Mises values stored through
' ElementValue. GenerateStressStiffness reads Gauss-point stresses already stored in this
' collection, so stresses must be filled before BuildStressStiffnessMatrices runs.
' GenerateVectorMagnitudes fills magnitude fields from their component fields.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Friend Class FieldValueCollection
    Implements IFieldValueGroup



    ''' <summary>
    ''' Results are computed node by node, with J running to EType, which acts as the node count
    ''' here. PL holds six values per node, as the 24 and 54 sizes below show for 4 and 9 nodes.
    ''' Only ElementValue entries of fieldValues for elemId are written; STRESL and analysisType are
    ''' not read in this body.
    ''' </summary>
    Private Sub SH_MINDLINShellStress(ByVal ThisElement As ElementWrapper, ByRef XL() As Double, ByRef YL() As Double, ByRef ZL() As Double, ByRef elemId As Integer, ByVal fieldValues As FieldValueCollection, ByRef ALPHA1 As Double, ByRef ALPHA2 As Double, ByRef Stiffness As PlateAndShellStiffness, ByRef STRESL(,) As Double, ByRef PL() As Double, ByVal material As MaterialWrapper, ByVal analysisType As ModelDataBase.AnalysisTypeType, ByVal temperatures() As Double)


        '--- Stress calculation subroutine for the Mindlin shell element ---

        Dim TransMat(3, 3) As Double
        Dim PLL() As Double
        Dim STRESLB(,) As Double
        Dim STRESLM(,) As Double
        Dim NDOF As Integer
        Dim J As Integer
        Dim SX, SY, SXY As Double
        Dim DUM1 As Double
        Dim DUM2 As Double
        Dim TS2 As Double
        Dim UShear As Double
        Dim VShear As Double
        Dim SX1, SY1, SY2 As Double
        Dim SIGX, SIGY, SIGMA As Double
        Dim SIGXT, SIGYT, SIGT As Double
        Dim VONM() As Double


        ' PLL holds three slots for each of up to nine nodes. STRESLM keeps membrane results in
        ' rows 1 to 3 and STRESLB keeps bending results in rows 1 to 5, with one column per node.
        ReDim PLL(27)
        ReDim STRESLM(8, 9)
        ReDim STRESLB(5, 9)

        Call ElementMatrices.OrientationTransformMatrixShell(ThisElement, TransMat)
        Call ElementMatrices.SH_TRANSFM(ThisElement, XL, YL, ZL, TransMat)

        ' Any EType other than 4 is treated as the nine-node case, giving 9 × 6 = 54 values.
        If ThisElement.EType = 4 Then
            NDOF = 24
        Else
            NDOF = 54
        End If

        Call ElementMatrices.SH_TRANSVECT(NDOF, PL, TransMat, 1)

        ' Copies values 1 and 2 of each six-value node group into the first two of its three
        ' slots: PL(6k-5) goes to PLL(3k-2) and PL(6k-4) to PLL(3k-1). For node 3, PL(13) and
        ' PL(14) go to PLL(7) and PLL(8). Every third slot stays zero, and SH_STRES2D skips those
        ' slots. All nine groups are copied whatever EType is.
        PLL(1) = PL(1)
        PLL(2) = PL(2)
        PLL(4) = PL(7)
        PLL(5) = PL(8)
        PLL(7) = PL(13)
        PLL(8) = PL(14)
        PLL(10) = PL(19)
        PLL(11) = PL(20)
        PLL(13) = PL(25)
        PLL(14) = PL(26)
        PLL(16) = PL(31)
        PLL(17) = PL(32)
        PLL(19) = PL(37)
        PLL(20) = PL(38)
        PLL(22) = PL(43)
        PLL(23) = PL(44)
        PLL(25) = PL(49)
        PLL(26) = PL(50)


        'Compute the membrane stresses
        Call Me.SH_STRES2D(ThisElement, ALPHA1, ALPHA2, PLL, STRESLM, Stiffness, XL, YL, temperatures)

        ' Reuses PLL for bending after the membrane call has finished with it, so this must stay
        ' after SH_STRES2D. Values 3, 4 and 5 of node k go to PLL(3k-2), PLL(3k) and PLL(3k-1), so
        ' values 4 and 5 swap places. For node 2, PL(9), PL(10) and PL(11) go to PLL(4), PLL(6)
        ' and PLL(5). All 27 slots are overwritten, so no membrane values remain.
        PLL(1) = PL(3)
        PLL(3) = PL(4)
        PLL(2) = PL(5)
        PLL(4) = PL(9)
        PLL(6) = PL(10)
        PLL(5) = PL(11)
        PLL(7) = PL(15)
        PLL(9) = PL(16)
        PLL(8) = PL(17)
        PLL(10) = PL(21)
        PLL(12) = PL(22)
        PLL(11) = PL(23)
        PLL(13) = PL(27)
        PLL(15) = PL(28)
        PLL(14) = PL(29)
        PLL(16) = PL(33)
        PLL(18) = PL(34)
        PLL(17) = PL(35)
        PLL(19) = PL(39)
        PLL(21) = PL(40)
        PLL(20) = PL(41)
        PLL(22) = PL(45)
        PLL(24) = PL(46)
        PLL(23) = PL(47)
        PLL(25) = PL(51)
        PLL(27) = PL(52)
        PLL(26) = PL(53)


        'Compute the X,Y bending stresses and XY shear stress
        Call SH_MINDLINPlateStress(ThisElement, STRESLB, PLL, ThisElement.EType, XL, YL, material(MaterialProp.FirstGeometric), Stiffness)

        ' Combines, for each node J, the membrane stresses SX, SY and SXY with the moment
        ' resultants DUM1, DUM2 and TS2 and the two transverse shears. VONM is reallocated on
        ' every pass, so no value carries over between nodes; only indices 9 to 18 are used.
        For J = 1 To ThisElement.EType
            SX = STRESLM(1, J)
            SY = STRESLM(2, J)
            SXY = STRESLM(3, J)
            DUM1 = STRESLB(1, J)
            DUM2 = STRESLB(2, J)
            TS2 = STRESLB(3, J)
            UShear = STRESLB(4, J)
            VShear = STRESLB(5, J)
            ReDim VONM(18)

            '--- Membrane ---
            SX1 = 0.5 * (SX - SY)
            ' The principal stresses are the Mohr-circle centre plus and minus the radius. With
            ' SX=100, SY=0 and SXY=0, SX1 is 50, the centre is 50 and the radius is 50, so SY2=100
            ' and SY1=0.
            SY2 = 0.5 * (SX + SY) + Sqrt(SX1 ^ 2 + SXY ^ 2)
            SY1 = 0.5 * (SX + SY) - Sqrt(SX1 ^ 2 + SXY ^ 2)
            VONM(13) = SY2
            VONM(14) = SY1
            ' This is plane-stress von Mises from the two principals, sqrt(s1² + s2² − s1·s2). For
            ' the example above it gives sqrt(10000) = 100.
            VONM(12) = Sqrt(SY2 ^ 2 + SY1 ^ 2 - SY2 * SY1)

            '--- Up face (+z) ---
            SIGXT = SX + (6 * DUM1 / (material(MaterialProp.FirstGeometric) ^ 2))
            ' The upper face adds the bending stress 6·M/t², where t is material(FirstGeometric).
            ' With M=10 and t=1, 60 is added to the membrane value. A zero t gives an infinite or
            ' NaN Double rather than an exception.
            SIGYT = SY + (6 * DUM2 / (material(MaterialProp.FirstGeometric) ^ 2))
            SIGT = SXY + (6 * TS2 / (material(MaterialProp.FirstGeometric) ^ 2))
            SX1 = 0.5 * (SIGXT - SIGYT)
            SY2 = 0.5 * (SIGXT + SIGYT) + Sqrt(SX1 ^ 2 + SIGT ^ 2)
            SY1 = 0.5 * (SIGXT + SIGYT) - Sqrt(SX1 ^ 2 + SIGT ^ 2)
            VONM(15) = SY2
            VONM(16) = SY1
            VONM(10) = Sqrt(SY2 ^ 2 + SY1 ^ 2 - SY2 * SY1)

            '--- Down face (-z) ---
            SIGX = SX - (6 * DUM1 / (material(MaterialProp.FirstGeometric) ^ 2))
            ' The lower face subtracts the same bending term, so the two faces differ only by the
            ' sign of the bending contribution.
            SIGY = SY - (6 * DUM2 / (material(MaterialProp.FirstGeometric) ^ 2))
            SIGMA = SXY - (6 * TS2 / (material(MaterialProp.FirstGeometric) ^ 2))
            SX1 = 0.5 * (SIGX - SIGY)
            SY2 = 0.5 * (SIGX + SIGY) + Sqrt(SX1 ^ 2 + SIGMA ^ 2)
            SY1 = 0.5 * (SIGX + SIGY) - Sqrt(SX1 ^ 2 + SIGMA ^ 2)
            VONM(17) = SY2
            VONM(18) = SY1
            VONM(9) = Sqrt(SY2 ^ 2 + SY1 ^ 2 - SY2 * SY1)

            '--- Store results ---
            fieldValues.ElementValue(FieldValueType.MomentU, elemId, J) = DUM1
            ' Moments and transverse shears are stored for every material type. The stress fields
            ' below are written only when the material is not a laminate.
            fieldValues.ElementValue(FieldValueType.MomentV, elemId, J) = DUM2
            fieldValues.ElementValue(FieldValueType.MomentUV, elemId, J) = TS2

            fieldValues.ElementValue(FieldValueType.ShearUW, elemId, J) = UShear
            fieldValues.ElementValue(FieldValueType.ShearVW, elemId, J) = VShear

            If material.MechanicalType <> MechanicalPropertiesType.Laminate Then
                ' VONM(9) holds the lower-face value, VONM(10) the upper-face value and VONM(12)
                ' the membrane value. The principal pairs are 15/16 (upper), 17/18 (lower) and
                ' 13/14 (membrane).
                fieldValues.ElementValue(FieldValueType.StressVonMisesBottom, elemId, J) = VONM(9)
                fieldValues.ElementValue(FieldValueType.StressVonMisesUpper, elemId, J) = VONM(10)

                fieldValues.ElementValue(FieldValueType.StressPrincipal1US, elemId, J) = VONM(15)
                fieldValues.ElementValue(FieldValueType.StressPrincipal2US, elemId, J) = VONM(16)
                fieldValues.ElementValue(FieldValueType.StressPrincipal1BS, elemId, J) = VONM(17)
                fieldValues.ElementValue(FieldValueType.StressPrincipal2BS, elemId, J) = VONM(18)

                fieldValues.ElementValue(FieldValueType.StressUU, elemId, J) = SX
                fieldValues.ElementValue(FieldValueType.StressVV, elemId, J) = SY
                fieldValues.ElementValue(FieldValueType.StressUV, elemId, J) = SXY

                fieldValues.ElementValue(FieldValueType.StressVonMisesMembrane, elemId, J) = VONM(12)
                fieldValues.ElementValue(FieldValueType.StressPrincipal1Membrane, elemId, J) = VONM(13)
                fieldValues.ElementValue(FieldValueType.StressPrincipal2Membrane, elemId, J) = VONM(14)
            End If
        Next J
    End Sub


    ''' <summary>
    ''' Fills STRESL rows 1 to 5 for each node KM with two bending moments, a twisting moment and
    ''' two transverse shears. It evaluates shape-function derivatives at the node's own natural
    ''' coordinates, maps them through the inverse Jacobian and applies the bending and shear blocks
    ''' of Stiffness. PL must hold three values per node, in the order the caller packs them.
    ''' </summary>
    Private Sub SH_MINDLINPlateStress(ByVal ThisElement As ElementWrapper, ByRef STRESL(,) As Double, ByRef PL() As Double, ByRef EType As Integer, ByRef X() As Double, ByRef Y() As Double, ByRef THICK As Double, ByRef Stiffness As PlateAndShellStiffness)


        '--- Generates stress resultants for the Mindlin shell element ---

        Dim R As Double
        Dim S As Double
        Dim VL(,) As Double
        Dim DYI(9) As Double
        Dim DXII(9) As Double
        Dim DB(3, 3) As Double
        Dim DG(2, 2) As Double
        Dim XX(2, 9) As Double
        Dim JINV(2, 2) As Double
        Dim JAC(2, 2) As Double
        Dim B(6) As Double
        Dim DXYJ As Double
        Dim II As Integer
        Dim KM As Integer
        Dim J As Integer
        Dim JM As Integer


        ' Unpacks three values per node and negates the third. Given the caller's packing, node k
        ' gets VL(1)=global value 3, VL(2)=value 5 and VL(3)=−value 4.
        ReDim VL(3, 9)
        J = 0
        For II = 1 To EType
            VL(1, II) = PL(J + 1)
            VL(2, II) = PL(J + 2)
            VL(3, II) = -PL(J + 3)
            J = J + 3
        Next II


        For KM = 1 To EType

            R = ThisElement.Node_R(KM)
            S = ThisElement.Node_S(KM)

            ' The derivatives are taken at the node's own (R, S) with the third coordinate set to
            ' 0, so the stresses come out at the nodes, not at Gauss points.
            Call ThisElement.ShapeFunctionDerivatives(R, S, 0.0#, DYI, DXII)

            ' SH_Jacobian fills JINV from the local X and Y coordinates. SH_MatrixMultiplyJinvD
            ' then writes per-node weights into XX rows 1 and 2, which the gradient sums below
            ' use.
            Call ElementMatrices.SH_Jacobian(DYI, DXII, DXYJ, X, Y, EType, JINV, JAC)

            Call ElementMatrices.SH_MatrixMultiplyJinvD(XX, DYI, DXII, EType, JINV)

            ' B accumulates with +=, so it has to be cleared for each node; otherwise the previous
            ' node's gradients would be added in.
            Array.Clear(B, 0, B.Length)

            ' B(1..3) are row-1 weighted sums of VL(1..3), and B(4..6) are the row-2 sums of the
            ' same values.
            For JM = 1 To EType
                B(1) = B(1) + XX(1, JM) * VL(1, JM)
                B(2) = B(2) + XX(1, JM) * VL(2, JM)
                B(3) = B(3) + XX(1, JM) * VL(3, JM)
                B(4) = B(4) + XX(2, JM) * VL(1, JM)
                B(5) = B(5) + XX(2, JM) * VL(2, JM)
                B(6) = B(6) + XX(2, JM) * VL(3, JM)
            Next JM

            ' Only the in-plane 2x2 block and the (6,6) term of Bending are used. DB(1,3), DB(3,1)
            ' and the other off-block entries stay zero, so the twisting moment is not coupled to
            ' the normal moments.
            DB(1, 1) = Stiffness.Bending(1, 1)
            DB(1, 2) = Stiffness.Bending(1, 2)
            DB(2, 1) = Stiffness.Bending(2, 1)
            DB(2, 2) = Stiffness.Bending(2, 2)
            DB(3, 3) = Stiffness.Bending(6, 6)

            ' The moments use B(2), the row-1 sum of VL(2), and B(6), the row-2 sum of VL(3). The
            ' twisting moment uses B(3)+B(5).
            STRESL(1, KM) = DB(1, 1) * B(2) + DB(1, 2) * B(6)
            STRESL(2, KM) = DB(2, 1) * B(2) + DB(2, 2) * B(6)
            STRESL(3, KM) = DB(3, 3) * (B(3) + B(5))

            ' Each shear strain is a row sum of VL(1) plus the node's own VL(2) or VL(3) value,
            ' multiplied by the Shear(4..5, 4..5) block.
            DG(1, 1) = Stiffness.Shear(4, 4)
            DG(1, 2) = Stiffness.Shear(4, 5)
            DG(2, 1) = Stiffness.Shear(5, 4)
            DG(2, 2) = Stiffness.Shear(5, 5)
            STRESL(4, KM) = DG(1, 1) * (B(1) + VL(2, KM)) + DG(1, 2) * (B(4) + VL(3, KM))
            STRESL(5, KM) = DG(2, 1) * (B(1) + VL(2, KM)) + DG(2, 2) * (B(4) + VL(3, KM))

        Next KM

        Return
    End Sub


    ''' <summary>
    ''' Fills STRESL rows 1 to 3 for each node with membrane stress from D · (B·u − thermal strain).
    ''' EXPANX and EXPANY scale one average element temperature, and the shear strain gets no
    ''' thermal part.
    ''' </summary>
    Private Sub SH_STRES2D(ByVal ThisElement As ElementWrapper, ByRef EXPANX As Double, ByRef EXPANY As Double, ByRef PL() As Double, ByRef STRESL(,) As Double, ByRef Stiffness As PlateAndShellStiffness, ByVal X() As Double, ByVal Y() As Double, ByVal temperatures() As Double)


        '--- Generates membrane stress resultants for the Mindlin shell element ---

        Dim XL(3) As Double
        Dim B(4, 24) As Double
        Dim D(4, 4) As Double
        Dim DXI(9) As Double
        Dim DYI(9) As Double
        Dim GP(24) As Double
        Dim XX(2, 2) As Double
        Dim YY(2, 2) As Double
        Dim DXY As Double

        Dim NODREF As Integer
        Dim J As Integer
        Dim K As Integer
        Dim M As Integer
        Dim AVET As Double

        ' Packs two values per node by skipping every slot whose index is a multiple of 3. NODREF
        ' runs 1, 2, 4, 5, 7, 8, and so on; at K=3, NODREF reaches 3, and since 3 Mod 3 = 0 it
        ' moves on to 4.
        NODREF = 0

        For K = 1 To 2 * ThisElement.EType
            NODREF = NODREF + 1
            If (NODREF Mod 3.0#) = 0 Then NODREF = NODREF + 1
            GP(K) = PL(NODREF)
        Next K
        ' AVET is the mean of the first EType nodal temperatures, read from index 1. For
        ' temperatures 10, 20, 30 and 40 it is 25.
        AVET = 0
        For K = 1 To ThisElement.EType
            AVET = AVET + temperatures(K) / ThisElement.EType
        Next K

        ' Builds a 3x3 matrix from rows and columns 1, 2 and 6 of the 6x6 Membrane matrix, so the
        ' third strain and stress component pairs with index 6.
        D(1, 1) = Stiffness.Membrane(1, 1)
        D(1, 2) = Stiffness.Membrane(1, 2)
        D(1, 3) = Stiffness.Membrane(1, 6)
        D(2, 1) = Stiffness.Membrane(2, 1)
        D(2, 2) = Stiffness.Membrane(2, 2)
        D(2, 3) = Stiffness.Membrane(2, 6)
        D(3, 1) = Stiffness.Membrane(6, 1)
        D(3, 2) = Stiffness.Membrane(6, 2)
        D(3, 3) = Stiffness.Membrane(6, 6)

        For K = 1 To ThisElement.EType

            ' The derivatives are taken at each node's natural coordinates. XX sits in the
            ' argument position that JINV takes in SH_MINDLINPlateStress, and its entries weight
            ' the derivatives below.
            Call ThisElement.ShapeFunctionDerivatives(ThisElement.Node_R(K), ThisElement.Node_S(K), 0.0#, DYI, DXI)

            Call ElementMatrices.SH_Jacobian(DYI, DXI, DXY, X, Y, ThisElement.EType, XX, YY)


            For M = 1 To ThisElement.EType

                ' Row 1 fills odd columns, row 2 fills even columns, and row 3 copies both.
                ' Entries such as (1, even) and (2, odd) are never written and keep their initial
                ' zero. Each node rewrites the same positions, so B needs no clearing.
                B(1, (M - 1) * 2 + 1) = XX(1, 1) * DYI(M) + XX(1, 2) * DXI(M)
                B(2, (M - 1) * 2 + 2) = XX(2, 1) * DYI(M) + XX(2, 2) * DXI(M)
                B(3, (M - 1) * 2 + 1) = B(2, (M - 1) * 2 + 2)
                B(3, (M - 1) * 2 + 2) = B(1, (M - 1) * 2 + 1)

            Next M

            '     Stress ---
            XL(1) = -EXPANX * AVET
            ' XL starts from the thermal strain −α·AVET in both directions. With α=1e-5 and
            ' AVET=25, each starts at −2.5e-4 before the B·u terms are added.
            XL(2) = -EXPANY * AVET
            XL(3) = 0
            For J = 1 To 2 * ThisElement.EType
                XL(1) = XL(1) + B(1, J) * GP(J)
                XL(2) = XL(2) + B(2, J) * GP(J)
                XL(3) = XL(3) + B(3, J) * GP(J)
            Next J
            ' Stress is D times the net strain, so a free thermal expansion that exactly matches
            ' α·AVET gives zero stress.
            STRESL(1, K) = D(1, 1) * XL(1) + D(1, 2) * XL(2) + D(1, 3) * XL(3)
            STRESL(2, K) = D(2, 1) * XL(1) + D(2, 2) * XL(2) + D(2, 3) * XL(3)
            STRESL(3, K) = D(3, 1) * XL(1) + D(3, 2) * XL(2) + D(3, 3) * XL(3)

        Next K

        Return
    End Sub


    ''' <summary>
    ''' Sets up Project storage for model.NEGESGlobal elements. Matrices are computed and copied
    ''' only for volume elements and LINE2 elements; other elements get nothing written after
    ''' initialization.
    ''' </summary>
    Private Sub BuildStressStiffnessMatrices(ByVal model As ModelData)


        Dim EID As Integer
        Dim J As Integer
        Dim K As Integer
        Dim StressStiffness(,) As Double
        Dim thisElement As ElementWrapper

        Project.InitializeStressStiffness(model.NEGESGlobal)
        For EID = 1 To model.NEGESGlobal
            thisElement = model.element(EID)
            ' ReDim gives a fresh zero matrix for each element. GenerateStressStiffness adds into
            ' it, so reusing the array would mix in the previous element's terms. Both indices run
            ' from 1 to EType.
            ReDim StressStiffness(thisElement.EType, thisElement.EType)
            If thisElement.IsVolume() = True Or thisElement.Shape = ShapeType.LINE2 Then
                GenerateStressStiffness(StressStiffness, EID, model.element(EID))
                For J = 1 To thisElement.EType
                    For K = 1 To thisElement.EType
                        Project.StressStiffness(EID, J, K) = StressStiffness(J, K)
                    Next K
                Next J
            End If
        Next EID
    End Sub


    ''' <summary>
    ''' Adds into StressStiffness and does not clear it first. For volume elements it sums, over
    ''' Gauss points, weight × Jacobian factor × ∇N_i·σ·∇N_j. σ is the symmetric stress tensor read
    ''' from this collection's Gauss-point values for EID. LINE2 elements get only two diagonal
    ''' entries.
    ''' </summary>
    Private Sub GenerateStressStiffness(ByRef StressStiffness(,) As Double, ByVal EID As Integer, ByVal thisElement As ElementWrapper)


        ' ------- Code to generate stress stiffness matrices -----
        'based on Equation 19.99 of Bathe's FEM book

        Dim derivatives(thisElement.EType, 3) As Double
        Dim invJacobian As Double
        Dim Jacobian(3, 3) As Double
        Dim invJacobianTrans(3, 3) As Double
        Dim B(3, thisElement.EType) As Double
        Dim XX As Double
        Dim W As Double
        Dim NS, IJ, IK As Integer
        Dim J As Integer
        Dim K As Integer

        Dim DNDX(thisElement.EType), DNDY(thisElement.EType), DNDZ(thisElement.EType) As Double
        Dim X(thisElement.EType), Y(thisElement.EType), Z(thisElement.EType) As Double

        Dim R As Integer

        ' Caches the nodal coordinates once, because the Jacobian sums use them at every Gauss
        ' point.
        For R = 1 To thisElement.EType
            X(R) = thisElement.GetX(R)
            Y(R) = thisElement.GetY(R)
            Z(R) = thisElement.GetZ(R)
        Next R

        If thisElement.IsVolume = True Then

            For NS = 1 To thisElement.NumberOfGaussianPoints

                Call thisElement.ShapeFunctionDerivatives(thisElement.GP_R(NS), thisElement.GP_S(NS), thisElement.GP_T(NS), DNDX, DNDY, DNDZ)
                ' Each Jacobian row sums one natural-coordinate derivative against the x, y or z
                ' coordinates; for example, A21 is Σ DNDY·X.
                Dim A11 As Double = 0
                Dim A21 As Double = 0
                Dim A31 As Double = 0
                Dim A12 As Double = 0
                Dim A22 As Double = 0
                Dim A32 As Double = 0
                Dim A13 As Double = 0
                Dim A23 As Double = 0
                Dim A33 As Double = 0
                For J = 1 To thisElement.EType
                    A11 = A11 + DNDX(J) * X(J)
                    A21 = A21 + DNDY(J) * X(J)
                    A31 = A31 + DNDZ(J) * X(J)
                    A12 = A12 + DNDX(J) * Y(J)
                    A22 = A22 + DNDY(J) * Y(J)
                    A32 = A32 + DNDZ(J) * Y(J)
                    A13 = A13 + DNDX(J) * Z(J)
                    A23 = A23 + DNDY(J) * Z(J)
                    A33 = A33 + DNDZ(J) * Z(J)
                Next J


                'Form Jacobian 
                Jacobian(1, 1) = A11
                Jacobian(1, 2) = A12
                Jacobian(1, 3) = A13
                Jacobian(2, 1) = A21
                Jacobian(2, 2) = A22
                Jacobian(2, 3) = A23
                Jacobian(3, 1) = A31
                Jacobian(3, 2) = A32
                Jacobian(3, 3) = A33

                'Invert Jacobian to get derivatives
                invJacobian = CommonCode.InvertAndDet3x3(Jacobian, invJacobianTrans)

                ' Transform derivatives into global coords.
                For J = 1 To thisElement.EType
                    ' invTransJacobian holds the inverse from InvertAndDet3x3. The value it
                    ' returns, kept in invJacobian, is the factor multiplied with the Gauss weight
                    ' below. Each B row is one global derivative per node.
                    B(1, J) = invJacobianTrans(1, 1) * DNDX(J) + invJacobianTrans(1, 2) * DNDY(J) + invJacobianTrans(1, 3) * DNDZ(J)
                    B(2, J) = invJacobianTrans(2, 1) * DNDX(J) + invJacobianTrans(2, 2) * DNDY(J) + invJacobianTrans(2, 3) * DNDZ(J)
                    B(3, J) = invJacobianTrans(3, 1) * DNDX(J) + invJacobianTrans(3, 2) * DNDY(J) + invJacobianTrans(3, 3) * DNDZ(J)
                Next J

                ' derivatives is B transposed, with node as the first index, so the stress
                ' products below can loop per node.
                For IJ = 1 To 3
                    For IK = 1 To thisElement.EType
                        derivatives(IK, IJ) = B(IJ, IK)
                    Next IK
                Next IJ

                ' bT(IK, i) = Σ_j dN_IK/dx_j · σ_ji. The three blocks use the tensor rows (XX, XY,
                ' ZX), (XY, YY, YZ) and (ZX, YZ, ZZ).
                Dim bT(thisElement.EType, 3) As Double
                For IK = 1 To thisElement.EType

                    XX = 0
                    XX = XX + derivatives(IK, 1) * Me.GaussPointValue(FieldValueType.StressXX, EID, NS)
                    XX = XX + derivatives(IK, 2) * Me.GaussPointValue(FieldValueType.StressXY, EID, NS)
                    XX = XX + derivatives(IK, 3) * Me.GaussPointValue(FieldValueType.StressZX, EID, NS)
                    bT(IK, 1) = XX

                    XX = 0
                    XX = XX + derivatives(IK, 1) * Me.GaussPointValue(FieldValueType.StressXY, EID, NS)
                    XX = XX + derivatives(IK, 2) * Me.GaussPointValue(FieldValueType.StressYY, EID, NS)
                    XX = XX + derivatives(IK, 3) * Me.GaussPointValue(FieldValueType.StressYZ, EID, NS)
                    bT(IK, 2) = XX

                    XX = 0
                    XX = XX + derivatives(IK, 1) * Me.GaussPointValue(FieldValueType.StressZX, EID, NS)
                    XX = XX + derivatives(IK, 2) * Me.GaussPointValue(FieldValueType.StressYZ, EID, NS)
                    XX = XX + derivatives(IK, 3) * Me.GaussPointValue(FieldValueType.StressZZ, EID, NS)
                    bT(IK, 3) = XX
                Next IK

                'Premultiply by weight factor, Jacobian determinant, and shape function multiplication..
                XX = thisElement.GaussWeight(NS)
                ' Example: with weight 8, factor 0.125, σ = diag(100, 0, 0), dN1/dx = 0.5 and
                ' dN2/dx = −0.5, entry (1,2) gains 8 · 0.125 · (0.5 · 100 · −0.5) = −25.
                For IK = 1 To thisElement.EType
                    For IJ = 1 To thisElement.EType
                        W = 0

                        For K = 1 To 3
                            W = W + bT(IK, K) * B(K, IJ)
                        Next K

                        StressStiffness(IK, IJ) = StressStiffness(IK, IJ) + XX * invJacobian * W
                    Next IJ
                Next IK

            Next NS

        ElseIf thisElement.Shape = ShapeType.LINE2 Then
            ' A LINE2 element gets its node 1 and node 2 tensile-force values on the diagonal. The
            ' off-diagonal entries keep the zeros from the caller's ReDim.
            StressStiffness(1, 1) = Me.ElementValue(FieldValueType.ForceTensile, EID, 1)
            StressStiffness(2, 2) = Me.ElementValue(FieldValueType.ForceTensile, EID, 2)
        End If

    End Sub


    ''' <summary>
    ''' Gradients are evaluated at each node's natural coordinates. They are scaled by factorX,
    ''' factorY and factorZ and written to index II of the output arrays, which must reach index
    ''' EType. X and Y are fixed at 21 entries, which limits EType to 20.
    ''' </summary>
    Private Sub GradOfFieldValue(ByVal thisElement As ElementWrapper, ByRef GradX() As Double, ByRef GradY() As Double, ByRef GradZ() As Double, ByVal fieldValueToUse As FieldValueType, ByVal material As MaterialWrapper, ByVal analysisType As ModelDataBase.AnalysisTypeType, ByVal [is3d] As Boolean, Optional ByVal factorX As Double = 1.0, Optional ByVal factorY As Double = 1.0, Optional ByVal factorZ As Double = 1.0)

        'this sub computes the X and Y derivatives of a specified field value defined on the nodes of an element, at the element's nodes.

        'derivatives are computed by inverting the Jacobian of the element, but the Jacobian is computed by
        'using the X, Y, and Z values AT THE NODES of the element

        'basic method used is to successively compute the derivative of each shape function, and the field value,
        'then sum the products of the two.  The derivatives are then premultiplied by the inverse of the Jacobian.

        Dim BJ(3, 3), INVBJ(3, 3) As Double

        Dim EType As Integer
        Dim J As Integer
        Dim II As Integer

        Dim X(20), Y(20) As Double
        Dim DNDX(), DNDY(), DNDZ() As Double
        Dim invTransMat(3, 3) As Double

        ' ---
        EType = thisElement.EType
        ReDim DNDX(EType), DNDY(EType), DNDZ(EType)

        ' The local coordinates come from the columns of invTransMat: local x = M(1,1)·gx +
        ' M(2,1)·gy + M(3,1)·gz. Z is still read from the global GetZ below.
        If thisElement.IsFlat = True And [is3d] = True Then
            'for 3-D flat plate elements, the input coordinates
            'contain values in the global (model) coordinate system. It is necessary to transform
            'these quantities into the local (flat element) coordinate system.

            Call ElementMatrices.OrientationTransformMatrixShell(thisElement, invTransMat)
            For J = 1 To EType
                X(J) = invTransMat(1, 1) * thisElement.GetX(J) + invTransMat(2, 1) * thisElement.GetY(J) + invTransMat(3, 1) * thisElement.GetZ(J)
                Y(J) = invTransMat(1, 2) * thisElement.GetX(J) + invTransMat(2, 2) * thisElement.GetY(J) + invTransMat(3, 2) * thisElement.GetZ(J)
            Next J
        Else
            For J = 1 To EType
                X(J) = thisElement.GetX(J)
                Y(J) = thisElement.GetY(J)
            Next J
        End If

        For II = 1 To EType

            'Get value of shape functions and derivatives 
            Call thisElement.ShapeFunctionDerivatives(thisElement.Node_R(II), thisElement.Node_S(II), thisElement.Node_T(II), DNDX, DNDY, DNDZ)
            '
            'Form Jacobian 
            '
            BJ(1, 1) = 0
            BJ(1, 2) = 0
            BJ(1, 3) = 0
            BJ(2, 1) = 0
            BJ(2, 2) = 0
            BJ(2, 3) = 0
            BJ(3, 1) = 0
            BJ(3, 2) = 0
            BJ(3, 3) = 0

            For J = 1 To EType
                BJ(1, 1) = BJ(1, 1) + DNDX(J) * X(J)
                BJ(2, 1) = BJ(2, 1) + DNDY(J) * X(J)
                BJ(3, 1) = BJ(3, 1) + DNDZ(J) * X(J)
                BJ(1, 2) = BJ(1, 2) + DNDX(J) * Y(J)
                BJ(2, 2) = BJ(2, 2) + DNDY(J) * Y(J)
                BJ(3, 2) = BJ(3, 2) + DNDZ(J) * Y(J)
                BJ(1, 3) = BJ(1, 3) + DNDX(J) * thisElement.GetZ(J)
                BJ(2, 3) = BJ(2, 3) + DNDY(J) * thisElement.GetZ(J)
                BJ(3, 3) = BJ(3, 3) + DNDZ(J) * thisElement.GetZ(J)
            Next J

            ' Flat elements invert with InvertAndDet2x2 and other elements with the 3x3 routine.
            ' The returned value is not kept here.
            If thisElement.IsFlat = True Then
                CommonCode.InvertAndDet2x2(BJ, INVBJ)
            Else
                CommonCode.InvertAndDet3x3(BJ, INVBJ)
            End If

            GradX(II) = 0 : GradY(II) = 0 : GradZ(II) = 0
            For J = 1 To EType
                ' The field value is read from this collection through its default member, for the
                ' node that thisElement(J) returns, so nodal values must already be present for
                ' that field.
                GradX(II) = GradX(II) + (INVBJ(1, 1) * DNDX(J) + INVBJ(1, 2) * DNDY(J) + INVBJ(1, 3) * DNDZ(J)) * Me(fieldValueToUse, thisElement(J))
                GradY(II) = GradY(II) + (INVBJ(2, 1) * DNDX(J) + INVBJ(2, 2) * DNDY(J) + INVBJ(2, 3) * DNDZ(J)) * Me(fieldValueToUse, thisElement(J))
                GradZ(II) = GradZ(II) + (INVBJ(3, 1) * DNDX(J) + INVBJ(3, 2) * DNDY(J) + INVBJ(3, 3) * DNDZ(J)) * Me(fieldValueToUse, thisElement(J))
            Next J

            GradX(II) = GradX(II) * factorX
            GradY(II) = GradY(II) * factorY
            GradZ(II) = GradZ(II) * factorZ

            ' Rotates the gradient back using rows of the same matrix, the reverse of the column
            ' use above. The newly computed GradZ is replaced: with an identity matrix, GradX and
            ' GradY are unchanged and GradZ becomes 0.
            If thisElement.IsFlat = True And [is3d] = True Then
                Dim DUMMY1 As Double = invTransMat(1, 1) * GradX(II) + invTransMat(1, 2) * GradY(II)
                Dim DUMMY2 As Double = invTransMat(2, 1) * GradX(II) + invTransMat(2, 2) * GradY(II)
                Dim DUMMY3 As Double = invTransMat(3, 1) * GradX(II) + invTransMat(3, 2) * GradY(II)

                GradX(II) = DUMMY1
                GradY(II) = DUMMY2
                GradZ(II) = DUMMY3
            End If

        Next II
    End Sub


    ''' <summary>
    ''' Each class averages on its own. They run in the enumeration order of Items.Values and share
    ''' the same model.
    ''' </summary>
    Public Sub GenerateNodalAveragedFieldValues(ByVal model As ModelData)


        'loop through each field value class defined in this collection,
        'generating nodal average field values for each class

        Dim fieldValueClass As FieldValueClass

        'generate nodal average values for each field value
        For Each fieldValueClass In Items.Values
            fieldValueClass.GenerateNodalAveragedFieldValues(model)
        Next fieldValueClass
    End Sub


    ''' <summary>
    ''' The dictionary serves as a set of magnitude fields. Assigning through Item adds or
    ''' overwrites, so several fields that point to the same magnitude produce one entry. A value
    ''' equal to UndefinedValue marks an entry with no data.
    ''' </summary>
    Public Sub GenerateVectorMagnitudes()


        'this subroutine compiles a list of vector magnitude field values to be computed, then
        ' generates data for each of the field values in the list

        Const UndefinedValue As Double = 1.0633823966279327E+37

        Dim vectorMagnitudes As Dictionary(Of FieldValueType, Integer) = New Dictionary(Of FieldValueType, Integer)
        Dim fieldValueCompX, fieldValueCompY, fieldValueCompZ As FieldValueType
        Dim valueX, valueY, valueZ As Double
        Dim NodeNum, ElementNum, J As Integer

        For Each field As FieldValueType In Items.Keys
            ' Only fields whose VectorMag result converts to a positive integer have a magnitude
            ' to compute.
            If CInt(VectorMag(field)) > 0 Then vectorMagnitudes.Item(VectorMag(field)) = 0
        Next

        'now find all vector magnitude components to be computed
        For Each field2 As FieldValueType In vectorMagnitudes.Keys
            ' The component fields are looked up once per magnitude field and reused for every
            ' node and element slot.
            fieldValueCompX = VectorXComponent(field2)
            fieldValueCompY = VectorYComponent(field2)
            fieldValueCompZ = VectorZComponent(field2)

            'now go through and find the vector magnitudes for each nodal/element combination having defined values
            For NodeNum = 1 To NumberOfNodes()
                valueX = Me.NodeValue(fieldValueCompX, NodeNum)
                valueY = Me.NodeValue(fieldValueCompY, NodeNum)
                valueZ = Me.NodeValue(fieldValueCompZ, NodeNum)
                ' A magnitude is written when at least one component is defined, and undefined
                ' components count as zero. For example, x=3, y undefined and z=4 gives 5. When
                ' all three are undefined, the magnitude entry is left untouched.
                If valueX <> UndefinedValue Or valueY <> UndefinedValue Or valueZ <> UndefinedValue Then
                    If valueX = UndefinedValue Then valueX = 0
                    If valueY = UndefinedValue Then valueY = 0
                    If valueZ = UndefinedValue Then valueZ = 0
                    Me.NodeValue(field2, NodeNum) = Sqrt(valueX ^ 2 + valueY ^ 2 + valueZ ^ 2)
                End If
            Next

            For ElementNum = 1 To NumberOfElements()
                ' Element results are scanned over a fixed 20 slots per element, whatever the
                ' element's node count; slots with no data are skipped by the undefined test.
                For J = 1 To 20
                    valueX = Me.ElementValue(fieldValueCompX, ElementNum, J)
                    valueY = Me.ElementValue(fieldValueCompY, ElementNum, J)
                    valueZ = Me.ElementValue(fieldValueCompZ, ElementNum, J)
                    If valueX <> UndefinedValue Or valueY <> UndefinedValue Or valueZ <> UndefinedValue Then
                        If valueX = UndefinedValue Then valueX = 0
                        If valueY = UndefinedValue Then valueY = 0
                        If valueZ = UndefinedValue Then valueZ = 0
                        Me.ElementValue(field2, ElementNum, J) = Sqrt(valueX ^ 2 + valueY ^ 2 + valueZ ^ 2)
                    End If
                Next
            Next
        Next field2

    End Sub


End Class
