' Solves single-unknown-per-node field problems (thermal, DC current, electrostatic,
' magnetostatic, potential flow, non-Newtonian velocity) by finite elements. Solve1DOF wraps one
' equation set in a load-type adapter, then for each time step repeatedly assembles element
' matrices, applies loads, couplings and constraints, and solves, until CONVERGE accepts the
' change or one pass ends a linear case. POLDIT carries the current iterate into element assembly
' and load application, and PREVTIT carries the previous time step's field for transient runs.
' StoreNodeFieldValues copies the solution into the model, and Message reports through the worker
' saved in the module field, so Solve1DOF must set that field first.
Imports System.ComponentModel

Module Solver1DOF

    ''' <summary>
    ''' Set by Solve1DOF and read by Message and the assembly loops for progress reports and
    ''' cancellation checks.
    ''' </summary>
    Private Thread As BackgroundWorker

    Public Sub Solve1DOF(ByVal Model As ModelData, _
                         ByVal BackGroundThread As BackgroundWorker, _
                         ByVal loadVectorFile As String, _
                         ByVal stiffnessFile As String)
        Dim i As Integer
        Dim iter As Integer
        Dim nodeCount As Integer

        Dim EG As SolvableKuEqualsF
        Dim E As EquationsKuEqualsF
        Dim TransientAnalysis As Boolean
        Dim DOFincrements(20, 1) As Double
        ' Both arrays are indexed from 1 to NNGESGlobal, and entry 0 is left unused.
        Dim PREVTIT(Model.NNGESGlobal) As Double
        Dim POLDIT(Model.NNGESGlobal) As Double
        Thread = BackGroundThread

        TransientAnalysis = Model.AnalysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D

        E = New EquationsKuEqualsF
        Select Case Model.AnalysisType
            Case ModelDataBase.AnalysisTypeType.ThermalSteady3D, ModelDataBase.AnalysisTypeType.ThermalTransient3D
                ' The adapter pairs the one primary unknown with the load type the analysis
                ' applies, for example temperature with heat flux.
                EG = New SolvableKuEqualsF(E, 1, False, PointLoadType.Temperature, PointLoadType.HeatFlux)
            Case ModelDataBase.AnalysisTypeType.DCCurrent3D
                EG = New SolvableKuEqualsF(E, 1, False, PointLoadType.Voltage, PointLoadType.Current)
            Case ModelDataBase.AnalysisTypeType.ElectroStatic2D, ModelDataBase.AnalysisTypeType.ElectroStatic3D
                EG = New SolvableKuEqualsF(E, 1, False, PointLoadType.Voltage, PointLoadType.PointCharge)
            Case ModelDataBase.AnalysisTypeType.MagnetoStatic2D
                EG = New SolvableKuEqualsF(E, 1, False, PointLoadType.MagneticPotential, PointLoadType.Current)
            Case ModelDataBase.AnalysisTypeType.PotentialFlow2D, ModelDataBase.AnalysisTypeType.PotentialFlow3D
                EG = New SolvableKuEqualsF(E, 1, False, PointLoadType.VelocityPotential, PointLoadType.FlowRate)
            Case ModelDataBase.AnalysisTypeType.NonNewtonianVelocity
                EG = New SolvableKuEqualsF(E, 1, False, PointLoadType.VelZ, PointLoadType.NonNewtonianLoad)
        End Select
        E.Initialize(Model.NNGESGlobal, 1, 1)

        Model.CyclicSymmetryInitialiseForSolver(Nothing, Nothing)

        For nodeCount = 1 To Model.CoupledCount()
            ' Each coupled pair ties a slave node's DOF to a master node's DOF in the equation set
            ' before any assembly happens.
            EG.AddMasterSlave(Model.CoupledMasterNodeByIndex(nodeCount), Model.CoupledMasterDOFByIndex(nodeCount), Model.CoupledSlaveNodeByIndex(nodeCount), Model.CoupledSlaveDOFByIndex(nodeCount))
        Next

        Dim InitialTemperatures As Double()
        If Model.AnalysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D Then
            InitialTemperatures = New Double(Model.NNGESGlobal) {}
            ' Time-zero constraints go through a diagonal system whose second array is POLDIT, and
            ' POLDIT then acts as the starting field and is copied into PREVTIT.
            Dim Constraints As SolvableDiagonal = New SolvableDiagonal(InitialTemperatures, POLDIT, 1, False, PointLoadType.Temperature, PointLoadType.Invalid)
            Model.ApplyConstraintsAtTime(Constraints, 0)
            Array.Copy(POLDIT, PREVTIT, POLDIT.Length)
        ElseIf Model.AnalysisType = ModelDataBase.AnalysisTypeType.NonNewtonianVelocity Then
            ' With this very large start value, P(1,1)/POLDIT(1) is near zero, so CONVERGE gives
            ' about 1 at node 1 and cannot accept the first pass.
            POLDIT(1) = 1.0633823966279327E+37
        End If

        E.AllocateMatrix(Model.ElementListForSolver)
        Dim MaxIter As Integer
        If Model.AnalysisType = ModelDataBase.AnalysisTypeType.ThermalSteady3D Or _
            Model.AnalysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D Then
            If Model.HasRadiations() Then
                ' Nonlinear cases (radiation, temperature-dependent materials, non-Newtonian flow)
                ' keep iterating up to this cap until CONVERGE succeeds, while linear cases get
                ' one pass.
                MaxIter = 1234567890
            ElseIf Model.Materials.HasTempDepProperties() Then
                MaxIter = 1234567890
            Else
                MaxIter = 1
            End If
        ElseIf Model.AnalysisType = ModelDataBase.AnalysisTypeType.NonNewtonianVelocity Then
            MaxIter = 1234567890
        Else
            MaxIter = 1
        End If

        Dim maxTimeStep As Integer

        If TransientAnalysis Then
            maxTimeStep = Model.NumberOfTimeSteps
        Else
            maxTimeStep = 1
        End If

        Dim timeStep As Integer
        Dim outputDecimator As Decimator
        If TransientAnalysis Then
            outputDecimator = New Decimator(Model.NumberOfTimeSteps * Model.TimeStepSize, Model.Out_NumberOfTimeSteps)
            ' Step 0 is offered to the decimator at time 0 so the initial field counts toward the
            ' output schedule.
            outputDecimator.UseIt(0, 0)
        Else
            outputDecimator = New Decimator(1, 0)
        End If

        If Model.AnalysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D Then
            Model.TimeSteps.TimeValue(0) = 0
            For iter = 1 To Model.NNGESGlobal
                Model.TimeSteps(0, FieldValueType.Temperature, iter) = POLDIT(iter)
            Next
            For iter = 1 To Model.CoupledCount
                If Model.CoupledMasterDOFByIndex(iter) = PointLoadType.Temperature And Model.CoupledSlaveDOFByIndex(iter) = PointLoadType.Temperature Then
                    ' For temperature-to-temperature couplings the slave node's stored initial
                    ' value is copied from its master.
                    Model.TimeSteps(0, FieldValueType.Temperature, Model.CoupledSlaveNodeByIndex(iter)) = Model.TimeSteps(0, FieldValueType.Temperature, Model.CoupledMasterNodeByIndex(iter))
                End If
            Next
        End If

        timeStep = 0
        Do
            timeStep += 1
            For iter = 1 To MaxIter
                ' ReDim without Preserve gives a zeroed right-hand side on every iteration.
                ReDim E.PLOAD(Model.NNGESGlobal, 1)
                E.ClearValues()
                Message("CLEAR")
                If maxTimeStep > 1 Then Message("Time step " & timeStep)
                If MaxIter > 1 Then Message("Iteration " & iter)

                Message("Assembling matrix")

                For i = 1 To Model.NEGESGlobal
                    If Thread.CancellationPending Then GoTo FOI
                    ' No progress is reported for the first 500 elements, and the percentage uses
                    ' integer division, for example i = 750 of 1000 gives 75.
                    If i > 500 Then Thread.ReportProgress(i * 100 \ Model.NEGESGlobal, "")

                    ElementMatrices.ApplyElement1dof(POLDIT, True, _
                                                     Model.AnalysisType, Model.element(i), _
                                                     Model.TimeStepSize, _
                                                     Model.element(i).Material(), _
                                                     Model.PermittivityOfFreeSpace, _
                                                     Model.PermeabilityOfFreeSpace, _
                                                     Model.IsAxisymmetric, _
                                                     Model.Is2D, _
                                                     EG)
                Next

                If TransientAnalysis Then
                    ' Loads are taken at the end of the current step, for example step 3 with step
                    ' size 0.5 uses time 1.5.
                    Model.ApplyLoadsAtTime(EG, timeStep * Model.TimeStepSize, POLDIT)
                Else
                    Model.ApplyLoads(EG, POLDIT)
                End If

                If TransientAnalysis Then
                    For i = 1 To Model.NNGESGlobal
                        For j = 1 To Model.NNGESGlobal
                            ' The first assembly (flag True) moves its product with the previous
                            ' step's field PREVTIT into the right-hand side, and the matrix is
                            ' then cleared and rebuilt with flag False.
                            E.PLOAD(i, 1) = E.PLOAD(i, 1) - E(i, j) * PREVTIT(j)
                        Next
                    Next

                    E.ClearValues()

                    For i = 1 To Model.NEGESGlobal
                        If Thread.CancellationPending Then GoTo FOI
                        If i > 500 Then Thread.ReportProgress(i * 100 \ Model.NEGESGlobal, "")
                        ElementMatrices.ApplyElement1dof(POLDIT, False, _
                            Model.AnalysisType, Model.element(i), _
                            Model.TimeStepSize, _
                            Model.element(i).Material, _
                            Model.PermittivityOfFreeSpace, _
                            Model.PermeabilityOfFreeSpace, _
                            Model.IsAxisymmetric(), Model.Is2D, EG)
                    Next
                    Model.ApplyLoadsAtTime(EG, timeStep * Model.TimeStepSize, POLDIT)
                End If

                '******** Apply DOF coupling *************
                E.CoupleDOF()

                If TransientAnalysis Then
                    ' Constraints are applied after coupling, so prescribed values act on the
                    ' coupled system that is about to be solved.
                    Model.ApplyConstraintsAtTime(EG, timeStep * Model.TimeStepSize)
                Else
                    Model.ApplyConstraints(EG)
                End If

                If Not TransientAnalysis Then
                    ' Matrix and load vector files are written only for non-transient runs, and in
                    ' nonlinear runs they are rewritten on every iteration. A write failure is
                    ' reported and the solve goes on.
                    If stiffnessFile <> "" Then
                        Try
                            Message("Writing matrix to file " & stiffnessFile)
                            If Model.Out_SquareMatrixStiffness Then
                                E.WriteMatrixToFileDense(stiffnessFile)
                            Else
                                E.WriteMatrixToFileSparse(stiffnessFile)
                            End If
                        Catch ex As Exception
                            Message("Error writing to file")
                        End Try
                    End If

                    If loadVectorFile <> "" Then
                        Try
                            Message("Writing load vector to file " & loadVectorFile)
                            E.WriteVectorToFile(loadVectorFile)
                        Catch ex As Exception
                            Message("Error writing to file")
                        End Try
                    End If
                End If

                Message("Solving matrix")

                If Not E.Solve(Thread) Then
                    ' A failed solve caused by cancellation leaves quietly through FOI, and any
                    ' other failure raises an exception.
                    If Thread.CancellationPending Then GoTo FOI
                    Message("Error in matrix solver")
                    Throw New Exception("E235823")
                End If

                E.UnCoupleDOF()           'Re-couple DOF's so can reset POLDIT solution values

                ' After Solve, PLOAD(i,1) is read as the nodal solution and compared with the
                ' previous iterate.
                If CONVERGE(Model, E.PLOAD, POLDIT) Then Exit For

                '********* RELAXATION ***********************

                Dim GPF_RELAX As Double
                If Model.GPF_RELAX = 0 Then
                    ' A relaxation factor of zero is treated as 1, a full replacement by the new
                    ' solution.
                    GPF_RELAX = 1
                Else
                    GPF_RELAX = Model.GPF_RELAX
                End If
                For i = 1 To Model.NNGESGlobal
                    ' With relaxation 0.5, an old value of 10 and a new value of 14, the next
                    ' iterate is 12.
                    POLDIT(i) = POLDIT(i) + GPF_RELAX * (E.PLOAD(i, 1) - POLDIT(i))
                Next
            Next

            '*** Save Iterated Values for Results Viewing

            If outputDecimator.UseIt(timeStep, timeStep * Model.TimeStepSize) Then
                ' Only steps the decimator selects are stored, which thins transient output to the
                ' requested count.
                StoreNodeFieldValues(Model, E, timeStep)
            End If

            '************* Transient Solution ************************

            For i = 1 To Model.NNGESGlobal
                ' Both arrays take the unrelaxed solution, so the next time step starts from it
                ' whatever relaxation did.
                PREVTIT(i) = E.PLOAD(i, 1)
                POLDIT(i) = E.PLOAD(i, 1)
            Next
        Loop While timeStep < maxTimeStep

        ' Reached only after the last step, while cancellation jumps past it to FOI.
        CommonCode.SolverSucceeded = True
        Exit Sub
