' Recovers end forces, moments and longitudinal stresses for line elements (3D and 2D beams, space
' and plane trusses, and 3D springs) from their nodal displacements, and writes them into
' ElementValue by field type, element number NEL and element end 1 or 2. Each routine picks out
' the element's displacements, turns them into local axial or local end quantities using the two
' end-node coordinates, and, except for the spring, removes a thermal term based on the average of
' two end temperatures. The beam routines then evaluate section stresses at four corner points and
' one user recovery point per end through BeamShapes, collect them in a ten-slot array, and store
' them. The routines share no state apart from the ElementValue entries they all write.
Partial Friend Class FieldValueCollection
    Implements IFieldValueGroup

    ''' <summary>
    ''' Turns the twelve displacements in PL into local end forces, moments, twist angles and
    ''' section stresses for a 3D beam element. PL is rotated as four three-component groups (two
    ''' per node). Stiffness comes from ElementMatrices.Beam3dLocalMatrix and section data comes
    ''' from material.
    ''' </summary>
    Private Sub StaticBeam3dStress(ByVal ThisElement As ElementWrapper, ByRef NEL As Integer, ByRef PL() As Double, ByRef YM As Double, ByRef GM As Double, _
                                ByRef A As Double, ByRef YI As Double, ByRef ZI As Double, ByRef TJ As Double, ByVal EXPAN As Double, _
                                material As MaterialWrapper, ByVal temperatures() As Double)

        Dim CA As Double
        Dim CB As Double
        Dim CC As Double
        Dim CD As Double
        ' DK receives the local displacements in slots 1 to 12; slot 0 is never used, which
        ' matches the 1-based loops below.
        Dim DK(12) As Double
        Dim ELL As Double
        Dim I As Integer
        Dim I_X1 As Integer
        Dim I_Y2 As Integer
        Dim I_Z3 As Integer
        Dim J As Integer
        Dim J_XI As Integer
        Dim J_YJ As Integer
        Dim J_ZJ As Integer
        Dim K As Double
        Dim II As Integer
        Dim JJ As Integer
        ' Local stiffness filled by Beam3dLocalMatrix; it must be in the same local axes as DK for
        ' the product below to give local end forces.
        Dim rkl(12, 12) As Double
        ' Only the four diagonal 3x3 blocks of GL are set, so every off-block entry stays at its
        ' default of zero and no group of three displacements mixes with another.
        Dim GL(12, 12) As Double
        Dim TBETA(3, 3) As Double
        Dim PGL(12) As Double
        Dim DX As Double
        Dim DY As Double
        Dim DZ As Double
        Dim avgTemperature As Double
        Dim NBiaxialFlag As Integer
        Dim bnd0z() As Double
        Dim J1 As Integer
        Dim CoordinateFlag As Integer
        Dim newcorner1 As Double
        Dim newcorner2 As Double
        Dim FORCE(12) As Double

        Call ElementMatrices.Beam3dLocalMatrix(ThisElement, rkl, material)

        ' ...............   ROTATION TRANSFORMATION MATRIX
        Call ElementMatrices.OrientationTransformMatrixLine2(ThisElement, TBETA, True)

        '   BUILD THE 12X12 transformation matrix.
        For I = 1 To 3
            ' Each TBETA entry is copied into the four diagonal blocks at offsets 0, 3, 6 and 9;
            ' for example TBETA(2,3) lands at GL(2,3), GL(5,6), GL(8,9) and GL(11,12).
            For J = 1 To 3
                I_X1 = I + 3
                J_XI = J + 3
                I_Y2 = I + 6
                J_YJ = J + 6
                I_Z3 = I + 9
                J_ZJ = J + 9
                GL(I, J) = TBETA(I, J)
                GL(I_X1, J_XI) = TBETA(I, J)
                GL(I_Y2, J_YJ) = TBETA(I, J)
                GL(I_Z3, J_ZJ) = TBETA(I, J)
            Next
        Next
        ' DK = GL * PL rotates the element displacements into the element's local axes, one
        ' three-component group at a time.
        For J = 1 To 12
            DK(J) = 0.0#
            For K = 1 To 12
                DK(J) = DK(J) + GL(J, K) * PL(K)
            Next K
        Next J

        ' ...............   END OF ROTATION TRANSFORMATION MATRIX

        DX = ThisElement.GetX(2) - ThisElement.GetX(1)
        DY = ThisElement.GetY(2) - ThisElement.GetY(1)
        DZ = ThisElement.GetZ(2) - ThisElement.GetZ(1)
        ' Chord length between the two end nodes; a zero-length element gives Infinity or NaN in
        ' the Double divisions that follow rather than an exception.
        ELL = Math.Sqrt(DX ^ 2 + DY ^ 2 + DZ ^ 2)

        ' Only the first two entries of temperatures are read, and they are averaged into one
        ' uniform element temperature.
        avgTemperature = (temperatures(1) + temperatures(2)) / 2

        ' Removing the free thermal elongation from node 2's first local component (slot 7) leaves
        ' only the mechanical stretch, so the forces below exclude free expansion; for example
        ' EXPAN 1.2E-5, an average of 50 and ELL 2 subtract 0.0012.
        DK(7) = DK(7) - EXPAN * avgTemperature * ELL

        '             [FORCE]=[rkl] [DK]
        For II = 1 To 12
            For JJ = 1 To 12
                FORCE(II) = FORCE(II) + rkl(II, JJ) * DK(JJ)
            Next JJ
            PGL(II) = FORCE(II)
            ' FORCE(II) is cleared after it is copied, so FORCE is all zero again once the loop
            ' finishes.
            FORCE(II) = 0.0#
        Next II

        ' bnd0z layout: slots 1-4 are end 1 corners, slot 5 is the end 1 user point, slots 6-9 are
        ' end 2 corners and slot 10 is the end 2 user point; slot 0 is unused.
        ReDim bnd0z(10)
        For J1 = 1 To 2

            Dim shear_stress_along_y As Double
            Dim shear_stress_along_z As Double
            ' End 1 uses PGL(5) and PGL(6) as they are, while end 2 negates PGL(11) and PGL(12),
            ' matching the signs stored for the moments further down. Both ends pass the same
            ' axial value, PGL(7).
            If J1 = 1 Then
                shear_stress_along_y = PGL(5)
                shear_stress_along_z = PGL(6)
            Else
                shear_stress_along_y = -PGL(11)
                shear_stress_along_z = -PGL(12)
            End If

            'Pick Shape Code for Section
            If material.GeometricType = GeometricPropertiesType.UniformGeneralSection Then
                bnd0z(5 * J1) = BeamShapes.NormalStressNonPreDef(material(MaterialProp.StressRecoveryY), material(MaterialProp.StressRecoveryZ), material.CalcArea1(), material(MaterialProp.Iyy), material(MaterialProp.Izz), shear_stress_along_y, shear_stress_along_z, PGL(7))
            Else

                ' Each predefined shape sets its own negative code for BeamShapes and up to four
                ' dimensions, with the dimensions it does not use set to zero. The circular shapes
                ' halve the diameters into radii.
                Select Case material.GeometricType
                    Case GeometricPropertiesType.CSection
                        NBiaxialFlag = -1 * 1
                        CA = material(MaterialProp.Ca)
                        CB = material(MaterialProp.Cb)
                        CC = material(MaterialProp.Cc)
                        CD = material(MaterialProp.Cd)
                    Case GeometricPropertiesType.TSection
                        NBiaxialFlag = -1 * 2
                        CA = material(MaterialProp.Ta)
                        CB = material(MaterialProp.Tb)
                        CC = material(MaterialProp.Tc)
                        CD = material(MaterialProp.Td)
                    Case GeometricPropertiesType.LSection
                        NBiaxialFlag = -1 * 3
                        CA = material(MaterialProp.La)
                        CB = material(MaterialProp.Lb)
                        CC = material(MaterialProp.Lc)
                        CD = 0.0#
                    Case GeometricPropertiesType.ISection
                        NBiaxialFlag = -1 * 4
                        CA = material(MaterialProp.Ia)
                        CB = material(MaterialProp.Ib)
                        CC = material(MaterialProp.Ic)
                        CD = material(MaterialProp.Id)
                    Case GeometricPropertiesType.RectangularTube
                        NBiaxialFlag = -1 * 5
                        CA = material(MaterialProp.Recta)
                        CB = material(MaterialProp.Rectb)
                        CC = material(MaterialProp.RectThickness)
                        CD = 0.0#
                    Case GeometricPropertiesType.RectangularBar
                        NBiaxialFlag = -1 * 6
                        CA = material(MaterialProp.Recta)
                        CB = material(MaterialProp.Rectb)
                        CC = 0.0#
                        CD = 0.0#
                    Case GeometricPropertiesType.UniformCircularTube
                        NBiaxialFlag = -1 * 7
                        CA = material(MaterialProp.RoundOD) / 2
                        CB = material(MaterialProp.RoundID) / 2
                        CC = 0.0#
                        CD = 0.0#
                    Case GeometricPropertiesType.CircularBar
                        NBiaxialFlag = -1 * 8
                        CA = material(MaterialProp.RoundOD) / 2
                        CB = 0.0#
                        CC = 0.0#
                        CD = 0.0#
                End Select

                ' For each of the four corners, Coords produces the point and
                ' CornerToPrincipalCentroidal re-expresses it in principal centroidal axes. The
                ' code relies on both calls returning their results through newcorner1 and
                ' newcorner2.
                For CoordinateFlag = 1 To 4
                    'Compute Stress at Point - NSTRESS
                    BeamShapes.Coords(CoordinateFlag, NBiaxialFlag, CA, CB, CC, CD, _
                                      newcorner1, newcorner2)

                    BeamShapes.CornerToPrincipalCentroidal(NBiaxialFlag, CA, CB, CC, CD, _
                                                             newcorner1, newcorner2)

                    ' Slot index 5*J1-5+CoordinateFlag keeps the ends apart; for example J1=2 and
                    ' corner 3 give slot 8.
                    bnd0z(5 * J1 - 5 + CoordinateFlag) = BeamShapes.NormalStress(newcorner1, newcorner2, NBiaxialFlag, CA, CB, CC, CD, _
                                                                    shear_stress_along_y, shear_stress_along_z, PGL(7))

                Next CoordinateFlag

                ' The user point is passed as StressRecoveryY and StressRecoveryZ directly,
                ' without the corner-to-centroidal step used for the corners.
                bnd0z(5 * J1) = BeamShapes.NormalStress(material(MaterialProp.StressRecoveryY), material(MaterialProp.StressRecoveryZ), NBiaxialFlag, CA, CB, CC, CD, _
                                                        shear_stress_along_y, shear_stress_along_z, PGL(7))

            End If
        Next J1

        ' End 1 forces and torsion are negated, while its moments are not; end 2 does the reverse.
        ' Together with the end 2 moment negation in the loop above, this reports both ends in a
        ' single internal-force sign convention.
        ElementValue(FieldValueType.ForceTensile, NEL, 1) = -PGL(1)
        ElementValue(FieldValueType.ForceShearLocalY, NEL, 1) = -PGL(2)
        ElementValue(FieldValueType.ForceShearLocalZ, NEL, 1) = -PGL(3)

        ElementValue(FieldValueType.Torsion, NEL, 1) = -PGL(4)
        ElementValue(FieldValueType.BendingMomentLocalY, NEL, 1) = PGL(5)
        ElementValue(FieldValueType.BendingMomentLocalZ, NEL, 1) = PGL(6)
        ' Twist angles are the local rotation components DK(4) and DK(10), which the thermal
        ' adjustment to DK(7) leaves untouched.
        ElementValue(FieldValueType.TwistAngle, NEL, 1) = DK(4)

        ElementValue(FieldValueType.ForceTensile, NEL, 2) = PGL(7)
        ElementValue(FieldValueType.ForceShearLocalY, NEL, 2) = PGL(8)
        ElementValue(FieldValueType.ForceShearLocalZ, NEL, 2) = PGL(9)

        ElementValue(FieldValueType.Torsion, NEL, 2) = PGL(10)
        ElementValue(FieldValueType.BendingMomentLocalY, NEL, 2) = -PGL(11)
        ElementValue(FieldValueType.BendingMomentLocalZ, NEL, 2) = -PGL(12)
        ElementValue(FieldValueType.TwistAngle, NEL, 2) = DK(10)

        ' Corner stresses are written only for predefined shapes; for a general section slots 1-4
        ' and 6-9 were never filled.
        If material.GeometricType <> GeometricPropertiesType.UniformGeneralSection Then

            ElementValue(FieldValueType.StressLongitudinalPoint1, NEL, 1) = bnd0z(1)
            ElementValue(FieldValueType.StressLongitudinalPoint2, NEL, 1) = bnd0z(2)
            ElementValue(FieldValueType.StressLongitudinalPoint3, NEL, 1) = bnd0z(3)
            ElementValue(FieldValueType.StressLongitudinalPoint4, NEL, 1) = bnd0z(4)

            ElementValue(FieldValueType.StressLongitudinalPoint1, NEL, 2) = bnd0z(6)
            ElementValue(FieldValueType.StressLongitudinalPoint2, NEL, 2) = bnd0z(7)
            ElementValue(FieldValueType.StressLongitudinalPoint3, NEL, 2) = bnd0z(8)
            ElementValue(FieldValueType.StressLongitudinalPoint4, NEL, 2) = bnd0z(9)
        End If

        ' The user-point stress is written for every section type, from slots 5 and 10.
        ElementValue(FieldValueType.StressLongitudinalUserDefined, NEL, 1) = bnd0z(5)
        ElementValue(FieldValueType.StressLongitudinalUserDefined, NEL, 2) = bnd0z(10)

    End Sub

    ''' <summary>
    ''' Computes the axial force and stress of a two-node space truss member from PL, which holds
    ''' six values per node of which only the first three (translations) are used.
    ''' </summary>
    Private Sub StaticSpaceTrussStress(ByVal ThisElement As ElementWrapper, _
                                      ByRef PL() As Double, _
                                      ByRef TLOK() As Double, _
                                      ByRef EXPAN As Double, _
                                      ByRef YOUNGS As Double, _
                                      ByRef NEL As Integer, _
                                      material As MaterialWrapper)

        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim ELL As Double
        Dim DISP(6) As Double
        Dim AX As Double
        Dim BX As Double
        Dim CX As Double
        Dim DX As Double
        Dim EX As Double
        Dim FX As Double
        Dim XL As Double
        Dim AVG_TEMP_EL As Double

        J = 0
        K = 2
        For I = 1 To 3 * K
            J = J + 1
            If J = 4 Then J = J + 3
            If J = 10 Then J = J + 3
            If J = 16 Then J = J + 3
            If J = 22 Then J = J + 3
            If J = 28 Then J = J + 3
            If J = 34 Then J = J + 3
            If J = 40 Then J = J + 3
            If J = 46 Then J = J + 3
            If J = 52 Then J = J + 3
            DISP(I) = PL(J)
        Next I

        ' The average of the two end temperatures in TLOK drives a uniform thermal strain.
        AVG_TEMP_EL = (TLOK(1) + TLOK(2)) / 2
        DX = ThisElement.GetX(2) - ThisElement.GetX(1)
        EX = ThisElement.GetY(2) - ThisElement.GetY(1)
        FX = ThisElement.GetZ(2) - ThisElement.GetZ(1)
        ELL = Math.Sqrt(DX ^ 2 + EX ^ 2 + FX ^ 2)

        ' AX and BX project each node's displacement onto the element axis using the direction
        ' cosines DX/ELL, EX/ELL and FX/ELL.
        AX = DISP(1) * DX / ELL + DISP(2) * EX / ELL + _
             DISP(3) * FX / ELL
        BX = DISP(4) * DX / ELL + DISP(5) * EX / ELL + _
             DISP(6) * FX / ELL
        ' CX is the change in length, positive when the member lengthens.
        CX = BX - AX

        ' The axial force is EA times strain, minus the force from restrained thermal expansion.
        ' For example E=200000, A=100, ELL=1000 and CX=0.5 give 10000; with EXPAN 1.2E-5 and an
        ' average temperature of 10 the thermal part is 2400, leaving 7600.
        XL = CX * YOUNGS * material.CalcArea1() / ELL
        XL = XL - YOUNGS * material.CalcArea1() * EXPAN * AVG_TEMP_EL
        ' A truss carries a constant axial force, so the same force and the same force/area stress
        ' are stored at both ends.
        ElementValue(FieldValueType.ForceTensile, NEL, 1) = XL
        ElementValue(FieldValueType.StressLongitudinalUserDefined, NEL, 1) = XL / material.CalcArea1()
        ElementValue(FieldValueType.ForceTensile, NEL, 2) = XL
        ElementValue(FieldValueType.StressLongitudinalUserDefined, NEL, 2) = XL / material.CalcArea1()


    End Sub


    ''' <summary>
    ''' Computes the axial force of a two-node 3D spring from the translations in PL, using the
    ''' SpringConstant property and, when present, LastMechanical as a free length.
    ''' </summary>
    Private Sub StaticSpring3DStress(ByVal ThisElement As ElementWrapper, ByRef PL() As Double, ByRef NEL As Integer, material As MaterialWrapper)

        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim ELL As Double
        Dim DISP(6) As Double
        Dim AX As Double
        Dim BX As Double
        Dim CX As Double
        Dim DX As Double
        Dim EX As Double
        Dim FX As Double
        Dim XL As Double

        ' Same extraction as the space truss: DISP takes PL(1..3) and PL(7..9).
        J = 0
        K = 2
        For I = 1 To 3 * K
            J = J + 1
            If J = 4 Then J = J + 3
            If J = 10 Then J = J + 3
            If J = 16 Then J = J + 3
            If J = 22 Then J = J + 3
            If J = 28 Then J = J + 3
            If J = 34 Then J = J + 3
            If J = 40 Then J = J + 3
            If J = 46 Then J = J + 3
            If J = 52 Then J = J + 3
            DISP(I) = PL(J)
        Next I

        DX = ThisElement.GetX(2) - ThisElement.GetX(1)
        EX = ThisElement.GetY(2) - ThisElement.GetY(1)
        FX = ThisElement.GetZ(2) - ThisElement.GetZ(1)
        ELL = Math.Sqrt(DX ^ 2 + EX ^ 2 + FX ^ 2)
        ' AX and BX are the nodal displacements projected onto the spring axis; CX is their
        ' difference, the change in length.
        AX = DISP(1) * DX / ELL + DISP(2) * EX / ELL + _
             DISP(3) * FX / ELL
        BX = DISP(4) * DX / ELL + DISP(5) * EX / ELL + _
             DISP(6) * FX / ELL
        CX = BX - AX
        ' With a free length present, the force is k*(CX + ELL - free length). For example k=100,
        ' CX=0.01, ELL=1.0 and free length 1.05 give 1 - 5 = -4. Without it, the force is k*CX.
        If material.HasProp(MaterialProp.LastMechanical) Then
            XL = CX * material(MaterialProp.SpringConstant) - material(MaterialProp.SpringConstant) * (material(MaterialProp.LastMechanical) - ELL)
        Else
            XL = CX * material(MaterialProp.SpringConstant)
        End If

        ' Only the force is stored, the same at both ends; no stress is recovered and no thermal
        ' term is applied.
        ElementValue(FieldValueType.ForceTensile, NEL, 1) = XL
        ElementValue(FieldValueType.ForceTensile, NEL, 2) = XL

    End Sub

    Private Sub StaticBeam2dStress(ByVal ThisElement As ElementWrapper, ByRef V() As Double, ByRef NEL As Integer, ByVal YM As Double, ByVal EXPAN As Double, _
                               ByVal material As MaterialWrapper, ByVal analysisType As ModelDataBase.AnalysisTypeType, ByVal temperatures() As Double)
        'Calculates the element forces, moments and longitudinal stresses
        'of a 2D beam element and stores them as element values.

        'View a 2 D BEAM ELEMENT

        '
        '      -------(2)------
        '      '               '1'
        '      '2              '5'
        '      '               '
        '      '---(1)-(3)  (6)-'4'
        '
        '   (1)-(2)-(5)-(6)   IS THE LONGITUDINAL SURFACE AT POINTS
        '   (3)-(4)           IS THE CENTER GRID LINE
        '   1-5-6-4           ARE THE CORNERS


        'Input

        ' NEL        Element Number
        ' YM         Material Young's Modulus
        ' V()        Element Displacements

        Dim CA As Double 'Cross-Sectional Dimensions
        Dim CB As Double 'Cross-Sectional Dimensions
        Dim CC As Double 'Cross-Sectional Dimensions
        Dim CD As Double 'Cross-Sectional Dimensions
        Dim ELL As Double
        Dim JJ As Integer
        Dim KK As Integer
        Dim FORCE(6) As Double
        Dim PGL(6) As Double
        Dim NBiaxialFlag As Integer
        Dim bnd0z() As Double
        Dim J1 As Integer
        Dim CoordinateFlag As Integer
        Dim newcorner1 As Double
        Dim newcorner2 As Double
        Dim temp As Double
        Dim kk1 As Double
        Dim kk2 As Double
        Dim W1 As Double
        Dim W2 As Double
        Dim XL As Double

        Dim DX As Double
        Dim DY As Double
        Dim AxialForce1 As Double
        Dim ShearFY1 As Double
        Dim AxialForce2 As Double
        Dim ShearFY2 As Double
        Dim shear_stress_along_y As Double
        Dim shear_stress_along_z As Double

        DX = ThisElement.GetX(2) - ThisElement.GetX(1)
        DY = ThisElement.GetY(2) - ThisElement.GetY(1)
        ' Planar length from the X and Y differences only; Z is ignored for this element.
        ELL = Math.Sqrt(DX ^ 2 + DY ^ 2)

        ' kk1 and kk2 are the cosine and sine of the element angle, used below to rotate the nodal
        ' forces into axial and shear components.
        kk1 = DX / ELL
        kk2 = DY / ELL

        ' rkl is indexed as (row, column); FORCE = rkl * V gives six end values, with slots 1-2
        ' and 4-5 rotated below and slots 3 and 6 treated as moments.
        Dim rkl As ElementMatrix = ElementMatrices.Stiffness2dBeam(material, ThisElement)

        ' PGL holds end terms subtracted below: slots 1 and 4 from the axial forces, slots 2 and 5
        ' from the shears, and slots 3 and 6 from the moments.
        PGL(1) = 0.0#
        PGL(2) = ((7 * W1 + 3 * W2) * ELL / 20)

        PGL(3) = ((W1 * ELL + 2 / 3 * W2 * ELL) * ELL) / 20
        PGL(4) = 0.0#
        PGL(5) = ((3 * W1 + 7 * W2) * ELL / 20)
        PGL(6) = ((-2 / 3 * W1 * ELL - W2 * ELL) * ELL) / 20

        '             [FORCE]=[rkl] [V]

        For JJ = 1 To 6
            FORCE(JJ) = 0.0#
            For KK = 1 To 6
                FORCE(JJ) = FORCE(JJ) + rkl(JJ, KK) * V(KK)
            Next KK
        Next JJ

        ' Rotating into local axes: for an element along +Y (kk1=0, kk2=1), AxialForce1 becomes
        ' FORCE(2) and ShearFY1 becomes -FORCE(1).
        AxialForce1 = FORCE(1) * kk1 + FORCE(2) * kk2 - PGL(1)
        ShearFY1 = FORCE(2) * kk1 - FORCE(1) * kk2 - PGL(2)

        AxialForce2 = FORCE(4) * kk1 + FORCE(5) * kk2 - PGL(4)

        ShearFY2 = FORCE(5) * kk1 - FORCE(4) * kk2 - PGL(5)

        ' The moments need no rotation, because their axis is normal to the plane in both global
        ' and local axes.
        FORCE(3) = FORCE(3) - PGL(3)
        FORCE(6) = FORCE(6) - PGL(6)

        temp = (temperatures(1) + temperatures(2)) / 2


        ' The restrained thermal force A*E*alpha*T is added at end 1 and subtracted at end 2,
        ' consistent with the opposite signs of the two end axial forces; for example A=100,
        ' E=200000, alpha 1.2E-5 and T=10 give 2400.
        XL = material.CalcArea1() * YM * EXPAN * temp
        AxialForce1 = AxialForce1 + XL
        AxialForce2 = AxialForce2 - XL

        ReDim bnd0z(10)

        Dim dssss(2) As Double

        ' End 2's moment is negated so that both ends use the same bending sign convention when
        ' stored and passed to BeamShapes.
        dssss(1) = FORCE(3)
        dssss(2) = -FORCE(6)

        ' For each end, the shape decides whether the in-plane moment is passed to BeamShapes in
        ' the y slot or the z slot, and with which sign, depending on the element orientation.
        For J1 = 1 To 2

            'Pick Shape Code for Section
            Select Case material.GeometricType
                Case GeometricPropertiesType.CSection
                    NBiaxialFlag = -1 * 1
                    CA = material(MaterialProp.Ca)
                    CB = material(MaterialProp.Cb)
                    CC = material(MaterialProp.Cc)
                    CD = material(MaterialProp.Cd)
                    ' C section: with OtherOrientation the moment goes to y as it is; otherwise it
                    ' goes to y negated.
                    If ThisElement.Orientation.Way = OrientationType.OtherOrientation Then
                        shear_stress_along_y = dssss(J1)
                        shear_stress_along_z = 0.0#
                    Else
                        shear_stress_along_y = -dssss(J1)
                        shear_stress_along_z = 0.0#
                    End If
                Case GeometricPropertiesType.TSection
                    NBiaxialFlag = -1 * 2
                    CA = material(MaterialProp.Ta)
                    CB = material(MaterialProp.Tb)
                    CC = material(MaterialProp.Tc)
                    CD = material(MaterialProp.Td)
                    ' T section: the moment always goes to z, and its sign flips with the
                    ' orientation.
                    If ThisElement.Orientation.Way = OrientationType.OtherOrientation Then
                        shear_stress_along_y = 0.0#
                        shear_stress_along_z = -dssss(J1)
                    Else
                        shear_stress_along_y = 0.0#
                        shear_stress_along_z = dssss(J1)
                    End If
                Case GeometricPropertiesType.ISection
                    NBiaxialFlag = -1 * 4
                    CA = material(MaterialProp.Ia)
                    CB = material(MaterialProp.Ib)
                    CC = material(MaterialProp.Ic)
                    CD = material(MaterialProp.Id)
                    If ThisElement.Orientation.Way <> OrientationType.OtherOrientation Then
                        shear_stress_along_y = 0.0#
                        shear_stress_along_z = dssss(J1)
                    Else
                        shear_stress_along_y = dssss(J1)
                        shear_stress_along_z = 0.0#
                    End If
                ' Bars, tubes and the general section always place the moment in z with its own
                ' sign.
                Case GeometricPropertiesType.RectangularBar
                    NBiaxialFlag = -1 * 6
                    CA = material(MaterialProp.Recta)
                    CB = material(MaterialProp.Rectb)
                    CC = 0.0#
                    CD = 0.0#
                    shear_stress_along_y = 0.0#
                    shear_stress_along_z = dssss(J1)
                Case GeometricPropertiesType.RectangularTube
                    NBiaxialFlag = -1 * 5
                    CA = material(MaterialProp.Recta)
                    CB = material(MaterialProp.Rectb)
                    CC = material(MaterialProp.RectThickness)
                    CD = 0.0#
                    shear_stress_along_y = 0.0#
                    shear_stress_along_z = dssss(J1)
                Case GeometricPropertiesType.CircularBar
                    NBiaxialFlag = -1 * 8
                    CA = material(MaterialProp.RoundOD) / 2
                    CB = 0.0#
                    CC = 0.0#
                    CD = 0.0#
                    shear_stress_along_y = 0.0#
                    shear_stress_along_z = dssss(J1)
                Case GeometricPropertiesType.UniformCircularTube
                    NBiaxialFlag = -1 * 7
                    CA = material(MaterialProp.RoundOD) / 2
                    CB = material(MaterialProp.RoundID) / 2
                    CC = 0.0#
                    CD = 0.0#
                    shear_stress_along_y = 0.0#
                    shear_stress_along_z = dssss(J1)
                ' Code 0 marks the general section and routes it to NormalStressNonPreDef below;
                ' CA to CD are not set here.
                Case GeometricPropertiesType.UniformGeneralSection
                    NBiaxialFlag = 0
                    shear_stress_along_y = 0.0#
                    shear_stress_along_z = dssss(J1)
            End Select

            ' Both the corner and the user-point evaluations use AxialForce2 as the axial value at
            ' both ends.
            If NBiaxialFlag <> 0 Then
                For CoordinateFlag = 1 To 4
                    'Compute Stress at Point - NSTRESS
                    BeamShapes.Coords(CoordinateFlag, NBiaxialFlag, CA, CB, CC, CD, _
                                          newcorner1, newcorner2)

                    BeamShapes.CornerToPrincipalCentroidal(NBiaxialFlag, CA, CB, CC, CD, _
                                                             newcorner1, newcorner2)

                    bnd0z(5 * J1 - 5 + CoordinateFlag) = BeamShapes.NormalStress(newcorner1, newcorner2, NBiaxialFlag, CA, CB, CC, CD, _
                                                                    shear_stress_along_y, shear_stress_along_z, AxialForce2)
                Next CoordinateFlag
                ' The user point gets StressRecoveryY with a zero second coordinate, since the
                ' element bends in one plane only.
                bnd0z(5 * J1) = BeamShapes.NormalStress(material(MaterialProp.StressRecoveryY), 0.0#, NBiaxialFlag, CA, CB, CC, CD, _
                                                        shear_stress_along_y, shear_stress_along_z, AxialForce2)
            Else
                ' Passing zero for Iyy and for the second coordinate leaves only axial force and
                ' Izz bending in the general-section stress.
                bnd0z(5 * J1) = BeamShapes.NormalStressNonPreDef(material(MaterialProp.StressRecoveryY), 0.0#, material.CalcArea1(), 0.0#, material(MaterialProp.Izz), _
                                                                 shear_stress_along_y, shear_stress_along_z, AxialForce2)

            End If
        Next J1

        ' End 1 force and shear are negated, while end 2 is stored as computed, giving both ends
        ' one internal-force sign convention; the moments come from dssss, already sign-adjusted.
        ElementValue(FieldValueType.ForceTensile, NEL, 1) = -AxialForce1
        ElementValue(FieldValueType.ForceShearLocalY, NEL, 1) = -ShearFY1
        ElementValue(FieldValueType.BendingMomentLocalZ, NEL, 1) = dssss(1)


        ElementValue(FieldValueType.ForceTensile, NEL, 2) = AxialForce2
        ElementValue(FieldValueType.ForceShearLocalY, NEL, 2) = ShearFY2
        ElementValue(FieldValueType.BendingMomentLocalZ, NEL, 2) = dssss(2)

        ' As for the 3D beam, corner stresses exist only for predefined shapes; the user-point
        ' values in slots 5 and 10 are stored for every section.
        If material.GeometricType <> GeometricPropertiesType.UniformGeneralSection Then
            ElementValue(FieldValueType.StressLongitudinalPoint1, NEL, 1) = bnd0z(1)
            ElementValue(FieldValueType.StressLongitudinalPoint2, NEL, 1) = bnd0z(2)
            ElementValue(FieldValueType.StressLongitudinalPoint3, NEL, 1) = bnd0z(3)
            ElementValue(FieldValueType.StressLongitudinalPoint4, NEL, 1) = bnd0z(4)


            ElementValue(FieldValueType.StressLongitudinalPoint1, NEL, 2) = bnd0z(6)
            ElementValue(FieldValueType.StressLongitudinalPoint2, NEL, 2) = bnd0z(7)
            ElementValue(FieldValueType.StressLongitudinalPoint3, NEL, 2) = bnd0z(8)
            ElementValue(FieldValueType.StressLongitudinalPoint4, NEL, 2) = bnd0z(9)
        End If

        ElementValue(FieldValueType.StressLongitudinalUserDefined, NEL, 1) = bnd0z(5)
        ElementValue(FieldValueType.StressLongitudinalUserDefined, NEL, 2) = bnd0z(10)


    End Sub


    Private Sub StaticPlaneTrussStress(ByVal ThisElement As ElementWrapper, _
                                       ByRef PL() As Double, _
                                       ByRef TLOK() As Double, _
                                       ByRef EXPAN As Double, _
                                       ByRef YOUNGS As Double, _
                                       ByRef NEL As Integer, _
                                       material As MaterialWrapper)
        ' Calculates the element forces and stresses.
        ' This module applies to 2-D BARS, RODS, AND TRUSS MEMBERS

        Dim J As Integer
        Dim I As Integer
        Dim K As Integer
        Dim ELL As Double
        Dim DISP(4) As Double
        Dim AX As Double
        Dim BX As Double
        Dim CX As Double
        Dim DX As Double
        Dim EX As Double
        Dim XL As Double
        Dim AVG_TEMP_EL As Double

        J = 0
        K = 2 ' BARS AND RODS

        For I = 1 To 2 * K
            J = J + 1
            If J Mod 3 = 0 Then J = J + 1
            DISP(I) = PL(J)
        Next I
        AVG_TEMP_EL = (TLOK(1) + TLOK(2)) / 2

        DX = ThisElement.GetX(2) - ThisElement.GetX(1)
        EX = ThisElement.GetY(2) - ThisElement.GetY(1)
        ELL = Math.Sqrt(DX ^ 2 + EX ^ 2)


        ' Projections onto the element axis use the planar direction cosines DX/ELL and EX/ELL; CX
        ' is the change in length.
        AX = DISP(1) * DX / ELL + DISP(2) * EX / ELL
        BX = DISP(3) * DX / ELL + DISP(4) * EX / ELL
        CX = BX - AX

        ' Same force rule as the space truss: EA*CX/ELL minus E*A*EXPAN times the average of
        ' TLOK(1) and TLOK(2).
        XL = CX * YOUNGS * material.CalcArea1() / ELL
        XL = XL - YOUNGS * material.CalcArea1() * EXPAN * AVG_TEMP_EL

        ' The axial force and the force/area stress are constant along the member, so identical
        ' values go to both ends.
        ElementValue(FieldValueType.ForceTensile, NEL, 1) = XL
        ElementValue(FieldValueType.StressLongitudinalUserDefined, NEL, 1) = XL / material.CalcArea1()
        ElementValue(FieldValueType.ForceTensile, NEL, 2) = XL
        ElementValue(FieldValueType.StressLongitudinalUserDefined, NEL, 2) = XL / material.CalcArea1()


    End Sub


End Class
