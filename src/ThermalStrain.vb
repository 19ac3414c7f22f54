''' <summary>
''' Turns nodal temperatures into equivalent nodal forces for thermal expansion. As an ISolvable it
''' first collects, through ApplyLoad, a temperature per node and load case plus one reference
''' temperature; constraints and stiffness matrices sent to it are ignored. Apply then walks each
''' load case and element and chooses a routine by analysis type, element kind and material. That
''' routine fills a per-element vector with three entries per local node, and Apply passes those
''' entries to another ISolvable as ForceX, ForceY and ForceZ loads. The routines read temperatures
''' through the one-argument TemperatureDifference, which uses the load case Apply stores in
''' CurrentLoadCaseId, and Apply adds nothing until a reference temperature is given.
''' </summary>
Friend Class ThermalStrain
    Implements ISolvable
    ' Given by node number then load case number
    Private Temperatures(,) As Double
    ''' <summary>
    ''' Sizes given to the constructor; DeepCopy reuses them to build a table of the same shape.
    ''' </summary>
    Private _NumberOfNodes As Integer
    Private _NumberOfLoadCases As Integer
    ''' <summary>
    ''' Set by Apply before each load case and read by the one-argument TemperatureDifference, so
    ''' element routines need no load-case parameter.
    ''' </summary>
    Private CurrentLoadCaseId As Integer
    ''' <summary>
    ''' Holds the unset marker until ApplyLoad supplies a reference. While it does, every
    ''' temperature difference is zero and Apply does nothing.
    ''' </summary>
    Private _ReferenceTemperature As Double

    Public Sub New(ByVal numberOfNodes As Integer, ByVal numberOfLoadCases As Integer)
        _NumberOfNodes = numberOfNodes
        _NumberOfLoadCases = numberOfLoadCases
        ' Indexes run from 1, so row and column 0 are allocated but never used.
        ReDim Temperatures(numberOfNodes, numberOfLoadCases)
        ' Every slot starts at the unset marker, so a node with no temperature given yields a zero
        ' difference rather than a temperature of zero.
        For NodeID = 1 To numberOfNodes
            For LoadCaseID = 1 To numberOfLoadCases
                Temperatures(NodeID, LoadCaseID) = 1.0633823966279327E+37
            Next LoadCaseID
        Next NodeID
        _ReferenceTemperature = 1.0633823966279327E+37
        CurrentLoadCaseId = 1
    End Sub

    Public Function DeepCopy() As ThermalStrain
        ' The constructor fills the unset marker and sets CurrentLoadCaseId to 1. The reference
        ' and a cloned table then replace those values, so later ApplyLoad calls on one object do
        ' not change the other.
        Dim NewObj As New ThermalStrain(_NumberOfNodes, _NumberOfLoadCases)
        NewObj._ReferenceTemperature = _ReferenceTemperature
        NewObj.Temperatures = DirectCast(Temperatures.Clone(), Double(,))
        Return NewObj
    End Function

    Private Function TemperatureDifference(ByVal nodeId As Integer) As Double
        Return TemperatureDifference(nodeId, CurrentLoadCaseId)
    End Function

    ''' <summary>
    ''' Returns node temperature minus reference, or 0 when either is still unset: with a reference
    ''' of 20 and a node at 120 it returns 100, and with the node unset it returns 0.
    ''' </summary>
    Public Function TemperatureDifference(ByVal nodeId As Integer, ByVal loadCaseId As Integer) As Double
        If _ReferenceTemperature = 1.0633823966279327E+37 Then
            Return 0
        ElseIf Temperatures(nodeId, loadCaseId) = 1.0633823966279327E+37 Then
            Return 0
        Else
            Return Temperatures(nodeId, loadCaseId) - _ReferenceTemperature
        End If
    End Function

    ''' <summary>
    ''' Model is only read. Every local node of every element in every load case gets one ApplyLoad
    ''' call per direction, even when the computed load is zero.
    ''' </summary>
    Public Sub Apply(ByRef Model As ModelData, ByVal equations As ISolvable)
        Dim AUe As Double ' Area of element
        Dim PR As Double ' Poisson's ratio
        Dim EXPANX As Double, EXPANY As Double, EXPANZ As Double ' Expansion coefficients
        ' Element load vector: local node n uses entries (n - 1) * 3 + 1 to + 3 for x, y and z,
        ' and index 0 is unused, so up to 40 nodes fit.
        Dim TEMP(120) As Double  ' Temperature at nodes
        Dim THISMATERIAL As MaterialWrapper
        Dim nuex As Double, nuey As Double, nuez As Double ' Poisson's ratios
        Dim YM As Double, YMX As Double, YMY As Double, YMZ As Double ' Youngs Moduli
        Dim ThisElement As ElementWrapper

        ' This is like LL06 
        ' Thermal loads

        If _ReferenceTemperature <> 1.0633823966279327E+37 Then
            For LoadCaseNo As Integer = 1 To _NumberOfLoadCases
                ' Must be set before the element routines run, since they read temperatures
                ' through the one-argument TemperatureDifference.
                CurrentLoadCaseId = LoadCaseNo
                For ElementNo As Integer = 1 To Model.NEGESGlobal
                    ' Zero the element load vector
                    Array.Clear(TEMP, 0, TEMP.Length)
                    ' The clearing above is needed because the membrane, 2D beam and solid
                    ' routines add into TEMP instead of overwriting it.
                    ThisElement = Model.Element(ElementNo)
                    THISMATERIAL = ThisElement.Material()
                    Select Case Model.AnalysisType
                        Case ModelDataBase.AnalysisTypeType.Static2D, ModelDataBase.AnalysisTypeType.StaticAxi
                            ' Spring materials, and elements that are neither flat nor two-node
                            ' lines, leave TEMP at zero.
                            If THISMATERIAL.MechanicalType = MechanicalPropertiesType.Spring Then
                                ' Do nothing as it can't expand

                            ElseIf ThisElement.IsFlat Then
                                ' It's a flat element in the 2D or axisymmetric case
                                EXPANX = THISMATERIAL(MaterialProp.ThermalExpansionCoeff)      ' Default value for everything except orthotropic
                                EXPANY = THISMATERIAL(MaterialProp.ThermalExpansionCoeff)      ' Default value for everything except orthotropic
                                EXPANZ = THISMATERIAL(MaterialProp.ThermalExpansionCoeff)      ' Default value for everything except orthotropic
                                PR = THISMATERIAL(MaterialProp.PoissonRatio)
                                nuex = THISMATERIAL(MaterialProp.PoissonRatio)
                                nuey = THISMATERIAL(MaterialProp.PoissonRatio)
                                YM = THISMATERIAL(MaterialProp.FirstMechanical)        ' Default value for everything except orthotropic
                                YMX = THISMATERIAL(MaterialProp.FirstMechanical)        ' Default value for everything except orthotropic
                                YMY = THISMATERIAL(MaterialProp.FirstMechanical)       ' Default value for everything except orthotropic
                                If THISMATERIAL.MechanicalType = MechanicalPropertiesType.Orthotropic Then
                                    ' Orthotropic materials
                                    YMX = THISMATERIAL(MaterialProp.YoungsModulusU)
                                    YMY = THISMATERIAL(MaterialProp.YoungsModulusV)
                                    nuex = THISMATERIAL(MaterialProp.PoissonRatioUV)
                                    ' The minor Poisson's ratio comes from reciprocity: YMX = 200,
                                    ' YMY = 100 and nuex = 0.3 give nuey = 0.15, and then YM = 200
                                    ' / (1 - 0.045) ≈ 209.4.
                                    nuey = nuex * YMY / YMX
                                    EXPANX = THISMATERIAL(MaterialProp.ThermalExpansionCoeffU)
                                    EXPANY = THISMATERIAL(MaterialProp.ThermalExpansionCoeffV)
                                    YM = YMX / (1 - nuex * nuey)
                                    PR = nuey * YMX / (1 - nuex * nuey)
                                End If
                                ' In the axisymmetric case the routine uses YM, PR and all three
                                ' expansion coefficients; for plane membranes it uses YMX, YMY,
                                ' nuex and nuey.
                                MembraneThermalStrain(ThisElement, YM, PR, EXPANX, EXPANY, EXPANZ, TEMP, YMX, YMY, nuex, nuey, THISMATERIAL, Model.IsAxisymmetric)

                            ElseIf ThisElement.Shape = ShapeType.LINE2 Then
                                If ThisElement.Truss Then
                                    ' It's a truss element in the 2D case
                                    ' The loads are given in the global (not local) directions
                                    Array.Clear(TEMP, 0, TEMP.Length)
                                    YM = THISMATERIAL(MaterialProp.FirstMechanical)
                                    EXPANX = THISMATERIAL(MaterialProp.ThermalExpansionCoeff)
                                    ' The truss routine assigns its four entries, so the extra
                                    ' clear above resets the rest.
                                    PlaneTrussThermalStrain(ThisElement, TEMP, EXPANX, YM, THISMATERIAL)
                                    ' Call to O1L2D or O1L3D
                                Else
                                    ' It's a beam in the 2D or axisymmetric case
                                    AUe = THISMATERIAL.CalcArea1
                                    YM = THISMATERIAL(MaterialProp.FirstMechanical)
                                    EXPANX = THISMATERIAL(MaterialProp.ThermalExpansionCoeff)
                                    ' The beam gets only axial end forces like a truss, with no
                                    ' moment entries written.
                                    Beam2dThermalStrain(ThisElement, AUe, TEMP, YM, EXPANX, THISMATERIAL)
                                    ' Call to O8L2D + OB08D
                                End If
                            End If

                        Case ModelDataBase.AnalysisTypeType.Static3D
                            If ThisElement.IsVolume Then
                                If THISMATERIAL.MechanicalType = MechanicalPropertiesType.Isotropic Then
                                    ' Set up thermal expansion coefficients for this direction
                                    ' For isotropic material only a single Young's modulus is used.
                                    EXPANX = THISMATERIAL(MaterialProp.ThermalExpansionCoeff)
                                    EXPANY = THISMATERIAL(MaterialProp.ThermalExpansionCoeff)
                                    EXPANZ = THISMATERIAL(MaterialProp.ThermalExpansionCoeff)
                                    YMX = THISMATERIAL(MaterialProp.FirstMechanical)
                                    YMY = THISMATERIAL(MaterialProp.FirstMechanical)
                                    YMZ = THISMATERIAL(MaterialProp.FirstMechanical)
                                    nuex = THISMATERIAL(MaterialProp.PoissonRatio)
                                    nuey = THISMATERIAL(MaterialProp.PoissonRatio)
                                    nuez = THISMATERIAL(MaterialProp.PoissonRatio)

                                ElseIf THISMATERIAL.MechanicalType = MechanicalPropertiesType.Orthotropic Then
                                    ' For orthotropic materials each direction is different
                                    EXPANX = THISMATERIAL(MaterialProp.ThermalExpansionCoeffU)
                                    EXPANY = THISMATERIAL(MaterialProp.ThermalExpansionCoeffV)
                                    EXPANZ = THISMATERIAL(MaterialProp.ThermalExpansionCoeffW)
                                    YMX = THISMATERIAL(MaterialProp.YoungsModulusU)
                                    YMY = THISMATERIAL(MaterialProp.YoungsModulusV)
                                    YMZ = THISMATERIAL(MaterialProp.YoungsModulusW)
                                    nuex = THISMATERIAL(MaterialProp.PoissonRatioUV)
                                    nuey = THISMATERIAL(MaterialProp.PoissonRatioVW)
                                    nuez = THISMATERIAL(MaterialProp.PoissonRatioWU)
                                End If
                                ' The solid routine adds into TEMP using three entries per node,
                                ' the same layout sent to equations below.
                                ThermalStrainSolid(ThisElement, TEMP, EXPANX, EXPANY, EXPANZ, YMX, YMY, YMZ, nuex, nuey, nuez)
                                ' Call to OA03D

                            ElseIf THISMATERIAL.MechanicalType <> MechanicalPropertiesType.Spring Then
                                ' It's a shell or membrane in the 3D case
                                If ThisElement.IsFlat Then
                                    ' Only isotropic flat elements get a thermal load here; other
                                    ' materials leave TEMP at zero.
                                    If THISMATERIAL.MechanicalType = MechanicalPropertiesType.Isotropic Then
                                        ' For isotropic material only a single Young's modulus and Poisson's ratio is used.
                                        nuex = THISMATERIAL(MaterialProp.PoissonRatio)
                                        nuey = THISMATERIAL(MaterialProp.PoissonRatio)
                                        YMX = THISMATERIAL(MaterialProp.FirstMechanical)
                                        YMY = THISMATERIAL(MaterialProp.FirstMechanical)

                                        EXPANX = THISMATERIAL(MaterialProp.ThermalExpansionCoeff)
                                        EXPANY = THISMATERIAL(MaterialProp.ThermalExpansionCoeff)
                                        SH_MINDLINShellThermalStrain(Model, ThisElement, TEMP, EXPANX, EXPANY, YMX, YMY, nuex, nuey, THISMATERIAL)
                                        ' Call to OA04D

                                    End If
                                ElseIf ThisElement.Shape = ShapeType.LINE2 Then
                                    If ThisElement.Truss Then
                                        ' It's a truss element in the 3D case
                                        YM = THISMATERIAL(MaterialProp.FirstMechanical)
                                        EXPANX = THISMATERIAL(MaterialProp.ThermalExpansionCoeff)
                                        ' Same axial end-force scheme as the plane truss, with a z
                                        ' component added.
                                        SpaceTrussThermalStrain(ThisElement, TEMP, EXPANX, YM, ElementNo, THISMATERIAL)
                                        ' Call to L1L3D
                                    Else
                                        YM = THISMATERIAL(MaterialProp.FirstMechanical)
                                        EXPANX = THISMATERIAL(MaterialProp.ThermalExpansionCoeff)
                                        AUe = THISMATERIAL.CalcArea1

                                        ' It's a beam element in the 3D case
                                        Beam3dThermalStrain(ThisElement, TEMP, YM, ElementNo, EXPANX, THISMATERIAL)
                                        ' Call to O1L3D
                                    End If
                                End If
                            End If
                    End Select

                    ' Every local node receives all three components; the 2D routines leave the z
                    ' entries at zero.
                    For LocalNodeNo = 1 To ThisElement.EType
                        equations.ApplyLoad(ThisElement(LocalNodeNo), PointLoadType.ForceX, TEMP((LocalNodeNo - 1) * 3 + 1), LoadCaseNo)
                        equations.ApplyLoad(ThisElement(LocalNodeNo), PointLoadType.ForceY, TEMP((LocalNodeNo - 1) * 3 + 2), LoadCaseNo)
                        equations.ApplyLoad(ThisElement(LocalNodeNo), PointLoadType.ForceZ, TEMP((LocalNodeNo - 1) * 3 + 3), LoadCaseNo)
                    Next LocalNodeNo
                Next ElementNo
            Next LoadCaseNo
        End If

    End Sub

    ''' <summary>
    ''' The axial force is F = area × Young's modulus × expansion × mean end temperature difference.
    ''' Node 1 gets -F times the direction cosines and node 2 gets +F. With area 0.01, E = 200e9,
    ''' alpha = 1.2e-5 and dt = 10, F = 240000, so a bar along +x gets -240000 at node 1 x and
    ''' +240000 at node 2 x.
    ''' </summary>
    Private Sub PlaneTrussThermalStrain(ByVal ThisElement As ElementWrapper, ByRef PL As Double(), ByRef EXPAN As Double, ByRef YOUNGS As Double, ByVal material As MaterialWrapper)
        ' O1L2D
        ' Plane truss
        Dim AUe As Double
        Dim XL As Double, YL As Double, ElementLength As Double

        XL = ThisElement.GetX(2) - ThisElement.GetX(1)
        YL = ThisElement.GetY(2) - ThisElement.GetY(1)
        ' The direction cosines divide by this length, so the two nodes must not coincide.
        ElementLength = Math.Sqrt(XL ^ 2 + YL ^ 2)
        Dim dt As Double = (TemperatureDifference(ThisElement(1)) + TemperatureDifference(ThisElement(2))) / 2

        ' CALCULATE AXIAL LOAD 
        AUe = material.CalcArea1 * YOUNGS * EXPAN * dt
        ' Entries 1, 2 and 4, 5 are the x and y slots of local nodes 1 and 2. They are assigned,
        ' not added.
        PL(1) = -XL / ElementLength * AUe
        PL(2) = -YL / ElementLength * AUe
        PL(4) = XL / ElementLength * AUe
        PL(5) = YL / ElementLength * AUe
    End Sub

    ''' <summary>
    ''' Integrates UTE-transpose times an initial stress from the element's mean temperature
    ''' difference over the Gauss points. The result is added into the x and y slots of each node in
    ''' loadVec.
    ''' </summary>
    Private Sub MembraneThermalStrain(ByVal thisElement As ElementWrapper, ByRef YM As Double, ByRef PR As Double, ByRef EXPANX As Double, ByRef EXPANY As Double, ByRef EXPANZ As Double, ByRef loadVec As Double(), ByRef YMX As Double, ByRef YMY As Double, ByRef PRX As Double, ByRef PRY As Double, ByVal material As MaterialWrapper, ByVal isAxi As Boolean)
        ' OA05D
        Dim DET As Double
        Dim RI As Double, SI As Double, WEIGHT As Double, THICK As Double, DTEMP As Double
        Dim SF(12) As Double, INN As Integer
        Dim UTE(4, 24) As Double, XYZ(2, 12) As Double
        Dim TP(4, 1) As Double, NDIM As Integer, I As Integer, J As Integer
        Dim DJB(12) As Double, DJC(12) As Double, IG As Integer, noof As Integer, Ro As Double, SUM As Double
        ' Local
        If isAxi Then
            ' noof selects the formulation: 0 for axisymmetric, 1 when the material's last
            ' geometric value is 1.0, and 2 otherwise. It is also passed to STDM2D.
            noof = 0
        ElseIf material(MaterialProp.LastGeometric) = 1.0 Then
            noof = 1
        Else
            noof = 2
        End If
        ' Used as the out-of-plane thickness, except in the axisymmetric case, where it is
        ' replaced at each Gauss point.
        THICK = material(MaterialProp.FirstGeometric)

        ' Get the mean temperature
        DTEMP = 0
        For I = 1 To thisElement.EType
            XYZ(1, I) = thisElement.GetX(I)
            XYZ(2, I) = thisElement.GetY(I)
            ' Mean over the element's nodes: differences of 10, 20, 30 and 40 on a four-node
            ' element give DTEMP = 25.
            DTEMP = DTEMP + TemperatureDifference(thisElement(I)) / thisElement.EType
        Next I

        ' Calculation of prestresses
        Select Case noof
            Case 0 ' Axisymmetric
                ' Rows 1, 2 and 4 take part; row 3, shear, stays zero from the declaration.
                TP(1, 1) = YM * EXPANX * DTEMP / (1 - 2 * PR)
                TP(2, 1) = YM * EXPANY * DTEMP / (1 - 2 * PR)
                TP(4, 1) = YM * EXPANZ * DTEMP / (1 - 2 * PR)
            Case 1  ' Membrane in x-y plane
                TP(1, 1) = YMX * EXPANX * DTEMP / (1 - 2 * PRX)
                TP(2, 1) = YMY * EXPANY * DTEMP / (1 - 2 * PRY)
                TP(3, 1) = 0
            Case 2  ' Membrane in x-z plane
                TP(1, 1) = YMX * EXPANX * DTEMP / (1 - PRX)
                TP(2, 1) = YMY * EXPANY * DTEMP / (1 - PRY)
                TP(3, 1) = 0
        End Select

        ' NDIM is how many rows of UTE and TP enter the product: four including the axisymmetric
        ' hoop row, otherwise three.
        If noof = 0 Then
            NDIM = 4
        Else
            NDIM = 3
        End If

        ' Loop through the Gauss Points
        For IG = 1 To thisElement.NumberOfGaussianPoints
            RI = thisElement.GP_R(IG, False)
            SI = thisElement.GP_S(IG, False)

            ' Calculation of shape functions and derivatives
            thisElement.ShapeFunctions(RI, SI, 0, SF)
            thisElement.ShapeFunctionDerivatives(RI, SI, 0, DJB, DJC, Nothing)

            ' CALCULATE JACOBIAN MATRIX
            If thisElement.Inverted Then
                ' Shape functions and derivatives are reordered to match the element's node order
                ' before STDM2D combines them with XYZ.
                thisElement.InvertNodeValues(SF)
                thisElement.InvertNodeValues(DJB)
                thisElement.InvertNodeValues(DJC)
            End If
            ' OA05D
            ElementMatrices.STDM2D(SF, DJB, DJC, XYZ, UTE, DET, Ro, noof, thisElement.EType)

            ' Circumference at the radius for axisymmetric elements
            If noof = 0 Then
                ' Circumference at the Gauss point radius Ro returned by STDM2D: Ro = 0.5 gives
                ' THICK ≈ 3.1416.
                THICK = Ro * 2 * Math.PI
            End If

            ' DET carries the area scaling from natural to real coordinates.
            WEIGHT = thisElement.GaussWeight(IG) * THICK * DET
            For I = 1 To thisElement.EType                      ' No of nodes per element
                For INN = 1 To 2                             ' No of unknowns at each node
                    SUM = 0
                    For J = 1 To NDIM
                        SUM = SUM + UTE(J, (I - 1) * 2 + INN) * TP(J, 1)
                    Next J
                    ' UTE has two columns per node while loadVec has three entries per node, hence
                    ' the two index schemes; the z slot is never touched.
                    loadVec((I - 1) * 3 + INN) = loadVec((I - 1) * 3 + INN) + SUM * WEIGHT
                Next INN
            Next I
        Next IG
    End Sub

    ''' <summary>
    ''' Same axial force as PlaneTrussThermalStrain, but added into PL, so it combines with whatever
    ''' the vector already holds.
    ''' </summary>
    Private Sub Beam2dThermalStrain(ByVal ThisElement As ElementWrapper, ByRef A As Double, ByRef PL As Double(), ByVal YM As Double, ByVal EXPAN As Double, ByVal material As MaterialWrapper)
        ' O8L2D
        ' Plane beam element
        Dim AUe As Double
        Dim XL As Double, YL As Double, ElementLength As Double

        XL = ThisElement.GetX(2) - ThisElement.GetX(1)
        YL = ThisElement.GetY(2) - ThisElement.GetY(1)
        ElementLength = Math.Sqrt(XL ^ 2 + YL ^ 2)
        Dim dt As Double = (TemperatureDifference(ThisElement(1)) + TemperatureDifference(ThisElement(2))) / 2

        ' CALCULATE AXIAL LOAD 
        AUe = material.CalcArea1 * YM * EXPAN * dt
        PL(1) = PL(1) + -XL / ElementLength * AUe
        PL(2) = PL(2) + -YL / ElementLength * AUe
        PL(4) = PL(4) + XL / ElementLength * AUe
        PL(5) = PL(5) + YL / ElementLength * AUe
    End Sub

    ''' <summary>
    ''' Three-dimensional truss: the axial force is split along all three direction cosines into
    ''' slots 1 to 3 for node 1 and 4 to 6 for node 2, assigned rather than added.
    ''' </summary>
    Private Sub SpaceTrussThermalStrain(ByVal ThisElement As ElementWrapper, ByRef loadVector As Double(), ByRef EXPAN As Double, ByRef YOUNGS As Double, ByVal ElemID As Integer, ByVal material As MaterialWrapper)
        'L1L3D
        Dim AUe As Double
        Dim XL As Double, YL As Double, ZL As Double, ElementLength As Double

        XL = ThisElement.GetX(2) - ThisElement.GetX(1)
        YL = ThisElement.GetY(2) - ThisElement.GetY(1)
        ZL = ThisElement.GetZ(2) - ThisElement.GetZ(1)
        ElementLength = Math.Sqrt(XL ^ 2 + YL ^ 2 + ZL ^ 2)

        Dim dt As Double = (TemperatureDifference(ThisElement(1)) + TemperatureDifference(ThisElement(2))) / 2

        ' CALCULATE AXIAL LOAD
        AUe = material.CalcArea1 * YOUNGS * EXPAN * dt
        loadVector(1) = -XL / ElementLength * AUe
        loadVector(2) = -YL / ElementLength * AUe
        loadVector(3) = -ZL / ElementLength * AUe
        loadVector(4) = XL / ElementLength * AUe
        loadVector(5) = YL / ElementLength * AUe
        loadVector(6) = ZL / ElementLength * AUe
    End Sub

    ''' <summary>
    ''' Same scheme as SpaceTrussThermalStrain: only axial end forces, with no moment entries.
    ''' </summary>
    Private Sub Beam3dThermalStrain(ByVal ThisElement As ElementWrapper, ByRef PPL1 As Double(), ByRef YM As Double, ByVal ElemID As Integer, ByVal EXPAN As Double, ByVal material As MaterialWrapper)
        ' O1L3D
        Dim AUe As Double
        Dim XL As Double, YL As Double, ZL As Double, ElementLength As Double

        XL = ThisElement.GetX(2) - ThisElement.GetX(1)
        YL = ThisElement.GetY(2) - ThisElement.GetY(1)
        ZL = ThisElement.GetZ(2) - ThisElement.GetZ(1)
        ElementLength = Math.Sqrt(XL ^ 2 + YL ^ 2 + ZL ^ 2)
        Dim dt As Double = (TemperatureDifference(ThisElement(1)) + TemperatureDifference(ThisElement(2))) / 2

        ' CALCULATE AXIAL LOAD
        AUe = material.CalcArea1 * YM * EXPAN * dt
        PPL1(1) = -XL / ElementLength * AUe
        PPL1(2) = -YL / ElementLength * AUe
        PPL1(3) = -ZL / ElementLength * AUe
        PPL1(4) = XL / ElementLength * AUe
        PPL1(5) = YL / ElementLength * AUe
        PPL1(6) = ZL / ElementLength * AUe
    End Sub

    ''' <summary>
    ''' Computes the in-plane thermal load from the membrane routine, then passes each node's block
    ''' through the orientation matrix TR.
    ''' </summary>
    Private Sub SH_MINDLINShellThermalStrain(ByVal Model As ModelData, ByVal ThisElement As ElementWrapper, ByRef LoadVector As Double(), ByRef ExpanU As Double, ByRef ExpanV As Double, ByRef YMX As Double, ByRef YMY As Double, ByRef NUE1 As Double, ByRef NUE2 As Double, ByVal material As MaterialWrapper)
        ' OA04D
        Dim TR(3, 3) As Double

        Dim TemporaryMatrix As CommonCode.LittleMatrix
        Dim XG(20) As Double, YG(20) As Double, ZG(20) As Double
        Dim I As Integer, J As Integer

        ' TR must be built first, because both SH_TRANSFM and the final rotation use it.
        ElementMatrices.OrientationTransformMatrixShell(ThisElement, TR)

        For I = 1 To ThisElement.EType
            XG(I) = Model(ThisElement(I))
            YG(I) = Model.YGlobal(ThisElement(I))
            ZG(I) = Model.ZGlobal(ThisElement(I))
        Next I
        ' After this call the membrane step reads only XG and YG, so the element is treated as
        ' lying in that plane.
        ElementMatrices.SH_TRANSFM(ThisElement, XG, YG, ZG, TR)

        ' Fills only the x and y slots of each node; z stays zero from the clearing done in Apply.
        SH_MembThermalStrainLoadVector(ThisElement, XG, YG, ExpanU, ExpanV, LoadVector, YMX, YMY, NUE1, NUE2, material(MaterialProp.FirstGeometric))

        ' Rotate stress resultant vector
        TemporaryMatrix = New CommonCode.LittleMatrix(3, 3)
        For I = 1 To 3
            For J = 1 To 3
                TemporaryMatrix(I, J) = TR(I, J)
            Next J
        Next I

        ' Each node's three-entry block is multiplied by the copy of TR in turn.
        For I = 1 To ThisElement.EType
            TemporaryMatrix.MatrixVectorMultiply(LoadVector((I - 1) * 3 + 1), LoadVector((I - 1) * 3 + 2), LoadVector((I - 1) * 3 + 3))
        Next I
    End Sub

    ''' <summary>
    ''' Forms plane membrane prestresses NX and NY from the mean temperature difference. It
    ''' integrates them with the B matrix over the Gauss points into PLL, two entries per node, then
    ''' copies the result into the three-per-node LoadVector.
    ''' </summary>
    Private Sub SH_MembThermalStrainLoadVector(ByVal ThisElement As ElementWrapper, ByRef X As Double(), ByRef Y As Double(), ByRef EXPANX As Double, ByRef EXPANY As Double, ByRef LoadVector As Double(), ByRef YMX As Double, ByRef YMY As Double, ByRef PRX As Double, ByRef PRY As Double, ByVal thickness As Double)
        ' OA05D
        ' Called from OA04D
        Dim B(4, 24) As Double, DJB(9) As Double, DJC(9) As Double
        Dim DET As Double, NX As Double, NY As Double
        Dim I As Integer
        Dim EXP(2, 2) As Double, DIN(2, 2) As Double, IG As Integer, J As Integer, WEIGHT As Double
        Dim PLL(72) As Double
        ' Local
        Dim THICK As Double, Temp As Double

        THICK = thickness

        ' Get the mean temperature as a difference from the reference temperature
        Temp = 0
        For I = 1 To ThisElement.EType
            Temp = Temp + TemperatureDifference(ThisElement(I)) / ThisElement.EType
        Next I

        ' Calculation of prestresses
        NX = YMX * EXPANX * Temp / (1 - PRX)
        ' Divisor is 1 - PR: E = 200e9, alpha = 1.2e-5, Temp = 10 and PR = 0.3 give 2.4e7 / 0.7 ≈
        ' 3.43e7.
        NY = YMY * EXPANY * Temp / (1 - PRY)

        ' TO CALCULATE LOAD VECTOR
        For IG = 1 To ThisElement.NumberOfGaussianPoints
            ' CALCULATION OF DERIVATIVES AND THE B MATRIX

            ThisElement.ShapeFunctionDerivatives(ThisElement.GP_R(IG, False), ThisElement.GP_S(IG, False), 0, DJB, DJC, Nothing)
            ' DET receives the Jacobian determinant, and EXP the matrix that turns natural
            ' derivatives into x and y derivatives.
            ElementMatrices.SH_Jacobian(DJB, DJC, DET, X, Y, ThisElement.EType, EXP, DIN)

            For J = 1 To ThisElement.EType
                B(1, (J - 1) * 2 + 1) = EXP(1, 1) * DJB(J) + EXP(1, 2) * DJC(J)
                B(2, (J - 1) * 2 + 2) = EXP(2, 1) * DJB(J) + EXP(2, 2) * DJC(J)
                ' Row 3 is the shear row; it is filled but never enters the load, since there is
                ' no shear prestress.
                B(3, (J - 1) * 2 + 1) = B(2, (J - 1) * 2 + 2)
                B(3, (J - 1) * 2 + 2) = B(1, (J - 1) * 2 + 1)
            Next J

            WEIGHT = ThisElement.GaussWeight(IG) * THICK * DET
            For I = 1 To ThisElement.EType * 2 Step 1
                ' Temp is reused as scratch here; the mean difference is already folded into NX
                ' and NY.
                Temp = B(1, I) * NX + B(2, I) * NY
                PLL(I) = PLL(I) + Temp * WEIGHT
            Next I
        Next IG

        ' Assigns x and y only, rather than adding, so the z slots keep whatever the caller left
        ' there.
        For I = 1 To ThisElement.EType
            LoadVector((I - 1) * 3 + 1) = PLL((I - 1) * 2 + 1)
            LoadVector((I - 1) * 3 + 2) = PLL((I - 1) * 2 + 2)
        Next I
    End Sub

    ''' <summary>
    ''' Solid element: at each Gauss point it builds the 3×3 Jacobian from shape-function
    ''' derivatives and nodal coordinates and forms the strain-displacement matrix B0. It then adds
    ''' weight × det × B0-transpose × D0 into LoadVector.
    ''' </summary>
    Private Sub ThermalStrainSolid(ByVal ThisElement As ElementWrapper, ByRef LoadVector As Double(), ByRef EXPANX As Double, ByRef EXPANY As Double, ByRef EXPANZ As Double, ByRef YMX As Double, ByRef YMY As Double, ByRef YMZ As Double, ByRef NUEX As Double, ByRef NUEY As Double, ByRef NUEZ As Double)
        ' OA03D

        Dim SFDERV(3, 3) As Double, SF1(3, 3) As Double
        Dim NCOV As Integer
        Dim B0 As New CommonCode.LittleMatrix(6, 3 * ThisElement.EType)
        Dim D0(3) As Double
        Dim IG As Integer, I As Integer, N As Integer, J As Integer, II As Integer
        Dim DDET As Double, DEXP As Double
        ' Sized EType + 1 so that 1-based node indexes fit.
        Dim DJB(ThisElement.EType) As Double, DJC(ThisElement.EType) As Double, DJG(ThisElement.EType) As Double
        Dim DUMX As Double, DUMY As Double, DUMZ As Double
        Dim XN(ThisElement.EType) As Double, YN(ThisElement.EType) As Double, ZN(ThisElement.EType) As Double
        ' Local
        Dim SUM As Double, Temp As Double

        For I = 1 To ThisElement.EType
            XN(I) = ThisElement.GetX(I)
            YN(I) = ThisElement.GetY(I)
            ZN(I) = ThisElement.GetZ(I)
        Next I

        ' Generate temperature used
        Temp = 0
        ' Mean temperature difference over the element's nodes, as in the other routines.
        For I = 1 To ThisElement.EType
            Temp = Temp + TemperatureDifference(ThisElement(I)) / ThisElement.EType
        Next I

        ' Generate axial stresses
        D0(1) = YMX * EXPANX * Temp / (1 - 2 * NUEX)
        ' D0 holds only normal components: with E = 200e9, alpha = 1.2e-5, Temp = 10 and NUEX =
        ' 0.3, D0(1) = 2.4e7 / 0.4 = 6e7.
        D0(2) = YMY * EXPANY * Temp / (1 - 2 * NUEY)
        D0(3) = YMZ * EXPANZ * Temp / (1 - 2 * NUEZ)

        For IG = 1 To ThisElement.NumberOfGaussianPoints
            ' Calculate shape function, its derivatives and  the Jacobian
            ThisElement.ShapeFunctionDerivatives(ThisElement.GP_R(IG, False), ThisElement.GP_S(IG, False), ThisElement.GP_T(IG), DJB, DJC, DJG)
            ' OA06D
            Array.Clear(SFDERV, 0, SFDERV.Length)
            ' Jacobian entry (i, j) is the sum over nodes of the derivative along natural
            ' direction i times global coordinate j.
            For I = 1 To ThisElement.EType
                SFDERV(1, 1) = SFDERV(1, 1) + DJB(I) * XN(I)
                SFDERV(2, 1) = SFDERV(2, 1) + DJC(I) * XN(I)
                SFDERV(3, 1) = SFDERV(3, 1) + DJG(I) * XN(I)
                SFDERV(1, 2) = SFDERV(1, 2) + DJB(I) * YN(I)
                SFDERV(2, 2) = SFDERV(2, 2) + DJC(I) * YN(I)
                SFDERV(3, 2) = SFDERV(3, 2) + DJG(I) * YN(I)
                SFDERV(1, 3) = SFDERV(1, 3) + DJB(I) * ZN(I)
                SFDERV(2, 3) = SFDERV(2, 3) + DJC(I) * ZN(I)
                SFDERV(3, 3) = SFDERV(3, 3) + DJG(I) * ZN(I)
            Next I
            ' Returns the determinant and puts the inverse in SF1, which maps natural derivatives
            ' to x, y and z derivatives.
            DDET = CommonCode.InvertAndDet3x3(SFDERV, SF1)

            ' Generate matrix B0
            For N = 1 To ThisElement.EType
                DUMX = SF1(1, 1) * DJB(N) + SF1(1, 2) * DJC(N) + SF1(1, 3) * DJG(N)
                DUMY = SF1(2, 1) * DJB(N) + SF1(2, 2) * DJC(N) + SF1(2, 3) * DJG(N)
                DUMZ = SF1(3, 1) * DJB(N) + SF1(3, 2) * DJC(N) + SF1(3, 3) * DJG(N)
                ' Node N occupies columns 3N - 2 to 3N: node 2 uses columns 4, 5 and 6, the same
                ' positions it has in the load vector.
                NCOV = N * 3 - 2
                B0(1, NCOV + 0) = DUMX
                B0(2, NCOV + 1) = DUMY
                B0(3, NCOV + 2) = DUMZ
                B0(4, NCOV + 0) = DUMY
                B0(4, NCOV + 1) = DUMX
                B0(5, NCOV + 1) = DUMZ
                B0(5, NCOV + 2) = DUMY
                B0(6, NCOV + 0) = DUMZ
                B0(6, NCOV + 2) = DUMX
            Next N

            DEXP = ThisElement.GaussWeight(IG)

            ' Only rows 1 to 3 of B0 enter the sum because D0 has no shear part; rows 4 to 6 are
            ' filled but unused here.
            For II = 1 To 3 * ThisElement.EType
                SUM = 0
                For J = 1 To 3
                    SUM = SUM + B0(J, II) * D0(J)
                Next J
                LoadVector(II) = LoadVector(II) + DEXP * SUM * DDET
            Next II
        Next IG
    End Sub

    ''' <summary>
    ''' Required by ISolvable; constraints play no part in collecting temperatures, so they are
    ''' ignored.
    ''' </summary>
    Public Sub ApplyConstraint(ByVal nodeId As Integer, ByVal dof As PointLoadType, ByVal value As Double) Implements ISolvable.ApplyConstraint
    End Sub

    ''' <summary>
    ''' Temperature values are stored per node and load case, and a value sent with the MaxTypes dof
    ''' becomes the reference temperature. Other dofs are ignored, and node and load case numbers
    ''' must lie within the constructor's sizes.
    ''' </summary>
    Public Sub ApplyLoad(ByVal nodeId As Integer, ByVal dof As PointLoadType, ByVal value As Double, ByVal loadCaseId As Integer) Implements ISolvable.ApplyLoad
        If dof = PointLoadType.Temperature Then
            Temperatures(nodeId, loadCaseId) = value
        ElseIf dof = PointLoadType.MaxTypes Then ' Reference temperature
            _ReferenceTemperature = value
        End If
    End Sub

    ''' <summary>
    ''' Ignored for the same reason as ApplyConstraint.
    ''' </summary>
    Public Sub ApplyStiffnessMatrix(ByVal matrix As ElementMatrix) Implements ISolvable.ApplyStiffnessMatrix
    End Sub
End Class
