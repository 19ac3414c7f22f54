' Computes element stresses from nodal results already stored in this collection, and writes them
' back per element and per element node through ElementValue. The dynamic-response path first
' gathers node displacements into a node-major vector and stops if any node's value equals a fixed
' marker. It then branches on analysis type and element geometry: bars use a closed-form axial
' stress, flat and axisymmetric elements go through ElementMatrices.StressMembrane, and solids go
' through DrStressSolid, which builds an elasticity matrix and a strain-displacement matrix at
' each node. The static path gathers coordinates, all degrees of freedom and optional nodal
' temperature differences, picks material coefficients, then passes work to a per-element-kind
' routine, optionally also at Gauss points.
Option Strict On

Imports System.Math

Partial Friend Class FieldValueCollection
    Implements IFieldValueGroup



#Region " Dynamic Response Stress Calculation"

        ''' <summary>
        ''' Fills the stress fields of one element from this collection's nodal displacements. Only
        ''' the DynResp2D, DynRespAxi and DynResp3D analysis types produce output; line elements
        ''' with Spring material are skipped.
        ''' </summary>
        Private Sub GenerateDynRespStresses(ByVal material As MaterialWrapper, ByVal analysisType As ModelDataBase.AnalysisTypeType, _
                                            ByVal thisElement As ElementWrapper, ByVal elemId As Integer, ByVal dofsPerNode As Integer)
            Dim dispErr As Boolean = False
            Dim I As Integer
            Dim STRESG, STRESS(,) As Double
            Dim Young, EXPAN As Double
            Dim ES() As Double
            Dim DISPL(), Cx(), Xl(), Yl(), Zl() As Double
            Dim ELEMENT_NODES As Integer
            Dim dspn As Integer
            Const MAXINODE As Byte = 20
            'if atleast ONE node was not calculated-> yields not calculated-> stresses not calculated
            ReDim STRESS(12, 20), Xl(MAXINODE), Yl(MAXINODE), Zl(MAXINODE)
            ' ES holds 36 entries, matching the Props(1..36) slots DrStressSolid reads for a full
            ' user matrix. Cx stays all zero and is passed as the nodal temperatures.
            ReDim ES(36), Cx(MAXINODE)
            ' DISPL is sized from dofsPerNode, but the loop below writes only 2 or 3 values per
            ' node, as the analysis type dictates, so dofsPerNode must be at least that count.
            ReDim DISPL(dofsPerNode * 20)
            ' EType is used as the node count in every loop, so it must not exceed MAXINODE (20),
            ' the size of the coordinate arrays.
            ELEMENT_NODES = thisElement.EType

            Array.Clear(DISPL, 0, DISPL.Length)
            ' dspn is the running offset into DISPL. It advances by the number of components
            ' stored for each node, which keeps node I's block contiguous.
            dspn = 0
            For I = 1 To ELEMENT_NODES
                Xl(I) = thisElement.GetX(I)
                Yl(I) = thisElement.GetY(I)
                Zl(I) = thisElement.GetZ(I)

                'little trick to make things simpler, maybe in some special cases it could be wrong (but not in the normal case)
                Select Case analysisType

                    ' 2D and axisymmetric layout is u1,v1,u2,v2,... For example, node 3 writes
                    ' DISPL(5) and DISPL(6).
                    Case ModelDataBase.AnalysisTypeType.DynResp2D, ModelDataBase.AnalysisTypeType.DynRespAxi
                        DISPL(dspn + 1) = Me(FieldValueType.DisplacementX, thisElement(I))
                        DISPL(dspn + 2) = Me(FieldValueType.DisplacementY, thisElement(I))
                        ' Exact equality against the fixed marker value; per the note above, any
                        ' single matching component marks the whole element as not computable.
                        If DISPL(dspn + 1) = 1.0633823966279327E+37 Then dispErr = True
                        If DISPL(dspn + 2) = 1.0633823966279327E+37 Then dispErr = True
                        dspn = dspn + 2

                    ' 3D layout is u1,v1,w1,u2,v2,w2,..., which is the order DrStressSolid expects
                    ' in PL.
                    Case ModelDataBase.AnalysisTypeType.DynResp3D
                        DISPL(dspn + 1) = Me(FieldValueType.DisplacementX, thisElement(I))
                        DISPL(dspn + 2) = Me(FieldValueType.DisplacementY, thisElement(I))
                        DISPL(dspn + 3) = Me(FieldValueType.DisplacementZ, thisElement(I))
                        If DISPL(dspn + 1) = 1.0633823966279327E+37 Then dispErr = True
                        If DISPL(dspn + 2) = 1.0633823966279327E+37 Then dispErr = True
                        If DISPL(dspn + 3) = 1.0633823966279327E+37 Then dispErr = True
                        dspn = dspn + 3
                End Select

            Next I

            ' Leaving here happens before any ElementValue write, so this routine sets no stress
            ' fields for the element.
            If dispErr = True Then Exit Sub
            Young = material(MaterialProp.FirstMechanical)
            Dim Poisson As Double = material(MaterialProp.PoissonRatio)

            Select Case analysisType


                Case ModelDataBase.AnalysisTypeType.DynResp2D

                    If thisElement.IsLine() Then
                        '*Σ - ΔΙΑΜΗΚΕΙΣ
                        If material.MechanicalType <> MechanicalPropertiesType.Spring Then
                            ' Projects the relative end displacement onto the bar's axis vector
                            ' and scales by Young over the squared length, giving Young times
                            ' axial strain. Example: nodes (0,0) and (2,0), DISPL(3)=0.001 and the
                            ' rest 0, gives STRESG = 0.001*2*Young/4 = 0.0005*Young.
                            STRESG = ((DISPL(3) - DISPL(1)) * (thisElement.GetX(2) - thisElement.GetX(1)) + _
                            (DISPL(4) - DISPL(2)) * (thisElement.GetY(2) - thisElement.GetY(1))) _
                            * Young / thisElement.Length2D() ^ 2
                            ' A bar carries constant axial stress, so both end nodes receive the
                            ' same value.
                            ElementValue(FieldValueType.StressLongitudinalUserDefined, elemId, 1) = STRESG
                            ElementValue(FieldValueType.StressLongitudinalUserDefined, elemId, 2) = STRESG
                        End If

                    ElseIf thisElement.IsFlat() Then

                        Dim theoryType As Integer
                        ' theoryType is 1 only when the LastGeometric property equals exactly 1.0;
                        ' every other value, including 0, selects 2.
                        If material(MaterialProp.LastGeometric) = 1.0 Then
                            theoryType = 1
                        Else
                            theoryType = 2
                        End If

                        ' No model, zero thermal coefficients and no temperature array are passed,
                        ' so the dynamic membrane stress is purely mechanical.
                        ElementMatrices.StressMembrane(Nothing, thisElement, elemId, theoryType, Young, Poisson, 0, 0, 0, DISPL, STRESS, Xl, Yl, material, analysisType, Nothing)

                        ' STRESS row 4 is not stored for plane elements; rows 5 and 6 go to Tresca
                        ' and von Mises.
                        For I = 1 To thisElement.EType
                            ElementValue(FieldValueType.StressXX, elemId, I) = STRESS(1, I)  'stress in x-direction
                            ElementValue(FieldValueType.StressYY, elemId, I) = STRESS(2, I)  'stress in y-direction
                            ElementValue(FieldValueType.StressXY, elemId, I) = STRESS(3, I)  'shear stress
                            ElementValue(FieldValueType.StressTresca, elemId, I) = STRESS(5, I)  'Tresca stress
                            ElementValue(FieldValueType.StressVonMises, elemId, I) = STRESS(6, I)  'Von Mises stress
                        Next I
                    End If
                    'THREE DIMENSIONS
                Case ModelDataBase.AnalysisTypeType.DynResp3D

                    If thisElement.IsLine() Then
                        '*Σ - ΔΙΑΜΗΚΕΙΣ
                        If material.MechanicalType <> MechanicalPropertiesType.Spring Then
                            ' 3D form of the same axial formula. End displacements are DISPL(1..3)
                            ' and DISPL(4..6) because each node occupies three slots.
                            STRESG = ((DISPL(4) - DISPL(1)) * (thisElement.GetX(2) - thisElement.GetX(1)) + _
                            (DISPL(5) - DISPL(2)) * (thisElement.GetY(2) - thisElement.GetY(1)) + _
                            (DISPL(6) - DISPL(3)) * (thisElement.GetZ(2) - thisElement.GetZ(1))) _
                            * Young / thisElement.Length3D() ^ 2
                            ElementValue(FieldValueType.StressLongitudinalUserDefined, elemId, 1) = STRESG
                            ElementValue(FieldValueType.StressLongitudinalUserDefined, elemId, 2) = STRESG
                        End If

                    ElseIf thisElement.IsVolume() Then
                        ' With MTYPE 0 the isotropic matrix is kept. Cx is all zero, TINF is 0 and
                        ' EXPAN was never set here (so 0), which makes the thermal term zero and
                        ' the stresses D times strain only.
                        DrStressSolid(thisElement, Young, Poisson, Xl, Yl, Zl, Cx, 0, EXPAN, ELEMENT_NODES, DISPL, STRESS, 0, ES)
                        ' DrStressSolid fills rows 1-6 in the order xx, yy, zz, xy, yz, zx, and
                        ' row 7 with von Mises.
                        For I = 1 To thisElement.EType
                            ElementValue(FieldValueType.StressXX, elemId, I) = STRESS(1, I)  'stress in x-direction
                            ElementValue(FieldValueType.StressYY, elemId, I) = STRESS(2, I)  'stress in y-direction
                            ElementValue(FieldValueType.StressZZ, elemId, I) = STRESS(3, I)  'stress in z-direction
                            ElementValue(FieldValueType.StressXY, elemId, I) = STRESS(4, I)  'shear stress in x-y
                            ElementValue(FieldValueType.StressYZ, elemId, I) = STRESS(5, I)  'shear stress in y-z
                            ElementValue(FieldValueType.StressZX, elemId, I) = STRESS(6, I)  'shear stress in z-x
                            ElementValue(FieldValueType.StressVonMises, elemId, I) = STRESS(7, I)  'Von Mises stress
                        Next I
                    End If

                ' Unlike DynResp2D, no IsLine/IsFlat test is made here; every element is sent to
                ' StressMembrane with theoryType 0.
                Case ModelDataBase.AnalysisTypeType.DynRespAxi
                    'STRESS FOR AXIAL SYMMETRICAL PROBLEMS
                    ElementMatrices.StressMembrane(Nothing, thisElement, elemId, 0, Young, Poisson, 0, 0, 0, DISPL, STRESS, Xl, Yl, material, analysisType, Nothing)
                    For I = 1 To thisElement.EType
                        ElementValue(FieldValueType.StressXX, elemId, I) = STRESS(1, I)
                        ElementValue(FieldValueType.StressYY, elemId, I) = STRESS(2, I)
                        ElementValue(FieldValueType.StressXY, elemId, I) = STRESS(3, I)
                        ' For the axisymmetric case, row 4 is stored as StressZZ and row 5 as
                        ' Angle, which differs from the plane mapping above.
                        ElementValue(FieldValueType.StressZZ, elemId, I) = STRESS(4, I)
                        ElementValue(FieldValueType.Angle, elemId, I) = STRESS(5, I)
                        ElementValue(FieldValueType.StressVonMises, elemId, I) = STRESS(6, I)
                    Next I


                ' Any other analysis type leaves the element's stress fields untouched.
                Case Else
            End Select

        End Sub

        '*************************************************************************
        '*************************************************************************
        'solid elements 
        '*************************************************************************
        Private Sub DrStressSolid(ByVal ThisElement As ElementWrapper, ByRef YOUNGS As Double, ByRef PR As Double, ByRef X() As Double, _
                                          ByRef Y() As Double, ByRef Z() As Double, ByRef TLOK() As Double, ByRef TINF As Double, ByRef EXPAN As Double, _
                                          ByRef Etype As Integer, ByRef PL() As Double, ByRef STRESL(,) As Double, ByRef MTYPE As Integer, ByRef Props() As Double)
            '************************************************************************
            'A1  Declaration of dynamic and static Variables

            Dim ITROKE, I, J, K, N, II, KX As Integer
            ' DrStressSolid computes nodal stresses for a solid element. It forms the 6x6
            ' elasticity matrix D, then at each node's natural coordinates builds the Jacobian,
            ' its inverse and the strain-displacement matrix. Stress is D times strain minus a
            ' uniform thermal term. Results go into STRESL columns 1..Etype, with rows 1-6 as
            ' components and row 7 as von Mises.
            Dim P(,), A(,), D(,), S(,), ESTRE(,), STRESE(,) As Double
            Dim E, M, FLF, POISS, stress_val As Double
            Dim DNRDY(), EDN(), EDNY(), EDNZ(), DNX(), DNY(), DNZ(), These_Stresses() As Double
            Dim C1, C2, C3, D1, D2, D3, E1, E2, E3 As Double
            Dim SD1, SD2, SD3, SD11, SD21, SD31 As Double

            POISS = PR
            ' All work arrays are 1-based and sized from Etype; D is rebuilt again just below.
            ReDim D(6, 6), DNRDY(3 * Etype), STRESE(6, 1)
            ReDim EDN(Etype), EDNY(Etype), EDNZ(Etype), P(3, 3), A(3, 3), DNX(Etype), DNY(Etype), DNZ(Etype), These_Stresses(6)

            '************************************************************************
            'A2  Calculation of elasticity matrix

            For I = 1 To 3 * Etype
                ' PL must hold at least 3*Etype values in u,v,w node-major order, because each
                ' node's block lines up with columns ITROKE..ITROKE+2 of S.
                DNRDY(I) = PL(I)
            Next I


            ReDim D(6, 6)
            ' Isotropic 3D elasticity. Example: YOUNGS=200, POISS=0.25 gives M=200/(1.25*0.5)=320,
            ' D(1,1)=240, D(1,2)=80 and D(4,4)=320*0.25=80. POISS=0.5 makes the denominator zero.
            M = YOUNGS / ((1 + (POISS)) * (1 - (2 * POISS)))
            D(1, 1) = M * (1 - POISS)
            D(1, 2) = M * POISS
            D(1, 3) = M * POISS
            D(2, 1) = M * POISS
            D(2, 2) = M * (1 - POISS)
            D(2, 3) = M * POISS
            D(3, 1) = M * POISS
            D(3, 2) = M * POISS
            D(3, 3) = M * (1 - POISS)
            D(4, 4) = M * ((1 - (2 * POISS)) / 2)
            D(5, 5) = M * ((1 - (2 * POISS)) / 2)
            D(6, 6) = M * ((1 - (2 * POISS)) / 2)
            ' For MTYPE 3, 4, 5 or 7 and above, the isotropic matrix is discarded and D is filled
            ' row by row from Props. For example, Props(7) becomes D(2,1) and Props(36) becomes
            ' D(6,6).
            If (MTYPE > 2 And MTYPE <> 6) Then
                For I = 1 To 6
                    For J = 1 To 6
                        D(I, J) = 0
                    Next J
                Next I
                D(1, 1) = Props(1)
                D(1, 2) = Props(2)
                D(1, 3) = Props(3)
                D(1, 4) = Props(4)
                D(1, 5) = Props(5)
                D(1, 6) = Props(6)
                D(2, 1) = Props(7)
                D(2, 2) = Props(8)
                D(2, 3) = Props(9)
                D(2, 4) = Props(10)
                D(2, 5) = Props(11)
                D(2, 6) = Props(12)
                D(3, 1) = Props(13)
                D(3, 2) = Props(14)
                D(3, 3) = Props(15)
                D(3, 4) = Props(16)
                D(3, 5) = Props(17)
                D(3, 6) = Props(18)
                D(4, 1) = Props(19)
                D(4, 2) = Props(20)
                D(4, 3) = Props(21)
                D(4, 4) = Props(22)
                D(4, 5) = Props(23)
                D(4, 6) = Props(24)
                D(5, 1) = Props(25)
                D(5, 2) = Props(26)
                D(5, 3) = Props(27)
                D(5, 4) = Props(28)
                D(5, 5) = Props(29)
                D(5, 6) = Props(30)
                D(6, 1) = Props(31)
                D(6, 2) = Props(32)
                D(6, 3) = Props(33)
                D(6, 4) = Props(34)
                D(6, 5) = Props(35)
                D(6, 6) = Props(36)
            End If



            E = 0

            ' E is the mean nodal temperature minus TINF. Example: Etype=8 with TLOK summing to 80
            ' and TINF=4 gives E=10-4=6.
            For I = 1 To Etype
                E = E + TLOK(I) / Etype
            Next I
            E = E - TINF
            ' The thermal stress acts equally on the three normal components and not at all on the
            ' shears. It is subtracted from the mechanical stress later.
            STRESE(1, 1) = YOUNGS * EXPAN * E / (1 - 2 * POISS)
            STRESE(2, 1) = STRESE(1, 1)
            STRESE(3, 1) = STRESE(1, 1)
            STRESE(4, 1) = 0
            STRESE(5, 1) = 0
            STRESE(6, 1) = 0

            ' CALCULATION OF QUADRATIC PARABOLIC FUNCTION 
            For KX = 1 To Etype
                ' Derivatives are evaluated at each node's own natural coordinates, so the
                ' stresses produced are nodal rather than Gauss-point values.
                ThisElement.ShapeFunctionDerivatives(ThisElement.Node_R(KX), ThisElement.Node_S(KX), ThisElement.Node_T(KX), EDN, EDNY, EDNZ, ShapeType.None)

                'B1-- Calculation of Jacobian
                C1 = 0
                C2 = 0
                C3 = 0
                D1 = 0
                D2 = 0
                D3 = 0
                E1 = 0
                E2 = 0
                E3 = 0

                ' Accumulates the 3x3 Jacobian as sums of each shape-function derivative times the
                ' nodal coordinate.
                For I = 1 To Etype
                    C1 = C1 + EDN(I) * X(I)
                    C2 = C2 + EDNY(I) * X(I)
                    C3 = C3 + EDNZ(I) * X(I)
                    D1 = D1 + EDN(I) * Y(I)
                    D2 = D2 + EDNY(I) * Y(I)
                    D3 = D3 + EDNZ(I) * Y(I)
                    E1 = E1 + EDN(I) * Z(I)
                    E2 = E2 + EDNY(I) * Z(I)
                    E3 = E3 + EDNZ(I) * Z(I)
                Next I
                FLF = 0
                ' Row n of P holds the derivatives of x, y and z along the nth natural direction,
                ' which is the layout whose inverse maps local derivatives to global ones below.
                P(1, 1) = C1
                P(1, 2) = D1
                P(1, 3) = E1
                P(2, 1) = C2
                P(2, 2) = D2
                P(2, 3) = E2
                P(3, 1) = C3
                P(3, 2) = D3
                P(3, 3) = E3

                ' A receives the inverse of P and is used below as the inverse Jacobian.
                CommonCode.InvertAndDet3x3(P, A)

                'JACOBIAN Inversed MATRIX "A" 
                'A2 Calculation of Derivatives 
                ReDim S(6, 3 * Etype), ESTRE(6, 1)


                For I = 1 To Etype
                    DNX(I) = A(1, 1) * EDN(I) + A(1, 2) * EDNY(I) + A(1, 3) * EDNZ(I)
                    DNY(I) = A(2, 1) * EDN(I) + A(2, 2) * EDNY(I) + A(2, 3) * EDNZ(I)
                    DNZ(I) = A(3, 1) * EDN(I) + A(3, 2) * EDNY(I) + A(3, 3) * EDNZ(I)

                    ' Column index of node I's u slot. Example: I=3 gives 7, so node 3 owns
                    ' columns 7, 8 and 9, matching PL(7..9).
                    ITROKE = I * 3 - 2
                    'Formulating of strain-displacement matrix 
                    S(1, ITROKE) = DNX(I)
                    S(1, ITROKE + 1) = 0
                    S(1, ITROKE + 2) = 0
                    S(2, ITROKE) = 0
                    S(2, ITROKE + 1) = DNY(I)
                    S(2, ITROKE + 2) = 0
                    S(3, ITROKE) = 0
                    S(3, ITROKE + 1) = 0
                    S(3, ITROKE + 2) = DNZ(I)

                    ' Rows 4-6 are the engineering shear strains, in the order xy, yz, zx, which
                    ' fixes the meaning of stress rows 4-6.
                    S(4, ITROKE) = DNY(I)
                    S(4, ITROKE + 1) = DNX(I)
                    S(4, ITROKE + 2) = 0
                    S(5, ITROKE) = 0
                    S(5, ITROKE + 1) = DNZ(I)
                    S(5, ITROKE + 2) = DNY(I)
                    S(6, ITROKE) = DNZ(I)
                    S(6, ITROKE + 1) = 0
                    S(6, ITROKE + 2) = DNX(I)
                Next I


                'C2 Calculation of Strains
                For K = 1 To 6
                    ' The II loop runs once; ESTRE and STRESE have a single column.
                    For II = 1 To 1
                        For N = 1 To 3 * Etype
                            ' Strain row K is row K of S dotted with the element displacement
                            ' vector. FLF is reset after each row so sums do not carry over.
                            FLF = FLF + S(K, N) * DNRDY(N)
                        Next N
                        ESTRE(K, II) = FLF
                        FLF = 0
                    Next II
                Next K

                'C3  Calculation of Stresses
                For K = 1 To 6
                    For II = 1 To 1
                        For N = 1 To 6
                            FLF = FLF + D(K, N) * ESTRE(N, II)
                        Next N
                        ' Stress equals D times strain, minus the thermal stress computed before
                        ' the node loop.
                        These_Stresses(K) = FLF - STRESE(K, 1)
                        FLF = 0
                    Next II
                Next K
                ' S and ESTRE are erased here and re-dimensioned at the start of the next node, so
                ' no values from the previous node remain.
                Erase S, ESTRE

                For K = 1 To 6
                    STRESL(K, KX) = These_Stresses(K)
                Next K

                SD1 = These_Stresses(1)
                SD2 = These_Stresses(2)
                SD3 = These_Stresses(3)
                SD11 = These_Stresses(4)
                SD21 = These_Stresses(5)
                SD31 = These_Stresses(6)

                ' Von Mises from three normal and three shear components. Example: a uniaxial
                ' stress of 100 with all others zero gives Sqrt(10000)=100.
                stress_val = Sqrt(SD1 ^ 2 + SD2 ^ 2 + SD3 ^ 2 - (SD1 * SD2 + SD2 * SD3 + SD1 * SD3) + _
                                  3 * (SD11 ^ 2 + SD21 ^ 2 + SD31 ^ 2))
                '-----
                STRESL(7, KX) = stress_val

            Next KX


        End Sub


#End Region

        ''' <summary>
        ''' Computes static stresses for element i from this collection's nodal DOF values. It
        ''' gathers coordinates, nodal temperature differences and all DOFs, then dispatches by
        ''' analysis type, element geometry, Truss flag and material type to the matching stress
        ''' routine.
        ''' </summary>
        Private Sub StaticStress(ByRef Model As ModelData, ByRef i As Integer, ByRef NDFN As Integer, _
                                 ByVal material As MaterialWrapper, ByVal thisElement As ElementWrapper, ByVal analysisType As ModelDataBase.AnalysisTypeType, _
                                 ByVal isAxi As Boolean, ByVal thermalStrainTemperatures As ThermalStrain)

            Dim alpha_x, alpha_y, alpha_z, Young, Poisson As Double
            Dim DSH(6, 6) As Double
            Dim DL(), Xl(), Yl(), Zl(), deltaT() As Double
            Dim Young_x, Young_y, Young_z, Poisson_x, Poisson_y, Poisson_z As Double
            Dim stress_pl() As Double
            Dim J, K As Integer
            Dim k1 As PlateAndShellStiffness
            ' Fixed 18x20 buffer; rows hold stress components and columns hold element nodes,
            ' 1-based.
            Dim STRESS(18, 20) As Double

            Const MAXINODE As Byte = 20
            ReDim Xl(MAXINODE), Yl(MAXINODE), Zl(MAXINODE)
            ' DL has room for 120 values, so EType*NDFN must not exceed 120. deltaT stays all zero
            ' when no thermal strain is given.
            ReDim deltaT(MAXINODE), DL(120)


            ' GetAllX and the related calls replace the arrays just allocated, so their sizes come
            ' from the element.
            Xl = thisElement.GetAllX()
            Yl = thisElement.GetAllY()
            Zl = thisElement.GetAllZ()

            If thermalStrainTemperatures IsNot Nothing Then
                For K = 1 To thisElement.EType
                    ' Each node's temperature difference is read from the first column of the
                    ' thermal-strain data.
                    deltaT(K) = thermalStrainTemperatures.TemperatureDifference(thisElement(K), 1)
                Next K
            End If


            For K = 1 To thisElement.EType
                For J = 1 To NDFN
                    ' DL is node-major, with NDFN consecutive DOFs per node. Example: NDFN=3, K=2,
                    ' J=1 writes DL(4).
                    DL((K - 1) * NDFN + J) = Me(Model.ConvertDOFToFieldValue(J), thisElement(K))
                Next J
            Next K

            Select Case analysisType


                Case ModelDataBase.AnalysisTypeType.Static2D,
                     ModelDataBase.AnalysisTypeType.StaticAxi

                    ' Spring materials produce no stress output in 2D or axisymmetric static
                    ' analysis.
                    If material.MechanicalType <> MechanicalPropertiesType.Spring Then

                        If thisElement.IsFlat() Then
                            Poisson = material(MaterialProp.PoissonRatio)
                            Young = material(MaterialProp.FirstMechanical)
                            ' Isotropic materials use one coefficient in all directions;
                            ' orthotropic materials set only x and y, leaving alpha_z at 0. Any
                            ' other type leaves all three at 0.
                            If (material.MechanicalType = MechanicalPropertiesType.Isotropic) Then
                                alpha_x = material(MaterialProp.ThermalExpansionCoeff)
                                alpha_y = material(MaterialProp.ThermalExpansionCoeff)
                                alpha_z = material(MaterialProp.ThermalExpansionCoeff)
                            ElseIf (material.MechanicalType = MechanicalPropertiesType.Orthotropic) Then
                                alpha_x = material(MaterialProp.ThermalExpansionCoeffU)
                                alpha_y = material(MaterialProp.ThermalExpansionCoeffV)
                            End If

                            Dim theoryType As Integer
                            If isAxi Then
                                ' The axisymmetric flag overrides the material: theoryType 0;
                                ' otherwise it is 1 only when LastGeometric equals exactly 1.0.
                                theoryType = 0
                            ElseIf material(MaterialProp.LastGeometric) = 1.0# Then
                                theoryType = 1
                            Else
                                theoryType = 2
                            End If

                            'stress_pl stands for stress_plate   
                            ReDim stress_pl(2 * thisElement.EType)

                            Dim INDEZ As Integer = 0
                            ' Copies the first two of every three DOFs, skipping each index
                            ' divisible by 3. For J=1..6 INDEZ takes 1, 2, 4, 5, 7, 8, so this
                            ' assumes three DOFs per node in DL.
                            For J = 1 To 2 * thisElement.EType
                                INDEZ = INDEZ + 1
                                If (INDEZ Mod 3.0 = 0) Then
                                    INDEZ = INDEZ + 1
                                End If
                                stress_pl(J) = DL(INDEZ)
                            Next J

                            ' stress_pl holds 2 values per node, the in-plane layout
                            ' StressMembrane reads; Model and deltaT are passed so thermal effects
                            ' can apply.
                            ElementMatrices.StressMembrane(Model, thisElement, i, theoryType, Young, Poisson, alpha_x, alpha_y, alpha_z, stress_pl, STRESS, Xl, Yl, material, analysisType, deltaT)

                            For K = 1 To thisElement.EType
                                ' Axisymmetric results store row 4 as StressZZ and row 5 as Angle;
                                ' plane results skip row 4 and store row 5 as Tresca. Rows 7 and 8
                                ' are principal stresses in both cases.
                                If (isAxi) Then
                                    ElementValue(FieldValueType.StressXX, i, K) = STRESS(1, K)  'stress in x-direction
                                    ElementValue(FieldValueType.StressYY, i, K) = STRESS(2, K) 'stress in y-direction
                                    ElementValue(FieldValueType.StressXY, i, K) = STRESS(3, K) 'shear stress
                                    ElementValue(FieldValueType.StressZZ, i, K) = STRESS(4, K) 'stress in z-direction
                                    ElementValue(FieldValueType.Angle, i, K) = STRESS(5, K) 'angle
                                    ElementValue(FieldValueType.StressVonMises, i, K) = STRESS(6, K) 'Von Mises stress
                                    ElementValue(FieldValueType.StressPrincipal1, i, K) = STRESS(7, K) 'first principal stress
                                    ElementValue(FieldValueType.StressPrincipal2, i, K) = STRESS(8, K) 'second principal stress
                                Else
                                    ElementValue(FieldValueType.StressXX, i, K) = STRESS(1, K)  'stress in x-direction
                                    ElementValue(FieldValueType.StressYY, i, K) = STRESS(2, K) 'stress in y-direction
                                    ElementValue(FieldValueType.StressXY, i, K) = STRESS(3, K) 'shear stress
                                    ElementValue(FieldValueType.StressTresca, i, K) = STRESS(5, K) 'Tresca stress
                                    ElementValue(FieldValueType.StressVonMises, i, K) = STRESS(6, K) 'Von Mises stress
                                    ElementValue(FieldValueType.StressPrincipal1, i, K) = STRESS(7, K) 'first principal stress
                                    ElementValue(FieldValueType.StressPrincipal2, i, K) = STRESS(8, K) 'second principal stress
                                End If

                            Next K

                            ' The Gauss-point routine receives the full DL, not stress_pl.
                            If (Model.Out_gp = True) Then
                                StaticStressGaussianPointsMembrane(thisElement, i, Young, Poisson, alpha_x, alpha_y, alpha_z, DL, material, deltaT, isAxi)
                            End If

                        ElseIf thisElement.Shape = ShapeType.LINE2 Then

                            ' Two-node line elements read Young and the single expansion
                            ' coefficient, then branch on the Truss flag.
                            Young = material(MaterialProp.FirstMechanical)
                            alpha_x = material(MaterialProp.ThermalExpansionCoeff)
                            If thisElement.Truss Then
                                StaticPlaneTrussStress(thisElement, DL, deltaT, alpha_x, Young, i, material)
                            Else
                                StaticBeam2dStress(thisElement, DL, i, Young, alpha_x, material, analysisType, deltaT)

                            End If

                        End If

                    End If


                Case ModelDataBase.AnalysisTypeType.Static3D

                    ' Volume is tested first, so a solid element takes this path whatever its
                    ' material type.
                    If thisElement.IsVolume() Then

                        ' DSH comes from the material and is passed with the separate directional
                        ' moduli and ratios below.
                        DSH = material.ElasticityMatrix()

                        ' Only Isotropic and Orthotropic set these coefficients; any other
                        ' material type passes zeros for all nine.
                        If material.MechanicalType = MechanicalPropertiesType.Isotropic Then
                            alpha_x = material(MaterialProp.ThermalExpansionCoeff)
                            alpha_y = material(MaterialProp.ThermalExpansionCoeff)
                            alpha_z = material(MaterialProp.ThermalExpansionCoeff)
                            Young_x = material(MaterialProp.FirstMechanical)
                            Young_y = material(MaterialProp.FirstMechanical)
                            Young_z = material(MaterialProp.FirstMechanical)
                            Poisson_x = material(MaterialProp.PoissonRatio)
                            Poisson_y = material(MaterialProp.PoissonRatio)
                            Poisson_z = material(MaterialProp.PoissonRatio)
                        ElseIf material.MechanicalType = MechanicalPropertiesType.Orthotropic Then
                            alpha_x = material(MaterialProp.ThermalExpansionCoeffU)
                            alpha_y = material(MaterialProp.ThermalExpansionCoeffV)
                            alpha_z = material(MaterialProp.ThermalExpansionCoeffW)
                            Young_x = material(MaterialProp.YoungsModulusU)
                            Young_y = material(MaterialProp.YoungsModulusV)
                            Young_z = material(MaterialProp.YoungsModulusW)
                            Poisson_x = material(MaterialProp.PoissonRatioUV)
                            Poisson_y = material(MaterialProp.PoissonRatioVW)
                            Poisson_z = material(MaterialProp.PoissonRatioWU)
                        End If

                        StaticStressSolid(thisElement, i, Xl, Yl, Zl, deltaT, alpha_x, alpha_y, alpha_z, thisElement.EType, DL, STRESS, DSH, Young_x, Young_y, Young_z, Poisson_x, Poisson_y, Poisson_z, NDFN)

                        ' Solid results: rows 1-6 are xx, yy, zz, xy, yz, zx; row 7 is von Mises;
                        ' rows 8-10 are the three principal stresses.
                        For K = 1 To thisElement.EType

                            ElementValue(FieldValueType.StressXX, i, K) = STRESS(1, K)  'stress in x-direction
                            ElementValue(FieldValueType.StressYY, i, K) = STRESS(2, K) 'stress in y-direction
                            ElementValue(FieldValueType.StressZZ, i, K) = STRESS(3, K) 'stress in z-direction
                            ElementValue(FieldValueType.StressXY, i, K) = STRESS(4, K) 'shear stress in x-y
                            ElementValue(FieldValueType.StressYZ, i, K) = STRESS(5, K) 'shear stress in y-z
                            ElementValue(FieldValueType.StressZX, i, K) = STRESS(6, K) 'shear stress in z-x
                            ElementValue(FieldValueType.StressVonMises, i, K) = STRESS(7, K) 'Von Mises stress
                            ElementValue(FieldValueType.StressPrincipal1, i, K) = STRESS(8, K) 'first principal stress
                            ElementValue(FieldValueType.StressPrincipal2, i, K) = STRESS(9, K) 'second principal stress
                            ElementValue(FieldValueType.StressPrincipal3, i, K) = STRESS(10, K) 'third principal stress

                        Next K

                        If (Model.Out_gp) Then
                            StaticStressSolidGaussianPoints(thisElement, i, Xl, Yl, Zl, deltaT, alpha_x, alpha_y, alpha_z, thisElement.EType, DL, DSH, Young_x, Young_y, Young_z, Poisson_x, Poisson_y, Poisson_z, NDFN)
                        End If

                    ElseIf material.MechanicalType = MechanicalPropertiesType.Spring Then
                        ' This test comes before the flat and line tests, so any non-volume
                        ' element with Spring material is handled as a spring.
                        StaticSpring3DStress(thisElement, DL, i, material)

                    ElseIf (thisElement.IsFlat()) Then

                        ' Shells start from isotropic properties whatever the material type;
                        ' laminates are adjusted after ShellStiffness is read.
                        Poisson_x = material(MaterialProp.PoissonRatio)
                        Poisson_y = material(MaterialProp.PoissonRatio)

                        Young_x = material(MaterialProp.FirstMechanical)
                        Young_y = material(MaterialProp.FirstMechanical)

                        alpha_x = material(MaterialProp.ThermalExpansionCoeff)
                        alpha_y = material(MaterialProp.ThermalExpansionCoeff)

                        k1 = material.ShellStiffness()
                        ' For laminates, both moduli are taken from the (1,1) bending stiffness
                        ' term and thermal expansion is switched off.
                        If (material.MechanicalType = MechanicalPropertiesType.Laminate) Then
                            Young_x = k1.Bending(1, 1)
                            Young_y = k1.Bending(1, 1)
                            alpha_x = 0
                            alpha_y = 0
                        End If

                        ' Me is passed so the shell routine can read nodal values from, and store
                        ' results in, this collection.
                        SH_MINDLINShellStress(thisElement, Xl, Yl, Zl, i, Me, alpha_x, alpha_y, k1, STRESS, DL, material, analysisType, deltaT)


                    ElseIf thisElement.Shape = ShapeType.LINE2 Then
                        ' A truss needs only Young and expansion; a beam also needs section
                        ' properties and a shear modulus.
                        If thisElement.Truss Then
                            Young = material(MaterialProp.FirstMechanical)
                            alpha_x = material(MaterialProp.ThermalExpansionCoeff)
                            StaticSpaceTrussStress(thisElement, DL, deltaT, alpha_x, Young, i, material)
                        Else
                            Dim Momym, Momym_x, Momym_z As Double
                            Dim ast, Yg As Double
                            Momym_x = material.CalcPrincIyy()
                            Momym_z = material.CalcPrincIzz()
                            Momym = material.CalcTorsionConstant()
                            ast = material.CalcArea1()

                            Young = material(MaterialProp.FirstMechanical)
                            alpha_x = material(MaterialProp.ThermalExpansionCoeff)
                            Poisson = material(MaterialProp.PoissonRatio)
                            ' Yg = Young/(2(1+Poisson)). Example: Young=210000, Poisson=0.3 gives
                            ' about 80769.
                            Yg = Young / (2 * (1 + Poisson))

                            StaticBeam3dStress(thisElement, i, DL, Young, Yg, ast, Momym_x, Momym_z, Momym, alpha_x, material, deltaT)
                        End If

                    End If


            End Select

        End Sub

End Class
