Partial Friend Class ModelData
    Inherits ModelDataBase

    ''' <summary>
    ''' Runs in frmSolver's worker on the copy frmSolver installs when SolverSucceeded is set. Text
    ''' goes to the log through ReportProgress(0, text): "CLEAR" after the model check keeps only its
    ''' warnings, "Failed" turns the log red. Each solver routine reports its own progress, checks
    ''' for cancellation and sets SolverSucceeded when it completes.
    ''' </summary>
    Public Sub Solve(ByVal worker As System.ComponentModel.BackgroundWorker)
        SolverSucceeded = False
        worker.ReportProgress(0, "Checking model")
        If SolverErrorPreCheck(worker) Then
            worker.ReportProgress(0, "Failed")
            Exit Sub
        End If
        worker.ReportProgress(0, "CLEAR")
        SolveStats = New SolveStatsClass
        SolveStats.StartTime = Date.Now

        Try
            worker.ReportProgress(0, AnalysisTypeName(AnalysisType))
            SolveByAnalysisType(worker)
            If SolverSucceeded Then
                worker.ReportProgress(0, "Calculating results")
                GenerateResults()
            End If
        Catch ex As Exception
            SolverSucceeded = False
            worker.ReportProgress(0, "Error: " & ex.Message)
        End Try
        If Not SolverSucceeded Then
            ' A cancelled run closes the form; there is nothing to mark.
            If Not worker.CancellationPending Then worker.ReportProgress(0, "Failed")
            Exit Sub
        End If
        SolveStats.EndTime = Date.Now

        ' As in the solvers, a failed write is reported but keeps the solution.
        Try
            If Out_solutionfile <> "" Then
                worker.ReportProgress(0, "Writing solution to file " & Out_solutionfile)
                OutFileWriter.Write(Me, Project.UserPathify(Out_solutionfile))
            End If
            Tables.SaveOnSolve(Project, Me)
        Catch ex As Exception
            worker.ReportProgress(0, "Error writing to file: " & ex.Message)
        End Try
        worker.ReportProgress(100, "Solution complete")
    End Sub

    Private Sub SolveByAnalysisType(ByVal worker As System.ComponentModel.BackgroundWorker)
        Dim stiffnessFile As String = Project.UserPathify(Out_stiffnessfile)
        Dim massFile As String = Project.UserPathify(Out_massfile)
        Dim loadVectorFile As String = Project.UserPathify(Out_loadvectorfile)
        Dim dofFile As String = Project.UserPathify(Out_DOFreorderfile)

        Select Case AnalysisType
            Case AnalysisTypeType.Static2D, AnalysisTypeType.StaticAxi, AnalysisTypeType.Static3D
                SolveStatic(Me, worker, loadVectorFile, stiffnessFile)
            Case AnalysisTypeType.EigenBeam2D, AnalysisTypeType.Eigen2D, AnalysisTypeType.HelmholtzMembrane, _
                 AnalysisTypeType.Eigen3D3, AnalysisTypeType.Eigen3D6, AnalysisTypeType.HelmholtzAcoustic2D, _
                 AnalysisTypeType.HelmholtzAcoustic3D, AnalysisTypeType.BucklingBeam2D, AnalysisTypeType.MaxCode
                ' Buckling and stress stiffening read the stress stiffness that a static solve of
                ' the same loads leaves in the project.
                If AnalysisType = AnalysisTypeType.BucklingBeam2D Or AnalysisType = AnalysisTypeType.MaxCode Or StressStiffnessApply() Then
                    If Not SolveStaticStresses(worker) Then Exit Sub
                End If
                SolveModalVibration(Me, worker, stiffnessFile, massFile, dofFile)
            Case AnalysisTypeType.ModalBeam2D, AnalysisTypeType.Modal2D, AnalysisTypeType.Modal3D3, AnalysisTypeType.Modal3D6
                SolveModalResponse(Me, worker, stiffnessFile, massFile, dofFile)
            Case AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi, AnalysisTypeType.DynResp3D
                SolveDynamicResponse(Me, worker)
            Case AnalysisTypeType.NavierStokes2D, AnalysisTypeType.NavierStokesAxi
                SolveNavierStokes(Me, worker)
            Case AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D, AnalysisTypeType.DCCurrent3D, _
                 AnalysisTypeType.ElectroStatic2D, AnalysisTypeType.ElectroStatic3D, AnalysisTypeType.MagnetoStatic2D, _
                 AnalysisTypeType.PotentialFlow2D, AnalysisTypeType.PotentialFlow3D, AnalysisTypeType.NonNewtonianVelocity
                Solve1DOF(Me, worker, loadVectorFile, stiffnessFile)
            Case Else
                worker.ReportProgress(0, "Error: this analysis type has no solver")
        End Select
    End Sub

    ''' <summary>
    ''' Solves the model as Static2D (2D beam buckling) or Static3D and derives its element values,
    ''' which fills the project's stress stiffness. The static results are then dropped and the
    ''' analysis type restored. Returns whether the static solve succeeded.
    ''' </summary>
    Private Function SolveStaticStresses(ByVal worker As System.ComponentModel.BackgroundWorker) As Boolean
        Dim eigenType As AnalysisTypeType = AnalysisType
        If eigenType = AnalysisTypeType.BucklingBeam2D Then
            AnalysisType = AnalysisTypeType.Static2D
        Else
            AnalysisType = AnalysisTypeType.Static3D
        End If
        worker.ReportProgress(0, "Solving static stresses")
        ' The stress stiffness is built from the stresses at the Gauss points.
        Out_gp = True
        SolveStatic(Me, worker, "", "")
        Dim succeeded As Boolean = SolverSucceeded
        If succeeded Then GenerateElementResults()
        AnalysisType = eigenType
        FieldValues = New FieldValueCollection
        ReactionForces = New ReactionForcesClass
        _ActiveFieldValueGroup = Nothing
        SolverSucceeded = False
        Return succeeded
    End Function

    ''' <summary>
    ''' Element values (stresses, fluxes...) from the nodal solution, then nodal averages and vector
    ''' magnitudes, in the group the solver filled. The displayed group is chosen again afterwards.
    ''' </summary>
    Private Sub GenerateResults()
        GenerateElementResults()
        If TimeSteps.Count > 0 Then
            TimeSteps.GenerateNodalAveragedFieldValues(Me)
            TimeSteps.GenerateVectorMagnitudes()
        ElseIf Modes.Count > 0 Then
            Modes.GenerateNodalAveragedFieldValues(Me)
            Modes.GenerateVectorMagnitudes()
        Else
            LoadCases.GenerateNodalAveragedFieldValues(Me)
            LoadCases.GenerateVectorMagnitudes()
            FieldValues.GenerateNodalAveragedFieldValues(Me)
            FieldValues.GenerateVectorMagnitudes()
        End If
        _ActiveFieldValueGroup = Nothing
        ViewChanges.Manager = True
        ViewChanges.HeavyGraphics = True
    End Sub

    Private Sub GenerateElementResults()
        If TimeSteps.Count > 0 Then
            TimeSteps.GenerateElementValues(Me)
        ElseIf Modes.Count > 0 Then
            Modes.GenerateElementValues(Me)
        Else
            ' Thermal strains use the temperatures of the model's own loads as load case 1; each
            ' load case adds its own to a copy.
            Dim temperatures As New ThermalStrain(NNGESGlobal, 1)
            NodeProperties.ApplyLoads(temperatures, 1)
            SelectionProperties.ApplyLoads(Me, temperatures, 1, Nothing)
            LoadCases.GenerateElementValues(Me, temperatures)
            FieldValues.GenerateElementValues(Me, temperatures)
        End If
    End Sub

    ''' <summary>
    ''' Column titles of the batch summary: the file name, then the fields of Summary.
    ''' </summary>
    Public Shared Function SummaryHeader() As String
        Return """File"", ""Analysis type"", ""Nodes"", ""Elements"", ""Components"", ""Load cases"", ""Modes"", ""Time steps"""
    End Function

    ''' <summary>
    ''' One CSV line of the batch summary, in the order of SummaryHeader after the file name.
    ''' </summary>
    Public Function Summary() As String
        Return """" & AnalysisTypeName(AnalysisType) & """, " & NNGESGlobal & ", " & NEGESGlobal & ", " & Components.Count & ", " & _
            LoadCases.Count & ", " & NumberOfModes & ", " & NumberOfTimeSteps
    End Function

    ''' <summary>
    ''' True for the analysis types that step through time, those that require a time step size.
    ''' </summary>
    Public Function HasTime() As Boolean
        Return ValidityGlobal(PropID.TimeStep) = VALID.REQD
    End Function

    ''' <summary>
    ''' Flags the tree and the light graphics for a redraw and the project as changed.
    ''' </summary>
    Public Sub SetModified()
        ViewChanges.Manager = True
        ViewChanges.LightGraphics = True
        Project.SaveChanges = True
    End Sub

    ''' <summary>
    ''' Initial conditions are initial temperatures, which only the transient thermal solver reads.
    ''' </summary>
    Public Function ValidityInitialConditions() As Boolean
        Return AnalysisType = AnalysisTypeType.ThermalTransient3D
    End Function
End Class
