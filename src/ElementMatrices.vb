' Builds per-element matrices for structural, modal, scalar-field, flow and dynamic-response
' analyses and passes them to an equation system. Each public Apply routine uses the analysis
' type, the element's shape and flags, and its material to choose a stiffness, conductance, mass
' or capacitance routine. It then hands the resulting ElementMatrix to
' ISolvable.ApplyStiffnessMatrix. The eigenvalue routine also adds a dense mass array through
' EquationsEigenvalue, and the lumped routine sums a diagonal vector into a global MASS array. The
' Navier–Stokes routine instead integrates its own velocity–pressure matrix at Gauss points and
' adds it directly into the unsymmetric equations.
Imports CurveElement
Partial Class ElementMatrices

#Region "Subroutines static"

    ''' <summary>
    ''' Selects one stiffness matrix per element for a static run. For 2D and axisymmetric runs,
    ''' flat elements go to the membrane routine, whose axisymmetric flag is True only for
    ''' StaticAxi. Two-node lines become trusses when flagged Truss or when the material is a
    ''' spring; otherwise they become beams. For 3D runs, volumes use the solid routine built from
    ''' the material's elasticity matrix, flat non-TRI3 elements use the Mindlin shell, and two-node
    ''' lines split into truss and beam as in 2D.
    ''' </summary>
    Public Shared Sub ApplyElementStatic(ByVal thisElement As ElementWrapper, ByVal analysisType As ModelDataBase.AnalysisTypeType, ByVal material As MaterialWrapper, ByVal abstractEquations As ISolvable)
        Dim ESM As ElementMatrix
        Select Case analysisType
            ' IsFlat is tested before the line shape, so a flat element never reaches the truss or
            ' beam branch.
            Case ModelDataBase.AnalysisTypeType.Static2D, ModelDataBase.AnalysisTypeType.StaticAxi
                'Standard 2d analysis
                If thisElement.IsFlat Then
                    'call membrane stiffness routine
                    ESM = StiffnessMembrane(thisElement, False, material, analysisType = ModelDataBase.AnalysisTypeType.StaticAxi, False)
                ElseIf thisElement.Shape = ShapeType.LINE2 Then
                    ' A spring material forces the truss formulation even when the element itself
                    ' is not flagged as a truss.
                    If thisElement.Truss Or material.MechanicalType = MechanicalPropertiesType.Spring Then
                        'call the two dimensional truss stiffness subroutine
                        ESM = Stiffness2dTruss(material, thisElement)
                    Else
                        ESM = Stiffness2dBeam(material, thisElement)
                    End If
                End If
            ' Volume is tested first, so the shell and line branches only ever see elements that
            ' are not volumes.
            Case ModelDataBase.AnalysisTypeType.Static3D
                'Standard 3d analysis
                If thisElement.IsVolume Then
                    'call 3dsolid element
                    ESM = StiffnessSolid(thisElement, material.ElasticityMatrix)
                ElseIf thisElement.IsFlat And thisElement.Shape <> ShapeType.TRI3 Then
                    'we should really test here for third direction stiffness in Mindlin shell (and plane stress membrane problems) using e.g., k_33 =
                    'min(1,-0.069+0.46*log(Thvar/Span)) as suggested in the shell tutorial
                    ESM = SH_MINDLINShell(thisElement, material.ShellStiffness, material(MaterialProp.FirstGeometric))
                ElseIf thisElement.Shape = ShapeType.LINE2 Then
                    If thisElement.Truss Or material.MechanicalType = MechanicalPropertiesType.Spring Then
                        'call the three dimensional truss stiffness subroutine
                        ESM = Stiffness3dTruss(material, thisElement)
                    Else
                        ESM = Stiffness3dBeam(thisElement, material)
                    End If
                End If
            Case Else
        End Select
        ' The selected matrix is the element's only contribution to the global system in a static
        ' run.
        abstractEquations.ApplyStiffnessMatrix(ESM)
    End Sub


    ''' <summary>
    ''' Builds a stiffness matrix BMM and a dense mass-type array MASSME for eigen, modal, buckling
    ''' and Helmholtz runs. It applies the stiffness first and then adds MASSME through the
    ''' eigenvalue equations. MASSME is a new zero-filled array on every call. Any entry that no
    ''' routine writes, such as the whole array for a spring line, therefore contributes nothing.
    ''' XG, YG and ZG are replaced by the arrays returned from the element's coordinate getters.
    ''' </summary>
    Public Shared Sub ApplyElementEigenvalue(ByVal analysisType As ModelDataBase.AnalysisTypeType, ByVal thisElement As ElementWrapper, ByVal material As MaterialWrapper, ByVal equations As EquationsEigenvalue, ByVal elemId As Integer, ByVal abstractEquations As ISolvable)
        Dim MASSME(60, 60), RHO As Double, AREA As Double, i As Integer, j As Integer
        Dim XG(20) As Double
        Dim YG(20) As Double
        Dim ZG(20) As Double
        Dim BMM As ElementMatrix
        RHO = material(MaterialProp.Density)
        XG = thisElement.GetAllX()
        YG = thisElement.GetAllY()
        ZG = thisElement.GetAllZ()
        Select Case analysisType
            Case ModelDataBase.AnalysisTypeType.Eigen2D, ModelDataBase.AnalysisTypeType.Modal2D
                'Standard 2d analysis
                If thisElement.Shape = ShapeType.LINE2 And (thisElement.Truss Or material.MechanicalType = MechanicalPropertiesType.Spring) Then
                    'call the two dimensional truss element routines
                    'first get the stiffness matrix
                    BMM = Stiffness2dTruss(material, thisElement)
                    ' Springs contribute stiffness only; MASSME stays all zero for them.
                    If material.MechanicalType <> MechanicalPropertiesType.Spring Then
                        'now get the mass matrix and add to equations
                        AREA = material.CalcArea1
                        ' The truss mass uses density times the area computed by the material.
                        MassMatrix2dTruss(RHO, XG, YG, AREA, MASSME)
                    End If
                Else
                    ' Any 2D element that is not a truss or spring line takes the membrane
                    ' stiffness. Unlike the static call, its last flag is True. The consistent
                    ' plane mass is then built from the node count EType and the first geometric
                    ' property.
                    BMM = StiffnessMembrane(thisElement, False, material, False, True)
                    Dim EType As Integer, B As Double
                    EType = thisElement.EType
                    B = material(MaterialProp.FirstGeometric)
                    MassConsistentPlane(MASSME, XG, YG, EType, B, RHO)
                End If
            Case ModelDataBase.AnalysisTypeType.EigenBeam2D, ModelDataBase.AnalysisTypeType.ModalBeam2D, ModelDataBase.AnalysisTypeType.BucklingBeam2D
                If Not (thisElement.Truss Or material.MechanicalType = MechanicalPropertiesType.Spring) Then
                    'call the two dimensional beam element routines
                    'first get the stiffness matrix
                    BMM = Stiffness2dBeam(material, thisElement)
                    ' The analysis type is forwarded, so this one routine fills MASSME for the
                    ' eigen, modal and buckling beam cases alike.
                    Beam2dMassOrStressStiffness(analysisType, XG, YG, MASSME, elemId, thisElement)
                End If
            Case ModelDataBase.AnalysisTypeType.Eigen3D3, ModelDataBase.AnalysisTypeType.Modal3D3
                If thisElement.Shape = ShapeType.LINE2 And (thisElement.Truss Or material.MechanicalType = MechanicalPropertiesType.Spring) Then
                    'call the three dimensional truss element routines
                    'first get the stiffness matrix
                    BMM = Stiffness3dTruss(material, thisElement)
                    If material.MechanicalType <> MechanicalPropertiesType.Spring Then
                        ' The analysis type is forwarded here as well, so the same routine serves
                        ' both this case and MaxCode.
                        MassOrStressStiffness3dTruss(analysisType, MASSME, elemId, material, thisElement)
                    End If
                Else
                    'call the three dimensional solid element routines
                    '  first get the constitutive matrix
                    BMM = StiffnessSolid(thisElement, material.ElasticityMatrix)
                    ' The solid mass routine receives the total element mass. For example, a
                    ' density of 7800 and a Volume3D of 0.001 pass 7.8.
                    MassConsistentSolid(thisElement.Shape, thisElement.EType, MASSME, RHO * thisElement.Volume3D)
                End If
            Case ModelDataBase.AnalysisTypeType.MaxCode
                If thisElement.Shape = ShapeType.LINE2 And (thisElement.Truss Or material.MechanicalType = MechanicalPropertiesType.Spring) Then
                    BMM = Stiffness3dTruss(material, thisElement)
                    ' Unlike the Eigen3D3 branch, this branch calls the truss mass routine for
                    ' spring materials too.
                    MassOrStressStiffness3dTruss(analysisType, MASSME, elemId, material, thisElement)
                Else
                    'call the three dimensional solid element routines
                    '  first get the constitutive matrix
                    BMM = StiffnessSolid(thisElement, material.ElasticityMatrix)
                    ' Zeroes the array so that only the three displacement-diagonal blocks written
                    ' below are nonzero.
                    Array.Clear(MASSME, 0, MASSME.Length)
                    For i = 1 To thisElement.EType
                        For j = 1 To thisElement.EType
                            ' Node i's three DOFs sit at local rows (i-1)*3+1..3. Each x, y and z
                            ' diagonal pair receives the negated value of CommonCode.Project for
                            ' that node pair. For example, i=2 and j=3 write entries (4,7), (5,8)
                            ' and (6,9).
                            MASSME((i - 1) * 3 + 1, (j - 1) * 3 + 1) = -CommonCode.Project(elemId, i, j)
                            MASSME((i - 1) * 3 + 2, (j - 1) * 3 + 2) = -CommonCode.Project(elemId, i, j)
                            MASSME((i - 1) * 3 + 3, (j - 1) * 3 + 3) = -CommonCode.Project(elemId, i, j)
                        Next
                    Next
                End If
            Case ModelDataBase.AnalysisTypeType.Eigen3D6, ModelDataBase.AnalysisTypeType.Modal3D6
                ' Six-DOF 3D runs handle only two-node lines and triangle or quad shells; any
                ' other shape adds nothing to BMM or MASSME.
                Select Case thisElement.Shape
                    Case ShapeType.LINE2
                        ' Not binds tighter than And, so this reads as (not a truss) and (not a
                        ' spring).
                        If Not thisElement.Truss And material.MechanicalType <> MechanicalPropertiesType.Spring Then
                            BMM = Stiffness3dBeam(thisElement, material)
                            MassMatrix3dBeam(thisElement, XG, YG, ZG, MASSME, material)
                        End If
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8
                        'call three dimensional shell element routines
                        'first get the constitutive matrix
                        BMM = SH_MINDLINShell(thisElement, material.ShellStiffness, material(MaterialProp.FirstGeometric))
                        ' The shell mass uses the same first geometric property passed to the
                        ' shell stiffness, together with the material density.
                        MassConsistentShell(thisElement, material(MaterialProp.Density), material(MaterialProp.FirstGeometric), XG, YG, ZG, MASSME, analysisType, material)
                End Select
            Case ModelDataBase.AnalysisTypeType.HelmholtzMembrane, ModelDataBase.AnalysisTypeType.HelmholtzAcoustic2D
                'this is double the STIFFNESS matrix for planar Helmholtz. I'm not sure why
                BMM = Conductance1dof2D(thisElement, 1.0#, 1.0#, 1.0#, XG, YG)
                Dim EType As Integer
                EType = thisElement.EType
                ' The mass-type matrix comes from the area-scaled pattern in PSIFLOWmassmatrix
                ' further below.
                PSIFLOWmassmatrix(MASSME, XG, YG, EType)

            Case ModelDataBase.AnalysisTypeType.HelmholtzAcoustic3D
                ' The 3D Helmholtz case likewise uses unit coefficients, and a capacitance scale
                ' of 1, for the mass-type matrix.
                BMM = Conductance1dof3D(thisElement, 1.0#, 1.0#, 1.0#)
                Capacitance1dof3D(thisElement, 1.0#, MASSME)
        End Select
        abstractEquations.ApplyStiffnessMatrix(BMM)
        ' The mass is placed using the element's node count and global links, separately from the
        ' stiffness applied on the line above.
        equations.AddElementMassMatrix(thisElement.EType, thisElement.Links, MASSME)
    End Sub

    ''' <summary>
    ''' Assembles one element for scalar single-DOF problems. The problems covered are thermal, DC
    ''' current, electrostatic, magnetostatic, potential flow and non-Newtonian velocity. A first
    ''' Select sets a scalar coefficient LAMBDA and directional coefficients GRADX, GRADY and GRADZ.
    ''' A second Select builds the conductance APPARAmatrix and the capacitance EQUIT according to
    ''' shape. For transient thermal runs, the capacitance is then folded into the conductance
    ''' before the result is applied. POLDIT holds previous nodal values indexed by global node
    ''' number.
    ''' </summary>
    Public Shared Sub ApplyElement1dof(ByVal POLDIT() As Double, ByVal subtractM As Boolean, ByVal analysisType As ModelDataBase.AnalysisTypeType, ByVal thisElement As ElementWrapper, _
                                       ByVal timeStepSize As Double, ByVal material As MaterialWrapper, ByVal permitivityOfFreeSpace As Double, ByVal permeabilityOfFreeSpace As Double, _
                                       ByVal isAxi As Boolean, ByVal is2d As Boolean, ByVal abstractEquations As ISolvable)
        Dim LAMBDA As Double, TMIDEL As Boolean, K As Integer, J As Integer, TM As Double, EQUIT(20, 20) As Double, SUMTUeLIN As Double
        Dim APPARAmatrix As ElementMatrix, TEMFIN() As Double, TEMREL() As Double, TRANSF(,) As Double
        Dim GRADX As Double, GRADY As Double, GRADZ As Double
        ' Only ThermalTransient3D adds capacitance terms; all other analyses apply the conductance
        ' alone.
        TMIDEL = analysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D
        System.Array.Clear(EQUIT, 0, EQUIT.Length)
        Select Case analysisType
            Case ModelDataBase.AnalysisTypeType.ThermalSteady3D, ModelDataBase.AnalysisTypeType.ThermalTransient3D
                'Get average temperature
                TM = 0
                For K = 1 To thisElement.EType
                    ' Averages nodal temperatures, dividing each term by the node count. For
                    ' example, a 4-node element at 10, 20, 30 and 40 gives TM = 25.
                    TM = TM + POLDIT(thisElement(K)) / thisElement.EType
                Next K
                ' All conductivities are evaluated at that single mean temperature, which
                ' linearises temperature dependence element by element using the previous
                ' solution.
                LAMBDA = material.CalcThermalConductivity(TM)
                GRADX = material.CalcThermalConductivityU(TM)
                GRADY = material.CalcThermalConductivityV(TM)
                GRADZ = material.CalcThermalConductivityW(TM)
            Case ModelDataBase.AnalysisTypeType.DCCurrent3D
                LAMBDA = material(MaterialProp.Conductivity)
                GRADX = material.CalcConductivityX()
                GRADY = material.CalcConductivityY()
                GRADZ = material.CalcConductivityZ()
            Case ModelDataBase.AnalysisTypeType.ElectroStatic2D, ModelDataBase.AnalysisTypeType.ElectroStatic3D
                ' Relative permittivities are scaled by the free-space value passed in by the
                ' caller.
                LAMBDA = permitivityOfFreeSpace * material(MaterialProp.FirstEM)
                GRADX = permitivityOfFreeSpace * material.CalcPermittivityX()
                GRADY = permitivityOfFreeSpace * material.CalcPermittivityY()
                GRADZ = permitivityOfFreeSpace * material.CalcPermittivityZ()
            Case ModelDataBase.AnalysisTypeType.MagnetoStatic2D
                ' The coefficients are reciprocals of absolute permeability. The x coefficient is
                ' taken from the y permeability and the y coefficient from the x permeability, and
                ' there is no z term.
                LAMBDA = 1.0# / (permeabilityOfFreeSpace * material(MaterialProp.Permeability))
                GRADX = 1.0# / (permeabilityOfFreeSpace * material.CalcPermeabilityY())
                GRADY = 1.0# / (permeabilityOfFreeSpace * material.CalcPermeabilityX())
                GRADZ = 0.0#
            Case ModelDataBase.AnalysisTypeType.PotentialFlow2D, ModelDataBase.AnalysisTypeType.PotentialFlow3D
                ' Potential flow uses unit coefficients in every direction.
                LAMBDA = 1.0#
                GRADX = LAMBDA
                GRADY = LAMBDA
                GRADZ = LAMBDA
            Case ModelDataBase.AnalysisTypeType.NonNewtonianVelocity
                ' When the first entry of POLDIT equals this exact constant, the consistence
                ' factor is used directly and no gradient is evaluated.
                If POLDIT(1) = 1.0633823966279327E+37 Then
                    GRADX = material(MaterialProp.ConsistenceFactor)
                Else
                    'allocate a few local arrays
                    Dim STD2lin(20, 1) As Double
                    Dim GammaDot2 As Double
                    For K = 1 To thisElement.EType
                        ' Copies nodal values into a column array indexed by local node, which is
                        ' the form GradMagnitude receives.
                        STD2lin(K, 1) = POLDIT(thisElement(K))
                    Next
                    GammaDot2 = ElementMatrices.GradMagnitude(thisElement, STD2lin)
                    ' The effective coefficient is K·γ^(n−1) + τc/γ, with γ taken from
                    ' GradMagnitude. For example, K=2, n=0.5, τc=0 and γ=4 give 2·4^(−0.5) = 1.
                    ' LAMBDA and GRADZ are not set in this case.
                    GRADX = material(MaterialProp.ConsistenceFactor) * GammaDot2 ^ (material(MaterialProp.Exponentn) - 1.0#) + material(MaterialProp.CriticalStress) / (GammaDot2)
                End If
                GRADY = GRADX

        End Select
        If analysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D Then
            ' The heat capacity per volume is specific heat at the mean temperature times density.
            ' For all other analyses it is zero, which leaves EQUIT zero.
            SUMTUeLIN = material.CalcSpecificHeat(TM) * material(MaterialProp.Density)
        Else
            SUMTUeLIN = 0.0#
        End If
        Select Case thisElement.Shape
            Case ShapeType.LINE2, ShapeType.LINE3
                Dim AREA1 As Double, AREA2 As Double
                ' Extensive electromagnetic materials give the line a conductance from a lumped
                ' resistance. Otherwise it is built from the conductivity and the two end areas.
                If material.EMType = ElectromagneticPropertiesType.Extensive Then
                    APPARAmatrix = Conductance1DofLine(thisElement, True, material(MaterialProp.Resistance), LAMBDA, 0.0#, 0.0#)
                Else
                    AREA1 = material.CalcArea1()
                    AREA2 = material.CalcArea2()
                    APPARAmatrix = Conductance1DofLine(thisElement, False, 0.0#, LAMBDA, AREA1, AREA2)
                End If
                CapacitanceMatrixLine(thisElement, EQUIT, SUMTUeLIN, AREA1)
            Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                'call two dimensional conductance matrix routine
                If is2d Then
                    Dim CONSTANT As Double
                    'note that this requires the average of the temp dependent
                    'conductivities
                    If analysisType = ModelDataBase.AnalysisTypeType.ElectroStatic2D Or _
                       analysisType = ModelDataBase.AnalysisTypeType.PotentialFlow2D Then
                        CONSTANT = material(MaterialProp.FirstGeometric)
                    Else
                        CONSTANT = 1.0#
                    End If
                    APPARAmatrix = Conductance1dof2D(thisElement, GRADX, GRADY, CONSTANT, thisElement.GetAllX, thisElement.GetAllY)
                    Capacitance1dof2D(thisElement, EQUIT, CONSTANT, SUMTUeLIN, thisElement.GetAllX, thisElement.GetAllY)
                Else
                    ' For flat elements in a 3D model, the nodes are first projected into the
                    ' element's own plane. The arrays hold slots up to index 9.
                    ReDim TEMFIN(9)
                    ReDim TEMREL(9)
                    ReDim TRANSF(3, 3)
                    'project the element nodes onto the element plane
                    OrientationTransformMatrixShell(thisElement, TRANSF)
                    For K = 1 To thisElement.EType
                        ' The local in-plane coordinates are dot products of each node's position
                        ' with the first two columns of TRANSF. If those columns were the global x
                        ' and y unit vectors, TEMFIN and TEMREL would equal X and Y.
                        TEMFIN(K) = TRANSF(1, 1) * thisElement.GetX(K) + TRANSF(2, 1) * thisElement.GetY(K) + TRANSF(3, 1) * thisElement.GetZ(K)
                        TEMREL(K) = TRANSF(1, 2) * thisElement.GetX(K) + TRANSF(2, 2) * thisElement.GetY(K) + TRANSF(3, 2) * thisElement.GetZ(K)
                    Next K
                    ' In this branch the first geometric property always scales both the
                    ' conductance and the capacitance.
                    APPARAmatrix = Conductance1dof2D(thisElement, GRADX, GRADY, material(MaterialProp.FirstGeometric), TEMFIN, TEMREL)
                    Capacitance1dof2D(thisElement, EQUIT, material(MaterialProp.FirstGeometric), SUMTUeLIN, TEMFIN, TEMREL)
                End If
            Case ShapeType.TET4, ShapeType.TET10, ShapeType.PYR5, ShapeType.PYR13, ShapeType.WEDGE6, ShapeType.WEDGE15, ShapeType.HEX8, ShapeType.HEX20
                APPARAmatrix = Conductance1dof3D(thisElement, GRADX, GRADY, GRADZ)
                Capacitance1dof3D(thisElement, SUMTUeLIN, EQUIT)
            Case Else
                ' Every shape not listed above raises this exception, so nothing is applied for
                ' it.
                Throw New Exception("E235534")
        End Select
        ' Forms either K + (2/Δt)·C or K − (2/Δt)·C, depending on subtractM, which are the two
        ' matrices of a trapezoidal time step. For example, Δt = 0.5 multiplies each capacitance
        ' entry by 4.
        If TMIDEL Then
            For J = 1 To thisElement.EType
                For K = 1 To thisElement.EType
                    If subtractM Then
                        APPARAmatrix(J, K) = APPARAmatrix(J, K) - 2.0# / timeStepSize * EQUIT(J, K)
                    Else
                        APPARAmatrix(J, K) = APPARAmatrix(J, K) + 2.0# / timeStepSize * EQUIT(J, K)
                    End If
                Next K
            Next J
        End If
        '  Now call the equation solver routine to apply to the global matrix.
        abstractEquations.ApplyStiffnessMatrix(APPARAmatrix)
    End Sub

    ''' <summary>
    ''' Builds the Navier–Stokes element matrix for a 2D or axisymmetric mixed element. Velocity
    ''' DOFs sit at every node, while pressure sits only at corner nodes and is interpolated with
    ''' the linear-equivalent shape functions. Convection is linearised with velocities taken from
    ''' StartVec. NADFM gives a node's first global equation, and abstractEquations(node) gives its
    ''' DOF count. These are used both to read StartVec and to scatter the local matrix.
    ''' </summary>
    Public Shared Sub ApplyElementNavierStokes(ByVal equations As EquationsUnsymmetric, ByVal NADFM() As Integer, ByVal abstractEquations As SolvableUnsymmetric, ByVal StartVec() As Double, ByVal thisElement As ElementWrapper, ByVal isAxi As Boolean)
        Dim GRADNL(2, 8) As Double, GRADN(2, 20) As Double
        Dim NONS1 As Double, NONS2 As Double, GWEIGHT As Double, DETJ As Double
        Dim JINV(2, 2) As Double, J(2, 2) As Double
        ' NSMAT uses the element-local DOF numbering given by NSdof and is zero on entry because
        ' it is declared fresh on each call.
        Dim NSMAT(48, 48) As Double
        Dim R As Double, S As Double
        Dim N As Integer, INDEX2 As Integer, INDEX3 As Integer, INDEX5 As Integer, NS As Integer, NS10 As Integer, NS20 As Integer, NRT As Integer
        Dim elemMaterial As MaterialWrapper, NLIN As Integer
        Dim DPDX(20) As Double, DPDY(20) As Double, RADIUS As Double
        Dim SHAP(20) As Double, SHAPL(8) As Double
        Dim USOL As Double, VSOL As Double
        Dim GaussianPoint As Integer, NST As Integer, NLBC As Integer, NS1 As Integer
        elemMaterial = thisElement.Material()
        NLIN = ElementWrapper.EType(thisElement.LinearEquiv())
        For GaussianPoint = 1 To thisElement.NumberOfGaussianPoints(False)
            R = thisElement.GP_R(GaussianPoint, False)
            S = thisElement.GP_S(GaussianPoint, False)
            'get the shape function derivatives dN/dR and dN/dS
            thisElement.ShapeFunctionDerivatives(R, S, 0.0#, DPDX, DPDY, Nothing, Nothing)
            ' For inverted elements, the node-ordered values are reordered so that they line up
            ' with the element's node numbering.
            If thisElement.Inverted(Nothing, Nothing) Then
                thisElement.InvertNodeValues(DPDX, Nothing)
                thisElement.InvertNodeValues(DPDY, Nothing)
            End If
            '  now get the Jacobian matrix of partial derivatives of x and y with respect to r and s,
            '  its inverse in JINV and its determinant in DETJ
            System.Array.Clear(J, 0, J.Length)
            ' The Jacobian entries are the sums of dN/dr and dN/ds times the nodal x and y
            ' coordinates.
            For N = 1 To thisElement.EType
                J(1, 1) = J(1, 1) + DPDX(N) * thisElement.GetX(N)
                J(1, 2) = J(1, 2) + DPDX(N) * thisElement.GetY(N)
                J(2, 1) = J(2, 1) + DPDY(N) * thisElement.GetX(N)
                J(2, 2) = J(2, 2) + DPDY(N) * thisElement.GetY(N)
            Next N
            DETJ = CommonCode.InvertAndDet2x2(J, JINV)
            'some tests
            If DETJ <= 0 Then
                CommonCode.SolverJacobianError()
            End If
            ' The integration weight includes det J, converting reference-area integration into
            ' physical area.
            GWEIGHT = DETJ * thisElement.GaussWeight(GaussianPoint, False)
            '  Use the inverse Jacobian to find dN/dx and dN/dy
            For N = 1 To thisElement.EType
                ' Applies the chain rule, [dN/dx; dN/dy] = JINV·[dN/dr; dN/ds], for every
                ' quadratic node.
                GRADN(1, N) = JINV(1, 1) * DPDX(N) + JINV(1, 2) * DPDY(N)
                GRADN(2, N) = JINV(2, 1) * DPDX(N) + JINV(2, 2) * DPDY(N)
            Next N
            'at this point GRADN is the global derivative of the N'th shape fctn
            '   with respect to x and y
            'Get the linear shape function derivatives
            thisElement.ShapeFunctionDerivatives(R, S, 0.0#, DPDX, DPDY, Nothing, thisElement.LinearEquiv())
            ' The linear derivatives are mapped with the Jacobian of the full element, so pressure
            ' gradients share the same geometry as velocity.
            If thisElement.Inverted(Nothing, Nothing) Then
                thisElement.InvertNodeValues(DPDX, thisElement.LinearEquiv())
                thisElement.InvertNodeValues(DPDY, thisElement.LinearEquiv())
            End If
            For N = 1 To NLIN
                GRADNL(1, N) = JINV(1, 1) * DPDX(N) + JINV(1, 2) * DPDY(N)
                GRADNL(2, N) = JINV(2, 1) * DPDX(N) + JINV(2, 2) * DPDY(N)
            Next
            'at this point GRADNL is the global derivative of the N'th LINEAR shape fctn
            '   with respect to x and y
            '  now get the shape functions SHAP and the linear shape functions SHAPL
            '  at the element gauss point coordinates r and s
            thisElement.ShapeFunctions(R, S, 0.0#, SHAP, Nothing)
            thisElement.ShapeFunctions(R, S, 0.0#, SHAPL, thisElement.LinearEquiv())
            If thisElement.Inverted(Nothing, Nothing) Then
                thisElement.InvertNodeValues(SHAP, Nothing)
                thisElement.InvertNodeValues(SHAPL, thisElement.LinearEquiv())
            End If
            'determine the velocities u and v and the radius at the gauss point
            RADIUS = 0.0#
            USOL = 0.0#
            VSOL = 0.0#
            For N = 1 To thisElement.EType
                NRT = thisElement(N)
                ' u is read at a node's first global equation and v at its last. For example, a
                ' node whose first equation is 10 and which has 3 DOFs gives u at 10 and v at 12.
                USOL = USOL + StartVec(NADFM(NRT)) * SHAP(N)
                VSOL = VSOL + StartVec(NADFM(NRT) + abstractEquations(NRT) - 1) * SHAP(N)
                RADIUS = RADIUS + thisElement.GetX(N) * SHAP(N)
            Next N
            If isAxi Then
                ' For axisymmetric runs the x coordinate is the radius, and the weight gains the
                ' 2πr factor without the 2π.
                GWEIGHT = GWEIGHT * RADIUS
            End If
            For N = 1 To thisElement.EType
                INDEX3 = thisElement.NSdof(N, PointLoadType.VelX)
                INDEX5 = thisElement.NSdof(N, PointLoadType.VelY)
                For NST = 1 To thisElement.EType
                    NS10 = thisElement.NSdof(NST, PointLoadType.VelX)
                    NS20 = thisElement.NSdof(NST, PointLoadType.VelY)
                    'now attach to the element NS matrix
                    'if we have a corner node then the velocity vs pressure terms
                    '   get contributions from the pressure gradient
                    If thisElement.IsCorner(NST) Then
                        NS = thisElement.NSdof(NST, PointLoadType.Pressure)
                        ' The pressure-gradient term couples the velocity row of node N to the
                        ' pressure DOF of corner node NST. It uses the linear shape gradient
                        ' divided by density.
                        NSMAT(INDEX3, NS) = NSMAT(INDEX3, NS) + SHAP(N) * GRADNL(1, thisElement.LinearNodeNumber(NST)) * GWEIGHT / elemMaterial(MaterialProp.Density)
                        NSMAT(INDEX5, NS) = NSMAT(INDEX5, NS) + SHAP(N) * GRADNL(2, thisElement.LinearNodeNumber(NST)) * GWEIGHT / elemMaterial(MaterialProp.Density)
                    End If
                    ' NONS1 is the diffusion term, the gradient product times the LastFluid
                    ' property over density. NONS2 is the linearised convection term, (u,v)·∇N_NST
                    ' weighted by N_N.
                    NONS1 = (GRADN(1, N) * GRADN(1, NST) + GRADN(2, N) * GRADN(2, NST)) * elemMaterial(MaterialProp.LastFluid) / elemMaterial(MaterialProp.Density) * GWEIGHT
                    NONS2 = (USOL * GRADN(1, NST) + VSOL * GRADN(2, NST)) * SHAP(N) * GWEIGHT
                    NSMAT(INDEX3, NS10) = NSMAT(INDEX3, NS10) + NONS1 + NONS2
                    NSMAT(INDEX5, NS20) = NSMAT(INDEX5, NS20) + NONS1 + NONS2
                    ' The axisymmetric hoop term N·N·(LastFluid/density)/r² is added only to the u
                    ' (radial) block.
                    If isAxi Then
                        'dont forget the axisymmetric case
                        NSMAT(INDEX3, NS10) = NSMAT(INDEX3, NS10) + SHAP(N) * SHAP(NST) * elemMaterial(MaterialProp.LastFluid) / elemMaterial(MaterialProp.Density) * GWEIGHT / Math.Pow(RADIUS, 2)
                    End If

                    ' Continuity rows exist only for corner nodes and are weighted by the linear
                    ' shape function. In axisymmetric runs they gain the extra u/r term.
                    If thisElement.IsCorner(N) Then
                        INDEX2 = thisElement.NSdof(N, PointLoadType.Pressure)
                        'attach the continuity terms
                        NSMAT(INDEX2, NS10) = NSMAT(INDEX2, NS10) + SHAPL(thisElement.LinearNodeNumber(N)) * GWEIGHT * GRADN(1, NST)
                        NSMAT(INDEX2, NS20) = NSMAT(INDEX2, NS20) + SHAPL(thisElement.LinearNodeNumber(N)) * GWEIGHT * GRADN(2, NST)
                        If isAxi Then
                            NSMAT(INDEX2, NS10) = NSMAT(INDEX2, NS10) + SHAPL(thisElement.LinearNodeNumber(N)) * SHAP(NST) * GWEIGHT / RADIUS
                        End If
                    End If
                Next
            Next
        Next GaussianPoint
        For NRT = 1 To thisElement.EType
            For NST = 1 To thisElement.EType
                ' Each node's DOFs are assumed contiguous, both globally from NADFM and locally
                ' from its VelX slot. For example, a node with local VelX 4 and 3 DOFs maps local
                ' 4, 5 and 6 to global NADFM through NADFM+2.
                For NLBC = 1 To abstractEquations(thisElement(NRT))
                    For NS1 = 1 To abstractEquations(thisElement(NST))
                        equations(NADFM(thisElement(NRT)) + NLBC - 1, NADFM(thisElement(NST)) + NS1 - 1) = equations(NADFM(thisElement(NRT)) + NLBC - 1, NADFM(thisElement(NST)) + NS1 - 1) + NSMAT(thisElement.NSdof(NRT, PointLoadType.VelX) + NLBC - 1, thisElement.NSdof(NST, PointLoadType.VelX) + NS1 - 1)
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Selects stiffness for dynamic-response runs, while mass comes separately from the lumped
    ''' diagonal routine below. Truss or spring lines use the truss routines. 2D flat elements use
    ''' the membrane with its second flag True. 3D volumes use the solid routine. Axisymmetric runs
    ''' always use the membrane with its axisymmetric flag set.
    ''' </summary>
    Public Shared Sub ApplyElementDynResp(ByVal thisElement As ElementWrapper, ByVal analysisType As ModelDataBase.AnalysisTypeType, ByVal material As MaterialWrapper, ByVal abstractEquations As ISolvable)
        Dim ESM As ElementMatrix
        Select Case analysisType
            Case ModelDataBase.AnalysisTypeType.DynResp2D
                If thisElement.IsLine And (thisElement.Truss Or material.MechanicalType = MechanicalPropertiesType.Spring) Then
                    'call the two dimensional truss stiffness subroutine
                    ESM = Stiffness2dTruss(material, thisElement)
                ElseIf thisElement.IsFlat Then
                    'call membrane stiffness routine
                    ESM = StiffnessMembrane(thisElement, True, material, False, False)
                End If
            Case ModelDataBase.AnalysisTypeType.DynResp3D
                If thisElement.IsLine And (thisElement.Truss Or material.MechanicalType = MechanicalPropertiesType.Spring) Then
                    'call the three dimensional truss stiffness subroutine
                    ESM = Stiffness3dTruss(material, thisElement)
                ElseIf thisElement.IsVolume Then
                    'call the three dimensional solid element stiffness subroutine
                    ESM = StiffnessSolid(thisElement, material.ElasticityMatrix)
                End If
            Case ModelDataBase.AnalysisTypeType.DynRespAxi
                ESM = StiffnessMembrane(thisElement, True, material, True, False)
        End Select
        abstractEquations.ApplyStiffnessMatrix(ESM)
    End Sub


    ''' <summary>
    ''' Builds a lumped diagonal element mass EMM and adds it into the global MASS vector. Here only
    ''' elements flagged Truss take the truss lumping, so a spring line that is not flagged gets no
    ''' mass. EMM is zero on entry, so any case that writes nothing adds zeros.
    ''' </summary>
    Public Shared Sub ApplyElementToDiagonalMassMatrix(ByVal MASS() As Double, ByVal thisElement As ElementWrapper, ByVal material As MaterialWrapper, ByVal dofsPerNode As Integer, ByVal analysisType As ModelDataBase.AnalysisTypeType)
        Dim EMM(60) As Double, I As Integer, J As Integer, JJ As Integer, K As Integer, M As Integer, AREA As Double, RHO As Double, TH As Double
        RHO = material(MaterialProp.Density)
        Select Case analysisType
            Case ModelDataBase.AnalysisTypeType.DynResp2D
                If thisElement.IsLine And thisElement.Truss Then
                    AREA = material(MaterialProp.Area)
                    MassMatrixPlaneTrussDiagonalLumped(thisElement, AREA, RHO, EMM, material)
                ElseIf thisElement.IsFlat Then
                    Dim NDYNM As Integer, TH2 As Double
                    ' The membrane lumping selector is 1 only when the last geometric property is
                    ' exactly 1; otherwise it is 2.
                    If material(MaterialProp.LastGeometric) = 1.0# Then
                        NDYNM = 1
                    Else
                        NDYNM = 2
                    End If
                    TH2 = material(MaterialProp.FirstGeometric)
                    MassMatrixMembraneDiagonalLumped(thisElement, NDYNM, TH2, EMM, RHO)
                End If
            Case ModelDataBase.AnalysisTypeType.DynResp3D
                If thisElement.IsLine And thisElement.Truss Then
                    AREA = material(MaterialProp.Area)
                    MassMatrixSpaceTrussDiagonalLumped(thisElement, AREA, RHO, EMM, material)
                ElseIf thisElement.IsVolume Then
                    MassMatrixSolidDiagonalLumped(thisElement, EMM, RHO)
                End If
            Case ModelDataBase.AnalysisTypeType.DynRespAxi
                MassMatrixMembraneDiagonalLumped(thisElement, 0, TH, EMM, RHO)
        End Select
        For I = 1 To thisElement.EType
            J = thisElement(I)
            For JJ = 1 To dofsPerNode
                ' Local and global positions use the same stride. For example, with 2 DOFs per
                ' node, local node 3 at global node 7 with JJ=2 gives K=6 and M=14.
                K = I * dofsPerNode - dofsPerNode + JJ
                M = J * dofsPerNode - dofsPerNode + JJ
                MASS(M) = MASS(M) + EMM(K)
            Next JJ
        Next I
    End Sub

#End Region

#Region "Old Isoparametric Functions required for computing matrices"


    ''' <summary>
    ''' Writes a pattern of 1 off the diagonal and 2 on it into the leading 8×8 block. It then
    ''' scales the first EType rows and columns by element area over a divisor that depends on node
    ''' count: 12 for 3 nodes, 20 for 4, 42 for 6 and 72 for 8. For any other node count, the
    ''' pattern is left unscaled.
    ''' </summary>
    Private Shared Sub PSIFLOWmassmatrix(ByRef m(,) As Double, ByRef X() As Double, ByRef Y() As Double, ByRef EType As Integer)
        Dim A As Double, B As Double, C As Double, I As Integer, J As Integer, Temp As Double, CI(EType) As Double, DI(EType) As Double, EI(EType) As Double
        'this is actually double the STIFFNESS matrix for planar Helmholtz, excluding the free surface term.
        For I = 1 To 8
            For J = 1 To 8
                m(I, J) = 1
            Next
            m(I, I) = 2
        Next
        'for the moment accept a rectangular, linear or quadratic element
        'Exclusively for 2d planar and axi
        If EType = 3 Then
            ' The area is half the absolute cross product of edges 1→2 and 2→3. For example, nodes
            ' (0,0), (1,0) and (0,1) give A = 0.5 and a scale of 0.5/12.
            CI(EType) = X(1) - X(2)
            EI(EType) = Y(1) - Y(2)
            DI(EType) = X(2) - X(3)
            Temp = Y(2) - Y(3)
            A = 0.5# * Math.Abs(CI(EType) * Temp - DI(EType) * EI(EType))
            Temp = A / 12.0#
            For I = 1 To 3
                For J = 1 To 3
                    m(I, J) = m(I, J) * Temp
                Next
            Next
        End If
        If EType = 4 Then
            ' A quadrilateral is split into triangles 1-2-3 and 3-4-1, and their areas are summed.
            CI(EType) = X(1) - X(2)
            EI(EType) = Y(1) - Y(2)
            DI(EType) = X(2) - X(3)
            Temp = Y(2) - Y(3)
            A = 0.5# * Math.Abs(CI(EType) * Temp - DI(EType) * EI(EType))
            CI(EType) = X(3) - X(4)
            EI(EType) = Y(3) - Y(4)
            DI(EType) = X(4) - X(1)
            Temp = Y(4) - Y(1)
            B = 0.5# * Math.Abs(CI(EType) * Temp - DI(EType) * EI(EType))
            C = A + B
            Temp = C / 20.0#
            For I = 1 To 4
                For J = 1 To 4
                    m(I, J) = m(I, J) * Temp
                Next
            Next
        End If
        If EType = 6 Then
            ' The six-node element uses only corner nodes 1, 3 and 5 for its area, so midside
            ' positions do not affect it.
            CI(EType) = X(1) - X(3)
            EI(EType) = Y(1) - Y(3)
            DI(EType) = X(3) - X(5)
            Temp = Y(3) - Y(5)
            A = 0.5# * Math.Abs(CI(EType) * Temp - DI(EType) * EI(EType))
            Temp = A / 42.0#
            For I = 1 To 6
                For J = 1 To 6
                    m(I, J) = m(I, J) * Temp
                Next
            Next
        End If
        If EType = 8 Then
            ' The eight-node element uses corners 1, 3, 5 and 7, split into two triangles as for
            ' the four-node quad.
            CI(EType) = X(1) - X(3)
            EI(EType) = Y(1) - Y(3)
            DI(EType) = X(3) - X(5)
            Temp = Y(3) - Y(5)
            A = 0.5# * Math.Abs(CI(EType) * Temp - DI(EType) * EI(EType))
            CI(EType) = X(5) - X(7)
            EI(EType) = Y(5) - Y(7)
            DI(EType) = X(7) - X(1)
            Temp = Y(7) - Y(1)
            B = 0.5# * Math.Abs(CI(EType) * Temp - DI(EType) * EI(EType))
            C = A + B
            Temp = C / 72.0#
            For I = 1 To 8
                For J = 1 To 8
                    m(I, J) = m(I, J) * Temp
                Next
            Next
        End If
    End Sub

#End Region

#Region "Load Vector Subroutines"

    ''' <summary>
    ''' Returns the single-DOF conductance of a linear or quadratic line in 2D or 3D. The
    ''' coefficient is 1/Resistance for extensive materials. Otherwise it is the mean area times
    ''' LAMB divided by the end-to-end length. For example, A=2, A2=4, LAMB=3 and length 6 give 1.5.
    ''' Each row of the resulting matrix sums to zero.
    ''' </summary>
    Private Shared Function Conductance1DofLine(ByVal ThisElement As ElementWrapper, ByVal Extensive As Boolean, ByVal Resistance As Double, _
                                                ByRef LAMB As Double, ByRef A As Double, ByRef A2 As Double) As ElementMatrix
        Conductance1DofLine = New ElementMatrix(ThisElement.EType, 1, ThisElement.Links, False)
        'This subroutine accepts the values of the thermal or the electrical
        'conductivity and returns the 1dof LINE
        'conductance matrix for either 2d or 3d lines.
        Dim REQU As Double, CI As Double, DI As Double, EI As Double, FI As Double
        If ThisElement.Shape = ShapeType.LINE2 Then
            'for a linear 1dof line element
            If Extensive Then
                REQU = 1.0# / Resistance
            Else
                CI = ThisElement.GetX(2) - ThisElement.GetX(1)
                DI = ThisElement.GetY(2) - ThisElement.GetY(1)
                EI = ThisElement.GetZ(2) - ThisElement.GetZ(1)
                FI = Math.Sqrt(Math.Pow(CI, 2) + Math.Pow(DI, 2) + Math.Pow(EI, 2))
                REQU = (A + A2) / 2.0# * LAMB / FI
            End If
            Conductance1DofLine.ValueByIndex(1, 1) = REQU
            Conductance1DofLine.ValueByIndex(1, 2) = -REQU
            Conductance1DofLine.ValueByIndex(2, 1) = -REQU
            Conductance1DofLine.ValueByIndex(2, 2) = REQU
        Else
            'for a quadratic 1dof line element
            If Extensive Then
                REQU = 1.0# / Resistance
            Else
                ' For a quadratic line, the length is measured between nodes 1 and 3, which are
                ' the ends, so the middle node does not affect it.
                CI = ThisElement.GetX(3) - ThisElement.GetX(1)
                DI = ThisElement.GetY(3) - ThisElement.GetY(1)
                EI = ThisElement.GetZ(3) - ThisElement.GetZ(1)
                FI = Math.Sqrt(Math.Pow(CI, 2) + Math.Pow(DI, 2) + Math.Pow(EI, 2))
                REQU = (A + A2) / 2.0# * LAMB / FI
            End If
            ' The quadratic pattern is the coefficient over 3 times [7 −8 1; −8 16 −8; 1 −8 7].
            Conductance1DofLine.ValueByIndex(1, 1) = REQU / 3.0# * 7.0#
            Conductance1DofLine.ValueByIndex(1, 2) = REQU / 3.0# * -8.0#
            Conductance1DofLine.ValueByIndex(1, 3) = REQU / 3.0# * 1.0#
            Conductance1DofLine.ValueByIndex(2, 1) = REQU / 3.0# * -8.0#
            Conductance1DofLine.ValueByIndex(2, 2) = REQU / 3.0# * 16.0#
            Conductance1DofLine.ValueByIndex(2, 3) = REQU / 3.0# * -8.0#
            Conductance1DofLine.ValueByIndex(3, 1) = REQU / 3.0# * 1.0#
            Conductance1DofLine.ValueByIndex(3, 2) = REQU / 3.0# * -8.0#
            Conductance1DofLine.ValueByIndex(3, 3) = REQU / 3.0# * 7.0#
        End If
    End Function

#End Region

End Class
