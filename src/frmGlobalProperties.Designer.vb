<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGlobalProperties
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblAnalysisType = New System.Windows.Forms.Label
        Me.cboAnalysisType = New System.Windows.Forms.ComboBox
        Me.lblNumberOfModes = New System.Windows.Forms.Label
        Me.txtNumberOfModes = New System.Windows.Forms.TextBox
        Me.lblEigenSolver = New System.Windows.Forms.Label
        Me.cboEigenSolver = New System.Windows.Forms.ComboBox
        Me.lblShiftPoint = New System.Windows.Forms.Label
        Me.txtShiftPoint = New System.Windows.Forms.TextBox
        Me.lblNumberOfTimeSteps = New System.Windows.Forms.Label
        Me.txtNumberOfTimeSteps = New System.Windows.Forms.TextBox
        Me.lblTimeStepSize = New System.Windows.Forms.Label
        Me.txtTimeStepSize = New System.Windows.Forms.TextBox
        Me.lblOutputTimeSteps = New System.Windows.Forms.Label
        Me.txtOutputTimeSteps = New System.Windows.Forms.TextBox
        Me.chkCentralDifference = New System.Windows.Forms.CheckBox
        Me.lblDampingRatio = New System.Windows.Forms.Label
        Me.txtDampingRatio = New System.Windows.Forms.TextBox
        Me.lblTolerance = New System.Windows.Forms.Label
        Me.txtTolerance = New System.Windows.Forms.TextBox
        Me.lblRelaxation = New System.Windows.Forms.Label
        Me.txtRelaxation = New System.Windows.Forms.TextBox
        Me.lblPermittivity = New System.Windows.Forms.Label
        Me.txtPermittivity = New System.Windows.Forms.TextBox
        Me.lblPermeability = New System.Windows.Forms.Label
        Me.txtPermeability = New System.Windows.Forms.TextBox
        Me.lblStefanBoltzmann = New System.Windows.Forms.Label
        Me.txtStefanBoltzmann = New System.Windows.Forms.TextBox
        Me.lblSolutionFile = New System.Windows.Forms.Label
        Me.txtSolutionFile = New System.Windows.Forms.TextBox
        Me.lblStiffnessFile = New System.Windows.Forms.Label
        Me.txtStiffnessFile = New System.Windows.Forms.TextBox
        Me.chkStiffnessDense = New System.Windows.Forms.CheckBox
        Me.lblMassFile = New System.Windows.Forms.Label
        Me.txtMassFile = New System.Windows.Forms.TextBox
        Me.chkMassDense = New System.Windows.Forms.CheckBox
        Me.lblLoadVectorFile = New System.Windows.Forms.Label
        Me.txtLoadVectorFile = New System.Windows.Forms.TextBox
        Me.lblDOFFile = New System.Windows.Forms.Label
        Me.txtDOFFile = New System.Windows.Forms.TextBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblAnalysisType
        '
        Me.lblAnalysisType.AutoSize = True
        Me.lblAnalysisType.Location = New System.Drawing.Point(12, 15)
        Me.lblAnalysisType.Name = "lblAnalysisType"
        Me.lblAnalysisType.TabIndex = 100
        Me.lblAnalysisType.Text = "Analysis type"
        '
        'cboAnalysisType
        '
        Me.cboAnalysisType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAnalysisType.FormattingEnabled = True
        Me.cboAnalysisType.Location = New System.Drawing.Point(220, 12)
        Me.cboAnalysisType.Name = "cboAnalysisType"
        Me.cboAnalysisType.Size = New System.Drawing.Size(296, 23)
        Me.cboAnalysisType.TabIndex = 0
        '
        'lblNumberOfModes
        '
        Me.lblNumberOfModes.AutoSize = True
        Me.lblNumberOfModes.Location = New System.Drawing.Point(12, 42)
        Me.lblNumberOfModes.Name = "lblNumberOfModes"
        Me.lblNumberOfModes.TabIndex = 101
        Me.lblNumberOfModes.Text = "Number of modes"
        '
        'txtNumberOfModes
        '
        Me.txtNumberOfModes.Location = New System.Drawing.Point(220, 39)
        Me.txtNumberOfModes.Name = "txtNumberOfModes"
        Me.txtNumberOfModes.Size = New System.Drawing.Size(120, 21)
        Me.txtNumberOfModes.TabIndex = 1
        '
        'lblEigenSolver
        '
        Me.lblEigenSolver.AutoSize = True
        Me.lblEigenSolver.Location = New System.Drawing.Point(12, 69)
        Me.lblEigenSolver.Name = "lblEigenSolver"
        Me.lblEigenSolver.TabIndex = 102
        Me.lblEigenSolver.Text = "Eigenvalue matrix solver"
        '
        'cboEigenSolver
        '
        Me.cboEigenSolver.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEigenSolver.FormattingEnabled = True
        Me.cboEigenSolver.Items.AddRange(New Object() {"Automatic", "Direct", "Iterative"})
        Me.cboEigenSolver.Location = New System.Drawing.Point(220, 66)
        Me.cboEigenSolver.Name = "cboEigenSolver"
        Me.cboEigenSolver.Size = New System.Drawing.Size(120, 23)
        Me.cboEigenSolver.TabIndex = 2
        '
        'lblShiftPoint
        '
        Me.lblShiftPoint.AutoSize = True
        Me.lblShiftPoint.Location = New System.Drawing.Point(12, 96)
        Me.lblShiftPoint.Name = "lblShiftPoint"
        Me.lblShiftPoint.TabIndex = 103
        Me.lblShiftPoint.Text = "Eigenvalue shift point"
        '
        'txtShiftPoint
        '
        Me.txtShiftPoint.Location = New System.Drawing.Point(220, 93)
        Me.txtShiftPoint.Name = "txtShiftPoint"
        Me.txtShiftPoint.Size = New System.Drawing.Size(120, 21)
        Me.txtShiftPoint.TabIndex = 3
        '
        'lblNumberOfTimeSteps
        '
        Me.lblNumberOfTimeSteps.AutoSize = True
        Me.lblNumberOfTimeSteps.Location = New System.Drawing.Point(12, 123)
        Me.lblNumberOfTimeSteps.Name = "lblNumberOfTimeSteps"
        Me.lblNumberOfTimeSteps.TabIndex = 104
        Me.lblNumberOfTimeSteps.Text = "Number of time steps"
        '
        'txtNumberOfTimeSteps
        '
        Me.txtNumberOfTimeSteps.Location = New System.Drawing.Point(220, 120)
        Me.txtNumberOfTimeSteps.Name = "txtNumberOfTimeSteps"
        Me.txtNumberOfTimeSteps.Size = New System.Drawing.Size(120, 21)
        Me.txtNumberOfTimeSteps.TabIndex = 4
        '
        'lblTimeStepSize
        '
        Me.lblTimeStepSize.AutoSize = True
        Me.lblTimeStepSize.Location = New System.Drawing.Point(12, 150)
        Me.lblTimeStepSize.Name = "lblTimeStepSize"
        Me.lblTimeStepSize.TabIndex = 105
        Me.lblTimeStepSize.Text = "Time step size"
        '
        'txtTimeStepSize
        '
        Me.txtTimeStepSize.Location = New System.Drawing.Point(220, 147)
        Me.txtTimeStepSize.Name = "txtTimeStepSize"
        Me.txtTimeStepSize.Size = New System.Drawing.Size(120, 21)
        Me.txtTimeStepSize.TabIndex = 5
        '
        'lblOutputTimeSteps
        '
        Me.lblOutputTimeSteps.AutoSize = True
        Me.lblOutputTimeSteps.Location = New System.Drawing.Point(12, 177)
        Me.lblOutputTimeSteps.Name = "lblOutputTimeSteps"
        Me.lblOutputTimeSteps.TabIndex = 106
        Me.lblOutputTimeSteps.Text = "Number of time steps to output"
        '
        'txtOutputTimeSteps
        '
        Me.txtOutputTimeSteps.Location = New System.Drawing.Point(220, 174)
        Me.txtOutputTimeSteps.Name = "txtOutputTimeSteps"
        Me.txtOutputTimeSteps.Size = New System.Drawing.Size(120, 21)
        Me.txtOutputTimeSteps.TabIndex = 6
        '
        'chkCentralDifference
        '
        Me.chkCentralDifference.AutoSize = True
        Me.chkCentralDifference.Text = "Central difference time integration"
        Me.chkCentralDifference.UseVisualStyleBackColor = True
        Me.chkCentralDifference.Location = New System.Drawing.Point(12, 201)
        Me.chkCentralDifference.Name = "chkCentralDifference"
        Me.chkCentralDifference.TabIndex = 7
        '
        'lblDampingRatio
        '
        Me.lblDampingRatio.AutoSize = True
        Me.lblDampingRatio.Location = New System.Drawing.Point(12, 231)
        Me.lblDampingRatio.Name = "lblDampingRatio"
        Me.lblDampingRatio.TabIndex = 108
        Me.lblDampingRatio.Text = "Modal damping ratio"
        '
        'txtDampingRatio
        '
        Me.txtDampingRatio.Location = New System.Drawing.Point(220, 228)
        Me.txtDampingRatio.Name = "txtDampingRatio"
        Me.txtDampingRatio.Size = New System.Drawing.Size(120, 21)
        Me.txtDampingRatio.TabIndex = 8
        '
        'lblTolerance
        '
        Me.lblTolerance.AutoSize = True
        Me.lblTolerance.Location = New System.Drawing.Point(12, 258)
        Me.lblTolerance.Name = "lblTolerance"
        Me.lblTolerance.TabIndex = 109
        Me.lblTolerance.Text = "Convergence tolerance"
        '
        'txtTolerance
        '
        Me.txtTolerance.Location = New System.Drawing.Point(220, 255)
        Me.txtTolerance.Name = "txtTolerance"
        Me.txtTolerance.Size = New System.Drawing.Size(120, 21)
        Me.txtTolerance.TabIndex = 9
        '
        'lblRelaxation
        '
        Me.lblRelaxation.AutoSize = True
        Me.lblRelaxation.Location = New System.Drawing.Point(12, 285)
        Me.lblRelaxation.Name = "lblRelaxation"
        Me.lblRelaxation.TabIndex = 110
        Me.lblRelaxation.Text = "Relaxation factor"
        '
        'txtRelaxation
        '
        Me.txtRelaxation.Location = New System.Drawing.Point(220, 282)
        Me.txtRelaxation.Name = "txtRelaxation"
        Me.txtRelaxation.Size = New System.Drawing.Size(120, 21)
        Me.txtRelaxation.TabIndex = 10
        '
        'lblPermittivity
        '
        Me.lblPermittivity.AutoSize = True
        Me.lblPermittivity.Location = New System.Drawing.Point(12, 312)
        Me.lblPermittivity.Name = "lblPermittivity"
        Me.lblPermittivity.TabIndex = 111
        Me.lblPermittivity.Text = "Permittivity of free space"
        '
        'txtPermittivity
        '
        Me.txtPermittivity.Location = New System.Drawing.Point(220, 309)
        Me.txtPermittivity.Name = "txtPermittivity"
        Me.txtPermittivity.Size = New System.Drawing.Size(120, 21)
        Me.txtPermittivity.TabIndex = 11
        '
        'lblPermeability
        '
        Me.lblPermeability.AutoSize = True
        Me.lblPermeability.Location = New System.Drawing.Point(12, 339)
        Me.lblPermeability.Name = "lblPermeability"
        Me.lblPermeability.TabIndex = 112
        Me.lblPermeability.Text = "Permeability of free space"
        '
        'txtPermeability
        '
        Me.txtPermeability.Location = New System.Drawing.Point(220, 336)
        Me.txtPermeability.Name = "txtPermeability"
        Me.txtPermeability.Size = New System.Drawing.Size(120, 21)
        Me.txtPermeability.TabIndex = 12
        '
        'lblStefanBoltzmann
        '
        Me.lblStefanBoltzmann.AutoSize = True
        Me.lblStefanBoltzmann.Location = New System.Drawing.Point(12, 366)
        Me.lblStefanBoltzmann.Name = "lblStefanBoltzmann"
        Me.lblStefanBoltzmann.TabIndex = 113
        Me.lblStefanBoltzmann.Text = "Stefan-Boltzmann constant"
        '
        'txtStefanBoltzmann
        '
        Me.txtStefanBoltzmann.Location = New System.Drawing.Point(220, 363)
        Me.txtStefanBoltzmann.Name = "txtStefanBoltzmann"
        Me.txtStefanBoltzmann.Size = New System.Drawing.Size(120, 21)
        Me.txtStefanBoltzmann.TabIndex = 13
        '
        'lblSolutionFile
        '
        Me.lblSolutionFile.AutoSize = True
        Me.lblSolutionFile.Location = New System.Drawing.Point(12, 393)
        Me.lblSolutionFile.Name = "lblSolutionFile"
        Me.lblSolutionFile.TabIndex = 114
        Me.lblSolutionFile.Text = "Solution file"
        '
        'txtSolutionFile
        '
        Me.txtSolutionFile.Location = New System.Drawing.Point(220, 390)
        Me.txtSolutionFile.Name = "txtSolutionFile"
        Me.txtSolutionFile.Size = New System.Drawing.Size(230, 21)
        Me.txtSolutionFile.TabIndex = 14
        '
        'lblStiffnessFile
        '
        Me.lblStiffnessFile.AutoSize = True
        Me.lblStiffnessFile.Location = New System.Drawing.Point(12, 420)
        Me.lblStiffnessFile.Name = "lblStiffnessFile"
        Me.lblStiffnessFile.TabIndex = 115
        Me.lblStiffnessFile.Text = "Stiffness matrix file"
        '
        'txtStiffnessFile
        '
        Me.txtStiffnessFile.Location = New System.Drawing.Point(220, 417)
        Me.txtStiffnessFile.Name = "txtStiffnessFile"
        Me.txtStiffnessFile.Size = New System.Drawing.Size(230, 21)
        Me.txtStiffnessFile.TabIndex = 15
        '
        'chkStiffnessDense
        '
        Me.chkStiffnessDense.AutoSize = True
        Me.chkStiffnessDense.Location = New System.Drawing.Point(462, 418)
        Me.chkStiffnessDense.Name = "chkStiffnessDense"
        Me.chkStiffnessDense.TabIndex = 16
        Me.chkStiffnessDense.Text = "Dense"
        Me.chkStiffnessDense.UseVisualStyleBackColor = True
        '
        'lblMassFile
        '
        Me.lblMassFile.AutoSize = True
        Me.lblMassFile.Location = New System.Drawing.Point(12, 447)
        Me.lblMassFile.Name = "lblMassFile"
        Me.lblMassFile.TabIndex = 116
        Me.lblMassFile.Text = "Mass matrix file"
        '
        'txtMassFile
        '
        Me.txtMassFile.Location = New System.Drawing.Point(220, 444)
        Me.txtMassFile.Name = "txtMassFile"
        Me.txtMassFile.Size = New System.Drawing.Size(230, 21)
        Me.txtMassFile.TabIndex = 17
        '
        'chkMassDense
        '
        Me.chkMassDense.AutoSize = True
        Me.chkMassDense.Location = New System.Drawing.Point(462, 445)
        Me.chkMassDense.Name = "chkMassDense"
        Me.chkMassDense.TabIndex = 18
        Me.chkMassDense.Text = "Dense"
        Me.chkMassDense.UseVisualStyleBackColor = True
        '
        'lblLoadVectorFile
        '
        Me.lblLoadVectorFile.AutoSize = True
        Me.lblLoadVectorFile.Location = New System.Drawing.Point(12, 474)
        Me.lblLoadVectorFile.Name = "lblLoadVectorFile"
        Me.lblLoadVectorFile.TabIndex = 117
        Me.lblLoadVectorFile.Text = "Load vector file"
        '
        'txtLoadVectorFile
        '
        Me.txtLoadVectorFile.Location = New System.Drawing.Point(220, 471)
        Me.txtLoadVectorFile.Name = "txtLoadVectorFile"
        Me.txtLoadVectorFile.Size = New System.Drawing.Size(230, 21)
        Me.txtLoadVectorFile.TabIndex = 19
        '
        'lblDOFFile
        '
        Me.lblDOFFile.AutoSize = True
        Me.lblDOFFile.Location = New System.Drawing.Point(12, 501)
        Me.lblDOFFile.Name = "lblDOFFile"
        Me.lblDOFFile.TabIndex = 118
        Me.lblDOFFile.Text = "DOF numbering file"
        '
        'txtDOFFile
        '
        Me.txtDOFFile.Location = New System.Drawing.Point(220, 498)
        Me.txtDOFFile.Name = "txtDOFFile"
        Me.txtDOFFile.Size = New System.Drawing.Size(230, 21)
        Me.txtDOFFile.TabIndex = 20
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(364, 535)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 21
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(443, 535)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 22
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmGlobalProperties
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(528, 572)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.txtDOFFile)
        Me.Controls.Add(Me.lblDOFFile)
        Me.Controls.Add(Me.txtLoadVectorFile)
        Me.Controls.Add(Me.lblLoadVectorFile)
        Me.Controls.Add(Me.chkMassDense)
        Me.Controls.Add(Me.txtMassFile)
        Me.Controls.Add(Me.lblMassFile)
        Me.Controls.Add(Me.chkStiffnessDense)
        Me.Controls.Add(Me.txtStiffnessFile)
        Me.Controls.Add(Me.lblStiffnessFile)
        Me.Controls.Add(Me.txtSolutionFile)
        Me.Controls.Add(Me.lblSolutionFile)
        Me.Controls.Add(Me.txtStefanBoltzmann)
        Me.Controls.Add(Me.lblStefanBoltzmann)
        Me.Controls.Add(Me.txtPermeability)
        Me.Controls.Add(Me.lblPermeability)
        Me.Controls.Add(Me.txtPermittivity)
        Me.Controls.Add(Me.lblPermittivity)
        Me.Controls.Add(Me.txtRelaxation)
        Me.Controls.Add(Me.lblRelaxation)
        Me.Controls.Add(Me.txtTolerance)
        Me.Controls.Add(Me.lblTolerance)
        Me.Controls.Add(Me.txtDampingRatio)
        Me.Controls.Add(Me.lblDampingRatio)
        Me.Controls.Add(Me.chkCentralDifference)
        Me.Controls.Add(Me.txtOutputTimeSteps)
        Me.Controls.Add(Me.lblOutputTimeSteps)
        Me.Controls.Add(Me.txtTimeStepSize)
        Me.Controls.Add(Me.lblTimeStepSize)
        Me.Controls.Add(Me.txtNumberOfTimeSteps)
        Me.Controls.Add(Me.lblNumberOfTimeSteps)
        Me.Controls.Add(Me.txtShiftPoint)
        Me.Controls.Add(Me.lblShiftPoint)
        Me.Controls.Add(Me.cboEigenSolver)
        Me.Controls.Add(Me.lblEigenSolver)
        Me.Controls.Add(Me.txtNumberOfModes)
        Me.Controls.Add(Me.lblNumberOfModes)
        Me.Controls.Add(Me.cboAnalysisType)
        Me.Controls.Add(Me.lblAnalysisType)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGlobalProperties"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Analysis Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblAnalysisType As System.Windows.Forms.Label
    Friend WithEvents cboAnalysisType As System.Windows.Forms.ComboBox
    Friend WithEvents lblNumberOfModes As System.Windows.Forms.Label
    Friend WithEvents txtNumberOfModes As System.Windows.Forms.TextBox
    Friend WithEvents lblEigenSolver As System.Windows.Forms.Label
    Friend WithEvents cboEigenSolver As System.Windows.Forms.ComboBox
    Friend WithEvents lblShiftPoint As System.Windows.Forms.Label
    Friend WithEvents txtShiftPoint As System.Windows.Forms.TextBox
    Friend WithEvents lblNumberOfTimeSteps As System.Windows.Forms.Label
    Friend WithEvents txtNumberOfTimeSteps As System.Windows.Forms.TextBox
    Friend WithEvents lblTimeStepSize As System.Windows.Forms.Label
    Friend WithEvents txtTimeStepSize As System.Windows.Forms.TextBox
    Friend WithEvents lblOutputTimeSteps As System.Windows.Forms.Label
    Friend WithEvents txtOutputTimeSteps As System.Windows.Forms.TextBox
    Friend WithEvents chkCentralDifference As System.Windows.Forms.CheckBox
    Friend WithEvents lblDampingRatio As System.Windows.Forms.Label
    Friend WithEvents txtDampingRatio As System.Windows.Forms.TextBox
    Friend WithEvents lblTolerance As System.Windows.Forms.Label
    Friend WithEvents txtTolerance As System.Windows.Forms.TextBox
    Friend WithEvents lblRelaxation As System.Windows.Forms.Label
    Friend WithEvents txtRelaxation As System.Windows.Forms.TextBox
    Friend WithEvents lblPermittivity As System.Windows.Forms.Label
    Friend WithEvents txtPermittivity As System.Windows.Forms.TextBox
    Friend WithEvents lblPermeability As System.Windows.Forms.Label
    Friend WithEvents txtPermeability As System.Windows.Forms.TextBox
    Friend WithEvents lblStefanBoltzmann As System.Windows.Forms.Label
    Friend WithEvents txtStefanBoltzmann As System.Windows.Forms.TextBox
    Friend WithEvents lblSolutionFile As System.Windows.Forms.Label
    Friend WithEvents txtSolutionFile As System.Windows.Forms.TextBox
    Friend WithEvents lblStiffnessFile As System.Windows.Forms.Label
    Friend WithEvents txtStiffnessFile As System.Windows.Forms.TextBox
    Friend WithEvents chkStiffnessDense As System.Windows.Forms.CheckBox
    Friend WithEvents lblMassFile As System.Windows.Forms.Label
    Friend WithEvents txtMassFile As System.Windows.Forms.TextBox
    Friend WithEvents chkMassDense As System.Windows.Forms.CheckBox
    Friend WithEvents lblLoadVectorFile As System.Windows.Forms.Label
    Friend WithEvents txtLoadVectorFile As System.Windows.Forms.TextBox
    Friend WithEvents lblDOFFile As System.Windows.Forms.Label
    Friend WithEvents txtDOFFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