FOI:
        Reset()
    End Sub

    ''' <summary>
    ''' Copies PLOAD column 1 into the field that matches the analysis type. The transient case also
    ''' records the step time, for example step 4 with step size 0.25 gives 1.0, and unlisted
    ''' analysis types store nothing.
    ''' </summary>
    Public Sub StoreNodeFieldValues(ByVal Model As ModelData, ByVal Equations As EquationsKuEqualsF, ByVal TimeStepNo As Integer)

        If Model.AnalysisType = ModelDataBase.AnalysisTypeType.ThermalSteady3D Then
            For i = 1 To Model.NNGESGlobal
                Model.NodeFieldValue(FieldValueType.Temperature, i) = Equations.PLOAD(i, 1)
            Next
        ElseIf Model.AnalysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D Then
            Model.TimeSteps.TimeValue(TimeStepNo) = TimeStepNo * Model.TimeStepSize
            For i = 1 To Model.NNGESGlobal
                Model.TimeSteps(TimeStepNo, FieldValueType.Temperature, i) = Equations.PLOAD(i, 1)
            Next


        ElseIf Model.AnalysisType = ModelDataBase.AnalysisTypeType.DCCurrent3D Or _
            Model.AnalysisType = ModelDataBase.AnalysisTypeType.ElectroStatic2D Or _
            Model.AnalysisType = ModelDataBase.AnalysisTypeType.ElectroStatic3D Then
            For i = 1 To Model.NNGESGlobal
                Model.NodeFieldValue(FieldValueType.ElectricVoltage, i) = Equations.PLOAD(i, 1)
            Next
        ElseIf Model.AnalysisType = ModelDataBase.AnalysisTypeType.MagnetoStatic2D Then
            For i = 1 To Model.NNGESGlobal
                Model.NodeFieldValue(FieldValueType.MagneticFluxLines, i) = Equations.PLOAD(i, 1)
            Next
        ElseIf Model.AnalysisType = ModelDataBase.AnalysisTypeType.PotentialFlow2D Or _
                Model.AnalysisType = ModelDataBase.AnalysisTypeType.PotentialFlow3D Then
            For i = 1 To Model.NNGESGlobal
                Model.NodeFieldValue(FieldValueType.VelocityPotential, i) = Equations.PLOAD(i, 1)
            Next
        ElseIf Model.AnalysisType = ModelDataBase.AnalysisTypeType.NonNewtonianVelocity Then
            For i = 1 To Model.NNGESGlobal
                Model.NodeFieldValue(FieldValueType.VelocityZ, i) = Equations.PLOAD(i, 1)
            Next
        End If
    End Sub

    Public Function CONVERGE(ByRef Model As ModelData, ByRef P(,) As Double, ByRef POLDIT() As Double) As Boolean
        Dim Tolerance As Double
        ' The tolerance never drops below 1e-11, even when the model's value is zero or negative.
        Tolerance = Math.Max(Model.GPF_TOL, 0.00000000001)

        For i = 1 To Model.NNGESGlobal
            ' The test uses the relative change per node, for example P = 1.0005 against 1.0 gives
            ' 0.0005, which fails a tolerance of 0.0001. A zero in POLDIT gives an infinite ratio
            ' that fails, or a NaN that compares false and does not block convergence.
            If Math.Abs(1.0 - P(i, 1) / POLDIT(i)) > Tolerance Then Return False
        Next

        Return True

    End Function

    Private Sub Message(ByVal MsgText As String)
        ' Progress 0 with text sends a status line rather than a percentage, and this needs the
        ' module's worker field to be set first.
        Thread.ReportProgress(0, MsgText)
    End Sub

End Module
