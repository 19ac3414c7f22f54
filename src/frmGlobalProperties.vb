''' <summary>
''' Analysis settings of the project's model: the analysis type and the global settings the solvers
''' read. Only the settings the chosen type uses (ValidityGlobal REQD or USEFUL) are enabled. OK
''' writes every field back; Cancel changes nothing.
''' </summary>
Friend Class frmGlobalProperties

    ' The analysis types in the order of cboAnalysisType's items.
    Private AnalysisTypes As New List(Of ModelDataBase.AnalysisTypeType)

    ''' <summary>
    ''' Fills every control from Project.MDLmodel, then sets which ones are enabled. AnalysisTypes
    ''' and the combo items are both cleared first, so calling this again rebuilds the two lists
    ''' instead of appending to them.
    ''' </summary>
    Public Sub loadvalues()
        Dim model As ModelData = Project.MDLmodel

        AnalysisTypes.Clear()
        cboAnalysisType.Items.Clear()
        ' Types without a display name can no longer be solved and are not offered.
        For t As ModelDataBase.AnalysisTypeType = ModelDataBase.AnalysisTypeType.Static2D To ModelDataBase.AnalysisTypeType.MaxCode
            If ModelData.AnalysisTypeName(t) <> "(invalid)" Then
                ' The type and its display name are added in the same step. That keeps index i of
                ' AnalysisTypes matching item i of cboAnalysisType, which EnableForAnalysisType
                ' and cmdOK_Click rely on.
                AnalysisTypes.Add(t)
                cboAnalysisType.Items.Add(ModelData.AnalysisTypeName(t))
            End If
        Next
        ' IndexOf gives -1 when the model's type was skipped as "(invalid)". The combo then has no
        ' selection, so enabling is skipped and OK keeps the model's type.
        cboAnalysisType.SelectedIndex = AnalysisTypes.IndexOf(model.AnalysisType)

        txtNumberOfModes.Text = CStr(model.NumberOfModes)
        ' The combo index is used directly as the eigen solver value, and cmdOK_Click casts it
        ' back. The combo items must therefore stay in the same order as the solver values.
        cboEigenSolver.SelectedIndex = model.EigenMatrixSolver
        txtShiftPoint.Text = CStr(model.EigenShiftPoint)
        txtNumberOfTimeSteps.Text = CStr(model.NumberOfTimeSteps)
        txtTimeStepSize.Text = CStr(model.TimeStepSize)
        txtOutputTimeSteps.Text = CStr(model.Out_NumberOfTimeSteps)
        chkCentralDifference.Checked = model.CentralDifference
        ' Only the first modal damping ratio is shown and edited.
        txtDampingRatio.Text = CStr(model.ModalDampingRatio(0))
        txtTolerance.Text = CStr(model.GPF_TOL)
        txtRelaxation.Text = CStr(model.GPF_RELAX)
        txtPermittivity.Text = CStr(model.PermittivityOfFreeSpace)
        txtPermeability.Text = CStr(model.PermeabilityOfFreeSpace)
        txtStefanBoltzmann.Text = CStr(model.StefanBoltzmann)
        txtSolutionFile.Text = model.Out_solutionfile
        txtStiffnessFile.Text = model.Out_stiffnessfile
        chkStiffnessDense.Checked = model.Out_SquareMatrixStiffness
        txtMassFile.Text = model.Out_massfile
        chkMassDense.Checked = model.Out_SquareMatrixMass
        txtLoadVectorFile.Text = model.Out_loadvectorfile
        txtDOFFile.Text = model.Out_DOFreorderfile
        EnableForAnalysisType()
    End Sub

    Private Sub EnableForAnalysisType()
        ' With no selection there is no analysis type to test, so every control keeps its current
        ' Enabled state.
        If cboAnalysisType.SelectedIndex < 0 Then Exit Sub
        Dim t As ModelDataBase.AnalysisTypeType = AnalysisTypes(cboAnalysisType.SelectedIndex)
        txtNumberOfModes.Enabled = IsUsed(PropID.NumberOfModes, t)
        cboEigenSolver.Enabled = IsUsed(PropID.EigenMatrixSolver, t)
        txtShiftPoint.Enabled = IsUsed(PropID.EigenShiftPoint, t)
        txtNumberOfTimeSteps.Enabled = IsUsed(PropID.NumberOfTimeSteps, t)
        txtTimeStepSize.Enabled = IsUsed(PropID.TimeStep, t)
        ' The output step count has no setting of its own here. It follows NumberOfTimeSteps, so
        ' both boxes turn on and off together.
        txtOutputTimeSteps.Enabled = IsUsed(PropID.NumberOfTimeSteps, t)
        chkCentralDifference.Enabled = IsUsed(PropID.DRSolver, t)
        ' Only the modal response solver reads damping ratios.
        txtDampingRatio.Enabled = t = ModelDataBase.AnalysisTypeType.Modal2D Or t = ModelDataBase.AnalysisTypeType.ModalBeam2D _
            Or t = ModelDataBase.AnalysisTypeType.Modal3D3 Or t = ModelDataBase.AnalysisTypeType.Modal3D6
        txtTolerance.Enabled = IsUsed(PropID.GPF_TOL, t)
        txtRelaxation.Enabled = IsUsed(PropID.GPF_RELAX, t)
        txtPermittivity.Enabled = IsUsed(PropID.PermitivityOfFreeSpace, t)
        txtPermeability.Enabled = IsUsed(PropID.PermeabilityOfFreeSpace, t)
        txtStefanBoltzmann.Enabled = IsUsed(PropID.StefanBoltzmann, t)
        txtSolutionFile.Enabled = IsUsed(PropID.Out_outfile, t)
        txtStiffnessFile.Enabled = IsUsed(PropID.Out_stiffnessfile, t)
        txtMassFile.Enabled = IsUsed(PropID.Out_massfile, t)
        ' Both dense-matrix check boxes follow the one Out_SquareMatrixOutput setting.
        chkStiffnessDense.Enabled = IsUsed(PropID.Out_SquareMatrixOutput, t)
        chkMassDense.Enabled = IsUsed(PropID.Out_SquareMatrixOutput, t)
        txtLoadVectorFile.Enabled = IsUsed(PropID.Out_loadvectorfile, t)
        txtDOFFile.Enabled = IsUsed(PropID.Out_DOFreorderfile, t)
    End Sub

    ''' <summary>
    ''' A setting counts as used only when its level is REQD or USEFUL; IGNORED and NOTALLOWED both
    ''' disable it. For example, a setting stored as SimType.Yes (USEFUL) is enabled, while one
    ''' stored as No (IGNORED) is disabled.
    ''' </summary>
    Private Function IsUsed(ByVal setting As PropID, ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        Dim v As VALID = Project.MDLmodel.ValidityGlobal(setting, analysisType)
        Return v = VALID.REQD Or v = VALID.USEFUL
    End Function

    Private Sub cboAnalysisType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboAnalysisType.SelectedIndexChanged
        ' Also runs when loadvalues sets SelectedIndex and the index changes, so the enabled
        ' controls follow each new selection.
        EnableForAnalysisType()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim model As ModelData = Project.MDLmodel

        ' With no selection, the model's analysis type is left unchanged.
        If cboAnalysisType.SelectedIndex >= 0 Then model.AnalysisType = AnalysisTypes(cboAnalysisType.SelectedIndex)
        ' Every field is written back from its text, whether or not its control is enabled. A
        ' disabled field therefore returns the value loadvalues put into it.
        model.NumberOfModes = valint(txtNumberOfModes.Text)
        model.EigenMatrixSolver = CType(cboEigenSolver.SelectedIndex, EigenMatrixSolverType)
        model.EigenShiftPoint = valdbl(txtShiftPoint.Text)
        model.NumberOfTimeSteps = valint(txtNumberOfTimeSteps.Text)
        model.TimeStepSize = valdbl(txtTimeStepSize.Text)
        model.Out_NumberOfTimeSteps = valint(txtOutputTimeSteps.Text)
        model.CentralDifference = chkCentralDifference.Checked
        ' Written only when changed, so a file without damping ratios gets none.
        If valdbl(txtDampingRatio.Text) <> model.ModalDampingRatio(0) Then model.ModalDampingRatio(0) = valdbl(txtDampingRatio.Text)
        model.GPF_TOL = valdbl(txtTolerance.Text)
        model.GPF_RELAX = valdbl(txtRelaxation.Text)
        model.PermittivityOfFreeSpace = valdbl(txtPermittivity.Text)
        model.PermeabilityOfFreeSpace = valdbl(txtPermeability.Text)
        model.StefanBoltzmann = valdbl(txtStefanBoltzmann.Text)
        ' File names are trimmed of leading and trailing spaces before they are stored.
        model.Out_solutionfile = txtSolutionFile.Text.Trim
        model.Out_stiffnessfile = txtStiffnessFile.Text.Trim
        model.Out_SquareMatrixStiffness = chkStiffnessDense.Checked
        model.Out_massfile = txtMassFile.Text.Trim
        model.Out_SquareMatrixMass = chkMassDense.Checked
        model.Out_loadvectorfile = txtLoadVectorFile.Text.Trim
        model.Out_DOFreorderfile = txtDOFFile.Text.Trim
        ' The model is marked as modified on every OK, even if no value differed from what was
        ' loaded.
        model.SetModified()
    End Sub
End Class
