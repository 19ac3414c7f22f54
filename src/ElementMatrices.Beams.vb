' Builds element matrices for beams and solids: the 2D beam consistent mass or buckling geometric
' stiffness, the 3D beam stiffness and consistent mass, and diagonal lumped masses for solid
' elements. Each beam routine forms its matrix in the element's local axes first. It then rotates
' the matrix to global axes with a transpose·K·T product; for 3D beams the 3x3 direction-cosine
' matrix comes from OrientationTransformMatrixLine2. Stiffness3dBeam relies on Beam3dLocalMatrix
' writing only the lower triangle of a freshly zeroed array and then mirroring it. Every routine
' indexes from 1, so row and column 0 of each array are left unused.
Partial Class ElementMatrices

    ''' <summary>
    ''' Node coordinates are read from X(1..2) and Y(1..2), and m is overwritten with the 6x6 result
    ''' in global axes. The degrees of freedom per node are ordered u, v, rotation.
    ''' </summary>
    Private Shared Sub Beam2dMassOrStressStiffness(ByVal analysisType As ModelDataBase.AnalysisTypeType, _
                                                   ByRef X() As Double, _
                                                   ByRef Y() As Double, _
                                                   ByRef m(,) As Double, ByVal ElemID As Integer, _
                                                   ByVal thisElement As ElementWrapper)
        'returns the mass or stress stiffness matrix of a 2D beam element in m
        Dim a, j As Double
        Dim i, c As Integer
        Dim Co, Si, DX, DY As Double
        Dim xl As Double
        Dim E, AREA As Double
        Dim RHO As Double
        Dim LMatrix(6, 6), TMatrix(6, 6), TLMatrix(6, 6) As Double

        'These are the default values of E and Area etc.
        E = thisElement.Material().CalcPrincIzz()
        AREA = thisElement.Material().CalcArea1()
        RHO = thisElement.Material()(MaterialProp.Density)

        '-------- Get the basic information for the element
        DX = X(2) - X(1)
        DY = Y(2) - Y(1)
        ' For nodes at (0,0) and (3,4), xl=5, Co=0.6 and Si=0.8. Coincident nodes give xl=0, which
        ' makes Co and Si NaN.
        xl = Math.Sqrt(DX ^ 2 + DY ^ 2)
        Co = DX / xl    'cos(theta)
        Si = DY / xl    'sin(theta)
        ' Clearing is needed because each case writes only its nonzero entries. An analysis type
        ' not listed leaves a at 0, so m ends up all zero after scaling.
        Array.Clear(m, 0, m.Length)
        Select Case analysisType
            Case ModelDataBase.AnalysisTypeType.EigenBeam2D, ModelDataBase.AnalysisTypeType.ModalBeam2D
                ' The local entries are the axial pattern 1/3, 1/6 and the cubic bending terms,
                ' all later multiplied by a=ρ·A·L. For example, m(2,2) becomes 13ρAL/35.
                a = RHO * AREA * xl

                m(1, 1) = 1 / 3
                m(1, 4) = 1 / 6
                m(2, 2) = 13 / 35
                m(2, 3) = 11 * xl / 210
                m(2, 5) = 9 / 70
                m(2, 6) = -13 * xl / 420
                m(3, 2) = 11 * xl / 210
                m(3, 3) = xl * xl / 105
                m(3, 5) = 13 * xl / 420
                m(3, 6) = -xl * xl / 140
                m(4, 1) = 1 / 6
                m(4, 4) = 1 / 3
                m(5, 2) = 9 / 70
                m(5, 3) = 13 * xl / 420
                m(5, 5) = 13 / 35
                m(5, 6) = -11 * xl / 210
                m(6, 2) = -13 * xl / 420
                m(6, 3) = -xl * xl / 140
                m(6, 5) = -11 * xl / 210
                m(6, 6) = xl * xl / 105
            Case ModelDataBase.AnalysisTypeType.BucklingBeam2D
                ' Dividing the sum of the two Project values by 60 equals minus their average over
                ' 30. So m(2,2) ends as -avg·36/(30·xl). Only the transverse and rotation rows (2,
                ' 3, 5, 6) are set, and the axial rows stay zero.
                a = (-(Project(ElemID, 1, 1) + Project(ElemID, 2, 2))) / 60

                m(2, 2) = 1 / xl * 36
                m(5, 5) = 1 / xl * 36
                m(3, 3) = xl * 4
                m(6, 6) = xl * 4
                m(2, 3) = 3
                m(3, 2) = 3
                m(2, 5) = -(1 / xl) * 36
                m(5, 2) = -(1 / xl) * 36
                m(2, 6) = 3
                m(6, 2) = 3
                m(3, 5) = -3
                m(5, 3) = -3
                m(3, 6) = -xl
                m(6, 3) = -xl
                m(5, 6) = -3
                m(6, 5) = -3
        End Select

        For i = 1 To 6
            For j = 1 To 6
                m(i, j) *= a
            Next
        Next

        ' --- Transformation Matrix
        Array.Clear(LMatrix, 0, LMatrix.Length)

        ' Row 1 gives the local axial direction and row 2 the local transverse direction. The
        ' rotation stays 1 because the out-of-plane axis is the same in both systems. With Co=0.6
        ' and Si=0.8, the global vector (3,4) maps to local (5,0).
        LMatrix(1, 1) = Co
        LMatrix(1, 2) = Si
        LMatrix(2, 1) = -Si
        LMatrix(2, 2) = Co

        LMatrix(3, 3) = 1

        LMatrix(4, 4) = Co
        LMatrix(4, 5) = Si
        LMatrix(5, 4) = -Si
        LMatrix(5, 5) = Co

        LMatrix(6, 6) = 1

        ' TMatrix is the transpose of LMatrix.
        For i = 1 To 6
            For j = 1 To 6
                TMatrix(j, i) = LMatrix(i, j)
            Next
        Next

        ' TLMatrix = transpose(L)·m, computed from the local m before it is overwritten.
        For i = 1 To 6
            For j = 1 To 6
                TLMatrix(i, j) = 0
                For c = 1 To 6
                    TLMatrix(i, j) += TMatrix(i, c) * m(c, j)
                Next
            Next
        Next

        ' m can be overwritten here because TLMatrix already holds the product with the old m. The
        ' result is transpose(L)·m·L in global axes.
        For i = 1 To 6
            For j = 1 To 6
                m(i, j) = 0
                For c = 1 To 6
                    m(i, j) += TLMatrix(i, c) * LMatrix(c, j)
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' The 12x12 result is transpose(m)·KL·m. Here m is block-diagonal, holding four copies of MT
    ''' that cover the translations and rotations at each node.
    ''' </summary>
    Private Shared Function Stiffness3dBeam(ByVal ThisElement As ElementWrapper, ByVal material As MaterialWrapper) As ElementMatrix
        ' This routine will calculate the stiffness terms for BEAM3D
        ' elements. The Stiffness Matrix is returned as an ElementMatrix
        ' in the global axes.

        ' m represents the member orientation transformation matrix
        ' KL represents the stiffness with respect to the local element axes
        Dim m(12, 12) As Double

        Dim ml(12, 12) As Double
        Dim KL(12, 12) As Double
        Dim MT(3, 3) As Double
        Dim i, J, K, K1 As Integer
        Dim SUM As Double
        Dim T, TL(12, 12) As Double
        Dim Result As ElementMatrix

        Result = New ElementMatrix(2, 6, ThisElement.Links, True)

        OrientationTransformMatrixLine2(ThisElement, MT, True)

        ' SUM serves as a loop counter here and as an accumulator in the final product.
        For i = 1 To 3
            For SUM = 1 To 3
                m(i, SUM) = MT(i, SUM)
                m(i + 3, SUM + 3) = MT(i, SUM)
                m(i + 6, SUM + 6) = MT(i, SUM)
                m(i + 9, SUM + 9) = MT(i, SUM)
            Next
        Next

        ' ml is the transpose of m.
        For i = 1 To 12
            For SUM = 1 To 12
                ml(i, SUM) = m(SUM, i)
            Next
        Next

        ' KL was just declared, so it is all zero. Beam3dLocalMatrix depends on that because it
        ' writes only nonzero terms, leaving released degrees of freedom at zero.
        Beam3dLocalMatrix(ThisElement, KL, material)

        ' TL = KL·m. The next loop forms Result = ml·TL.
        For J = 1 To 12
            For i = 1 To 12
                T = 0
                For K1 = 1 To 12
                    T += KL(J, K1) * m(K1, i)
                Next
                TL(J, i) = T
            Next
        Next

        For J = 1 To 12
            For i = 1 To 12
                SUM = 0
                For K = 1 To 12
                    SUM += ml(J, K) * TL(K, i)
                Next
                Result(J, i) = SUM
            Next
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Builds the consistent mass in local axes inside Mass, then rotates it in place. Per node the
    ''' order is u, v, w, rx, ry, rz, with node 2 at 7 to 12. Only the entries set here are written;
    ''' all others keep whatever the caller passed in.
    ''' </summary>
    Private Shared Sub MassMatrix3dBeam(ByVal ThisElement As ElementWrapper, _
                                        ByRef X() As Double, _
                                        ByRef Y() As Double, _
                                        ByRef Z() As Double, _
                                        ByRef Mass(,) As Double, ByVal material As MaterialWrapper)
        Dim MT(3, 3) As Double
        Dim m As Double
        Dim N1, N2 As Integer
        Dim K, J, IR, IC, JC, IB, JB As Integer
        Dim II, JJ As Integer
        Dim L, Area1, Density As Double
        Dim PX(3), VX1, VX2 As Double
        Dim UL2 As Double
        Dim e As Double
        Dim BI(2, 2) As Double
        Dim H(4, 4) As Double

        Area1 = material.CalcArea1()
        Density = material(MaterialProp.Density)
        L = Math.Sqrt((X(2) - X(1)) ^ 2 + (Y(2) - Y(1)) ^ 2 + (Z(2) - Z(1)) ^ 2)

        ' BI is the linear pattern [2 1; 1 2] used for axial and torsional mass. H is the cubic
        ' bending pattern, whose L factors are applied where each entry is used.
        BI(1, 1) = 2
        BI(1, 2) = 1
        BI(2, 1) = 1
        BI(2, 2) = 2
        H(1, 1) = 156
        H(1, 2) = 22
        H(1, 3) = 54
        H(1, 4) = -13
        H(2, 1) = 22
        H(2, 2) = 4
        H(2, 3) = 13
        H(2, 4) = -3
        H(3, 1) = 54
        H(3, 2) = 13
        H(3, 3) = 156
        H(3, 4) = -22
        H(4, 1) = -13
        H(4, 2) = -3
        H(4, 3) = -22
        H(4, 4) = 4

        ' With ρ=1, A=1 and L=6, m=1 and e=1/70, so Mass(1,1)=2 and Mass(2,2)=156/70. UL2 uses
        ' Iyy+Izz in place of the area for the torsional rows.
        m = Density * Area1 * L / 6
        UL2 = Density * (material.CalcPrincIyy() + material.CalcPrincIzz()) * L / 6
        e = Density * Area1 * L / 420

        ' IR and IC select the 2x2 sub-block of H for a node pair: rows or columns 1 and 2 for
        ' node 1, and 3 and 4 for node 2. For N1=1 and N2=2, IR=1 and IC=3, so Mass(2,8)=54e and
        ' Mass(1,7)=m.
        For N1 = 1 To 2
            For N2 = 1 To 2
                IR = 2 * N1 - 1
                IC = 2 * N2 - 1
                Mass(6 * N1 - 5 + 0, 6 * N2 - 5 + 0) = BI(N1, N2) * m
                Mass(6 * N1 - 5 + 1, 6 * N2 - 5 + 1) = H(IR, IC) * e
                Mass(6 * N1 - 5 + 1, 6 * N2 - 5 + 5) = H(IR, IC + 1) * e * L
                Mass(6 * N1 - 5 + 2, 6 * N2 - 5 + 2) = H(IR, IC) * e
                ' The w–ry couplings take the opposite sign to the v–rz couplings. This matches
                ' the sign pattern of the XZ-plane terms in Beam3dLocalMatrix.
                Mass(6 * N1 - 5 + 2, 6 * N2 - 5 + 4) = -H(IR, IC + 1) * e * L
                Mass(6 * N1 - 5 + 3, 6 * N2 - 5 + 3) = BI(N1, N2) * UL2
                Mass(6 * N1 - 5 + 4, 6 * N2 - 5 + 2) = -H(IR + 1, IC) * e * L
                Mass(6 * N1 - 5 + 4, 6 * N2 - 5 + 4) = H(IR + 1, IC + 1) * e * L ^ 2
                Mass(6 * N1 - 5 + 5, 6 * N2 - 5 + 1) = H(IR + 1, IC) * e * L
                Mass(6 * N1 - 5 + 5, 6 * N2 - 5 + 5) = H(IR + 1, IC + 1) * e * L ^ 2
            Next
        Next

        ' Get the orientation transformation matrix
        OrientationTransformMatrixLine2(ThisElement, MT, True)

        ' Each pass handles one 6x6 node-pair block, with JC as the row start and JB as the column
        ' start.
        For N1 = 1 To 2
            For N2 = 1 To 2
                JC = 6 * N1 - 5
                JB = 6 * N2 - 5
                ' IB=0 handles the translational 3x3 block and IB=1 the rotational one. Each local
                ' block is diagonal here, so its diagonal is saved into PX before being
                ' overwritten with transpose(MT)·diag(PX)·MT.
                For IB = 0 To 1
                    PX(1) = Mass(JC + 1 - 1, JB + 1 - 1)
                    PX(2) = Mass(JC + 2 - 1, JB + 2 - 1)
                    PX(3) = Mass(JC + 3 - 1, JB + 3 - 1)
                    For J = 1 To 3
                        For K = 1 To 3
                            Mass(JC + J - 1, JB + K - 1) = MT(1, J) * MT(1, K) * PX(1) + MT(2, J) * MT(2, K) * PX(2) + MT(3, J) * MT(3, K) * PX(3)
                        Next
                    Next
                    JC = JC + 3
                    JB = JB + 3
                Next
                ' After the first loop, JC and JB both sit at start+6. This resets rows to the
                ' translations of node N1 and columns to the rotations of node N2.
                JC = JC - 6
                JB = JB - 3
                ' IB=0 handles the translation–rotation coupling block and IB=1 the
                ' rotation–translation block. The first loop did not touch these blocks, so they
                ' still hold local values. Each block has only two nonzeros, VX1 and VX2, and is
                ' rebuilt as transpose(MT)·C·MT.
                For IB = 0 To 1
                    VX1 = Mass(JC + 2, JB + 1)
                    VX2 = Mass(JC + 1, JB + 2)
                    For J = 1 To 3
                        JJ = JC + J - 1
                        For K = 1 To 3
                            II = JB + K - 1
                            Mass(JJ, II) = MT(3, J) * MT(2, K) * VX1 + MT(2, J) * MT(3, K) * VX2
                        Next
                    Next
                    JC = JC + 3
                    JB = JB - 3
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' KL is passed ByVal, but arrays are references, so the writes reach the caller's array. Local
    ''' order per node is u, v, w, twist, ry, rz, with node 2 at 7 to 12. The caller must pass a
    ''' zeroed array, since only nonzero terms are set.
    ''' </summary>
    Public Shared Sub Beam3dLocalMatrix(ByVal ThisElement As ElementWrapper, ByVal KL(,) As Double, ByVal material As MaterialWrapper)
        ' This routine is used to form the Local Stiffness matrix. Only the
        ' elements that have a non-zero value are set.
        ' The way that things work is 
        ' PL = Load vector in the local system = KL.UL
        ' UL = Displacement vector in the local system
        ' kl(12,12) = local stiffness matrix
        Dim AREA, E, I1, Y1, L As Double
        Dim G, AK, V, GI, EA As Double

        AREA = material.CalcArea1()
        E = material(MaterialProp.FirstMechanical)
        I1 = material.CalcPrincIyy()
        ' Y1 drives bending in the XY plane on entries 2, 6, 8 and 12. I1 drives bending in the XZ
        ' plane on 3, 5, 9 and 11.
        Y1 = material.CalcPrincIzz()
        AK = material.CalcTorsionConstant()
        V = material(MaterialProp.PoissonRatio)
        L = ThisElement.Length3D()
        ' For example, V=0.25 gives G=0.4·E.
        G = E / (2! * (1.0# + V))      'Shear modulus

        '    (*------------ Bending in XY Plane ------------
        If ThisElement.ReleaseRotWNode1 = True And ThisElement.ReleaseRotWNode2 = False Then
            ' pinned - fixed
            KL(2, 2) = 3 * E * Y1 / L ^ 3
            KL(8, 2) = -3 * E * Y1 / L ^ 3
            KL(8, 8) = 3 * E * Y1 / L ^ 3
            ' With the node-1 rotation released, entry 6 is dropped and the translational term
            ' falls from 12EI/L^3 to 3EI/L^3. For L=2 that is 0.375·EI instead of 1.5·EI.
            KL(12, 2) = 3 * E * Y1 / L ^ 2
            KL(12, 8) = -3 * E * Y1 / L ^ 2
            KL(12, 12) = 3 * E * Y1 / L
        ElseIf ThisElement.ReleaseRotWNode2 = True And ThisElement.ReleaseRotWNode1 = False Then
            ' fixed - pinned
            KL(2, 2) = 3 * E * Y1 / L ^ 3
            KL(6, 2) = 3 * E * Y1 / L ^ 2
            KL(6, 6) = 3 * E * Y1 / L
            KL(8, 2) = -3 * E * Y1 / L ^ 3
            KL(8, 6) = -3 * E * Y1 / L ^ 2
            KL(8, 8) = 3 * E * Y1 / L ^ 3
        ElseIf ThisElement.ReleaseRotWNode1 = True And ThisElement.ReleaseRotWNode2 = True Then
            ' Don't add anything: both ends pinned
        Else
            'BOTH ENDS ARE FIXED
            KL(2, 2) = 12 * E * Y1 / L ^ 3
            ' The XY-plane terms carry a positive sign on the rotation couplings, while the
            ' XZ-plane block below uses the opposite sign on them.
            KL(6, 2) = 6 * E * Y1 / L ^ 2
            KL(6, 6) = 4 * E * Y1 / L
            KL(8, 2) = -12 * E * Y1 / L ^ 3
            KL(8, 6) = -6 * E * Y1 / L ^ 2
            KL(8, 8) = 12 * E * Y1 / L ^ 3
            KL(12, 2) = 6 * E * Y1 / L ^ 2
            KL(12, 6) = 2 * E * Y1 / L
            KL(12, 8) = -6 * E * Y1 / L ^ 2
            KL(12, 12) = 4 * E * Y1 / L
        End If

        If ThisElement.ReleaseRotVNode1 = True And ThisElement.ReleaseRotVNode2 = False Then
            ' pinned - fixed
            KL(3, 3) = 3 * E * I1 / L ^ 3
            KL(9, 3) = -3 * E * I1 / L ^ 3
            KL(9, 9) = 3 * E * I1 / L ^ 3
            KL(11, 3) = -3 * E * I1 / L ^ 2
            KL(11, 9) = 3 * E * I1 / L ^ 2
            KL(11, 11) = 3 * E * I1 / L
        ElseIf ThisElement.ReleaseRotVNode2 = True And ThisElement.ReleaseRotVNode1 = False Then
            ' fixed - pinned
            KL(3, 3) = 3 * E * I1 / L ^ 3
            KL(5, 3) = -3 * E * I1 / L ^ 2
            KL(5, 5) = 3 * E * I1 / L
            KL(9, 3) = -3 * E * I1 / L ^ 3
            KL(9, 5) = 3 * E * I1 / L ^ 2
            KL(9, 9) = 3 * E * I1 / L ^ 3
        ElseIf ThisElement.ReleaseRotVNode1 = True And ThisElement.ReleaseRotVNode2 = True Then
            ' do nothing both end pinned
        Else
            ' both ends fixed
            KL(3, 3) = 12 * E * I1 / L ^ 3
            KL(5, 3) = -6 * E * I1 / L ^ 2
            KL(5, 5) = 4 * E * I1 / L
            KL(9, 3) = -12 * E * I1 / L ^ 3
            KL(9, 5) = 6 * E * I1 / L ^ 2
            KL(9, 9) = 12 * E * I1 / L ^ 3
            KL(11, 3) = -6 * E * I1 / L ^ 2
            KL(11, 5) = 2 * E * I1 / L
            KL(11, 9) = 6 * E * I1 / L ^ 2
            KL(11, 11) = 4 * E * I1 / L
        End If

        '----------------- Torsional stiffness ---------------------
        If (ThisElement.ReleaseRotUNode1 = True) Or _
         (ThisElement.ReleaseRotUNode2 = True) Then
            ' do nothing
        Else
            ' A release at either end leaves entries 4 and 10 with zero stiffness.
            GI = G * AK / L
            KL(4, 4) = GI
            KL(10, 4) = -GI ' k(7,1)
            KL(10, 10) = GI ' k(7,7)
        End If

        ' Axial stiffness is added whatever the releases are.
        EA = E * AREA / L
        KL(1, 1) = EA
        KL(7, 1) = -EA
        KL(7, 7) = EA
        ' Now make the upper triangle = lower
        Dim i, j As Integer
        ' Every entry set above lies on or below the diagonal. When j<i, the lower value is first
        ' copied upward; the later mirrored visit writes back that same value, so the lower
        ' triangle wins.
        For j = 1 To 12
            For i = 1 To 12
                KL(j, i) = KL(i, j)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sets only the diagonal, and each shape's factors sum to exactly ElementMass per direction.
    ''' For the three linear shapes, every one of the Etype·3 entries gets ElementMass/Etype; for
    ''' example, HEX8 with Etype 8 gives 24 entries of M/8.
    ''' </summary>
    Private Shared Sub MassLumpedSolid(ByVal Shape As ShapeType, ByVal Etype As Integer, ByVal MassMatrix(,) As Double, ByVal ElementMass As Double)
        Array.Clear(MassMatrix, 0, MassMatrix.Length)
        Select Case Shape
            Case ShapeType.TET4, ShapeType.WEDGE6, ShapeType.HEX8
                For i As Integer = 1 To Etype * 3
                    MassMatrix(i, i) = ElementMass / Etype
                Next

            Case ShapeType.PYR5
                ' each node carries .75* 1/4 mass of face plus .25*1/4 mass at tip
                For i As Integer = 1 To 12
                    ' Per direction, 4·0.1875 + 0.25 = 1.
                    MassMatrix(i, i) = ElementMass * 0.75 * 0.25
                Next
                ' Tip of pyramid (node 5)
                MassMatrix(13, 13) = ElementMass * 0.25
                MassMatrix(14, 14) = ElementMass * 0.25
                MassMatrix(15, 15) = ElementMass * 0.25

            Case ShapeType.TET10
                For i As Integer = 1 To 12
                    ' The first 12 entries take -0.05 and the other 18 take 0.2, giving 4·(-0.05)
                    ' + 6·0.2 = 1 per direction.
                    MassMatrix(i, i) = ElementMass * -0.05
                Next
                For i As Integer = 13 To 30
                    MassMatrix(i, i) = ElementMass * 0.2
                Next
            Case ShapeType.PYR13
                For i As Integer = 1 To 12
                    ' Per direction, 4·(-0.0875) - 0.05 + 4·0.2 + 4·0.15 = 1.
                    MassMatrix(i, i) = ElementMass * -0.0875
                Next
                ' Tip of pyramid (node 5)
                MassMatrix(13, 13) = ElementMass * -0.05
                MassMatrix(14, 14) = ElementMass * -0.05
                MassMatrix(15, 15) = ElementMass * -0.05
                For i As Integer = 16 To 27
                    MassMatrix(i, i) = ElementMass * 0.2
                Next
                For i As Integer = 28 To 39
                    MassMatrix(i, i) = ElementMass * 0.15
                Next
            Case ShapeType.WEDGE15
                For i As Integer = 1 To 18
                    ' Per direction, 6·(-1/9) + 3·(1/6) + 3·(2/9) + 3·(1/6) = 1.
                    MassMatrix(i, i) = ElementMass * (-1 / 9)
                Next
                For i As Integer = 19 To 27
                    MassMatrix(i, i) = ElementMass * (1 / 6)
                Next
                For i As Integer = 28 To 36
                    MassMatrix(i, i) = ElementMass * 0.222222222222222
                Next
                For i As Integer = 37 To 45
                    MassMatrix(i, i) = ElementMass * (1 / 6)
                Next
            Case ShapeType.HEX20
                For i As Integer = 1 To 24
                    ' Per direction, 8·(-1/8) + 12·(1/6) = 1.
                    MassMatrix(i, i) = ElementMass * (-1 / 8)
                Next
                For i As Integer = 25 To 60
                    MassMatrix(i, i) = ElementMass * (1 / 6)
                Next
            Case Else
                ' Any shape not listed raises this exception, leaving the cleared matrix all zero.
                Throw New System.Exception("E054723")
        End Select

    End Sub

    ''' <summary>
    ''' Fills a vector, not a matrix: 3·EType entries, each RHO·Volume/EType. For example, EType 4,
    ''' volume 2 and RHO 3 give 12 entries of 1.5. Entries beyond 3·EType are not touched.
    ''' </summary>
    Private Shared Sub MassMatrixSolidDiagonalLumped(ByVal thisElement As ElementWrapper, ByRef m() As Double, ByRef RHO As Double)
        Dim ElementVolume As Double
        Dim IR2, L As Integer
        ElementVolume = thisElement.Volume3D()
        L = thisElement.EType
        For IR2 = 1 To 3 * L
            m(IR2) = RHO * ElementVolume / L
        Next
    End Sub
End Class
