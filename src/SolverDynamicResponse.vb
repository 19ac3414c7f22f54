' Runs a time-history analysis for 2D, axisymmetric and 3D dynamic response models.
' SolveDynamicResponse assembles the global stiffness through a SolvableKuEqualsF wrapper and a
' lumped diagonal mass vector from the elements and point masses. It then hands both to either an
' explicit central difference integrator or an implicit Newmark integrator. Each integrator finds
' the initial acceleration from the loads at time zero and steps through NumberOfTimeSteps,
' reporting progress to the BackgroundWorker. Results go into Model.TimeSteps only at steps the
' Decimator accepts. Global dofs are 1-based and numbered (node-1)*dofs per node + component, so
' index 0 of every vector is unused.
Imports System.ComponentModel

Module SolverDynamicResponse
    ''' <summary>
    ''' Entry point: it builds K and the diagonal M once, then picks the integrator from
    ''' Model.CentralDifference; the integrators never reassemble K or M.
    ''' </summary>
    Public Sub SolveDynamicResponse(ByVal Model As ModelData, ByVal Thread As BackgroundWorker)
        'THE BASIC SOLVER FOR EQUATIONS OF FORM "SolvableKuEqualsF"
        'AND MANY DYNAMIC RESPONSE ANALYSIS TYPES
        Dim GESDOF As Integer 'Global dof after G.S. expansion (may include B.C.)
        Dim GESDOFUnexp As Integer 'Global dof not including B.C.
        Dim PLOAD() As Double 'Global force vector
        Dim equations As EquationsKuEqualsF
        Dim solutionVector As SolvableKuEqualsF
        Dim El As Integer
        Dim MASS() As Double 'Diagonal mass vector

        'SETTING UP FOR GES SOLVER
        GESDOFUnexp = Model.GetDOFsPerNode() * Model.NNGESGlobal  'Total dof of global unexpanded system
        GESDOF = GESDOFUnexp
        equations = New EquationsKuEqualsF
        ReDim MASS(GESDOF)
        ReDim PLOAD(GESDOF)
        'SETTING UP THE STIFFNESS SYSTEM
        equations.Initialize(Model.NNGESGlobal, Model.GetDOFsPerNode(), 1)
        ' The matrix must be allocated from the solver's element list before any element is
        ' assembled through solutionVector.
        equations.AllocateMatrix(Model.ElementListForSolver())
        ' The solution vector wraps the same equations object, so element assembly below writes
        ' into equations; 2D takes its axisymmetric flag from the model while 3D always passes
        ' False.
        Select Case Model.AnalysisType
            Case ModelData.AnalysisTypeType.DynResp2D, ModelData.AnalysisTypeType.DynRespAxi
                solutionVector = New SolvableKuEqualsF(equations, 2, Model.IsAxisymmetric(), _
                    PointLoadType.DisplX, PointLoadType.DisplY, PointLoadType.ForceX, PointLoadType.ForceY)
            Case ModelData.AnalysisTypeType.DynResp3D
                solutionVector = New SolvableKuEqualsF(equations, 3, False, _
                    PointLoadType.DisplX, PointLoadType.DisplY, PointLoadType.DisplZ, _
                    PointLoadType.ForceX, PointLoadType.ForceY, PointLoadType.ForceZ)
        End Select

        'STIFFNESS MATRIX
        For El = 1 To Model.NEGESGlobal
            ' Each element adds its stiffness through solutionVector and its lumped mass into
            ' MASS, using the same element and material for both calls.
            ElementMatrices.ApplyElementDynResp( _
                Model.element(El), _
                Model.AnalysisType, _
                Model.element(El).Material(), _
                solutionVector)
            ElementMatrices.ApplyElementToDiagonalMassMatrix(MASS, _
                Model.element(El), _
                Model.element(El).Material(), _
                Model.GetDOFsPerNode(), Model.AnalysisType)
        Next
        ' Point masses are added after the element loop, so MASS is complete before either
        ' integrator divides by it.
        PointMassMassMatrix(Model, MASS)

        'DISCRETE TIME INTEGRATION
        If Model.CentralDifference Then
            ' PLOAD is passed as the diagonal damping vector; nothing in this routine writes to
            ' it, so it reaches the integrator holding its ReDim zeros.
            CentrDiffMeth(Model, PLOAD, GESDOF, equations, MASS, Model.NumberOfTimeSteps, Thread)
        Else 'Other methods
            Newmark(Model, PLOAD, GESDOF, equations, MASS, Model.NumberOfTimeSteps, Thread)
        End If
    End Sub

    ''' <summary>
    ''' Walks the model's node properties with the first/next cursor until a property of type
    ''' Invalid appears, adding each point mass to the translational dofs of its node.
    ''' </summary>
    Private Sub PointMassMassMatrix(ByVal model As ModelData, ByVal MASS() As Double)
        Dim loadBC As NodePropertyCollection.APointLoad
        loadBC = model.GetFirstNodeProperty()
        Do While loadBC.Type <> PointLoadType.Invalid
            If loadBC.Type = PointLoadType.PointMass Then
                Select Case model.AnalysisType
                    Case ModelData.AnalysisTypeType.DynResp2D, ModelData.AnalysisTypeType.DynRespAxi
                        ' Example: a point mass on node 3 with 2 dofs per node adds its value to
                        ' MASS(5) and MASS(6).
                        MASS((loadBC.Node - 1) * model.GetDOFsPerNode() + 1) += loadBC.Value
                        MASS((loadBC.Node - 1) * model.GetDOFsPerNode() + 2) += loadBC.Value
                    Case ModelData.AnalysisTypeType.DynResp3D
                        MASS((loadBC.Node - 1) * model.GetDOFsPerNode() + 1) += loadBC.Value
                        MASS((loadBC.Node - 1) * model.GetDOFsPerNode() + 2) += loadBC.Value
                        MASS((loadBC.Node - 1) * model.GetDOFsPerNode() + 3) += loadBC.Value
                End Select
            End If
            loadBC = model.GetNextNodeProperty()
        Loop
    End Sub
    ''' <summary>
    ''' Builds the point-mass weight table PVEC(dof, step) as mass times the gravity components,
    ''' using the same node-property cursor as PointMassMassMatrix.
    ''' </summary>
    Private Sub ApplyPointMassGravityLoads(ByVal model As ModelData, ByVal PVEC(,) As Double)
        Dim loadBC As NodePropertyCollection.APointLoad
        Dim Incr As Integer
        loadBC = model.GetFirstNodeProperty()
        Do While loadBC.Type <> PointLoadType.Invalid
            If loadBC.Type = PointLoadType.PointMass Then
                ' The same weight goes into every step column, so this part of the load is
                ' constant in time.
                For Incr = 1 To model.NumberOfTimeSteps
                    Select Case model.AnalysisType
                        Case ModelData.AnalysisTypeType.DynRespAxi
                            ' Axisymmetric models get only the Y weight, divided by 2π; for
                            ' example a mass of 10 with gravY of -9.81 adds about -15.61.
                            PVEC((loadBC.Node - 1) * model.GetDOFsPerNode() + 2, Incr) +=  _
                                loadBC.Value * model.GPS_gravY / (2 * Math.PI)
                        Case ModelData.AnalysisTypeType.DynResp2D
                            PVEC((loadBC.Node - 1) * model.GetDOFsPerNode() + 1, Incr) +=  _
                                loadBC.Value * model.GPS_gravX
                            PVEC((loadBC.Node - 1) * model.GetDOFsPerNode() + 2, Incr) +=  _
                                loadBC.Value * model.GPS_gravY
                        Case ModelData.AnalysisTypeType.DynResp3D
                            PVEC((loadBC.Node - 1) * model.GetDOFsPerNode() + 1, Incr) +=  _
                                loadBC.Value * model.GPS_gravX
                            PVEC((loadBC.Node - 1) * model.GetDOFsPerNode() + 2, Incr) +=  _
                                loadBC.Value * model.GPS_gravY
                            PVEC((loadBC.Node - 1) * model.GetDOFsPerNode() + 3, Incr) +=  _
                                loadBC.Value * model.GPS_gravZ
                    End Select
                Next
            End If
            loadBC = model.GetNextNodeProperty()
        Loop
    End Sub


    ''' <summary>
    ''' Explicit central difference: CMAT is the diagonal damping, MASS the lumped mass, and stiff
    ''' the assembled K; each step solves only a diagonal system.
    ''' </summary>
    Private Sub CentrDiffMeth(ByVal Model As ModelData, ByRef CMAT() As Double, ByRef GESDOF As Integer, _
        ByRef stiff As EquationsKuEqualsF, ByRef MASS() As Double, ByRef numberOfTimeSteps As Integer, _
        ByVal Thread As BackgroundWorker)
        Dim alpha1 As Double, alpha2 As Double, alpha3 As Double, alpha4 As Double
        Dim solnVector As SolvableDiagonal
        Dim solnPos() As Double, solnNeg() As Double, almp() As Double, almm() As Double
        Dim Incr As Integer
        Dim mpart As SolvableDiagonal
        Dim Disp() As Double, Velo() As Double, Acel() As Double, VeloTerm() As Double, ABC() As Double
        Dim Dimens As Integer
        Dim tempa() As Double
        Dim PVEC(,) As Double
        Dim AMAT As New EquationsKuEqualsF
        Dim i As Integer
        ' Rows are dofs and columns are time steps 1 to numberOfTimeSteps; column 0 is unused.
        ReDim PVEC(GESDOF, numberOfTimeSteps)
        Dimens = Model.GetDOFsPerNode()
        ReDim almp(GESDOF)
        ReDim almm(GESDOF)
        ReDim Velo(GESDOF)
        ReDim Disp(GESDOF)
        ReDim Acel(GESDOF)
        ReDim VeloTerm(GESDOF)
        ReDim tempa(GESDOF)
        ReDim solnPos(GESDOF)
        ReDim solnNeg(GESDOF)
        ReDim ABC(GESDOF)
        ApplyPointMassGravityLoads(Model, PVEC)

        ' With a step size of 0.01 these give alpha1 = 10000, alpha2 = 50 and alpha3 = 20000.
        alpha1 = 1 / Model.TimeStepSize ^ 2
        alpha2 = 1 / (2 * Model.TimeStepSize)
        alpha3 = 2 / Model.TimeStepSize ^ 2
        ' alpha4 is dt²/2, which is 5e-5 for a step size of 0.01.
        alpha4 = 1 / alpha3
        Select Case Model.AnalysisType
            Case ModelData.AnalysisTypeType.DynResp2D, ModelData.AnalysisTypeType.DynRespAxi
                mpart = New SolvableDiagonal(MASS, tempa, 2, Model.IsAxisymmetric(), _
                    PointLoadType.DisplX, PointLoadType.DisplY, PointLoadType.ForceX, PointLoadType.ForceY)
            Case ModelData.AnalysisTypeType.DynResp3D
                mpart = New SolvableDiagonal(MASS, tempa, 3, False, _
                    PointLoadType.DisplX, PointLoadType.DisplY, PointLoadType.DisplZ, _
                    PointLoadType.ForceX, PointLoadType.ForceY, PointLoadType.ForceZ)
        End Select
        ' tempa starts from the point-mass weights; mpart wraps MASS and tempa, so the gravity and
        ' time-zero loads below are applied on top of these values.
        For i = 1 To GESDOF
            tempa(i) = PVEC(i, 1) 'Initial acceleration from applied mass
        Next
        'SET GRAVITATIONAL LOAD VECTOR
        ElementMatrices.GravityLoadVectors(Model, mpart)
        Model.ApplyLoadsAtTime(mpart, 0, Nothing)

        'CALCULATE INITIAL ACCELERATION FROM LOADS
        SolveDiagonalSystem(MASS, tempa, GESDOF)

        'STORE INITIAL CONDITIONS
        Dim ABCtmp() As Double
        ReDim ABCtmp(GESDOF)
        ' Time zero is stored as an all-zero displacement field, matching the zero initial
        ' displacement and velocity this method assumes.
        StoreDisplacements(Model, 0, ABCtmp)

        'INITIALIZE VELOCITY VECTOR FOR STARTUP CALCULATIONS
        For i = 1 To GESDOF
            ' Velo holds the displacement of the previous step, not a velocity; with zero starting
            ' displacement and velocity, the step before time zero is dt²/2 times the initial
            ' acceleration.
            Velo(i) = alpha4 * tempa(i)
        Next
        'CALCULATE AND STORE APPARENT MASS
        'SET UP EQUATIONS
        AMAT.Initialize(Model.NNGESGlobal, Model.GetDOFsPerNode(), 1)
        AMAT.AllocateMatrix(Model.ElementListForSolver())
        ' Results are kept only at steps where decmtr.UseIt returns True; time zero is passed to
        ' it first because step zero is already stored.
        Dim decmtr As New Decimator(numberOfTimeSteps * Model.TimeStepSize, Model.Out_NumberOfTimeSteps)
        decmtr.UseIt(0, 0)
        For i = 1 To GESDOF
            ' almp is M/dt² + C/(2dt), the diagonal left-hand side solved every step.
            almp(i) = alpha1 * MASS(i) + alpha2 * CMAT(i)
        Next
        ' AMAT copies K and then takes 2M/dt² off its diagonal, giving K - 2M/dt² to multiply the
        ' current displacement.
        AMAT.a = DirectCast(stiff.a.Clone, Double())
        For i = 1 To GESDOF
            AMAT(i, i) = AMAT(i, i) - alpha3 * MASS(i)
        Next
        For i = 1 To GESDOF
            ' almm is M/dt² - C/(2dt), applied to the previous-step displacement held in Velo.
            almm(i) = alpha1 * MASS(i) - alpha2 * CMAT(i)
        Next
        For Incr = 1 To numberOfTimeSteps
            'Clear out whatever was written to the info box
            Thread.ReportProgress(0, "CLEAR")
            Thread.ReportProgress(0, "Time step " & Incr)
            ' Cancelling returns before SolverSucceeded is set.
            If Thread.CancellationPending Then
                Return
            End If
            Select Case Model.AnalysisType
                Case ModelData.AnalysisTypeType.DynResp2D, ModelData.AnalysisTypeType.DynRespAxi
                    ' A new diagonal solvable wraps almp and ABC each step, so loads, constraints
                    ' and reaction forces for this step act on ABC.
                    solnVector = New SolvableDiagonal(almp, ABC, Dimens, Model.IsAxisymmetric(), _
                        PointLoadType.DisplX, PointLoadType.DisplY, PointLoadType.ForceX, PointLoadType.ForceY)
                Case ModelData.AnalysisTypeType.DynResp3D
                    solnVector = New SolvableDiagonal(almp, ABC, Dimens, False, PointLoadType.DisplX, PointLoadType.DisplY, _
                        PointLoadType.DisplZ, PointLoadType.ForceX, PointLoadType.ForceY, PointLoadType.ForceZ)
            End Select
            MatrixVectorProduct(AMAT, Disp, Acel)
            MatrixVectorProduct(almm, Velo, VeloTerm)

            For i = 1 To GESDOF
                ' ABC is overwritten with the point-mass weights first, so the gravity and timed
                ' loads below add onto a fresh vector instead of last step's answer.
                ABC(i) = PVEC(i, Incr)
            Next

            ElementMatrices.GravityLoadVectors(Model, solnVector)
            Model.ApplyLoadsAtTime(solnVector, Incr * Model.TimeStepSize, Nothing)

            For i = 1 To GESDOF
                ' The right-hand side is F - (K - 2M/dt²)u_n - (M/dt² - C/2dt)u_(n-1), with the
                ' loads taken at time Incr*dt.
                ABC(i) = ABC(i) - Acel(i) - VeloTerm(i)
            Next

            'CALCULATE POSITIONS FOR NEXT INTEGRATION STEP
            solnVector.PrepareForReactionForces() '(This overwrites the load vector back to the element level)
            'REMOVE BC'S AND SEPERATE
            Model.ApplyConstraints(solnVector)
            ' Dividing by almp leaves the next displacement in ABC, after constraints were applied
            ' to the right-hand side.
            SolveDiagonalSystem(almp, ABC, GESDOF)

            For i = 1 To GESDOF
                ' Shifting the current displacement into Velo before overwriting Disp keeps the
                ' two-step history the next right-hand side needs.
                Velo(i) = Disp(i)
                Disp(i) = ABC(i)
            Next

            If decmtr.UseIt(Incr, Incr * Model.TimeStepSize) Then
                solnVector.ReactionForces(Model, Incr)
                StoreDisplacements(Model, Incr, Disp)
            End If
        Next
        ' Reached only when every step finished without cancellation.
        CommonCode.SolverSucceeded = True
    End Sub
    ''' <summary>
    ''' Implicit Newmark integration: it factors nothing itself, instead calling equations.Solve
    ''' each step on an effective stiffness that combines K, M and the damping diagonal.
    ''' </summary>
    Private Sub Newmark(ByVal Model As ModelData, ByRef damping() As Double, ByRef GESDOF As Integer, _
        ByRef stiffness As EquationsKuEqualsF, ByRef mass() As Double, ByRef numberOfTimeSteps As Integer, _
        ByVal Thread As BackgroundWorker)
        Dim Dimens As Integer
        Dim acceln As Double, velotemp As Double, C2 As Double
        Dim solnVector As SolvableKuEqualsF
        Dim solnVectorR As SolvableDiagonal
        Dim alpha1 As Double, alpha2 As Double, alpha3 As Double, alpha4 As Double, alpha5 As Double
        Dim gamma As Double, beta As Double
        Dim Incr As Integer
        Dim equations As EquationsKuEqualsF
        Dim Ai As Integer
        Dim MassTerm() As Double, DampTerm() As Double
        Dim PTMP1() As Double, PTMP2() As Double, DISP() As Double, Velo() As Double, acel() As Double
        Dim decmtr As Decimator
        Dimens = Model.GetDOFsPerNode()

        ReDim MassTerm(GESDOF)
        ReDim DampTerm(GESDOF)
        ReDim PTMP1(GESDOF)
        ReDim PTMP2(GESDOF)
        ReDim Disp(GESDOF)
        ReDim Velo(GESDOF)
        ReDim acel(GESDOF)
        ' Same layout as PVEC in the central difference method: dof rows and time-step columns,
        ' filled with point-mass weights.
        Dim PVECAC(GESDOF, numberOfTimeSteps) As Double
        ApplyPointMassGravityLoads(Model, PVECAC)
        ' Displacement, velocity and acceleration all start at zero; only the acceleration is then
        ' recomputed from loads.
        For Ai = 1 To GESDOF
            Disp(Ai) = 0
            Velo(Ai) = 0 ' INITIAL DISPLACEMENT AND VELOCITY
            acel(Ai) = 0  'INITIAL ACCELERATION
        Next
        Dim tempa(GESDOF) As Double
        'COMPUTE INITIAL ACCELERATIONS FROM APPLIED MASS*GRAVITY
        Select Case Model.AnalysisType
            Case ModelData.AnalysisTypeType.DynResp2D, ModelData.AnalysisTypeType.DynRespAxi
                solnVectorR = New SolvableDiagonal(mass, tempa, 2, Model.IsAxisymmetric(), _
                    PointLoadType.DisplX, PointLoadType.DisplY, PointLoadType.ForceX, PointLoadType.ForceY)
            Case ModelData.AnalysisTypeType.DynResp3D
                solnVectorR = New SolvableDiagonal(mass, tempa, 3, False, _
                    PointLoadType.DisplX, PointLoadType.DisplY, PointLoadType.DisplZ, _
                    PointLoadType.ForceX, PointLoadType.ForceY, PointLoadType.ForceZ)
        End Select
        For Ai = 1 To GESDOF
            tempa(Ai) = PVECAC(Ai, 1)
        Next
        ElementMatrices.GravityLoadVectors(Model, solnVectorR)
        Model.ApplyLoadsAtTime(solnVectorR, 0, Nothing)
        ' Dofs with no mass keep zero initial acceleration instead of dividing by zero.
        For Ai = 1 To GESDOF
            If NonZero(mass(Ai)) Then
                acel(Ai) = tempa(Ai) / mass(Ai)
            End If
        Next
        StoreAccelerations(Model, 0, acel)
        StoreVelocities(Model, 0, Velo)
        StoreDisplacements(Model, 0, Disp)

        ' equations holds the effective matrix and load column that Solve works on, and solnVector
        ' routes loads and constraints into it.
        equations = New EquationsKuEqualsF 'Just to hold the matrix
        equations.Initialize(Model.NNGESGlobal, Model.GetDOFsPerNode(), 1)
        equations.AllocateMatrix(Model.ElementListForSolver())
        Select Case Model.AnalysisType
            Case ModelData.AnalysisTypeType.DynResp2D, ModelData.AnalysisTypeType.DynRespAxi
                solnVector = New SolvableKuEqualsF(equations, Model.GetDOFsPerNode(), _
                    Model.IsAxisymmetric(), _
                    PointLoadType.DisplX, PointLoadType.DisplY, PointLoadType.ForceX, PointLoadType.ForceY)
            Case ModelData.AnalysisTypeType.DynResp3D
                solnVector = New SolvableKuEqualsF(equations, Model.GetDOFsPerNode(), _
                    Model.IsAxisymmetric(), PointLoadType.DisplX, PointLoadType.DisplY, PointLoadType.DisplZ, _
                    PointLoadType.ForceX, PointLoadType.ForceY, PointLoadType.ForceZ)
        End Select
        'SET UP NEWMARK COEFFICIENTS
        gamma = 0.5
        ' With gamma 0.5 this gives beta = 0.25 * 1² = 0.25.
        beta = 0.25 * (0.5 + gamma) ^ 2
        ' For gamma 0.5, beta 0.25 and a step size of 0.01 these give alpha1 = 40000, alpha2 =
        ' 200, alpha3 = 400 and alpha4 = alpha5 = 1.
        alpha1 = 1 / (beta * Model.TimeStepSize ^ 2)
        alpha2 = gamma / (beta * Model.TimeStepSize)
        alpha3 = 1 / (beta * Model.TimeStepSize)
        alpha4 = 1 / (2 * beta) - 1
        alpha5 = gamma / beta - 1
        ' C2 is dt/2 * (2 - 2) = 0 and acceln and velotemp are both dt/2 for these gamma and beta
        ' values.
        C2 = Model.TimeStepSize / 2 * (gamma / beta - 2)
        acceln = Model.TimeStepSize * (1 - gamma)
        velotemp = gamma * Model.TimeStepSize

        decmtr = New Decimator(numberOfTimeSteps * Model.TimeStepSize, Model.Out_NumberOfTimeSteps)
        decmtr.UseIt(0, 0)
        'PREPARE STIFFNESS MATRIX
        Dim stiff As New EquationsKuEqualsF
        stiff.Initialize(Model.NNGESGlobal, Model.GetDOFsPerNode(), 1)
        stiff.AllocateMatrix(Model.ElementListForSolver())
        ' stiff starts as a copy of K and its diagonal becomes K_ii + alpha1*m_i + alpha2*c_i, the
        ' effective stiffness reused by every step.
        stiff.a = DirectCast(stiffness.a.Clone, Double())
        For Ai = 1 To GESDOF
            stiff(Ai, Ai) = stiffness(Ai, Ai) + alpha1 * mass(Ai) + alpha2 * damping(Ai)
        Next
        For Incr = 1 To numberOfTimeSteps
            'Clear out whatever was written to the info box
            Thread.ReportProgress(0, "CLEAR")
            Thread.ReportProgress(0, "Time step " & Incr)
            If Thread.CancellationPending Then
                Return
            End If

            'RESET INTERSTIFFNESS MATRIX INTO EQUATION MATRIX
            equations.a = DirectCast(stiff.a.Clone, Double())
            For Ai = 1 To GESDOF
                equations.PLOAD(Ai, 1) = PVECAC(Ai, Incr)
            Next
            ElementMatrices.GravityLoadVectors(Model, solnVector)
            Model.ApplyLoadsAtTime(solnVector, Incr * Model.TimeStepSize, Nothing)
            For Ai = 1 To GESDOF
                ' PTMP1 and PTMP2 are the history terms that M and the damping diagonal turn into
                ' equivalent loads from the previous displacement, velocity and acceleration.
                PTMP1(Ai) = alpha1 * Disp(Ai) + alpha3 * Velo(Ai) + alpha4 * acel(Ai)
                PTMP2(Ai) = alpha2 * Disp(Ai) + alpha5 * Velo(Ai) + C2 * acel(Ai)
            Next
            MatrixVectorProduct(mass, PTMP1, MassTerm)
            MatrixVectorProduct(damping, PTMP2, DampTerm)
            For Ai = 1 To GESDOF
                ' Adds the inertia and damping history loads to the external loads already in the
                ' load column.
                equations.PLOAD(Ai, 1) = equations.PLOAD(Ai, 1) + MassTerm(Ai) + DampTerm(Ai)
            Next

            solnVector.PrepareForReactionForces() '(This overwrites the load vector back to the element level)
            Model.ApplyConstraints(solnVector)
            ' If Solve reports failure the method leaves without setting SolverSucceeded.
            If Not equations.Solve(Thread) Then Exit Sub

            For Ai = 1 To GESDOF
                Dim piplus As Double, acelt As Double, dplus As Double
                piplus = equations.PLOAD(Ai, 1)
                ' After Solve the load column holds the new displacement; the new acceleration is
                ' alpha1*(u_new - u) - alpha3*v - alpha4*a.
                acelt = alpha1 * (piplus - Disp(Ai)) - alpha3 * Velo(Ai) - alpha4 * acel(Ai)
                ' The new velocity is v + dt(1-gamma)*a + gamma*dt*a_new; for example dt 0.01, v
                ' 1, a 2 and a_new 4 give 1 + 0.01 + 0.02 = 1.03.
                dplus = Velo(Ai) + acceln * acel(Ai) + velotemp * acelt
                Disp(Ai) = piplus
                Velo(Ai) = dplus
                acel(Ai) = acelt
            Next
            If decmtr.UseIt(Incr, Incr * Model.TimeStepSize) Then
                'Accelerations
                solnVector.ReactionForces(Model, Incr)
                StoreAccelerations(Model, Incr, acel)
                StoreVelocities(Model, Incr, Velo)
                StoreDisplacements(Model, Incr, Disp)
            End If
        Next
        CommonCode.SolverSucceeded = True
    End Sub


    ''' <summary>
    ''' PLOAD is an array, so dividing its entries in place changes the caller's vector even though
    ''' it is passed ByVal; N entries from 1 are used.
    ''' </summary>
    Private Sub SolveDiagonalSystem(ByVal GS() As Double, ByVal PLOAD() As Double, ByVal N As Integer)
        'USE DIAGONAL MATRIX GS() TO SOLVE FOR PLOAD()
        'PLOAD holds the answer
        Dim I As Integer
        For I = 1 To N
            PLOAD(I) = PLOAD(I) / GS(I) 'SOLVE FOR DISPLACEMENTS
        Next I
    End Sub

    ''' <summary>
    ''' This is the only store routine that writes the step's time value, dt * incrnumb, so it must
    ''' run for every stored step.
    ''' </summary>
    Private Sub StoreDisplacements(ByVal Model As ModelData, ByRef incrnumb As Integer, ByRef PLOAD() As Double)
        Dim id As Integer
        'STORE DISPLACEMENTS
        Model.TimeSteps.TimeValue(incrnumb) = Model.TimeStepSize * incrnumb
        Select Case Model.AnalysisType
            Case ModelData.AnalysisTypeType.DynResp2D, ModelData.AnalysisTypeType.DynRespAxi
                For id = 1 To Model.NNGESGlobal
                    ' The stride is fixed at 2 for 2D and 3 for 3D; for example node 4 in 3D reads
                    ' entries 10, 11 and 12.
                    Model.TimeSteps(incrnumb, FieldValueType.DisplacementX, id) = PLOAD((id - 1) * 2 + 1)
                    Model.TimeSteps(incrnumb, FieldValueType.DisplacementY, id) = PLOAD((id - 1) * 2 + 2)
                Next
            Case ModelData.AnalysisTypeType.DynResp3D
                For id = 1 To Model.NNGESGlobal
                    Model.TimeSteps(incrnumb, FieldValueType.DisplacementX, id) = PLOAD((id - 1) * 3 + 1)
                    Model.TimeSteps(incrnumb, FieldValueType.DisplacementY, id) = PLOAD((id - 1) * 3 + 2)
                    Model.TimeSteps(incrnumb, FieldValueType.DisplacementZ, id) = PLOAD((id - 1) * 3 + 3)
                Next
        End Select
    End Sub
    ''' <summary>
    ''' Uses the same per-node layout as StoreDisplacements but leaves the time value to it.
    ''' </summary>
    Private Sub StoreAccelerations(ByVal Model As ModelData, ByRef incrnumb As Integer, ByRef PLOAD() As Double)
        Dim id As Integer
        'STORE ACCELERATIONS
        Select Case Model.AnalysisType
            Case ModelData.AnalysisTypeType.DynResp2D, ModelData.AnalysisTypeType.DynRespAxi
                For id = 1 To Model.NNGESGlobal
                    Model.TimeSteps(incrnumb, FieldValueType.AccelerationX, id) = PLOAD((id - 1) * 2 + 1)
                    Model.TimeSteps(incrnumb, FieldValueType.AccelerationY, id) = PLOAD((id - 1) * 2 + 2)
                Next
            Case ModelData.AnalysisTypeType.DynResp3D
                For id = 1 To Model.NNGESGlobal
                    Model.TimeSteps(incrnumb, FieldValueType.AccelerationX, id) = PLOAD((id - 1) * 3 + 1)
                    Model.TimeSteps(incrnumb, FieldValueType.AccelerationY, id) = PLOAD((id - 1) * 3 + 2)
                    Model.TimeSteps(incrnumb, FieldValueType.AccelerationZ, id) = PLOAD((id - 1) * 3 + 3)
                Next
        End Select
    End Sub
    Private Sub StoreVelocities(ByVal Model As ModelData, ByRef incrnumb As Integer, ByRef PLOAD() As Double)
        Dim id As Integer
        'STORE VELOCITIES
        Select Case Model.AnalysisType
            Case ModelData.AnalysisTypeType.DynResp2D, ModelData.AnalysisTypeType.DynRespAxi
                For id = 1 To Model.NNGESGlobal
                    Model.TimeSteps(incrnumb, FieldValueType.VelocityX, id) = PLOAD((id - 1) * 2 + 1)
                    Model.TimeSteps(incrnumb, FieldValueType.VelocityY, id) = PLOAD((id - 1) * 2 + 2)
                Next
            Case ModelData.AnalysisTypeType.DynResp3D
                For id = 1 To Model.NNGESGlobal
                    Model.TimeSteps(incrnumb, FieldValueType.VelocityX, id) = PLOAD((id - 1) * 3 + 1)
                    Model.TimeSteps(incrnumb, FieldValueType.VelocityY, id) = PLOAD((id - 1) * 3 + 2)
                    Model.TimeSteps(incrnumb, FieldValueType.VelocityZ, id) = PLOAD((id - 1) * 3 + 3)
                Next
        End Select
    End Sub
    ''' <summary>
    ''' Puts POLD into the load column of GS and takes each entry of P from GS.DiveBomb for that
    ''' row; this overwrites whatever GS.PLOAD held before.
    ''' </summary>
    Private Sub MatrixVectorProduct(ByRef GS As EquationsKuEqualsF, ByRef POLD() As Double, ByRef P() As Double)
        Dim Ai As Integer
        For Ai = 1 To GS.GESDOF
            GS.PLOAD(Ai, 1) = POLD(Ai)
        Next
        For Ai = 1 To GS.GESDOF
            P(Ai) = GS.DiveBomb(Ai, 1)
        Next
    End Sub
    ''' <summary>
    ''' Diagonal form: each entry of P is GS times POLD over indices 1 to UBound(GS), so P and POLD
    ''' must be at least that long.
    ''' </summary>
    Private Sub MatrixVectorProduct(ByRef GS() As Double, ByRef POLD() As Double, ByRef P() As Double)
        Dim Ai As Integer
        For Ai = 1 To UBound(GS)
            P(Ai) = GS(Ai) * POLD(Ai)
        Next
    End Sub

End Module
