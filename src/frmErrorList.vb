''' <summary>
''' Lists problems found in the current project's model when the form loads. The load handler runs
''' Check, which first resets the icons and the list view through ClearMessages, then tests each
''' global setting and the nodes, adding one row through AddMessage for each finding. Most tests
''' pair the model's ValidityGlobal verdict for a property with a test that the user actually set a
''' non-default value, so a setting left at zero, empty or unspecified produces no message. The
''' order of the checks fixes the order of the rows in the list.
''' </summary>
Public Class frmErrorList
    Private Sub Check()
        ' Clearing first means each run starts with an empty list and freshly keyed icons, so
        ' running Check again does not stack duplicate rows.
        ClearMessages()


        ' Both time-step fields are checked under the one NumberOfTimeSteps verdict. The
        ' decimation count triggers on any non-zero value, including negatives, while the step
        ' count needs a value above zero.
        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.NumberOfTimeSteps, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED Then
            If CommonCode.Project.MDLmodel.NumberOfTimeSteps > 0 Then AddMessage("Number of time steps is specified but will be ignored.", ErrorType.Ignored)
            If CommonCode.Project.MDLmodel.Out_NumberOfTimeSteps <> 0 Then AddMessage("Decimation Number of Time Steps is specified but will be ignored.", ErrorType.Ignored)
        End If

        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.NumberOfModes, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.NumberOfModes > 0 Then AddMessage("Number of modes is specified but will be ignored.", ErrorType.Ignored)


        ' An output file option counts as set when its file name is non-empty; an empty string
        ' means the option is off, and no message is added.
        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.Out_stiffnessfile, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.Out_stiffnessfile <> "" Then
            AddMessage("Output option 'write stiffness matrix to file' is specified but will be ignored.", ErrorType.Ignored)
        End If
        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.Out_massfile, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.Out_massfile <> "" Then
            AddMessage("Output option 'write mass matrix to file' is specified but will be ignored.", ErrorType.Ignored)
        End If
        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.Out_loadvectorfile, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.Out_loadvectorfile <> "" Then
            AddMessage("Output option 'write load vector to file' is specified but will be ignored.", ErrorType.Ignored)
        End If
        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.Out_DOFreorderfile, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.Out_DOFreorderfile <> "" Then
            AddMessage("Output option 'write DOF reordering to file' is specified but will be ignored.", ErrorType.Ignored)
        End If


        ' Here the set test is HasCyclicSymmetry rather than a value comparison, and the segment
        ' count from NumberOfCyclicSegments is placed at the start of the message text.
        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.CyclicSymmetry, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.HasCyclicSymmetry() Then AddMessage(CStr(CommonCode.Project.MDLmodel.NumberOfCyclicSegments()) + " cyclic symmetry is. Cyclic symmetry is not supported by the analysis type.", ErrorType.Ignored)

        ' Permittivity and permeability trigger only on positive values, while the
        ' Stefan-Boltzmann constant and the gravity components below trigger on any non-zero
        ' value, negatives included.
        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.PermitivityOfFreeSpace, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.PermittivityOfFreeSpace > 0.0 Then AddMessage("Permittivity of free space is specified but will be ignored.", ErrorType.Ignored)
        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.PermeabilityOfFreeSpace, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.PermeabilityOfFreeSpace > 0.0 Then AddMessage("Permeability of free space is specified but will be ignored.", ErrorType.Ignored)
        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.StefanBoltzmann, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.StefanBoltzmann <> 0.0 Then AddMessage("Stefan-Boltzmann constant is specified but will be ignored.", ErrorType.Ignored)

        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.GPS_gravX, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.GPS_gravX <> 0.0 Then AddMessage("Gravity X component is specified but will be ignored.", ErrorType.Ignored)
        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.GPS_gravY, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.GPS_gravY <> 0.0 Then AddMessage("Gravity Y component is specified but will be ignored.", ErrorType.Ignored)
        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.GPS_gravZ, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.GPS_gravZ <> 0.0 Then AddMessage("Gravity Z component is specified but will be ignored.", ErrorType.Ignored)
        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.GPS_Angular_Velocity, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.AngularVelocity <> 0.0 Then AddMessage("Angular velocity for centrifugal force is specified but will be ignored.", ErrorType.Ignored)

        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.GPF_RELAX, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.GPF_RELAX <> 0.0 Then AddMessage("Relaxation factor is specified but will be ignored.", ErrorType.Ignored)
        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.GPF_TOL, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.GPF_TOL <> 0.0 Then AddMessage("Convergence tolerance is specified but will be ignored.", ErrorType.Ignored)
        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.MAX, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.EigenShiftPoint <> 0.0 Then AddMessage("Eigenvalue shift point is specified but will be ignored.", ErrorType.Ignored)
        ' Stress stiffening is reported when its verdict is either IGNORED or NOTALLOWED, with the
        ' same message and the Ignored level in both cases; any other verdict adds nothing.
        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.StressStiffening, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED Then
            If CommonCode.Project.MDLmodel.StressStiffening Then AddMessage("Stress stiffening is enabled but can not be used with this analysis type.", ErrorType.Ignored)
        ElseIf CommonCode.Project.MDLmodel.ValidityGlobal(PropID.StressStiffening, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.NOTALLOWED Then
            If CommonCode.Project.MDLmodel.StressStiffening Then AddMessage("Stress stiffening is enabled but can not be used with this analysis type.", ErrorType.Ignored)
        End If
        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.TimeStep, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.TimeStepSize <> 0.0 Then AddMessage("Time step size is specified but will be ignored.", ErrorType.Ignored)
        ' The solver counts as set for every value except EigenMatrixSolverType.UNSPECIFIED.
        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.EigenMatrixSolver, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.EigenMatrixSolver <> EigenMatrixSolverType.UNSPECIFIED Then AddMessage("Modal vibration matrix solver is specified but will be ignored.", ErrorType.Ignored)

        ' One load case is allowed, so the message appears only from two cases upward; for example
        ' NSTEPGlobal = 3 adds it, and 1 does not.
        If CommonCode.Project.MDLmodel.ValidityGlobal(PropID.LoadCases, ModelDataBase.AnalysisTypeType.ANALYSIS_UNKNOWN) = VALID.IGNORED AndAlso CommonCode.Project.MDLmodel.NSTEPGlobal > 1 Then AddMessage("Number of load cases is greater than 1 but only 1 load case can be used", ErrorType.Ignored)

        ' For 2D or axisymmetric models the Z coordinates of nodes 1 through NNGESGlobal are
        ' scanned. Exit For stops at the first non-zero value, so at most one message is added
        ' however many nodes have Z set. With zero nodes the loop body never runs.
        If (CommonCode.Project.MDLmodel.Is2D() Or CommonCode.Project.MDLmodel.IsAxisymmetric()) Then
            For I As Integer = 1 To CommonCode.Project.MDLmodel.NNGESGlobal
                If CommonCode.NonZero(CommonCode.Project.MDLmodel.ZGlobal(I, False)) Then
                    AddMessage("One or more nodes has a non-zero Z coordinate. The Z coordinate is ignored in this analysis type.", ErrorType.Ignored)
                    Exit For
                End If
            Next I
        End If

        ' Unlike the Z check, this loop adds one Warning row per unused node, so a model with
        ' nodes 4 and 7 unused gets two rows, each naming its node.
        For I As Integer = 1 To CommonCode.Project.MDLmodel.NNGESGlobal
            If CommonCode.Project.MDLmodel.NodeInUse(I) = False Then AddMessage("Node " + CStr(I) + " is not connected to any elements", ErrorType.Warning)
        Next I


    End Sub

    ''' <summary>
    ''' Icons are re-added under the keys "error" and "warning" that AddMessage refers to. The list
    ''' gets a single column 1000 pixels wide with its header hidden, so each message sits on one
    ''' wide row.
    ''' </summary>
    Private Sub ClearMessages()
        ImageListIcons.Images.Clear()
        ImageListIcons.Images.Add("error", My.Resources.error_error)
        ImageListIcons.Images.Add("warning", My.Resources.error_warning)

        lstErrors.HeaderStyle = ColumnHeaderStyle.None

        lstErrors.Items.Clear()
        lstErrors.Columns.Clear()
        lstErrors.Columns.Add("")
        lstErrors.Columns(0).Width = 1000

    End Sub
    ''' <summary>
    ''' Maps a severity to an icon key: Fatal gets "error", while Ignored and Warning share
    ''' "warning". A value that matches none of these cases adds no row.
    ''' </summary>
    Private Sub AddMessage(ByVal Message As String, ByVal ErrType As ErrorType)
        Select Case ErrType
            Case ErrorType.Fatal : lstErrors.Items.Add(Message, "error")
            Case ErrorType.Ignored : lstErrors.Items.Add(Message, "warning")
            Case ErrorType.Warning : lstErrors.Items.Add(Message, "warning")
        End Select
    End Sub

    ''' <summary>
    ''' Check runs only here, so the list reflects the model as it stood when the form loaded.
    ''' </summary>
    Private Sub frmErrorList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Check()
    End Sub
End Class
