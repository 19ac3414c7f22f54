Partial Class frmMaterial
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Tab1 = New System.Windows.Forms.TabControl
        Me.TabPageGeometric = New System.Windows.Forms.TabPage
        Me.grpPlate = New System.Windows.Forms.GroupBox
        Me.chkPlainStrain = New System.Windows.Forms.CheckBox
        Me.txtThickness = New System.Windows.Forms.TextBox
        Me.lblThickness = New System.Windows.Forms.Label
        Me.rdoGeoNone = New System.Windows.Forms.RadioButton
        Me.rdoTaperedGeneralSection = New System.Windows.Forms.RadioButton
        Me.rdoUniformGeneralSection = New System.Windows.Forms.RadioButton
        Me.rdoUniformCircularTube = New System.Windows.Forms.RadioButton
        Me.rdoCircularBar = New System.Windows.Forms.RadioButton
        Me.rdoRectTube = New System.Windows.Forms.RadioButton
        Me.rdoRectBar = New System.Windows.Forms.RadioButton
        Me.rdoI = New System.Windows.Forms.RadioButton
        Me.rdoL = New System.Windows.Forms.RadioButton
        Me.rdoT = New System.Windows.Forms.RadioButton
        Me.rdoC = New System.Windows.Forms.RadioButton
        Me.rdoPlate = New System.Windows.Forms.RadioButton
        Me.grpT = New System.Windows.Forms.GroupBox
        Me.txtTd = New System.Windows.Forms.TextBox
        Me.txtTc = New System.Windows.Forms.TextBox
        Me.txtTb = New System.Windows.Forms.TextBox
        Me.txtTa = New System.Windows.Forms.TextBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.grpL = New System.Windows.Forms.GroupBox
        Me.txtTheta = New System.Windows.Forms.TextBox
        Me.Label165 = New System.Windows.Forms.Label
        Me.txtLc = New System.Windows.Forms.TextBox
        Me.txtLb = New System.Windows.Forms.TextBox
        Me.txtLa = New System.Windows.Forms.TextBox
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.grpRectTube = New System.Windows.Forms.GroupBox
        Me.txtRectThickness = New System.Windows.Forms.TextBox
        Me.txtRectTubeb = New System.Windows.Forms.TextBox
        Me.txtRectTubea = New System.Windows.Forms.TextBox
        Me.PictureBox5 = New System.Windows.Forms.PictureBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label24 = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.grpC = New System.Windows.Forms.GroupBox
        Me.txtCd = New System.Windows.Forms.TextBox
        Me.lbld = New System.Windows.Forms.Label
        Me.txtCc = New System.Windows.Forms.TextBox
        Me.txtCb = New System.Windows.Forms.TextBox
        Me.txtCa = New System.Windows.Forms.TextBox
        Me.Picture2 = New System.Windows.Forms.PictureBox
        Me.lblc = New System.Windows.Forms.Label
        Me.lblb = New System.Windows.Forms.Label
        Me.lbla = New System.Windows.Forms.Label
        Me.grpUniformCircularTube = New System.Windows.Forms.GroupBox
        Me.txtCircularTubeRi = New System.Windows.Forms.TextBox
        Me.txtCircularTubeRo = New System.Windows.Forms.TextBox
        Me.PictureBox7 = New System.Windows.Forms.PictureBox
        Me.Label34 = New System.Windows.Forms.Label
        Me.Label35 = New System.Windows.Forms.Label
        Me.grpCircularBar = New System.Windows.Forms.GroupBox
        Me.txtCircularBara = New System.Windows.Forms.TextBox
        Me.PictureBox6 = New System.Windows.Forms.PictureBox
        Me.Label30 = New System.Windows.Forms.Label
        Me.grpRectBar = New System.Windows.Forms.GroupBox
        Me.txtRectBarb = New System.Windows.Forms.TextBox
        Me.txtRectBara = New System.Windows.Forms.TextBox
        Me.PictureBox4 = New System.Windows.Forms.PictureBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.grpI = New System.Windows.Forms.GroupBox
        Me.txtId = New System.Windows.Forms.TextBox
        Me.txtIc = New System.Windows.Forms.TextBox
        Me.txtIb = New System.Windows.Forms.TextBox
        Me.txtIa = New System.Windows.Forms.TextBox
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.fraSR = New System.Windows.Forms.GroupBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtz = New System.Windows.Forms.TextBox
        Me.txty = New System.Windows.Forms.TextBox
        Me.lblPz = New System.Windows.Forms.Label
        Me.lblPy = New System.Windows.Forms.Label
        Me.grpUniformGeneralSection = New System.Windows.Forms.GroupBox
        Me.txtPerimeter = New System.Windows.Forms.TextBox
        Me.Label33 = New System.Windows.Forms.Label
        Me.txtArea = New System.Windows.Forms.TextBox
        Me.Label27 = New System.Windows.Forms.Label
        Me.txtTorsionConstant = New System.Windows.Forms.TextBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.txtIzz = New System.Windows.Forms.TextBox
        Me.Label29 = New System.Windows.Forms.Label
        Me.txtIyy = New System.Windows.Forms.TextBox
        Me.Label32 = New System.Windows.Forms.Label
        Me.grpTaperedGeneralSection = New System.Windows.Forms.GroupBox
        Me.txtPerimeter2 = New System.Windows.Forms.TextBox
        Me.Label39 = New System.Windows.Forms.Label
        Me.txtArea2 = New System.Windows.Forms.TextBox
        Me.Label40 = New System.Windows.Forms.Label
        Me.txtPerimeter1 = New System.Windows.Forms.TextBox
        Me.Label41 = New System.Windows.Forms.Label
        Me.txtArea1 = New System.Windows.Forms.TextBox
        Me.Label42 = New System.Windows.Forms.Label
        Me.TabPageMechanical = New System.Windows.Forms.TabPage
        Me.rdoLaminate = New System.Windows.Forms.RadioButton
        Me.rdoSpring = New System.Windows.Forms.RadioButton
        Me.rdoMechNone = New System.Windows.Forms.RadioButton
        Me.rdoAnisotropicSolid = New System.Windows.Forms.RadioButton
        Me.rdoAnisotropicPlate = New System.Windows.Forms.RadioButton
        Me.rdoOrthotropicSolid = New System.Windows.Forms.RadioButton
        Me.rdoIsotropic = New System.Windows.Forms.RadioButton
        Me.grpAnisotropicSolid = New System.Windows.Forms.GroupBox
        Me.txtQ6_3D = New System.Windows.Forms.TextBox
        Me.txtQ5_3D = New System.Windows.Forms.TextBox
        Me.txtQ4_3D = New System.Windows.Forms.TextBox
        Me.txtQ3_3D = New System.Windows.Forms.TextBox
        Me.txtQ2_3D = New System.Windows.Forms.TextBox
        Me.txtQ1_3D = New System.Windows.Forms.TextBox
        Me.Label82 = New System.Windows.Forms.Label
        Me.Label83 = New System.Windows.Forms.Label
        Me.Label84 = New System.Windows.Forms.Label
        Me.Label85 = New System.Windows.Forms.Label
        Me.Label86 = New System.Windows.Forms.Label
        Me.Label87 = New System.Windows.Forms.Label
        Me.Label88 = New System.Windows.Forms.Label
        Me.txtDensityAniso3D = New System.Windows.Forms.TextBox
        Me.Label89 = New System.Windows.Forms.Label
        Me.grpAnisotropicPlate = New System.Windows.Forms.GroupBox
        Me.txtQ3_2D = New System.Windows.Forms.TextBox
        Me.txtQ2_2D = New System.Windows.Forms.TextBox
        Me.txtQ1_2D = New System.Windows.Forms.TextBox
        Me.Label71 = New System.Windows.Forms.Label
        Me.Label81 = New System.Windows.Forms.Label
        Me.Label108 = New System.Windows.Forms.Label
        Me.Label112 = New System.Windows.Forms.Label
        Me.txtDensityAniso2D = New System.Windows.Forms.TextBox
        Me.Label113 = New System.Windows.Forms.Label
        Me.grpOrthotropicSolid = New System.Windows.Forms.GroupBox
        Me.txtDensityOrth3D = New System.Windows.Forms.TextBox
        Me.Label67 = New System.Windows.Forms.Label
        Me.Label54 = New System.Windows.Forms.Label
        Me.txtThermalExpZOrth3D = New System.Windows.Forms.TextBox
        Me.Label59 = New System.Windows.Forms.Label
        Me.txtThermalExpYOrth3D = New System.Windows.Forms.TextBox
        Me.Label60 = New System.Windows.Forms.Label
        Me.txtThermalExpXOrth3D = New System.Windows.Forms.TextBox
        Me.Label61 = New System.Windows.Forms.Label
        Me.Label50 = New System.Windows.Forms.Label
        Me.txtShearModulusZXOrth3D = New System.Windows.Forms.TextBox
        Me.Label51 = New System.Windows.Forms.Label
        Me.txtShearModulusYZOrth3D = New System.Windows.Forms.TextBox
        Me.Label52 = New System.Windows.Forms.Label
        Me.txtShearModulusXYOrth3D = New System.Windows.Forms.TextBox
        Me.Label53 = New System.Windows.Forms.Label
        Me.Label46 = New System.Windows.Forms.Label
        Me.txtYoungsModulusZOrth3D = New System.Windows.Forms.TextBox
        Me.Label47 = New System.Windows.Forms.Label
        Me.txtYoungsModulusYOrth3D = New System.Windows.Forms.TextBox
        Me.Label48 = New System.Windows.Forms.Label
        Me.txtYoungsModulusXOrth3D = New System.Windows.Forms.TextBox
        Me.Label49 = New System.Windows.Forms.Label
        Me.Label58 = New System.Windows.Forms.Label
        Me.txtPoissonRatio3Orth3D = New System.Windows.Forms.TextBox
        Me.Label55 = New System.Windows.Forms.Label
        Me.txtPoissonRatio2Orth3D = New System.Windows.Forms.TextBox
        Me.Label56 = New System.Windows.Forms.Label
        Me.txtPoissonRatio1Orth3D = New System.Windows.Forms.TextBox
        Me.Label57 = New System.Windows.Forms.Label
        Me.grpSpring = New System.Windows.Forms.GroupBox
        Me.Label166 = New System.Windows.Forms.Label
        Me.txtSpringConstant = New System.Windows.Forms.TextBox
        Me.Label168 = New System.Windows.Forms.Label
        Me.txtFreeLength = New System.Windows.Forms.TextBox
        Me.grpMeIsotropic = New System.Windows.Forms.GroupBox
        Me.txtSpeedOfSound = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.TxtThermalExpansion = New System.Windows.Forms.TextBox
        Me.Label45 = New System.Windows.Forms.Label
        Me.txtDensity = New System.Windows.Forms.TextBox
        Me.Label43 = New System.Windows.Forms.Label
        Me.txtPoissonRatio = New System.Windows.Forms.TextBox
        Me.Label38 = New System.Windows.Forms.Label
        Me.txtYoungsModulus = New System.Windows.Forms.TextBox
        Me.Label37 = New System.Windows.Forms.Label
        Me.grpLaminate = New System.Windows.Forms.GroupBox
        Me.txtLaminateLayers = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.TabPageThermal = New System.Windows.Forms.TabPage
        Me.rdoThOrthotropicLocal = New System.Windows.Forms.RadioButton
        Me.rdoThermNone = New System.Windows.Forms.RadioButton
        Me.rdoThTempDep = New System.Windows.Forms.RadioButton
        Me.rdoThIsotropic = New System.Windows.Forms.RadioButton
        Me.grpThTempDep = New System.Windows.Forms.GroupBox
        Me.txtTempDepCp = New System.Windows.Forms.TextBox
        Me.txtTepDepThCond = New System.Windows.Forms.TextBox
        Me.Label154 = New System.Windows.Forms.Label
        Me.Label152 = New System.Windows.Forms.Label
        Me.Label133 = New System.Windows.Forms.Label
        Me.grpThIsotropic = New System.Windows.Forms.GroupBox
        Me.txtSpecificHeatIso = New System.Windows.Forms.TextBox
        Me.Label110 = New System.Windows.Forms.Label
        Me.txtThermalCond = New System.Windows.Forms.TextBox
        Me.Label109 = New System.Windows.Forms.Label
        Me.grpThOrthotropicLocal = New System.Windows.Forms.GroupBox
        Me.txtThermalCondW = New System.Windows.Forms.TextBox
        Me.lblThermalCondW = New System.Windows.Forms.Label
        Me.txtSpecificHeatLocal = New System.Windows.Forms.TextBox
        Me.lblSpecificHeatLocal = New System.Windows.Forms.Label
        Me.txtThermalCondV = New System.Windows.Forms.TextBox
        Me.lblThermalCondV = New System.Windows.Forms.Label
        Me.txtThermalCondU = New System.Windows.Forms.TextBox
        Me.lblThermalCondU = New System.Windows.Forms.Label
        Me.TabPageFluid = New System.Windows.Forms.TabPage
        Me.rdoFlHerschelBulkley = New System.Windows.Forms.RadioButton
        Me.rdoFlNewtonian = New System.Windows.Forms.RadioButton
        Me.rdoFluidNone = New System.Windows.Forms.RadioButton
        Me.grpFlNewtonian = New System.Windows.Forms.GroupBox
        Me.txtViscosity2 = New System.Windows.Forms.TextBox
        Me.Label119 = New System.Windows.Forms.Label
        Me.grpFlHerschelBulkley = New System.Windows.Forms.GroupBox
        Me.txtExponentn2 = New System.Windows.Forms.TextBox
        Me.Label120 = New System.Windows.Forms.Label
        Me.txtConsistence2 = New System.Windows.Forms.TextBox
        Me.Label121 = New System.Windows.Forms.Label
        Me.txtCriticalStress2 = New System.Windows.Forms.TextBox
        Me.Label122 = New System.Windows.Forms.Label
        Me.TabPageEM = New System.Windows.Forms.TabPage
        Me.rdoEMNone = New System.Windows.Forms.RadioButton
        Me.rdoEMExtensive = New System.Windows.Forms.RadioButton
        Me.rdoEMOrthotropic = New System.Windows.Forms.RadioButton
        Me.rdoEMIsotropic = New System.Windows.Forms.RadioButton
        Me.grpEMOrthotropic = New System.Windows.Forms.GroupBox
        Me.txtPermeabilityZ = New System.Windows.Forms.TextBox
        Me.Label180 = New System.Windows.Forms.Label
        Me.txtPermeabilityY = New System.Windows.Forms.TextBox
        Me.Label179 = New System.Windows.Forms.Label
        Me.txtPermeabilityX = New System.Windows.Forms.TextBox
        Me.Label178 = New System.Windows.Forms.Label
        Me.txtConductivityZ = New System.Windows.Forms.TextBox
        Me.Label177 = New System.Windows.Forms.Label
        Me.txtConductivityY = New System.Windows.Forms.TextBox
        Me.Label176 = New System.Windows.Forms.Label
        Me.txtConductivityX = New System.Windows.Forms.TextBox
        Me.Label175 = New System.Windows.Forms.Label
        Me.txtPermittivityZ = New System.Windows.Forms.TextBox
        Me.Label130 = New System.Windows.Forms.Label
        Me.txtPermittivityY = New System.Windows.Forms.TextBox
        Me.Label131 = New System.Windows.Forms.Label
        Me.txtPermittivityX = New System.Windows.Forms.TextBox
        Me.Label132 = New System.Windows.Forms.Label
        Me.grpEMExtensive = New System.Windows.Forms.GroupBox
        Me.txtResistance = New System.Windows.Forms.TextBox
        Me.Label164 = New System.Windows.Forms.Label
        Me.grpEMIsotropic = New System.Windows.Forms.GroupBox
        Me.txtPermeability = New System.Windows.Forms.TextBox
        Me.Label174 = New System.Windows.Forms.Label
        Me.txtConductivity = New System.Windows.Forms.TextBox
        Me.Label36 = New System.Windows.Forms.Label
        Me.txtPermittivity = New System.Windows.Forms.TextBox
        Me.Label134 = New System.Windows.Forms.Label
        Me.TextBox105 = New System.Windows.Forms.TextBox
        Me.Label123 = New System.Windows.Forms.Label
        Me.TextBox106 = New System.Windows.Forms.TextBox
        Me.Label124 = New System.Windows.Forms.Label
        Me.TextBox107 = New System.Windows.Forms.TextBox
        Me.Label125 = New System.Windows.Forms.Label
        Me.TextBox108 = New System.Windows.Forms.TextBox
        Me.Label126 = New System.Windows.Forms.Label
        Me.TextBox109 = New System.Windows.Forms.TextBox
        Me.Label127 = New System.Windows.Forms.Label
        Me.TextBox110 = New System.Windows.Forms.TextBox
        Me.Label128 = New System.Windows.Forms.Label
        Me.cmdClose = New System.Windows.Forms.Button
        Me.Tab1.SuspendLayout()
        Me.TabPageGeometric.SuspendLayout()
        Me.grpPlate.SuspendLayout()
        Me.grpT.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpL.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpRectTube.SuspendLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpC.SuspendLayout()
        CType(Me.Picture2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpUniformCircularTube.SuspendLayout()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpCircularBar.SuspendLayout()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpRectBar.SuspendLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpI.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraSR.SuspendLayout()
        Me.grpUniformGeneralSection.SuspendLayout()
        Me.grpTaperedGeneralSection.SuspendLayout()
        Me.TabPageMechanical.SuspendLayout()
        Me.grpAnisotropicSolid.SuspendLayout()
        Me.grpAnisotropicPlate.SuspendLayout()
        Me.grpOrthotropicSolid.SuspendLayout()
        Me.grpSpring.SuspendLayout()
        Me.grpMeIsotropic.SuspendLayout()
        Me.grpLaminate.SuspendLayout()
        Me.TabPageThermal.SuspendLayout()
        Me.grpThTempDep.SuspendLayout()
        Me.grpThIsotropic.SuspendLayout()
        Me.grpThOrthotropicLocal.SuspendLayout()
        Me.TabPageFluid.SuspendLayout()
        Me.grpFlNewtonian.SuspendLayout()
        Me.grpFlHerschelBulkley.SuspendLayout()
        Me.TabPageEM.SuspendLayout()
        Me.grpEMOrthotropic.SuspendLayout()
        Me.grpEMExtensive.SuspendLayout()
        Me.grpEMIsotropic.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.Controls.Add(Me.TabPageGeometric)
        Me.Tab1.Controls.Add(Me.TabPageMechanical)
        Me.Tab1.Controls.Add(Me.TabPageThermal)
        Me.Tab1.Controls.Add(Me.TabPageFluid)
        Me.Tab1.Controls.Add(Me.TabPageEM)
        Me.Tab1.Location = New System.Drawing.Point(12, 12)
        Me.Tab1.Multiline = True
        Me.Tab1.Name = "Tab1"
        Me.Tab1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Tab1.SelectedIndex = 0
        Me.Tab1.Size = New System.Drawing.Size(617, 366)
        Me.Tab1.TabIndex = 0
        '
        'TabPageGeometric
        '
        Me.TabPageGeometric.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageGeometric.Controls.Add(Me.grpPlate)
        Me.TabPageGeometric.Controls.Add(Me.rdoGeoNone)
        Me.TabPageGeometric.Controls.Add(Me.rdoTaperedGeneralSection)
        Me.TabPageGeometric.Controls.Add(Me.rdoUniformGeneralSection)
        Me.TabPageGeometric.Controls.Add(Me.rdoUniformCircularTube)
        Me.TabPageGeometric.Controls.Add(Me.rdoCircularBar)
        Me.TabPageGeometric.Controls.Add(Me.rdoRectTube)
        Me.TabPageGeometric.Controls.Add(Me.rdoRectBar)
        Me.TabPageGeometric.Controls.Add(Me.rdoI)
        Me.TabPageGeometric.Controls.Add(Me.rdoL)
        Me.TabPageGeometric.Controls.Add(Me.rdoT)
        Me.TabPageGeometric.Controls.Add(Me.rdoC)
        Me.TabPageGeometric.Controls.Add(Me.rdoPlate)
        Me.TabPageGeometric.Controls.Add(Me.grpT)
        Me.TabPageGeometric.Controls.Add(Me.grpL)
        Me.TabPageGeometric.Controls.Add(Me.grpRectTube)
        Me.TabPageGeometric.Controls.Add(Me.grpC)
        Me.TabPageGeometric.Controls.Add(Me.grpUniformCircularTube)
        Me.TabPageGeometric.Controls.Add(Me.grpCircularBar)
        Me.TabPageGeometric.Controls.Add(Me.grpRectBar)
        Me.TabPageGeometric.Controls.Add(Me.grpI)
        Me.TabPageGeometric.Controls.Add(Me.fraSR)
        Me.TabPageGeometric.Controls.Add(Me.grpUniformGeneralSection)
        Me.TabPageGeometric.Controls.Add(Me.grpTaperedGeneralSection)
        Me.TabPageGeometric.Location = New System.Drawing.Point(4, 24)
        Me.TabPageGeometric.Name = "TabPageGeometric"
        Me.TabPageGeometric.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageGeometric.Size = New System.Drawing.Size(609, 338)
        Me.TabPageGeometric.TabIndex = 0
        Me.TabPageGeometric.Text = "Geometric"
        '
        'grpPlate
        '
        Me.grpPlate.Controls.Add(Me.chkPlainStrain)
        Me.grpPlate.Controls.Add(Me.txtThickness)
        Me.grpPlate.Controls.Add(Me.lblThickness)
        Me.grpPlate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpPlate.Location = New System.Drawing.Point(299, 6)
        Me.grpPlate.Name = "grpPlate"
        Me.grpPlate.Size = New System.Drawing.Size(304, 325)
        Me.grpPlate.TabIndex = 13
        Me.grpPlate.TabStop = False
        '
        'chkPlainStrain
        '
        Me.chkPlainStrain.AutoSize = True
        Me.chkPlainStrain.Location = New System.Drawing.Point(209, 41)
        Me.chkPlainStrain.Name = "chkPlainStrain"
        Me.chkPlainStrain.Size = New System.Drawing.Size(92, 19)
        Me.chkPlainStrain.TabIndex = 49
        Me.chkPlainStrain.Text = "Plane strain"
        Me.chkPlainStrain.UseVisualStyleBackColor = True
        '
        'txtThickness
        '
        Me.txtThickness.Location = New System.Drawing.Point(118, 14)
        Me.txtThickness.Name = "txtThickness"
        Me.txtThickness.Size = New System.Drawing.Size(180, 21)
        Me.txtThickness.TabIndex = 48
        '
        'lblThickness
        '
        Me.lblThickness.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblThickness.AutoSize = True
        Me.lblThickness.Location = New System.Drawing.Point(6, 17)
        Me.lblThickness.Name = "lblThickness"
        Me.lblThickness.Size = New System.Drawing.Size(64, 15)
        Me.lblThickness.TabIndex = 203
        Me.lblThickness.Text = "Thickness"
        Me.lblThickness.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'rdoGeoNone
        '
        Me.rdoGeoNone.AutoSize = True
        Me.rdoGeoNone.Location = New System.Drawing.Point(6, 6)
        Me.rdoGeoNone.Name = "rdoGeoNone"
        Me.rdoGeoNone.Size = New System.Drawing.Size(55, 19)
        Me.rdoGeoNone.TabIndex = 1
        Me.rdoGeoNone.TabStop = True
        Me.rdoGeoNone.Text = "None"
        Me.rdoGeoNone.UseVisualStyleBackColor = True
        '
        'rdoTaperedGeneralSection
        '
        Me.rdoTaperedGeneralSection.AutoSize = True
        Me.rdoTaperedGeneralSection.Location = New System.Drawing.Point(6, 281)
        Me.rdoTaperedGeneralSection.Name = "rdoTaperedGeneralSection"
        Me.rdoTaperedGeneralSection.Size = New System.Drawing.Size(158, 19)
        Me.rdoTaperedGeneralSection.TabIndex = 12
        Me.rdoTaperedGeneralSection.TabStop = True
        Me.rdoTaperedGeneralSection.Text = "Tapered general section"
        Me.rdoTaperedGeneralSection.UseVisualStyleBackColor = True
        '
        'rdoUniformGeneralSection
        '
        Me.rdoUniformGeneralSection.AutoSize = True
        Me.rdoUniformGeneralSection.Location = New System.Drawing.Point(6, 256)
        Me.rdoUniformGeneralSection.Name = "rdoUniformGeneralSection"
        Me.rdoUniformGeneralSection.Size = New System.Drawing.Size(112, 19)
        Me.rdoUniformGeneralSection.TabIndex = 11
        Me.rdoUniformGeneralSection.TabStop = True
        Me.rdoUniformGeneralSection.Text = "General section"
        Me.rdoUniformGeneralSection.UseVisualStyleBackColor = True
        '
        'rdoUniformCircularTube
        '
        Me.rdoUniformCircularTube.AutoSize = True
        Me.rdoUniformCircularTube.Location = New System.Drawing.Point(6, 231)
        Me.rdoUniformCircularTube.Name = "rdoUniformCircularTube"
        Me.rdoUniformCircularTube.Size = New System.Drawing.Size(95, 19)
        Me.rdoUniformCircularTube.TabIndex = 10
        Me.rdoUniformCircularTube.TabStop = True
        Me.rdoUniformCircularTube.Text = "Circular tube"
        Me.rdoUniformCircularTube.UseVisualStyleBackColor = True
        '
        'rdoCircularBar
        '
        Me.rdoCircularBar.AutoSize = True
        Me.rdoCircularBar.Location = New System.Drawing.Point(6, 206)
        Me.rdoCircularBar.Name = "rdoCircularBar"
        Me.rdoCircularBar.Size = New System.Drawing.Size(89, 19)
        Me.rdoCircularBar.TabIndex = 9
        Me.rdoCircularBar.TabStop = True
        Me.rdoCircularBar.Text = "Circular bar"
        Me.rdoCircularBar.UseVisualStyleBackColor = True
        '
        'rdoRectTube
        '
        Me.rdoRectTube.AutoSize = True
        Me.rdoRectTube.Location = New System.Drawing.Point(6, 181)
        Me.rdoRectTube.Name = "rdoRectTube"
        Me.rdoRectTube.Size = New System.Drawing.Size(119, 19)
        Me.rdoRectTube.TabIndex = 8
        Me.rdoRectTube.TabStop = True
        Me.rdoRectTube.Text = "Rectangular tube"
        Me.rdoRectTube.UseVisualStyleBackColor = True
        '
        'rdoRectBar
        '
        Me.rdoRectBar.AutoSize = True
        Me.rdoRectBar.Location = New System.Drawing.Point(6, 156)
        Me.rdoRectBar.Name = "rdoRectBar"
        Me.rdoRectBar.Size = New System.Drawing.Size(113, 19)
        Me.rdoRectBar.TabIndex = 7
        Me.rdoRectBar.TabStop = True
        Me.rdoRectBar.Text = "Rectangular bar"
        Me.rdoRectBar.UseVisualStyleBackColor = True
        '
        'rdoI
        '
        Me.rdoI.AutoSize = True
        Me.rdoI.Location = New System.Drawing.Point(6, 131)
        Me.rdoI.Name = "rdoI"
        Me.rdoI.Size = New System.Drawing.Size(71, 19)
        Me.rdoI.TabIndex = 6
        Me.rdoI.TabStop = True
        Me.rdoI.Text = "I section"
        Me.rdoI.UseVisualStyleBackColor = True
        '
        'rdoL
        '
        Me.rdoL.AutoSize = True
        Me.rdoL.Location = New System.Drawing.Point(6, 106)
        Me.rdoL.Name = "rdoL"
        Me.rdoL.Size = New System.Drawing.Size(75, 19)
        Me.rdoL.TabIndex = 5
        Me.rdoL.TabStop = True
        Me.rdoL.Text = "L section"
        Me.rdoL.UseVisualStyleBackColor = True
        '
        'rdoT
        '
        Me.rdoT.AutoSize = True
        Me.rdoT.Location = New System.Drawing.Point(6, 81)
        Me.rdoT.Name = "rdoT"
        Me.rdoT.Size = New System.Drawing.Size(75, 19)
        Me.rdoT.TabIndex = 4
        Me.rdoT.TabStop = True
        Me.rdoT.Text = "T section"
        Me.rdoT.UseVisualStyleBackColor = True
        '
        'rdoC
        '
        Me.rdoC.AutoSize = True
        Me.rdoC.Location = New System.Drawing.Point(6, 56)
        Me.rdoC.Name = "rdoC"
        Me.rdoC.Size = New System.Drawing.Size(77, 19)
        Me.rdoC.TabIndex = 3
        Me.rdoC.TabStop = True
        Me.rdoC.Text = "C section"
        Me.rdoC.UseVisualStyleBackColor = True
        '
        'rdoPlate
        '
        Me.rdoPlate.AutoSize = True
        Me.rdoPlate.Location = New System.Drawing.Point(6, 31)
        Me.rdoPlate.Name = "rdoPlate"
        Me.rdoPlate.Size = New System.Drawing.Size(159, 19)
        Me.rdoPlate.TabIndex = 2
        Me.rdoPlate.TabStop = True
        Me.rdoPlate.Text = "Plate / shell / membrane"
        Me.rdoPlate.UseVisualStyleBackColor = True
        '
        'grpT
        '
        Me.grpT.Controls.Add(Me.txtTd)
        Me.grpT.Controls.Add(Me.txtTc)
        Me.grpT.Controls.Add(Me.txtTb)
        Me.grpT.Controls.Add(Me.txtTa)
        Me.grpT.Controls.Add(Me.PictureBox1)
        Me.grpT.Controls.Add(Me.Label2)
        Me.grpT.Controls.Add(Me.Label3)
        Me.grpT.Controls.Add(Me.Label4)
        Me.grpT.Controls.Add(Me.Label5)
        Me.grpT.Location = New System.Drawing.Point(299, 6)
        Me.grpT.Name = "grpT"
        Me.grpT.Size = New System.Drawing.Size(304, 167)
        Me.grpT.TabIndex = 16
        Me.grpT.TabStop = False
        '
        'txtTd
        '
        Me.txtTd.AcceptsReturn = True
        Me.txtTd.BackColor = System.Drawing.SystemColors.Window
        Me.txtTd.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTd.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTd.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTd.Location = New System.Drawing.Point(182, 87)
        Me.txtTd.MaxLength = 0
        Me.txtTd.Name = "txtTd"
        Me.txtTd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTd.Size = New System.Drawing.Size(113, 21)
        Me.txtTd.TabIndex = 20
        Me.txtTd.Text = "Text4"
        '
        'txtTc
        '
        Me.txtTc.AcceptsReturn = True
        Me.txtTc.BackColor = System.Drawing.SystemColors.Window
        Me.txtTc.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTc.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTc.Location = New System.Drawing.Point(182, 63)
        Me.txtTc.MaxLength = 0
        Me.txtTc.Name = "txtTc"
        Me.txtTc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTc.Size = New System.Drawing.Size(113, 21)
        Me.txtTc.TabIndex = 19
        Me.txtTc.Text = "Text3"
        '
        'txtTb
        '
        Me.txtTb.AcceptsReturn = True
        Me.txtTb.BackColor = System.Drawing.SystemColors.Window
        Me.txtTb.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTb.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTb.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTb.Location = New System.Drawing.Point(182, 39)
        Me.txtTb.MaxLength = 0
        Me.txtTb.Name = "txtTb"
        Me.txtTb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTb.Size = New System.Drawing.Size(113, 21)
        Me.txtTb.TabIndex = 18
        Me.txtTb.Text = "Text2"
        '
        'txtTa
        '
        Me.txtTa.AcceptsReturn = True
        Me.txtTa.BackColor = System.Drawing.SystemColors.Window
        Me.txtTa.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTa.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTa.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTa.Location = New System.Drawing.Point(182, 15)
        Me.txtTa.MaxLength = 0
        Me.txtTa.Name = "txtTa"
        Me.txtTa.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTa.Size = New System.Drawing.Size(113, 21)
        Me.txtTa.TabIndex = 17
        Me.txtTa.Text = "Text1"
        '
        'PictureBox1
        '
        Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox1.Image = My.Resources.Resources.T
        Me.PictureBox1.Location = New System.Drawing.Point(6, 15)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(126, 126)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 183
        Me.PictureBox1.TabStop = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(142, 87)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(33, 22)
        Me.Label2.TabIndex = 176
        Me.Label2.Text = "d"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(142, 63)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(33, 22)
        Me.Label3.TabIndex = 175
        Me.Label3.Text = "c"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(142, 39)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(33, 22)
        Me.Label4.TabIndex = 174
        Me.Label4.Text = "b"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(142, 15)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(33, 22)
        Me.Label5.TabIndex = 173
        Me.Label5.Text = "a"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'grpL
        '
        Me.grpL.Controls.Add(Me.txtTheta)
        Me.grpL.Controls.Add(Me.Label165)
        Me.grpL.Controls.Add(Me.txtLc)
        Me.grpL.Controls.Add(Me.txtLb)
        Me.grpL.Controls.Add(Me.txtLa)
        Me.grpL.Controls.Add(Me.PictureBox2)
        Me.grpL.Controls.Add(Me.Label8)
        Me.grpL.Controls.Add(Me.Label9)
        Me.grpL.Controls.Add(Me.Label10)
        Me.grpL.Location = New System.Drawing.Point(299, 6)
        Me.grpL.Name = "grpL"
        Me.grpL.Size = New System.Drawing.Size(304, 180)
        Me.grpL.TabIndex = 17
        Me.grpL.TabStop = False
        '
        'txtTheta
        '
        Me.txtTheta.AcceptsReturn = True
        Me.txtTheta.BackColor = System.Drawing.SystemColors.Window
        Me.txtTheta.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTheta.Enabled = False
        Me.txtTheta.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTheta.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTheta.Location = New System.Drawing.Point(42, 147)
        Me.txtTheta.MaxLength = 0
        Me.txtTheta.Name = "txtTheta"
        Me.txtTheta.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTheta.Size = New System.Drawing.Size(253, 21)
        Me.txtTheta.TabIndex = 24
        Me.txtTheta.Text = "theta"
        '
        'Label165
        '
        Me.Label165.BackColor = System.Drawing.SystemColors.Control
        Me.Label165.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label165.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label165.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label165.Location = New System.Drawing.Point(3, 150)
        Me.Label165.Name = "Label165"
        Me.Label165.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label165.Size = New System.Drawing.Size(33, 22)
        Me.Label165.TabIndex = 184
        Me.Label165.Text = "θ (°)"
        Me.Label165.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtLc
        '
        Me.txtLc.AcceptsReturn = True
        Me.txtLc.BackColor = System.Drawing.SystemColors.Window
        Me.txtLc.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLc.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLc.Location = New System.Drawing.Point(182, 63)
        Me.txtLc.MaxLength = 0
        Me.txtLc.Name = "txtLc"
        Me.txtLc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLc.Size = New System.Drawing.Size(113, 21)
        Me.txtLc.TabIndex = 23
        Me.txtLc.Text = "Text3"
        '
        'txtLb
        '
        Me.txtLb.AcceptsReturn = True
        Me.txtLb.BackColor = System.Drawing.SystemColors.Window
        Me.txtLb.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLb.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLb.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLb.Location = New System.Drawing.Point(182, 39)
        Me.txtLb.MaxLength = 0
        Me.txtLb.Name = "txtLb"
        Me.txtLb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLb.Size = New System.Drawing.Size(113, 21)
        Me.txtLb.TabIndex = 22
        Me.txtLb.Text = "Text2"
        '
        'txtLa
        '
        Me.txtLa.AcceptsReturn = True
        Me.txtLa.BackColor = System.Drawing.SystemColors.Window
        Me.txtLa.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLa.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLa.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLa.Location = New System.Drawing.Point(182, 15)
        Me.txtLa.MaxLength = 0
        Me.txtLa.Name = "txtLa"
        Me.txtLa.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLa.Size = New System.Drawing.Size(113, 21)
        Me.txtLa.TabIndex = 21
        Me.txtLa.Text = "Text1"
        '
        'PictureBox2
        '
        Me.PictureBox2.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox2.Image = My.Resources.Resources.L
        Me.PictureBox2.Location = New System.Drawing.Point(6, 15)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(126, 126)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 183
        Me.PictureBox2.TabStop = False
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.SystemColors.Control
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(142, 63)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label8.Size = New System.Drawing.Size(33, 22)
        Me.Label8.TabIndex = 175
        Me.Label8.Text = "c"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.SystemColors.Control
        Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label9.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(142, 39)
        Me.Label9.Name = "Label9"
        Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label9.Size = New System.Drawing.Size(33, 22)
        Me.Label9.TabIndex = 174
        Me.Label9.Text = "b"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.SystemColors.Control
        Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label10.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(142, 15)
        Me.Label10.Name = "Label10"
        Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label10.Size = New System.Drawing.Size(33, 22)
        Me.Label10.TabIndex = 173
        Me.Label10.Text = "a"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'grpRectTube
        '
        Me.grpRectTube.Controls.Add(Me.txtRectThickness)
        Me.grpRectTube.Controls.Add(Me.txtRectTubeb)
        Me.grpRectTube.Controls.Add(Me.txtRectTubea)
        Me.grpRectTube.Controls.Add(Me.PictureBox5)
        Me.grpRectTube.Controls.Add(Me.Label23)
        Me.grpRectTube.Controls.Add(Me.Label24)
        Me.grpRectTube.Controls.Add(Me.Label25)
        Me.grpRectTube.Location = New System.Drawing.Point(299, 6)
        Me.grpRectTube.Name = "grpRectTube"
        Me.grpRectTube.Size = New System.Drawing.Size(304, 167)
        Me.grpRectTube.TabIndex = 20
        Me.grpRectTube.TabStop = False
        '
        'txtRectThickness
        '
        Me.txtRectThickness.AcceptsReturn = True
        Me.txtRectThickness.BackColor = System.Drawing.SystemColors.Window
        Me.txtRectThickness.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRectThickness.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRectThickness.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRectThickness.Location = New System.Drawing.Point(182, 63)
        Me.txtRectThickness.MaxLength = 0
        Me.txtRectThickness.Name = "txtRectThickness"
        Me.txtRectThickness.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRectThickness.Size = New System.Drawing.Size(113, 21)
        Me.txtRectThickness.TabIndex = 27
        Me.txtRectThickness.Text = "Text3"
        '
        'txtRectTubeb
        '
        Me.txtRectTubeb.AcceptsReturn = True
        Me.txtRectTubeb.BackColor = System.Drawing.SystemColors.Window
        Me.txtRectTubeb.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRectTubeb.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRectTubeb.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRectTubeb.Location = New System.Drawing.Point(182, 39)
        Me.txtRectTubeb.MaxLength = 0
        Me.txtRectTubeb.Name = "txtRectTubeb"
        Me.txtRectTubeb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRectTubeb.Size = New System.Drawing.Size(113, 21)
        Me.txtRectTubeb.TabIndex = 26
        Me.txtRectTubeb.Text = "Text2"
        '
        'txtRectTubea
        '
        Me.txtRectTubea.AcceptsReturn = True
        Me.txtRectTubea.BackColor = System.Drawing.SystemColors.Window
        Me.txtRectTubea.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRectTubea.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRectTubea.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRectTubea.Location = New System.Drawing.Point(182, 15)
        Me.txtRectTubea.MaxLength = 0
        Me.txtRectTubea.Name = "txtRectTubea"
        Me.txtRectTubea.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRectTubea.Size = New System.Drawing.Size(113, 21)
        Me.txtRectTubea.TabIndex = 25
        Me.txtRectTubea.Text = "Text1"
        '
        'PictureBox5
        '
        Me.PictureBox5.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox5.Image = My.Resources.Resources.RectTube
        Me.PictureBox5.Location = New System.Drawing.Point(6, 15)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(126, 126)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox5.TabIndex = 183
        Me.PictureBox5.TabStop = False
        '
        'Label23
        '
        Me.Label23.BackColor = System.Drawing.SystemColors.Control
        Me.Label23.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label23.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label23.Location = New System.Drawing.Point(142, 63)
        Me.Label23.Name = "Label23"
        Me.Label23.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label23.Size = New System.Drawing.Size(33, 22)
        Me.Label23.TabIndex = 175
        Me.Label23.Text = "c"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label24
        '
        Me.Label24.BackColor = System.Drawing.SystemColors.Control
        Me.Label24.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label24.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label24.Location = New System.Drawing.Point(142, 39)
        Me.Label24.Name = "Label24"
        Me.Label24.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label24.Size = New System.Drawing.Size(33, 22)
        Me.Label24.TabIndex = 174
        Me.Label24.Text = "b"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label25
        '
        Me.Label25.BackColor = System.Drawing.SystemColors.Control
        Me.Label25.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label25.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label25.Location = New System.Drawing.Point(142, 15)
        Me.Label25.Name = "Label25"
        Me.Label25.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label25.Size = New System.Drawing.Size(33, 22)
        Me.Label25.TabIndex = 173
        Me.Label25.Text = "a"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'grpC
        '
        Me.grpC.Controls.Add(Me.txtCd)
        Me.grpC.Controls.Add(Me.lbld)
        Me.grpC.Controls.Add(Me.txtCc)
        Me.grpC.Controls.Add(Me.txtCb)
        Me.grpC.Controls.Add(Me.txtCa)
        Me.grpC.Controls.Add(Me.Picture2)
        Me.grpC.Controls.Add(Me.lblc)
        Me.grpC.Controls.Add(Me.lblb)
        Me.grpC.Controls.Add(Me.lbla)
        Me.grpC.Location = New System.Drawing.Point(299, 6)
        Me.grpC.Name = "grpC"
        Me.grpC.Size = New System.Drawing.Size(304, 167)
        Me.grpC.TabIndex = 15
        Me.grpC.TabStop = False
        '
        'txtCd
        '
        Me.txtCd.AcceptsReturn = True
        Me.txtCd.BackColor = System.Drawing.SystemColors.Window
        Me.txtCd.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCd.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCd.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCd.Location = New System.Drawing.Point(182, 87)
        Me.txtCd.MaxLength = 0
        Me.txtCd.Name = "txtCd"
        Me.txtCd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCd.Size = New System.Drawing.Size(113, 21)
        Me.txtCd.TabIndex = 31
        '
        'lbld
        '
        Me.lbld.BackColor = System.Drawing.SystemColors.Control
        Me.lbld.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbld.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbld.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbld.Location = New System.Drawing.Point(143, 87)
        Me.lbld.Name = "lbld"
        Me.lbld.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbld.Size = New System.Drawing.Size(33, 22)
        Me.lbld.TabIndex = 184
        Me.lbld.Text = "d"
        Me.lbld.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtCc
        '
        Me.txtCc.AcceptsReturn = True
        Me.txtCc.BackColor = System.Drawing.SystemColors.Window
        Me.txtCc.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCc.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCc.Location = New System.Drawing.Point(182, 63)
        Me.txtCc.MaxLength = 0
        Me.txtCc.Name = "txtCc"
        Me.txtCc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCc.Size = New System.Drawing.Size(113, 21)
        Me.txtCc.TabIndex = 30
        '
        'txtCb
        '
        Me.txtCb.AcceptsReturn = True
        Me.txtCb.BackColor = System.Drawing.SystemColors.Window
        Me.txtCb.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCb.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCb.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCb.Location = New System.Drawing.Point(182, 39)
        Me.txtCb.MaxLength = 0
        Me.txtCb.Name = "txtCb"
        Me.txtCb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCb.Size = New System.Drawing.Size(113, 21)
        Me.txtCb.TabIndex = 29
        '
        'txtCa
        '
        Me.txtCa.AcceptsReturn = True
        Me.txtCa.BackColor = System.Drawing.SystemColors.Window
        Me.txtCa.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCa.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCa.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCa.Location = New System.Drawing.Point(182, 15)
        Me.txtCa.MaxLength = 0
        Me.txtCa.Name = "txtCa"
        Me.txtCa.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCa.Size = New System.Drawing.Size(113, 21)
        Me.txtCa.TabIndex = 28
        '
        'Picture2
        '
        Me.Picture2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture2.Image = My.Resources.Resources.C
        Me.Picture2.Location = New System.Drawing.Point(6, 15)
        Me.Picture2.Name = "Picture2"
        Me.Picture2.Size = New System.Drawing.Size(126, 126)
        Me.Picture2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Picture2.TabIndex = 183
        Me.Picture2.TabStop = False
        '
        'lblc
        '
        Me.lblc.BackColor = System.Drawing.SystemColors.Control
        Me.lblc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblc.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblc.Location = New System.Drawing.Point(142, 63)
        Me.lblc.Name = "lblc"
        Me.lblc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblc.Size = New System.Drawing.Size(33, 22)
        Me.lblc.TabIndex = 175
        Me.lblc.Text = "c"
        Me.lblc.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblb
        '
        Me.lblb.BackColor = System.Drawing.SystemColors.Control
        Me.lblb.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblb.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblb.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblb.Location = New System.Drawing.Point(142, 39)
        Me.lblb.Name = "lblb"
        Me.lblb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblb.Size = New System.Drawing.Size(33, 22)
        Me.lblb.TabIndex = 174
        Me.lblb.Text = "b"
        Me.lblb.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbla
        '
        Me.lbla.BackColor = System.Drawing.SystemColors.Control
        Me.lbla.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbla.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbla.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbla.Location = New System.Drawing.Point(142, 15)
        Me.lbla.Name = "lbla"
        Me.lbla.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbla.Size = New System.Drawing.Size(33, 22)
        Me.lbla.TabIndex = 173
        Me.lbla.Text = "a"
        Me.lbla.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'grpUniformCircularTube
        '
        Me.grpUniformCircularTube.Controls.Add(Me.txtCircularTubeRi)
        Me.grpUniformCircularTube.Controls.Add(Me.txtCircularTubeRo)
        Me.grpUniformCircularTube.Controls.Add(Me.PictureBox7)
        Me.grpUniformCircularTube.Controls.Add(Me.Label34)
        Me.grpUniformCircularTube.Controls.Add(Me.Label35)
        Me.grpUniformCircularTube.Location = New System.Drawing.Point(299, 6)
        Me.grpUniformCircularTube.Name = "grpUniformCircularTube"
        Me.grpUniformCircularTube.Size = New System.Drawing.Size(304, 167)
        Me.grpUniformCircularTube.TabIndex = 22
        Me.grpUniformCircularTube.TabStop = False
        '
        'txtCircularTubeRi
        '
        Me.txtCircularTubeRi.AcceptsReturn = True
        Me.txtCircularTubeRi.BackColor = System.Drawing.SystemColors.Window
        Me.txtCircularTubeRi.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCircularTubeRi.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCircularTubeRi.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCircularTubeRi.Location = New System.Drawing.Point(182, 39)
        Me.txtCircularTubeRi.MaxLength = 0
        Me.txtCircularTubeRi.Name = "txtCircularTubeRi"
        Me.txtCircularTubeRi.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCircularTubeRi.Size = New System.Drawing.Size(113, 21)
        Me.txtCircularTubeRi.TabIndex = 33
        Me.txtCircularTubeRi.Text = "Text2"
        '
        'txtCircularTubeRo
        '
        Me.txtCircularTubeRo.AcceptsReturn = True
        Me.txtCircularTubeRo.BackColor = System.Drawing.SystemColors.Window
        Me.txtCircularTubeRo.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCircularTubeRo.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCircularTubeRo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCircularTubeRo.Location = New System.Drawing.Point(182, 15)
        Me.txtCircularTubeRo.MaxLength = 0
        Me.txtCircularTubeRo.Name = "txtCircularTubeRo"
        Me.txtCircularTubeRo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCircularTubeRo.Size = New System.Drawing.Size(113, 21)
        Me.txtCircularTubeRo.TabIndex = 32
        Me.txtCircularTubeRo.Text = "Text1"
        '
        'PictureBox7
        '
        Me.PictureBox7.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox7.Image = My.Resources.Resources.CircularTube
        Me.PictureBox7.Location = New System.Drawing.Point(6, 15)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(126, 126)
        Me.PictureBox7.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox7.TabIndex = 183
        Me.PictureBox7.TabStop = False
        '
        'Label34
        '
        Me.Label34.BackColor = System.Drawing.SystemColors.Control
        Me.Label34.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label34.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label34.Location = New System.Drawing.Point(142, 39)
        Me.Label34.Name = "Label34"
        Me.Label34.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label34.Size = New System.Drawing.Size(33, 22)
        Me.Label34.TabIndex = 174
        Me.Label34.Text = "ID"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label35
        '
        Me.Label35.BackColor = System.Drawing.SystemColors.Control
        Me.Label35.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label35.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label35.Location = New System.Drawing.Point(142, 15)
        Me.Label35.Name = "Label35"
        Me.Label35.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label35.Size = New System.Drawing.Size(33, 22)
        Me.Label35.TabIndex = 173
        Me.Label35.Text = "OD"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'grpCircularBar
        '
        Me.grpCircularBar.Controls.Add(Me.txtCircularBara)
        Me.grpCircularBar.Controls.Add(Me.PictureBox6)
        Me.grpCircularBar.Controls.Add(Me.Label30)
        Me.grpCircularBar.Location = New System.Drawing.Point(299, 6)
        Me.grpCircularBar.Name = "grpCircularBar"
        Me.grpCircularBar.Size = New System.Drawing.Size(304, 167)
        Me.grpCircularBar.TabIndex = 21
        Me.grpCircularBar.TabStop = False
        '
        'txtCircularBara
        '
        Me.txtCircularBara.AcceptsReturn = True
        Me.txtCircularBara.BackColor = System.Drawing.SystemColors.Window
        Me.txtCircularBara.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCircularBara.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCircularBara.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCircularBara.Location = New System.Drawing.Point(182, 15)
        Me.txtCircularBara.MaxLength = 0
        Me.txtCircularBara.Name = "txtCircularBara"
        Me.txtCircularBara.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCircularBara.Size = New System.Drawing.Size(113, 21)
        Me.txtCircularBara.TabIndex = 34
        Me.txtCircularBara.Text = "Text1"
        '
        'PictureBox6
        '
        Me.PictureBox6.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox6.Image = My.Resources.Resources.Circular
        Me.PictureBox6.Location = New System.Drawing.Point(6, 15)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(126, 126)
        Me.PictureBox6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox6.TabIndex = 183
        Me.PictureBox6.TabStop = False
        '
        'Label30
        '
        Me.Label30.BackColor = System.Drawing.SystemColors.Control
        Me.Label30.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label30.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label30.Location = New System.Drawing.Point(142, 15)
        Me.Label30.Name = "Label30"
        Me.Label30.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label30.Size = New System.Drawing.Size(33, 22)
        Me.Label30.TabIndex = 173
        Me.Label30.Text = "dia"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'grpRectBar
        '
        Me.grpRectBar.Controls.Add(Me.txtRectBarb)
        Me.grpRectBar.Controls.Add(Me.txtRectBara)
        Me.grpRectBar.Controls.Add(Me.PictureBox4)
        Me.grpRectBar.Controls.Add(Me.Label19)
        Me.grpRectBar.Controls.Add(Me.Label20)
        Me.grpRectBar.Location = New System.Drawing.Point(299, 6)
        Me.grpRectBar.Name = "grpRectBar"
        Me.grpRectBar.Size = New System.Drawing.Size(304, 167)
        Me.grpRectBar.TabIndex = 19
        Me.grpRectBar.TabStop = False
        '
        'txtRectBarb
        '
        Me.txtRectBarb.AcceptsReturn = True
        Me.txtRectBarb.BackColor = System.Drawing.SystemColors.Window
        Me.txtRectBarb.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRectBarb.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRectBarb.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRectBarb.Location = New System.Drawing.Point(182, 39)
        Me.txtRectBarb.MaxLength = 0
        Me.txtRectBarb.Name = "txtRectBarb"
        Me.txtRectBarb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRectBarb.Size = New System.Drawing.Size(113, 21)
        Me.txtRectBarb.TabIndex = 36
        Me.txtRectBarb.Text = "Text2"
        '
        'txtRectBara
        '
        Me.txtRectBara.AcceptsReturn = True
        Me.txtRectBara.BackColor = System.Drawing.SystemColors.Window
        Me.txtRectBara.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRectBara.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRectBara.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRectBara.Location = New System.Drawing.Point(182, 15)
        Me.txtRectBara.MaxLength = 0
        Me.txtRectBara.Name = "txtRectBara"
        Me.txtRectBara.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRectBara.Size = New System.Drawing.Size(113, 21)
        Me.txtRectBara.TabIndex = 35
        Me.txtRectBara.Text = "Text1"
        '
        'PictureBox4
        '
        Me.PictureBox4.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox4.Image = My.Resources.Resources.Rect
        Me.PictureBox4.Location = New System.Drawing.Point(6, 15)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(126, 126)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox4.TabIndex = 183
        Me.PictureBox4.TabStop = False
        '
        'Label19
        '
        Me.Label19.BackColor = System.Drawing.SystemColors.Control
        Me.Label19.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label19.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label19.Location = New System.Drawing.Point(142, 39)
        Me.Label19.Name = "Label19"
        Me.Label19.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label19.Size = New System.Drawing.Size(33, 22)
        Me.Label19.TabIndex = 174
        Me.Label19.Text = "b"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label20
        '
        Me.Label20.BackColor = System.Drawing.SystemColors.Control
        Me.Label20.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label20.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label20.Location = New System.Drawing.Point(142, 15)
        Me.Label20.Name = "Label20"
        Me.Label20.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label20.Size = New System.Drawing.Size(33, 22)
        Me.Label20.TabIndex = 173
        Me.Label20.Text = "a"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'grpI
        '
        Me.grpI.Controls.Add(Me.txtId)
        Me.grpI.Controls.Add(Me.txtIc)
        Me.grpI.Controls.Add(Me.txtIb)
        Me.grpI.Controls.Add(Me.txtIa)
        Me.grpI.Controls.Add(Me.PictureBox3)
        Me.grpI.Controls.Add(Me.Label12)
        Me.grpI.Controls.Add(Me.Label13)
        Me.grpI.Controls.Add(Me.Label14)
        Me.grpI.Controls.Add(Me.Label15)
        Me.grpI.Location = New System.Drawing.Point(299, 6)
        Me.grpI.Name = "grpI"
        Me.grpI.Size = New System.Drawing.Size(304, 167)
        Me.grpI.TabIndex = 18
        Me.grpI.TabStop = False
        '
        'txtId
        '
        Me.txtId.AcceptsReturn = True
        Me.txtId.BackColor = System.Drawing.SystemColors.Window
        Me.txtId.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtId.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtId.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtId.Location = New System.Drawing.Point(182, 87)
        Me.txtId.MaxLength = 0
        Me.txtId.Name = "txtId"
        Me.txtId.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtId.Size = New System.Drawing.Size(113, 21)
        Me.txtId.TabIndex = 40
        Me.txtId.Text = "Text4"
        '
        'txtIc
        '
        Me.txtIc.AcceptsReturn = True
        Me.txtIc.BackColor = System.Drawing.SystemColors.Window
        Me.txtIc.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtIc.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtIc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtIc.Location = New System.Drawing.Point(182, 63)
        Me.txtIc.MaxLength = 0
        Me.txtIc.Name = "txtIc"
        Me.txtIc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtIc.Size = New System.Drawing.Size(113, 21)
        Me.txtIc.TabIndex = 39
        Me.txtIc.Text = "Text3"
        '
        'txtIb
        '
        Me.txtIb.AcceptsReturn = True
        Me.txtIb.BackColor = System.Drawing.SystemColors.Window
        Me.txtIb.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtIb.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtIb.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtIb.Location = New System.Drawing.Point(182, 39)
        Me.txtIb.MaxLength = 0
        Me.txtIb.Name = "txtIb"
        Me.txtIb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtIb.Size = New System.Drawing.Size(113, 21)
        Me.txtIb.TabIndex = 38
        Me.txtIb.Text = "Text2"
        '
        'txtIa
        '
        Me.txtIa.AcceptsReturn = True
        Me.txtIa.BackColor = System.Drawing.SystemColors.Window
        Me.txtIa.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtIa.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtIa.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtIa.Location = New System.Drawing.Point(182, 15)
        Me.txtIa.MaxLength = 0
        Me.txtIa.Name = "txtIa"
        Me.txtIa.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtIa.Size = New System.Drawing.Size(113, 21)
        Me.txtIa.TabIndex = 37
        Me.txtIa.Text = "Text1"
        '
        'PictureBox3
        '
        Me.PictureBox3.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox3.Image = My.Resources.Resources.I
        Me.PictureBox3.Location = New System.Drawing.Point(6, 15)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(126, 126)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 183
        Me.PictureBox3.TabStop = False
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.SystemColors.Control
        Me.Label12.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label12.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(142, 87)
        Me.Label12.Name = "Label12"
        Me.Label12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label12.Size = New System.Drawing.Size(33, 22)
        Me.Label12.TabIndex = 176
        Me.Label12.Text = "d"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.SystemColors.Control
        Me.Label13.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label13.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(142, 63)
        Me.Label13.Name = "Label13"
        Me.Label13.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label13.Size = New System.Drawing.Size(33, 22)
        Me.Label13.TabIndex = 175
        Me.Label13.Text = "c"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.SystemColors.Control
        Me.Label14.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label14.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label14.Location = New System.Drawing.Point(142, 39)
        Me.Label14.Name = "Label14"
        Me.Label14.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label14.Size = New System.Drawing.Size(33, 22)
        Me.Label14.TabIndex = 174
        Me.Label14.Text = "b"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.SystemColors.Control
        Me.Label15.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label15.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label15.Location = New System.Drawing.Point(142, 15)
        Me.Label15.Name = "Label15"
        Me.Label15.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label15.Size = New System.Drawing.Size(33, 22)
        Me.Label15.TabIndex = 173
        Me.Label15.Text = "a"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'fraSR
        '
        Me.fraSR.BackColor = System.Drawing.SystemColors.Control
        Me.fraSR.Controls.Add(Me.Label16)
        Me.fraSR.Controls.Add(Me.txtz)
        Me.fraSR.Controls.Add(Me.txty)
        Me.fraSR.Controls.Add(Me.lblPz)
        Me.fraSR.Controls.Add(Me.lblPy)
        Me.fraSR.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraSR.Location = New System.Drawing.Point(299, 221)
        Me.fraSR.Name = "fraSR"
        Me.fraSR.Padding = New System.Windows.Forms.Padding(0)
        Me.fraSR.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraSR.Size = New System.Drawing.Size(304, 110)
        Me.fraSR.TabIndex = 146
        Me.fraSR.TabStop = False
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(21, 15)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(252, 15)
        Me.Label16.TabIndex = 151
        Me.Label16.Text = "Stress recovery point in principal coordinates"
        '
        'txtz
        '
        Me.txtz.AcceptsReturn = True
        Me.txtz.BackColor = System.Drawing.SystemColors.Window
        Me.txtz.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtz.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtz.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtz.Location = New System.Drawing.Point(79, 68)
        Me.txtz.MaxLength = 0
        Me.txtz.Name = "txtz"
        Me.txtz.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtz.Size = New System.Drawing.Size(113, 21)
        Me.txtz.TabIndex = 47
        Me.txtz.Text = "Text1"
        '
        'txty
        '
        Me.txty.AcceptsReturn = True
        Me.txty.BackColor = System.Drawing.SystemColors.Window
        Me.txty.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txty.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txty.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txty.Location = New System.Drawing.Point(79, 41)
        Me.txty.MaxLength = 0
        Me.txty.Name = "txty"
        Me.txty.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txty.Size = New System.Drawing.Size(113, 21)
        Me.txty.TabIndex = 46
        Me.txty.Text = "Text1"
        '
        'lblPz
        '
        Me.lblPz.BackColor = System.Drawing.SystemColors.Control
        Me.lblPz.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPz.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPz.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPz.Location = New System.Drawing.Point(16, 71)
        Me.lblPz.Name = "lblPz"
        Me.lblPz.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPz.Size = New System.Drawing.Size(57, 17)
        Me.lblPz.TabIndex = 148
        Me.lblPz.Text = "W"
        Me.lblPz.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblPy
        '
        Me.lblPy.BackColor = System.Drawing.SystemColors.Control
        Me.lblPy.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPy.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPy.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPy.Location = New System.Drawing.Point(16, 44)
        Me.lblPy.Name = "lblPy"
        Me.lblPy.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPy.Size = New System.Drawing.Size(57, 17)
        Me.lblPy.TabIndex = 147
        Me.lblPy.Text = "V"
        Me.lblPy.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'grpUniformGeneralSection
        '
        Me.grpUniformGeneralSection.Controls.Add(Me.txtPerimeter)
        Me.grpUniformGeneralSection.Controls.Add(Me.Label33)
        Me.grpUniformGeneralSection.Controls.Add(Me.txtArea)
        Me.grpUniformGeneralSection.Controls.Add(Me.Label27)
        Me.grpUniformGeneralSection.Controls.Add(Me.txtTorsionConstant)
        Me.grpUniformGeneralSection.Controls.Add(Me.Label28)
        Me.grpUniformGeneralSection.Controls.Add(Me.txtIzz)
        Me.grpUniformGeneralSection.Controls.Add(Me.Label29)
        Me.grpUniformGeneralSection.Controls.Add(Me.txtIyy)
        Me.grpUniformGeneralSection.Controls.Add(Me.Label32)
        Me.grpUniformGeneralSection.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpUniformGeneralSection.Location = New System.Drawing.Point(299, 6)
        Me.grpUniformGeneralSection.Name = "grpUniformGeneralSection"
        Me.grpUniformGeneralSection.Size = New System.Drawing.Size(304, 209)
        Me.grpUniformGeneralSection.TabIndex = 24
        Me.grpUniformGeneralSection.TabStop = False
        '
        'txtPerimeter
        '
        Me.txtPerimeter.Location = New System.Drawing.Point(210, 122)
        Me.txtPerimeter.Name = "txtPerimeter"
        Me.txtPerimeter.Size = New System.Drawing.Size(87, 21)
        Me.txtPerimeter.TabIndex = 45
        '
        'Label33
        '
        Me.Label33.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(5, 125)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(98, 15)
        Me.Label33.TabIndex = 211
        Me.Label33.Text = "Perimeter length"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtArea
        '
        Me.txtArea.Location = New System.Drawing.Point(210, 95)
        Me.txtArea.Name = "txtArea"
        Me.txtArea.Size = New System.Drawing.Size(87, 21)
        Me.txtArea.TabIndex = 44
        '
        'Label27
        '
        Me.Label27.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(5, 98)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(122, 15)
        Me.Label27.TabIndex = 209
        Me.Label27.Text = "Cross sectional area"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTorsionConstant
        '
        Me.txtTorsionConstant.Location = New System.Drawing.Point(210, 68)
        Me.txtTorsionConstant.Name = "txtTorsionConstant"
        Me.txtTorsionConstant.Size = New System.Drawing.Size(88, 21)
        Me.txtTorsionConstant.TabIndex = 43
        '
        'Label28
        '
        Me.Label28.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(6, 71)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(98, 15)
        Me.Label28.TabIndex = 207
        Me.Label28.Text = "Torsion constant"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtIzz
        '
        Me.txtIzz.Location = New System.Drawing.Point(210, 41)
        Me.txtIzz.Name = "txtIzz"
        Me.txtIzz.Size = New System.Drawing.Size(88, 21)
        Me.txtIzz.TabIndex = 42
        '
        'Label29
        '
        Me.Label29.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(6, 44)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(166, 15)
        Me.Label29.TabIndex = 205
        Me.Label29.Text = "2nd moment of area about W"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtIyy
        '
        Me.txtIyy.Location = New System.Drawing.Point(210, 14)
        Me.txtIyy.Name = "txtIyy"
        Me.txtIyy.Size = New System.Drawing.Size(88, 21)
        Me.txtIyy.TabIndex = 41
        '
        'Label32
        '
        Me.Label32.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(6, 17)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(162, 15)
        Me.Label32.TabIndex = 203
        Me.Label32.Text = "2nd moment of area about V"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'grpTaperedGeneralSection
        '
        Me.grpTaperedGeneralSection.Controls.Add(Me.txtPerimeter2)
        Me.grpTaperedGeneralSection.Controls.Add(Me.Label39)
        Me.grpTaperedGeneralSection.Controls.Add(Me.txtArea2)
        Me.grpTaperedGeneralSection.Controls.Add(Me.Label40)
        Me.grpTaperedGeneralSection.Controls.Add(Me.txtPerimeter1)
        Me.grpTaperedGeneralSection.Controls.Add(Me.Label41)
        Me.grpTaperedGeneralSection.Controls.Add(Me.txtArea1)
        Me.grpTaperedGeneralSection.Controls.Add(Me.Label42)
        Me.grpTaperedGeneralSection.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpTaperedGeneralSection.Location = New System.Drawing.Point(299, 6)
        Me.grpTaperedGeneralSection.Name = "grpTaperedGeneralSection"
        Me.grpTaperedGeneralSection.Size = New System.Drawing.Size(304, 325)
        Me.grpTaperedGeneralSection.TabIndex = 25
        Me.grpTaperedGeneralSection.TabStop = False
        '
        'txtPerimeter2
        '
        Me.txtPerimeter2.Location = New System.Drawing.Point(210, 95)
        Me.txtPerimeter2.Name = "txtPerimeter2"
        Me.txtPerimeter2.Size = New System.Drawing.Size(87, 21)
        Me.txtPerimeter2.TabIndex = 16
        '
        'Label39
        '
        Me.Label39.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(6, 98)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(181, 15)
        Me.Label39.TabIndex = 209
        Me.Label39.Text = "Perimeter length at local node 2"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtArea2
        '
        Me.txtArea2.Location = New System.Drawing.Point(210, 41)
        Me.txtArea2.Name = "txtArea2"
        Me.txtArea2.Size = New System.Drawing.Size(88, 21)
        Me.txtArea2.TabIndex = 14
        '
        'Label40
        '
        Me.Label40.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label40.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(6, 44)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(205, 15)
        Me.Label40.TabIndex = 207
        Me.Label40.Text = "Cross sectional area at local node 2"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPerimeter1
        '
        Me.txtPerimeter1.Location = New System.Drawing.Point(210, 68)
        Me.txtPerimeter1.Name = "txtPerimeter1"
        Me.txtPerimeter1.Size = New System.Drawing.Size(88, 21)
        Me.txtPerimeter1.TabIndex = 15
        '
        'Label41
        '
        Me.Label41.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label41.AutoSize = True
        Me.Label41.Location = New System.Drawing.Point(6, 71)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(181, 15)
        Me.Label41.TabIndex = 205
        Me.Label41.Text = "Perimeter length at local node 1"
        Me.Label41.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtArea1
        '
        Me.txtArea1.Location = New System.Drawing.Point(210, 14)
        Me.txtArea1.Name = "txtArea1"
        Me.txtArea1.Size = New System.Drawing.Size(88, 21)
        Me.txtArea1.TabIndex = 13
        '
        'Label42
        '
        Me.Label42.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label42.AutoSize = True
        Me.Label42.Location = New System.Drawing.Point(6, 17)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(205, 15)
        Me.Label42.TabIndex = 203
        Me.Label42.Text = "Cross sectional area at local node 1"
        Me.Label42.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPageMechanical
        '
        Me.TabPageMechanical.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageMechanical.Controls.Add(Me.rdoLaminate)
        Me.TabPageMechanical.Controls.Add(Me.rdoSpring)
        Me.TabPageMechanical.Controls.Add(Me.rdoMechNone)
        Me.TabPageMechanical.Controls.Add(Me.rdoAnisotropicSolid)
        Me.TabPageMechanical.Controls.Add(Me.rdoAnisotropicPlate)
        Me.TabPageMechanical.Controls.Add(Me.rdoOrthotropicSolid)
        Me.TabPageMechanical.Controls.Add(Me.rdoIsotropic)
        Me.TabPageMechanical.Controls.Add(Me.grpAnisotropicSolid)
        Me.TabPageMechanical.Controls.Add(Me.grpAnisotropicPlate)
        Me.TabPageMechanical.Controls.Add(Me.grpOrthotropicSolid)
        Me.TabPageMechanical.Controls.Add(Me.grpSpring)
        Me.TabPageMechanical.Controls.Add(Me.grpMeIsotropic)
        Me.TabPageMechanical.Controls.Add(Me.grpLaminate)
        Me.TabPageMechanical.Location = New System.Drawing.Point(4, 24)
        Me.TabPageMechanical.Name = "TabPageMechanical"
        Me.TabPageMechanical.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageMechanical.Size = New System.Drawing.Size(609, 338)
        Me.TabPageMechanical.TabIndex = 1
        Me.TabPageMechanical.Text = "Mechanical"
        '
        'rdoLaminate
        '
        Me.rdoLaminate.AutoSize = True
        Me.rdoLaminate.Location = New System.Drawing.Point(6, 131)
        Me.rdoLaminate.Name = "rdoLaminate"
        Me.rdoLaminate.Size = New System.Drawing.Size(77, 19)
        Me.rdoLaminate.TabIndex = 55
        Me.rdoLaminate.Text = "Laminate"
        Me.rdoLaminate.UseVisualStyleBackColor = True
        '
        'rdoSpring
        '
        Me.rdoSpring.AutoSize = True
        Me.rdoSpring.Location = New System.Drawing.Point(6, 156)
        Me.rdoSpring.Name = "rdoSpring"
        Me.rdoSpring.Size = New System.Drawing.Size(61, 19)
        Me.rdoSpring.TabIndex = 56
        Me.rdoSpring.Text = "Spring"
        Me.rdoSpring.UseVisualStyleBackColor = True
        '
        'rdoMechNone
        '
        Me.rdoMechNone.AutoSize = True
        Me.rdoMechNone.Checked = True
        Me.rdoMechNone.Location = New System.Drawing.Point(6, 6)
        Me.rdoMechNone.Name = "rdoMechNone"
        Me.rdoMechNone.Size = New System.Drawing.Size(55, 19)
        Me.rdoMechNone.TabIndex = 50
        Me.rdoMechNone.TabStop = True
        Me.rdoMechNone.Text = "None"
        Me.rdoMechNone.UseVisualStyleBackColor = True
        '
        'rdoAnisotropicSolid
        '
        Me.rdoAnisotropicSolid.AutoSize = True
        Me.rdoAnisotropicSolid.Location = New System.Drawing.Point(6, 106)
        Me.rdoAnisotropicSolid.Name = "rdoAnisotropicSolid"
        Me.rdoAnisotropicSolid.Size = New System.Drawing.Size(105, 19)
        Me.rdoAnisotropicSolid.TabIndex = 54
        Me.rdoAnisotropicSolid.Text = "Anisotropic 3D"
        Me.rdoAnisotropicSolid.UseVisualStyleBackColor = True
        '
        'rdoAnisotropicPlate
        '
        Me.rdoAnisotropicPlate.AutoSize = True
        Me.rdoAnisotropicPlate.Location = New System.Drawing.Point(6, 81)
        Me.rdoAnisotropicPlate.Name = "rdoAnisotropicPlate"
        Me.rdoAnisotropicPlate.Size = New System.Drawing.Size(105, 19)
        Me.rdoAnisotropicPlate.TabIndex = 53
        Me.rdoAnisotropicPlate.Text = "Anisotropic 2D"
        Me.rdoAnisotropicPlate.UseVisualStyleBackColor = True
        '
        'rdoOrthotropicSolid
        '
        Me.rdoOrthotropicSolid.AutoSize = True
        Me.rdoOrthotropicSolid.Location = New System.Drawing.Point(6, 56)
        Me.rdoOrthotropicSolid.Name = "rdoOrthotropicSolid"
        Me.rdoOrthotropicSolid.Size = New System.Drawing.Size(85, 19)
        Me.rdoOrthotropicSolid.TabIndex = 52
        Me.rdoOrthotropicSolid.Text = "Orthotropic"
        Me.rdoOrthotropicSolid.UseVisualStyleBackColor = True
        '
        'rdoIsotropic
        '
        Me.rdoIsotropic.AutoSize = True
        Me.rdoIsotropic.Location = New System.Drawing.Point(6, 31)
        Me.rdoIsotropic.Name = "rdoIsotropic"
        Me.rdoIsotropic.Size = New System.Drawing.Size(72, 19)
        Me.rdoIsotropic.TabIndex = 51
        Me.rdoIsotropic.Text = "Isotropic"
        Me.rdoIsotropic.UseVisualStyleBackColor = True
        '
        'grpAnisotropicSolid
        '
        Me.grpAnisotropicSolid.Controls.Add(Me.txtQ6_3D)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtQ5_3D)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtQ4_3D)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtQ3_3D)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtQ2_3D)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtQ1_3D)
        Me.grpAnisotropicSolid.Controls.Add(Me.Label82)
        Me.grpAnisotropicSolid.Controls.Add(Me.Label83)
        Me.grpAnisotropicSolid.Controls.Add(Me.Label84)
        Me.grpAnisotropicSolid.Controls.Add(Me.Label85)
        Me.grpAnisotropicSolid.Controls.Add(Me.Label86)
        Me.grpAnisotropicSolid.Controls.Add(Me.Label87)
        Me.grpAnisotropicSolid.Controls.Add(Me.Label88)
        Me.grpAnisotropicSolid.Controls.Add(Me.txtDensityAniso3D)
        Me.grpAnisotropicSolid.Controls.Add(Me.Label89)
        Me.grpAnisotropicSolid.Location = New System.Drawing.Point(236, 6)
        Me.grpAnisotropicSolid.Name = "grpAnisotropicSolid"
        Me.grpAnisotropicSolid.Size = New System.Drawing.Size(367, 325)
        Me.grpAnisotropicSolid.TabIndex = 14
        Me.grpAnisotropicSolid.TabStop = False
        '
        'txtQ6_3D
        '
        Me.txtQ6_3D.Location = New System.Drawing.Point(191, 115)
        Me.txtQ6_3D.Name = "txtQ6_3D"
        Me.txtQ6_3D.Size = New System.Drawing.Size(169, 21)
        Me.txtQ6_3D.TabIndex = 87
        '
        'txtQ5_3D
        '
        Me.txtQ5_3D.Location = New System.Drawing.Point(191, 95)
        Me.txtQ5_3D.Name = "txtQ5_3D"
        Me.txtQ5_3D.Size = New System.Drawing.Size(169, 21)
        Me.txtQ5_3D.TabIndex = 86
        '
        'txtQ4_3D
        '
        Me.txtQ4_3D.Location = New System.Drawing.Point(191, 76)
        Me.txtQ4_3D.Name = "txtQ4_3D"
        Me.txtQ4_3D.Size = New System.Drawing.Size(169, 21)
        Me.txtQ4_3D.TabIndex = 85
        '
        'txtQ3_3D
        '
        Me.txtQ3_3D.Location = New System.Drawing.Point(191, 56)
        Me.txtQ3_3D.Name = "txtQ3_3D"
        Me.txtQ3_3D.Size = New System.Drawing.Size(169, 21)
        Me.txtQ3_3D.TabIndex = 84
        '
        'txtQ2_3D
        '
        Me.txtQ2_3D.Location = New System.Drawing.Point(191, 38)
        Me.txtQ2_3D.Name = "txtQ2_3D"
        Me.txtQ2_3D.Size = New System.Drawing.Size(169, 21)
        Me.txtQ2_3D.TabIndex = 83
        '
        'txtQ1_3D
        '
        Me.txtQ1_3D.Location = New System.Drawing.Point(191, 19)
        Me.txtQ1_3D.Name = "txtQ1_3D"
        Me.txtQ1_3D.Size = New System.Drawing.Size(169, 21)
        Me.txtQ1_3D.TabIndex = 82
        '
        'Label82
        '
        Me.Label82.AutoSize = True
        Me.Label82.Location = New System.Drawing.Point(155, 118)
        Me.Label82.Name = "Label82"
        Me.Label82.Size = New System.Drawing.Size(30, 15)
        Me.Label82.TabIndex = 269
        Me.Label82.Text = "Q66"
        '
        'Label83
        '
        Me.Label83.AutoSize = True
        Me.Label83.Location = New System.Drawing.Point(129, 98)
        Me.Label83.Name = "Label83"
        Me.Label83.Size = New System.Drawing.Size(56, 15)
        Me.Label83.TabIndex = 268
        Me.Label83.Text = "Q55,Q56"
        '
        'Label84
        '
        Me.Label84.AutoSize = True
        Me.Label84.Location = New System.Drawing.Point(103, 79)
        Me.Label84.Name = "Label84"
        Me.Label84.Size = New System.Drawing.Size(82, 15)
        Me.Label84.TabIndex = 267
        Me.Label84.Text = "Q44,Q45,Q46"
        '
        'Label85
        '
        Me.Label85.AutoSize = True
        Me.Label85.Location = New System.Drawing.Point(77, 59)
        Me.Label85.Name = "Label85"
        Me.Label85.Size = New System.Drawing.Size(108, 15)
        Me.Label85.TabIndex = 266
        Me.Label85.Text = "Q33,Q34,Q35,Q36"
        '
        'Label86
        '
        Me.Label86.AutoSize = True
        Me.Label86.Location = New System.Drawing.Point(51, 41)
        Me.Label86.Name = "Label86"
        Me.Label86.Size = New System.Drawing.Size(134, 15)
        Me.Label86.TabIndex = 265
        Me.Label86.Text = "Q22,Q23,Q24,Q25,Q26"
        '
        'Label87
        '
        Me.Label87.AutoSize = True
        Me.Label87.Location = New System.Drawing.Point(25, 22)
        Me.Label87.Name = "Label87"
        Me.Label87.Size = New System.Drawing.Size(159, 15)
        Me.Label87.TabIndex = 264
        Me.Label87.Text = "Q11,Q12,Q13,Q14,Q15,Q16"
        '
        'Label88
        '
        Me.Label88.Location = New System.Drawing.Point(25, 98)
        Me.Label88.Name = "Label88"
        Me.Label88.Size = New System.Drawing.Size(88, 40)
        Me.Label88.TabIndex = 263
        Me.Label88.Text = "Elasticity matrix. σ=Qε"
        '
        'txtDensityAniso3D
        '
        Me.txtDensityAniso3D.Location = New System.Drawing.Point(191, 142)
        Me.txtDensityAniso3D.Name = "txtDensityAniso3D"
        Me.txtDensityAniso3D.Size = New System.Drawing.Size(170, 21)
        Me.txtDensityAniso3D.TabIndex = 88
        '
        'Label89
        '
        Me.Label89.AutoSize = True
        Me.Label89.Location = New System.Drawing.Point(137, 145)
        Me.Label89.Name = "Label89"
        Me.Label89.Size = New System.Drawing.Size(48, 15)
        Me.Label89.TabIndex = 261
        Me.Label89.Text = "Density"
        Me.Label89.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'grpAnisotropicPlate
        '
        Me.grpAnisotropicPlate.Controls.Add(Me.txtQ3_2D)
        Me.grpAnisotropicPlate.Controls.Add(Me.txtQ2_2D)
        Me.grpAnisotropicPlate.Controls.Add(Me.txtQ1_2D)
        Me.grpAnisotropicPlate.Controls.Add(Me.Label71)
        Me.grpAnisotropicPlate.Controls.Add(Me.Label81)
        Me.grpAnisotropicPlate.Controls.Add(Me.Label108)
        Me.grpAnisotropicPlate.Controls.Add(Me.Label112)
        Me.grpAnisotropicPlate.Controls.Add(Me.txtDensityAniso2D)
        Me.grpAnisotropicPlate.Controls.Add(Me.Label113)
        Me.grpAnisotropicPlate.Location = New System.Drawing.Point(236, 6)
        Me.grpAnisotropicPlate.Name = "grpAnisotropicPlate"
        Me.grpAnisotropicPlate.Size = New System.Drawing.Size(367, 325)
        Me.grpAnisotropicPlate.TabIndex = 15
        Me.grpAnisotropicPlate.TabStop = False
        '
        'txtQ3_2D
        '
        Me.txtQ3_2D.Location = New System.Drawing.Point(165, 60)
        Me.txtQ3_2D.Name = "txtQ3_2D"
        Me.txtQ3_2D.Size = New System.Drawing.Size(196, 21)
        Me.txtQ3_2D.TabIndex = 59
        '
        'txtQ2_2D
        '
        Me.txtQ2_2D.Location = New System.Drawing.Point(165, 40)
        Me.txtQ2_2D.Name = "txtQ2_2D"
        Me.txtQ2_2D.Size = New System.Drawing.Size(196, 21)
        Me.txtQ2_2D.TabIndex = 58
        '
        'txtQ1_2D
        '
        Me.txtQ1_2D.Location = New System.Drawing.Point(165, 20)
        Me.txtQ1_2D.Name = "txtQ1_2D"
        Me.txtQ1_2D.Size = New System.Drawing.Size(196, 21)
        Me.txtQ1_2D.TabIndex = 57
        '
        'Label71
        '
        Me.Label71.AutoSize = True
        Me.Label71.Location = New System.Drawing.Point(136, 63)
        Me.Label71.Name = "Label71"
        Me.Label71.Size = New System.Drawing.Size(30, 15)
        Me.Label71.TabIndex = 286
        Me.Label71.Text = "Q33"
        '
        'Label81
        '
        Me.Label81.AutoSize = True
        Me.Label81.Location = New System.Drawing.Point(110, 43)
        Me.Label81.Name = "Label81"
        Me.Label81.Size = New System.Drawing.Size(56, 15)
        Me.Label81.TabIndex = 285
        Me.Label81.Text = "Q22,Q23"
        '
        'Label108
        '
        Me.Label108.AutoSize = True
        Me.Label108.Location = New System.Drawing.Point(84, 23)
        Me.Label108.Name = "Label108"
        Me.Label108.Size = New System.Drawing.Size(81, 15)
        Me.Label108.TabIndex = 284
        Me.Label108.Text = "Q11,Q12,Q13"
        '
        'Label112
        '
        Me.Label112.Location = New System.Drawing.Point(6, 23)
        Me.Label112.Name = "Label112"
        Me.Label112.Size = New System.Drawing.Size(88, 40)
        Me.Label112.TabIndex = 280
        Me.Label112.Text = "Elasticity matrix. σ=Qε"
        '
        'txtDensityAniso2D
        '
        Me.txtDensityAniso2D.Location = New System.Drawing.Point(165, 87)
        Me.txtDensityAniso2D.Name = "txtDensityAniso2D"
        Me.txtDensityAniso2D.Size = New System.Drawing.Size(196, 21)
        Me.txtDensityAniso2D.TabIndex = 60
        '
        'Label113
        '
        Me.Label113.AutoSize = True
        Me.Label113.Location = New System.Drawing.Point(111, 89)
        Me.Label113.Name = "Label113"
        Me.Label113.Size = New System.Drawing.Size(48, 15)
        Me.Label113.TabIndex = 278
        Me.Label113.Text = "Density"
        Me.Label113.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'grpOrthotropicSolid
        '
        Me.grpOrthotropicSolid.Controls.Add(Me.txtDensityOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label67)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label54)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtThermalExpZOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label59)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtThermalExpYOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label60)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtThermalExpXOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label61)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label50)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtShearModulusZXOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label51)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtShearModulusYZOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label52)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtShearModulusXYOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label53)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label46)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtYoungsModulusZOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label47)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtYoungsModulusYOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label48)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtYoungsModulusXOrth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label49)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label58)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtPoissonRatio3Orth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label55)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtPoissonRatio2Orth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label56)
        Me.grpOrthotropicSolid.Controls.Add(Me.txtPoissonRatio1Orth3D)
        Me.grpOrthotropicSolid.Controls.Add(Me.Label57)
        Me.grpOrthotropicSolid.Location = New System.Drawing.Point(236, 6)
        Me.grpOrthotropicSolid.Name = "grpOrthotropicSolid"
        Me.grpOrthotropicSolid.Size = New System.Drawing.Size(367, 325)
        Me.grpOrthotropicSolid.TabIndex = 12
        Me.grpOrthotropicSolid.TabStop = False
        '
        'txtDensityOrth3D
        '
        Me.txtDensityOrth3D.Location = New System.Drawing.Point(113, 242)
        Me.txtDensityOrth3D.Name = "txtDensityOrth3D"
        Me.txtDensityOrth3D.Size = New System.Drawing.Size(202, 21)
        Me.txtDensityOrth3D.TabIndex = 73
        '
        'Label67
        '
        Me.Label67.AutoSize = True
        Me.Label67.Location = New System.Drawing.Point(6, 245)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(48, 15)
        Me.Label67.TabIndex = 261
        Me.Label67.Text = "Density"
        Me.Label67.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label54
        '
        Me.Label54.AutoSize = True
        Me.Label54.Location = New System.Drawing.Point(176, 148)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(16, 15)
        Me.Label54.TabIndex = 258
        Me.Label54.Text = "U"
        Me.Label54.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtThermalExpZOrth3D
        '
        Me.txtThermalExpZOrth3D.Location = New System.Drawing.Point(205, 199)
        Me.txtThermalExpZOrth3D.Name = "txtThermalExpZOrth3D"
        Me.txtThermalExpZOrth3D.Size = New System.Drawing.Size(110, 21)
        Me.txtThermalExpZOrth3D.TabIndex = 72
        '
        'Label59
        '
        Me.Label59.AutoSize = True
        Me.Label59.Location = New System.Drawing.Point(176, 202)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(18, 15)
        Me.Label59.TabIndex = 256
        Me.Label59.Text = "W"
        Me.Label59.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtThermalExpYOrth3D
        '
        Me.txtThermalExpYOrth3D.Location = New System.Drawing.Point(205, 172)
        Me.txtThermalExpYOrth3D.Name = "txtThermalExpYOrth3D"
        Me.txtThermalExpYOrth3D.Size = New System.Drawing.Size(110, 21)
        Me.txtThermalExpYOrth3D.TabIndex = 70
        '
        'Label60
        '
        Me.Label60.AutoSize = True
        Me.Label60.Location = New System.Drawing.Point(176, 175)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(14, 15)
        Me.Label60.TabIndex = 254
        Me.Label60.Text = "V"
        Me.Label60.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtThermalExpXOrth3D
        '
        Me.txtThermalExpXOrth3D.Location = New System.Drawing.Point(205, 145)
        Me.txtThermalExpXOrth3D.Name = "txtThermalExpXOrth3D"
        Me.txtThermalExpXOrth3D.Size = New System.Drawing.Size(110, 21)
        Me.txtThermalExpXOrth3D.TabIndex = 68
        '
        'Label61
        '
        Me.Label61.AutoSize = True
        Me.Label61.Location = New System.Drawing.Point(176, 124)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(171, 15)
        Me.Label61.TabIndex = 252
        Me.Label61.Text = "Thermal expansion coefficient"
        Me.Label61.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Location = New System.Drawing.Point(6, 148)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(23, 15)
        Me.Label50.TabIndex = 251
        Me.Label50.Text = "UV"
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtShearModulusZXOrth3D
        '
        Me.txtShearModulusZXOrth3D.Location = New System.Drawing.Point(39, 199)
        Me.txtShearModulusZXOrth3D.Name = "txtShearModulusZXOrth3D"
        Me.txtShearModulusZXOrth3D.Size = New System.Drawing.Size(110, 21)
        Me.txtShearModulusZXOrth3D.TabIndex = 71
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Location = New System.Drawing.Point(6, 202)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(27, 15)
        Me.Label51.TabIndex = 249
        Me.Label51.Text = "WU"
        Me.Label51.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtShearModulusYZOrth3D
        '
        Me.txtShearModulusYZOrth3D.Location = New System.Drawing.Point(39, 172)
        Me.txtShearModulusYZOrth3D.Name = "txtShearModulusYZOrth3D"
        Me.txtShearModulusYZOrth3D.Size = New System.Drawing.Size(110, 21)
        Me.txtShearModulusYZOrth3D.TabIndex = 69
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Location = New System.Drawing.Point(6, 175)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(25, 15)
        Me.Label52.TabIndex = 247
        Me.Label52.Text = "VW"
        Me.Label52.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtShearModulusXYOrth3D
        '
        Me.txtShearModulusXYOrth3D.Location = New System.Drawing.Point(39, 145)
        Me.txtShearModulusXYOrth3D.Name = "txtShearModulusXYOrth3D"
        Me.txtShearModulusXYOrth3D.Size = New System.Drawing.Size(110, 21)
        Me.txtShearModulusXYOrth3D.TabIndex = 67
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Location = New System.Drawing.Point(6, 124)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(92, 15)
        Me.Label53.TabIndex = 245
        Me.Label53.Text = "Shear modulus"
        Me.Label53.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(6, 41)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(16, 15)
        Me.Label46.TabIndex = 244
        Me.Label46.Text = "U"
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtYoungsModulusZOrth3D
        '
        Me.txtYoungsModulusZOrth3D.Location = New System.Drawing.Point(39, 90)
        Me.txtYoungsModulusZOrth3D.Name = "txtYoungsModulusZOrth3D"
        Me.txtYoungsModulusZOrth3D.Size = New System.Drawing.Size(110, 21)
        Me.txtYoungsModulusZOrth3D.TabIndex = 65
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Location = New System.Drawing.Point(6, 93)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(18, 15)
        Me.Label47.TabIndex = 242
        Me.Label47.Text = "W"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtYoungsModulusYOrth3D
        '
        Me.txtYoungsModulusYOrth3D.Location = New System.Drawing.Point(39, 63)
        Me.txtYoungsModulusYOrth3D.Name = "txtYoungsModulusYOrth3D"
        Me.txtYoungsModulusYOrth3D.Size = New System.Drawing.Size(110, 21)
        Me.txtYoungsModulusYOrth3D.TabIndex = 63
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(6, 66)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(14, 15)
        Me.Label48.TabIndex = 240
        Me.Label48.Text = "V"
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtYoungsModulusXOrth3D
        '
        Me.txtYoungsModulusXOrth3D.Location = New System.Drawing.Point(39, 38)
        Me.txtYoungsModulusXOrth3D.Name = "txtYoungsModulusXOrth3D"
        Me.txtYoungsModulusXOrth3D.Size = New System.Drawing.Size(110, 21)
        Me.txtYoungsModulusXOrth3D.TabIndex = 61
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Location = New System.Drawing.Point(6, 17)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(102, 15)
        Me.Label49.TabIndex = 238
        Me.Label49.Text = "Young's modulus"
        Me.Label49.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label58
        '
        Me.Label58.AutoSize = True
        Me.Label58.Location = New System.Drawing.Point(176, 41)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(23, 15)
        Me.Label58.TabIndex = 237
        Me.Label58.Text = "UV"
        Me.Label58.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPoissonRatio3Orth3D
        '
        Me.txtPoissonRatio3Orth3D.Location = New System.Drawing.Point(206, 92)
        Me.txtPoissonRatio3Orth3D.Name = "txtPoissonRatio3Orth3D"
        Me.txtPoissonRatio3Orth3D.Size = New System.Drawing.Size(110, 21)
        Me.txtPoissonRatio3Orth3D.TabIndex = 66
        '
        'Label55
        '
        Me.Label55.AutoSize = True
        Me.Label55.Location = New System.Drawing.Point(176, 93)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(27, 15)
        Me.Label55.TabIndex = 235
        Me.Label55.Text = "WU"
        Me.Label55.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPoissonRatio2Orth3D
        '
        Me.txtPoissonRatio2Orth3D.Location = New System.Drawing.Point(206, 65)
        Me.txtPoissonRatio2Orth3D.Name = "txtPoissonRatio2Orth3D"
        Me.txtPoissonRatio2Orth3D.Size = New System.Drawing.Size(110, 21)
        Me.txtPoissonRatio2Orth3D.TabIndex = 64
        '
        'Label56
        '
        Me.Label56.AutoSize = True
        Me.Label56.Location = New System.Drawing.Point(176, 66)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(25, 15)
        Me.Label56.TabIndex = 233
        Me.Label56.Text = "VW"
        Me.Label56.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPoissonRatio1Orth3D
        '
        Me.txtPoissonRatio1Orth3D.Location = New System.Drawing.Point(206, 38)
        Me.txtPoissonRatio1Orth3D.Name = "txtPoissonRatio1Orth3D"
        Me.txtPoissonRatio1Orth3D.Size = New System.Drawing.Size(110, 21)
        Me.txtPoissonRatio1Orth3D.TabIndex = 62
        '
        'Label57
        '
        Me.Label57.AutoSize = True
        Me.Label57.Location = New System.Drawing.Point(176, 17)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(89, 15)
        Me.Label57.TabIndex = 231
        Me.Label57.Text = "Poisson's ratio"
        Me.Label57.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'grpSpring
        '
        Me.grpSpring.Controls.Add(Me.Label166)
        Me.grpSpring.Controls.Add(Me.txtSpringConstant)
        Me.grpSpring.Controls.Add(Me.Label168)
        Me.grpSpring.Controls.Add(Me.txtFreeLength)
        Me.grpSpring.Location = New System.Drawing.Point(236, 6)
        Me.grpSpring.Name = "grpSpring"
        Me.grpSpring.Size = New System.Drawing.Size(367, 325)
        Me.grpSpring.TabIndex = 150
        Me.grpSpring.TabStop = False
        '
        'Label166
        '
        Me.Label166.AutoSize = True
        Me.Label166.Location = New System.Drawing.Point(6, 23)
        Me.Label166.Name = "Label166"
        Me.Label166.Size = New System.Drawing.Size(93, 15)
        Me.Label166.TabIndex = 106
        Me.Label166.Text = "Spring constant"
        '
        'txtSpringConstant
        '
        Me.txtSpringConstant.Location = New System.Drawing.Point(195, 20)
        Me.txtSpringConstant.Name = "txtSpringConstant"
        Me.txtSpringConstant.Size = New System.Drawing.Size(162, 21)
        Me.txtSpringConstant.TabIndex = 74
        '
        'Label168
        '
        Me.Label168.AutoSize = True
        Me.Label168.Location = New System.Drawing.Point(6, 50)
        Me.Label168.Name = "Label168"
        Me.Label168.Size = New System.Drawing.Size(220, 15)
        Me.Label168.TabIndex = 108
        Me.Label168.Text = "Free length. Leave blank for no preload"
        '
        'txtFreeLength
        '
        Me.txtFreeLength.Location = New System.Drawing.Point(243, 47)
        Me.txtFreeLength.Name = "txtFreeLength"
        Me.txtFreeLength.Size = New System.Drawing.Size(114, 21)
        Me.txtFreeLength.TabIndex = 75
        '
        'grpMeIsotropic
        '
        Me.grpMeIsotropic.Controls.Add(Me.txtSpeedOfSound)
        Me.grpMeIsotropic.Controls.Add(Me.Label11)
        Me.grpMeIsotropic.Controls.Add(Me.TxtThermalExpansion)
        Me.grpMeIsotropic.Controls.Add(Me.Label45)
        Me.grpMeIsotropic.Controls.Add(Me.txtDensity)
        Me.grpMeIsotropic.Controls.Add(Me.Label43)
        Me.grpMeIsotropic.Controls.Add(Me.txtPoissonRatio)
        Me.grpMeIsotropic.Controls.Add(Me.Label38)
        Me.grpMeIsotropic.Controls.Add(Me.txtYoungsModulus)
        Me.grpMeIsotropic.Controls.Add(Me.Label37)
        Me.grpMeIsotropic.Location = New System.Drawing.Point(236, 6)
        Me.grpMeIsotropic.Name = "grpMeIsotropic"
        Me.grpMeIsotropic.Size = New System.Drawing.Size(367, 325)
        Me.grpMeIsotropic.TabIndex = 11
        Me.grpMeIsotropic.TabStop = False
        '
        'txtSpeedOfSound
        '
        Me.txtSpeedOfSound.Location = New System.Drawing.Point(196, 122)
        Me.txtSpeedOfSound.Name = "txtSpeedOfSound"
        Me.txtSpeedOfSound.Size = New System.Drawing.Size(160, 21)
        Me.txtSpeedOfSound.TabIndex = 80
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 125)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(94, 15)
        Me.Label11.TabIndex = 215
        Me.Label11.Text = "Speed of sound"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtThermalExpansion
        '
        Me.TxtThermalExpansion.Location = New System.Drawing.Point(196, 95)
        Me.TxtThermalExpansion.Name = "TxtThermalExpansion"
        Me.TxtThermalExpansion.Size = New System.Drawing.Size(160, 21)
        Me.TxtThermalExpansion.TabIndex = 79
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Location = New System.Drawing.Point(6, 98)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(171, 15)
        Me.Label45.TabIndex = 213
        Me.Label45.Text = "Thermal expansion coefficient"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDensity
        '
        Me.txtDensity.Location = New System.Drawing.Point(196, 68)
        Me.txtDensity.Name = "txtDensity"
        Me.txtDensity.Size = New System.Drawing.Size(160, 21)
        Me.txtDensity.TabIndex = 78
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Location = New System.Drawing.Point(6, 71)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(48, 15)
        Me.Label43.TabIndex = 209
        Me.Label43.Text = "Density"
        Me.Label43.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPoissonRatio
        '
        Me.txtPoissonRatio.Location = New System.Drawing.Point(196, 41)
        Me.txtPoissonRatio.Name = "txtPoissonRatio"
        Me.txtPoissonRatio.Size = New System.Drawing.Size(160, 21)
        Me.txtPoissonRatio.TabIndex = 77
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(6, 44)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(89, 15)
        Me.Label38.TabIndex = 207
        Me.Label38.Text = "Poisson's ratio"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtYoungsModulus
        '
        Me.txtYoungsModulus.Location = New System.Drawing.Point(196, 14)
        Me.txtYoungsModulus.Name = "txtYoungsModulus"
        Me.txtYoungsModulus.Size = New System.Drawing.Size(160, 21)
        Me.txtYoungsModulus.TabIndex = 76
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(6, 17)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(102, 15)
        Me.Label37.TabIndex = 205
        Me.Label37.Text = "Young's modulus"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'grpLaminate
        '
        Me.grpLaminate.Controls.Add(Me.txtLaminateLayers)
        Me.grpLaminate.Controls.Add(Me.Label17)
        Me.grpLaminate.Location = New System.Drawing.Point(121, 6)
        Me.grpLaminate.Name = "grpLaminate"
        Me.grpLaminate.Size = New System.Drawing.Size(482, 325)
        Me.grpLaminate.TabIndex = 152
        Me.grpLaminate.TabStop = False
        '
        'txtLaminateLayers
        '
        Me.txtLaminateLayers.AcceptsReturn = True
        Me.txtLaminateLayers.Location = New System.Drawing.Point(6, 141)
        Me.txtLaminateLayers.Multiline = True
        Me.txtLaminateLayers.Name = "txtLaminateLayers"
        Me.txtLaminateLayers.Size = New System.Drawing.Size(465, 172)
        Me.txtLaminateLayers.TabIndex = 81
        Me.txtLaminateLayers.WordWrap = False
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(6, 88)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(322, 30)
        Me.Label17.TabIndex = 278
        Me.Label17.Text = "Enter each layer's data on a seperate line." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Thickness, Angle (degrees), E1, E" & _
            "2, Nu12, G12, G23, G31" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'TabPageThermal
        '
        Me.TabPageThermal.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageThermal.Controls.Add(Me.rdoThOrthotropicLocal)
        Me.TabPageThermal.Controls.Add(Me.rdoThermNone)
        Me.TabPageThermal.Controls.Add(Me.rdoThTempDep)
        Me.TabPageThermal.Controls.Add(Me.rdoThIsotropic)
        Me.TabPageThermal.Controls.Add(Me.grpThTempDep)
        Me.TabPageThermal.Controls.Add(Me.grpThIsotropic)
        Me.TabPageThermal.Controls.Add(Me.grpThOrthotropicLocal)
        Me.TabPageThermal.Location = New System.Drawing.Point(4, 24)
        Me.TabPageThermal.Name = "TabPageThermal"
        Me.TabPageThermal.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageThermal.Size = New System.Drawing.Size(609, 338)
        Me.TabPageThermal.TabIndex = 2
        Me.TabPageThermal.Text = "Thermal"
        '
        'rdoThOrthotropicLocal
        '
        Me.rdoThOrthotropicLocal.AutoSize = True
        Me.rdoThOrthotropicLocal.Location = New System.Drawing.Point(6, 56)
        Me.rdoThOrthotropicLocal.Name = "rdoThOrthotropicLocal"
        Me.rdoThOrthotropicLocal.Size = New System.Drawing.Size(85, 19)
        Me.rdoThOrthotropicLocal.TabIndex = 91
        Me.rdoThOrthotropicLocal.Text = "Orthotropic"
        Me.rdoThOrthotropicLocal.UseVisualStyleBackColor = True
        '
        'rdoThermNone
        '
        Me.rdoThermNone.AutoSize = True
        Me.rdoThermNone.Location = New System.Drawing.Point(6, 6)
        Me.rdoThermNone.Name = "rdoThermNone"
        Me.rdoThermNone.Size = New System.Drawing.Size(55, 19)
        Me.rdoThermNone.TabIndex = 89
        Me.rdoThermNone.TabStop = True
        Me.rdoThermNone.Text = "None"
        Me.rdoThermNone.UseVisualStyleBackColor = True
        '
        'rdoThTempDep
        '
        Me.rdoThTempDep.AutoSize = True
        Me.rdoThTempDep.Location = New System.Drawing.Point(6, 81)
        Me.rdoThTempDep.Name = "rdoThTempDep"
        Me.rdoThTempDep.Size = New System.Drawing.Size(157, 19)
        Me.rdoThTempDep.TabIndex = 92
        Me.rdoThTempDep.Text = "Temperature dependent"
        Me.rdoThTempDep.UseVisualStyleBackColor = True
        '
        'rdoThIsotropic
        '
        Me.rdoThIsotropic.AutoSize = True
        Me.rdoThIsotropic.Checked = True
        Me.rdoThIsotropic.Location = New System.Drawing.Point(6, 31)
        Me.rdoThIsotropic.Name = "rdoThIsotropic"
        Me.rdoThIsotropic.Size = New System.Drawing.Size(72, 19)
        Me.rdoThIsotropic.TabIndex = 90
        Me.rdoThIsotropic.TabStop = True
        Me.rdoThIsotropic.Text = "Isotropic"
        Me.rdoThIsotropic.UseVisualStyleBackColor = True
        '
        'grpThTempDep
        '
        Me.grpThTempDep.Controls.Add(Me.txtTempDepCp)
        Me.grpThTempDep.Controls.Add(Me.txtTepDepThCond)
        Me.grpThTempDep.Controls.Add(Me.Label154)
        Me.grpThTempDep.Controls.Add(Me.Label152)
        Me.grpThTempDep.Controls.Add(Me.Label133)
        Me.grpThTempDep.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpThTempDep.Location = New System.Drawing.Point(276, 6)
        Me.grpThTempDep.Name = "grpThTempDep"
        Me.grpThTempDep.Size = New System.Drawing.Size(327, 325)
        Me.grpThTempDep.TabIndex = 17
        Me.grpThTempDep.TabStop = False
        '
        'txtTempDepCp
        '
        Me.txtTempDepCp.AcceptsReturn = True
        Me.txtTempDepCp.Location = New System.Drawing.Point(9, 211)
        Me.txtTempDepCp.Multiline = True
        Me.txtTempDepCp.Name = "txtTempDepCp"
        Me.txtTempDepCp.Size = New System.Drawing.Size(312, 108)
        Me.txtTempDepCp.TabIndex = 94
        Me.txtTempDepCp.WordWrap = False
        '
        'txtTepDepThCond
        '
        Me.txtTepDepThCond.AcceptsReturn = True
        Me.txtTepDepThCond.Location = New System.Drawing.Point(9, 62)
        Me.txtTepDepThCond.Multiline = True
        Me.txtTepDepThCond.Name = "txtTepDepThCond"
        Me.txtTepDepThCond.Size = New System.Drawing.Size(312, 108)
        Me.txtTepDepThCond.TabIndex = 93
        Me.txtTepDepThCond.WordWrap = False
        '
        'Label154
        '
        Me.Label154.AutoSize = True
        Me.Label154.Location = New System.Drawing.Point(6, 193)
        Me.Label154.Name = "Label154"
        Me.Label154.Size = New System.Drawing.Size(153, 15)
        Me.Label154.TabIndex = 2
        Me.Label154.Text = "Temperature, Specific heat"
        '
        'Label152
        '
        Me.Label152.AutoSize = True
        Me.Label152.Location = New System.Drawing.Point(6, 44)
        Me.Label152.Name = "Label152"
        Me.Label152.Size = New System.Drawing.Size(194, 15)
        Me.Label152.TabIndex = 1
        Me.Label152.Text = "Temperature, Thermal conductivity"
        '
        'Label133
        '
        Me.Label133.AutoSize = True
        Me.Label133.Location = New System.Drawing.Point(6, 17)
        Me.Label133.Name = "Label133"
        Me.Label133.Size = New System.Drawing.Size(199, 15)
        Me.Label133.TabIndex = 0
        Me.Label133.Text = "Enter each data point on a new line"
        '
        'grpThIsotropic
        '
        Me.grpThIsotropic.Controls.Add(Me.txtSpecificHeatIso)
        Me.grpThIsotropic.Controls.Add(Me.Label110)
        Me.grpThIsotropic.Controls.Add(Me.txtThermalCond)
        Me.grpThIsotropic.Controls.Add(Me.Label109)
        Me.grpThIsotropic.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpThIsotropic.Location = New System.Drawing.Point(276, 6)
        Me.grpThIsotropic.Name = "grpThIsotropic"
        Me.grpThIsotropic.Size = New System.Drawing.Size(327, 325)
        Me.grpThIsotropic.TabIndex = 14
        Me.grpThIsotropic.TabStop = False
        '
        'txtSpecificHeatIso
        '
        Me.txtSpecificHeatIso.Location = New System.Drawing.Point(141, 41)
        Me.txtSpecificHeatIso.Name = "txtSpecificHeatIso"
        Me.txtSpecificHeatIso.Size = New System.Drawing.Size(180, 21)
        Me.txtSpecificHeatIso.TabIndex = 96
        '
        'Label110
        '
        Me.Label110.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label110.AutoSize = True
        Me.Label110.Location = New System.Drawing.Point(6, 44)
        Me.Label110.Name = "Label110"
        Me.Label110.Size = New System.Drawing.Size(77, 15)
        Me.Label110.TabIndex = 205
        Me.Label110.Text = "Specific heat"
        Me.Label110.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtThermalCond
        '
        Me.txtThermalCond.Location = New System.Drawing.Point(141, 14)
        Me.txtThermalCond.Name = "txtThermalCond"
        Me.txtThermalCond.Size = New System.Drawing.Size(180, 21)
        Me.txtThermalCond.TabIndex = 95
        '
        'Label109
        '
        Me.Label109.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label109.AutoSize = True
        Me.Label109.Location = New System.Drawing.Point(6, 17)
        Me.Label109.Name = "Label109"
        Me.Label109.Size = New System.Drawing.Size(118, 15)
        Me.Label109.TabIndex = 203
        Me.Label109.Text = "Thermal conductivity"
        Me.Label109.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'grpThOrthotropicLocal
        '
        Me.grpThOrthotropicLocal.Controls.Add(Me.txtThermalCondW)
        Me.grpThOrthotropicLocal.Controls.Add(Me.lblThermalCondW)
        Me.grpThOrthotropicLocal.Controls.Add(Me.txtSpecificHeatLocal)
        Me.grpThOrthotropicLocal.Controls.Add(Me.lblSpecificHeatLocal)
        Me.grpThOrthotropicLocal.Controls.Add(Me.txtThermalCondV)
        Me.grpThOrthotropicLocal.Controls.Add(Me.lblThermalCondV)
        Me.grpThOrthotropicLocal.Controls.Add(Me.txtThermalCondU)
        Me.grpThOrthotropicLocal.Controls.Add(Me.lblThermalCondU)
        Me.grpThOrthotropicLocal.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpThOrthotropicLocal.Location = New System.Drawing.Point(276, 6)
        Me.grpThOrthotropicLocal.Name = "grpThOrthotropicLocal"
        Me.grpThOrthotropicLocal.Size = New System.Drawing.Size(327, 325)
        Me.grpThOrthotropicLocal.TabIndex = 151
        Me.grpThOrthotropicLocal.TabStop = False
        '
        'txtThermalCondW
        '
        Me.txtThermalCondW.Location = New System.Drawing.Point(141, 68)
        Me.txtThermalCondW.Name = "txtThermalCondW"
        Me.txtThermalCondW.Size = New System.Drawing.Size(180, 21)
        Me.txtThermalCondW.TabIndex = 99
        '
        'lblThermalCondW
        '
        Me.lblThermalCondW.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblThermalCondW.AutoSize = True
        Me.lblThermalCondW.Location = New System.Drawing.Point(6, 71)
        Me.lblThermalCondW.Name = "lblThermalCondW"
        Me.lblThermalCondW.Size = New System.Drawing.Size(132, 15)
        Me.lblThermalCondW.TabIndex = 211
        Me.lblThermalCondW.Text = "Thermal conductivity W"
        Me.lblThermalCondW.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSpecificHeatLocal
        '
        Me.txtSpecificHeatLocal.Location = New System.Drawing.Point(141, 95)
        Me.txtSpecificHeatLocal.Name = "txtSpecificHeatLocal"
        Me.txtSpecificHeatLocal.Size = New System.Drawing.Size(180, 21)
        Me.txtSpecificHeatLocal.TabIndex = 100
        '
        'lblSpecificHeatLocal
        '
        Me.lblSpecificHeatLocal.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSpecificHeatLocal.AutoSize = True
        Me.lblSpecificHeatLocal.Location = New System.Drawing.Point(6, 98)
        Me.lblSpecificHeatLocal.Name = "lblSpecificHeatLocal"
        Me.lblSpecificHeatLocal.Size = New System.Drawing.Size(77, 15)
        Me.lblSpecificHeatLocal.TabIndex = 209
        Me.lblSpecificHeatLocal.Text = "Specific heat"
        Me.lblSpecificHeatLocal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtThermalCondV
        '
        Me.txtThermalCondV.Location = New System.Drawing.Point(141, 41)
        Me.txtThermalCondV.Name = "txtThermalCondV"
        Me.txtThermalCondV.Size = New System.Drawing.Size(180, 21)
        Me.txtThermalCondV.TabIndex = 98
        '
        'lblThermalCondV
        '
        Me.lblThermalCondV.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblThermalCondV.AutoSize = True
        Me.lblThermalCondV.Location = New System.Drawing.Point(6, 44)
        Me.lblThermalCondV.Name = "lblThermalCondV"
        Me.lblThermalCondV.Size = New System.Drawing.Size(128, 15)
        Me.lblThermalCondV.TabIndex = 205
        Me.lblThermalCondV.Text = "Thermal conductivity V"
        Me.lblThermalCondV.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtThermalCondU
        '
        Me.txtThermalCondU.Location = New System.Drawing.Point(141, 14)
        Me.txtThermalCondU.Name = "txtThermalCondU"
        Me.txtThermalCondU.Size = New System.Drawing.Size(180, 21)
        Me.txtThermalCondU.TabIndex = 97
        '
        'lblThermalCondU
        '
        Me.lblThermalCondU.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblThermalCondU.AutoSize = True
        Me.lblThermalCondU.Location = New System.Drawing.Point(6, 17)
        Me.lblThermalCondU.Name = "lblThermalCondU"
        Me.lblThermalCondU.Size = New System.Drawing.Size(130, 15)
        Me.lblThermalCondU.TabIndex = 203
        Me.lblThermalCondU.Text = "Thermal conductivity U"
        Me.lblThermalCondU.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPageFluid
        '
        Me.TabPageFluid.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageFluid.Controls.Add(Me.rdoFlHerschelBulkley)
        Me.TabPageFluid.Controls.Add(Me.rdoFlNewtonian)
        Me.TabPageFluid.Controls.Add(Me.rdoFluidNone)
        Me.TabPageFluid.Controls.Add(Me.grpFlNewtonian)
        Me.TabPageFluid.Controls.Add(Me.grpFlHerschelBulkley)
        Me.TabPageFluid.Location = New System.Drawing.Point(4, 24)
        Me.TabPageFluid.Name = "TabPageFluid"
        Me.TabPageFluid.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageFluid.Size = New System.Drawing.Size(609, 338)
        Me.TabPageFluid.TabIndex = 3
        Me.TabPageFluid.Text = "Fluid"
        '
        'rdoFlHerschelBulkley
        '
        Me.rdoFlHerschelBulkley.AutoSize = True
        Me.rdoFlHerschelBulkley.Location = New System.Drawing.Point(6, 56)
        Me.rdoFlHerschelBulkley.Name = "rdoFlHerschelBulkley"
        Me.rdoFlHerschelBulkley.Size = New System.Drawing.Size(118, 19)
        Me.rdoFlHerschelBulkley.TabIndex = 103
        Me.rdoFlHerschelBulkley.Text = "Herschel-Bulkley"
        Me.rdoFlHerschelBulkley.UseVisualStyleBackColor = True
        '
        'rdoFlNewtonian
        '
        Me.rdoFlNewtonian.AutoSize = True
        Me.rdoFlNewtonian.Location = New System.Drawing.Point(6, 31)
        Me.rdoFlNewtonian.Name = "rdoFlNewtonian"
        Me.rdoFlNewtonian.Size = New System.Drawing.Size(84, 19)
        Me.rdoFlNewtonian.TabIndex = 102
        Me.rdoFlNewtonian.Text = "Newtonian"
        Me.rdoFlNewtonian.UseVisualStyleBackColor = True
        '
        'rdoFluidNone
        '
        Me.rdoFluidNone.AutoSize = True
        Me.rdoFluidNone.Location = New System.Drawing.Point(6, 6)
        Me.rdoFluidNone.Name = "rdoFluidNone"
        Me.rdoFluidNone.Size = New System.Drawing.Size(55, 19)
        Me.rdoFluidNone.TabIndex = 101
        Me.rdoFluidNone.Text = "None"
        Me.rdoFluidNone.UseVisualStyleBackColor = True
        '
        'grpFlNewtonian
        '
        Me.grpFlNewtonian.Controls.Add(Me.txtViscosity2)
        Me.grpFlNewtonian.Controls.Add(Me.Label119)
        Me.grpFlNewtonian.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpFlNewtonian.Location = New System.Drawing.Point(276, 6)
        Me.grpFlNewtonian.Name = "grpFlNewtonian"
        Me.grpFlNewtonian.Size = New System.Drawing.Size(327, 325)
        Me.grpFlNewtonian.TabIndex = 152
        Me.grpFlNewtonian.TabStop = False
        '
        'txtViscosity2
        '
        Me.txtViscosity2.Location = New System.Drawing.Point(141, 14)
        Me.txtViscosity2.Name = "txtViscosity2"
        Me.txtViscosity2.Size = New System.Drawing.Size(180, 21)
        Me.txtViscosity2.TabIndex = 104
        '
        'Label119
        '
        Me.Label119.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label119.AutoSize = True
        Me.Label119.Location = New System.Drawing.Point(6, 17)
        Me.Label119.Name = "Label119"
        Me.Label119.Size = New System.Drawing.Size(104, 15)
        Me.Label119.TabIndex = 207
        Me.Label119.Text = "Dynamic viscosity"
        Me.Label119.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'grpFlHerschelBulkley
        '
        Me.grpFlHerschelBulkley.Controls.Add(Me.txtExponentn2)
        Me.grpFlHerschelBulkley.Controls.Add(Me.Label120)
        Me.grpFlHerschelBulkley.Controls.Add(Me.txtConsistence2)
        Me.grpFlHerschelBulkley.Controls.Add(Me.Label121)
        Me.grpFlHerschelBulkley.Controls.Add(Me.txtCriticalStress2)
        Me.grpFlHerschelBulkley.Controls.Add(Me.Label122)
        Me.grpFlHerschelBulkley.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpFlHerschelBulkley.Location = New System.Drawing.Point(276, 6)
        Me.grpFlHerschelBulkley.Name = "grpFlHerschelBulkley"
        Me.grpFlHerschelBulkley.Size = New System.Drawing.Size(327, 325)
        Me.grpFlHerschelBulkley.TabIndex = 153
        Me.grpFlHerschelBulkley.TabStop = False
        '
        'txtExponentn2
        '
        Me.txtExponentn2.Location = New System.Drawing.Point(141, 68)
        Me.txtExponentn2.Name = "txtExponentn2"
        Me.txtExponentn2.Size = New System.Drawing.Size(180, 21)
        Me.txtExponentn2.TabIndex = 107
        '
        'Label120
        '
        Me.Label120.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label120.AutoSize = True
        Me.Label120.Location = New System.Drawing.Point(6, 71)
        Me.Label120.Name = "Label120"
        Me.Label120.Size = New System.Drawing.Size(132, 15)
        Me.Label120.TabIndex = 213
        Me.Label120.Text = "Flow behaviour index n"
        Me.Label120.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtConsistence2
        '
        Me.txtConsistence2.Location = New System.Drawing.Point(141, 41)
        Me.txtConsistence2.Name = "txtConsistence2"
        Me.txtConsistence2.Size = New System.Drawing.Size(180, 21)
        Me.txtConsistence2.TabIndex = 106
        '
        'Label121
        '
        Me.Label121.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label121.AutoSize = True
        Me.Label121.Location = New System.Drawing.Point(6, 44)
        Me.Label121.Name = "Label121"
        Me.Label121.Size = New System.Drawing.Size(118, 15)
        Me.Label121.TabIndex = 211
        Me.Label121.Text = "Consistency index K"
        Me.Label121.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCriticalStress2
        '
        Me.txtCriticalStress2.Location = New System.Drawing.Point(141, 14)
        Me.txtCriticalStress2.Name = "txtCriticalStress2"
        Me.txtCriticalStress2.Size = New System.Drawing.Size(180, 21)
        Me.txtCriticalStress2.TabIndex = 105
        '
        'Label122
        '
        Me.Label122.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label122.AutoSize = True
        Me.Label122.Location = New System.Drawing.Point(6, 17)
        Me.Label122.Name = "Label122"
        Me.Label122.Size = New System.Drawing.Size(118, 15)
        Me.Label122.TabIndex = 209
        Me.Label122.Text = "Critical shear stress"
        Me.Label122.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPageEM
        '
        Me.TabPageEM.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageEM.Controls.Add(Me.rdoEMNone)
        Me.TabPageEM.Controls.Add(Me.rdoEMExtensive)
        Me.TabPageEM.Controls.Add(Me.rdoEMOrthotropic)
        Me.TabPageEM.Controls.Add(Me.rdoEMIsotropic)
        Me.TabPageEM.Controls.Add(Me.grpEMOrthotropic)
        Me.TabPageEM.Controls.Add(Me.grpEMExtensive)
        Me.TabPageEM.Controls.Add(Me.grpEMIsotropic)
        Me.TabPageEM.Location = New System.Drawing.Point(4, 24)
        Me.TabPageEM.Name = "TabPageEM"
        Me.TabPageEM.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageEM.Size = New System.Drawing.Size(609, 338)
        Me.TabPageEM.TabIndex = 4
        Me.TabPageEM.Text = "Electromagnetic"
        '
        'rdoEMNone
        '
        Me.rdoEMNone.AutoSize = True
        Me.rdoEMNone.Location = New System.Drawing.Point(6, 6)
        Me.rdoEMNone.Name = "rdoEMNone"
        Me.rdoEMNone.Size = New System.Drawing.Size(55, 19)
        Me.rdoEMNone.TabIndex = 108
        Me.rdoEMNone.TabStop = True
        Me.rdoEMNone.Text = "None"
        Me.rdoEMNone.UseVisualStyleBackColor = True
        '
        'rdoEMExtensive
        '
        Me.rdoEMExtensive.AutoSize = True
        Me.rdoEMExtensive.Location = New System.Drawing.Point(6, 81)
        Me.rdoEMExtensive.Name = "rdoEMExtensive"
        Me.rdoEMExtensive.Size = New System.Drawing.Size(77, 19)
        Me.rdoEMExtensive.TabIndex = 111
        Me.rdoEMExtensive.TabStop = True
        Me.rdoEMExtensive.Text = "Extensive"
        Me.rdoEMExtensive.UseVisualStyleBackColor = True
        '
        'rdoEMOrthotropic
        '
        Me.rdoEMOrthotropic.AutoSize = True
        Me.rdoEMOrthotropic.Location = New System.Drawing.Point(6, 56)
        Me.rdoEMOrthotropic.Name = "rdoEMOrthotropic"
        Me.rdoEMOrthotropic.Size = New System.Drawing.Size(85, 19)
        Me.rdoEMOrthotropic.TabIndex = 110
        Me.rdoEMOrthotropic.TabStop = True
        Me.rdoEMOrthotropic.Text = "Orthotropic"
        Me.rdoEMOrthotropic.UseVisualStyleBackColor = True
        '
        'rdoEMIsotropic
        '
        Me.rdoEMIsotropic.AutoSize = True
        Me.rdoEMIsotropic.Location = New System.Drawing.Point(6, 31)
        Me.rdoEMIsotropic.Name = "rdoEMIsotropic"
        Me.rdoEMIsotropic.Size = New System.Drawing.Size(72, 19)
        Me.rdoEMIsotropic.TabIndex = 109
        Me.rdoEMIsotropic.TabStop = True
        Me.rdoEMIsotropic.Text = "Isotropic"
        Me.rdoEMIsotropic.UseVisualStyleBackColor = True
        '
        'grpEMOrthotropic
        '
        Me.grpEMOrthotropic.Controls.Add(Me.txtPermeabilityZ)
        Me.grpEMOrthotropic.Controls.Add(Me.Label180)
        Me.grpEMOrthotropic.Controls.Add(Me.txtPermeabilityY)
        Me.grpEMOrthotropic.Controls.Add(Me.Label179)
        Me.grpEMOrthotropic.Controls.Add(Me.txtPermeabilityX)
        Me.grpEMOrthotropic.Controls.Add(Me.Label178)
        Me.grpEMOrthotropic.Controls.Add(Me.txtConductivityZ)
        Me.grpEMOrthotropic.Controls.Add(Me.Label177)
        Me.grpEMOrthotropic.Controls.Add(Me.txtConductivityY)
        Me.grpEMOrthotropic.Controls.Add(Me.Label176)
        Me.grpEMOrthotropic.Controls.Add(Me.txtConductivityX)
        Me.grpEMOrthotropic.Controls.Add(Me.Label175)
        Me.grpEMOrthotropic.Controls.Add(Me.txtPermittivityZ)
        Me.grpEMOrthotropic.Controls.Add(Me.Label130)
        Me.grpEMOrthotropic.Controls.Add(Me.txtPermittivityY)
        Me.grpEMOrthotropic.Controls.Add(Me.Label131)
        Me.grpEMOrthotropic.Controls.Add(Me.txtPermittivityX)
        Me.grpEMOrthotropic.Controls.Add(Me.Label132)
        Me.grpEMOrthotropic.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpEMOrthotropic.Location = New System.Drawing.Point(276, 6)
        Me.grpEMOrthotropic.Name = "grpEMOrthotropic"
        Me.grpEMOrthotropic.Size = New System.Drawing.Size(327, 325)
        Me.grpEMOrthotropic.TabIndex = 19
        Me.grpEMOrthotropic.TabStop = False
        '
        'txtPermeabilityZ
        '
        Me.txtPermeabilityZ.Location = New System.Drawing.Point(141, 230)
        Me.txtPermeabilityZ.Name = "txtPermeabilityZ"
        Me.txtPermeabilityZ.Size = New System.Drawing.Size(180, 21)
        Me.txtPermeabilityZ.TabIndex = 120
        '
        'Label180
        '
        Me.Label180.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label180.AutoSize = True
        Me.Label180.Location = New System.Drawing.Point(6, 233)
        Me.Label180.Name = "Label180"
        Me.Label180.Size = New System.Drawing.Size(89, 15)
        Me.Label180.TabIndex = 221
        Me.Label180.Text = "Permeability W"
        Me.Label180.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPermeabilityY
        '
        Me.txtPermeabilityY.Location = New System.Drawing.Point(141, 203)
        Me.txtPermeabilityY.Name = "txtPermeabilityY"
        Me.txtPermeabilityY.Size = New System.Drawing.Size(180, 21)
        Me.txtPermeabilityY.TabIndex = 119
        '
        'Label179
        '
        Me.Label179.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label179.AutoSize = True
        Me.Label179.Location = New System.Drawing.Point(6, 206)
        Me.Label179.Name = "Label179"
        Me.Label179.Size = New System.Drawing.Size(85, 15)
        Me.Label179.TabIndex = 219
        Me.Label179.Text = "Permeability V"
        Me.Label179.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPermeabilityX
        '
        Me.txtPermeabilityX.Location = New System.Drawing.Point(141, 176)
        Me.txtPermeabilityX.Name = "txtPermeabilityX"
        Me.txtPermeabilityX.Size = New System.Drawing.Size(180, 21)
        Me.txtPermeabilityX.TabIndex = 118
        '
        'Label178
        '
        Me.Label178.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label178.AutoSize = True
        Me.Label178.Location = New System.Drawing.Point(6, 179)
        Me.Label178.Name = "Label178"
        Me.Label178.Size = New System.Drawing.Size(87, 15)
        Me.Label178.TabIndex = 217
        Me.Label178.Text = "Permeability U"
        Me.Label178.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtConductivityZ
        '
        Me.txtConductivityZ.Location = New System.Drawing.Point(141, 68)
        Me.txtConductivityZ.Name = "txtConductivityZ"
        Me.txtConductivityZ.Size = New System.Drawing.Size(180, 21)
        Me.txtConductivityZ.TabIndex = 114
        '
        'Label177
        '
        Me.Label177.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label177.AutoSize = True
        Me.Label177.Location = New System.Drawing.Point(6, 71)
        Me.Label177.Name = "Label177"
        Me.Label177.Size = New System.Drawing.Size(86, 15)
        Me.Label177.TabIndex = 215
        Me.Label177.Text = "Conductivity W"
        Me.Label177.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtConductivityY
        '
        Me.txtConductivityY.Location = New System.Drawing.Point(141, 41)
        Me.txtConductivityY.Name = "txtConductivityY"
        Me.txtConductivityY.Size = New System.Drawing.Size(180, 21)
        Me.txtConductivityY.TabIndex = 113
        '
        'Label176
        '
        Me.Label176.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label176.AutoSize = True
        Me.Label176.Location = New System.Drawing.Point(6, 44)
        Me.Label176.Name = "Label176"
        Me.Label176.Size = New System.Drawing.Size(82, 15)
        Me.Label176.TabIndex = 213
        Me.Label176.Text = "Conductivity V"
        Me.Label176.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtConductivityX
        '
        Me.txtConductivityX.Location = New System.Drawing.Point(141, 14)
        Me.txtConductivityX.Name = "txtConductivityX"
        Me.txtConductivityX.Size = New System.Drawing.Size(180, 21)
        Me.txtConductivityX.TabIndex = 112
        '
        'Label175
        '
        Me.Label175.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label175.AutoSize = True
        Me.Label175.Location = New System.Drawing.Point(6, 17)
        Me.Label175.Name = "Label175"
        Me.Label175.Size = New System.Drawing.Size(84, 15)
        Me.Label175.TabIndex = 211
        Me.Label175.Text = "Conductivity U"
        Me.Label175.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPermittivityZ
        '
        Me.txtPermittivityZ.Location = New System.Drawing.Point(141, 149)
        Me.txtPermittivityZ.Name = "txtPermittivityZ"
        Me.txtPermittivityZ.Size = New System.Drawing.Size(180, 21)
        Me.txtPermittivityZ.TabIndex = 117
        '
        'Label130
        '
        Me.Label130.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label130.AutoSize = True
        Me.Label130.Location = New System.Drawing.Point(6, 152)
        Me.Label130.Name = "Label130"
        Me.Label130.Size = New System.Drawing.Size(125, 15)
        Me.Label130.TabIndex = 207
        Me.Label130.Text = "Relative permittivity W"
        Me.Label130.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPermittivityY
        '
        Me.txtPermittivityY.Location = New System.Drawing.Point(141, 122)
        Me.txtPermittivityY.Name = "txtPermittivityY"
        Me.txtPermittivityY.Size = New System.Drawing.Size(180, 21)
        Me.txtPermittivityY.TabIndex = 116
        '
        'Label131
        '
        Me.Label131.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label131.AutoSize = True
        Me.Label131.Location = New System.Drawing.Point(6, 125)
        Me.Label131.Name = "Label131"
        Me.Label131.Size = New System.Drawing.Size(121, 15)
        Me.Label131.TabIndex = 205
        Me.Label131.Text = "Relative permittivity V"
        Me.Label131.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPermittivityX
        '
        Me.txtPermittivityX.Location = New System.Drawing.Point(141, 95)
        Me.txtPermittivityX.Name = "txtPermittivityX"
        Me.txtPermittivityX.Size = New System.Drawing.Size(180, 21)
        Me.txtPermittivityX.TabIndex = 115
        '
        'Label132
        '
        Me.Label132.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label132.AutoSize = True
        Me.Label132.Location = New System.Drawing.Point(6, 98)
        Me.Label132.Name = "Label132"
        Me.Label132.Size = New System.Drawing.Size(123, 15)
        Me.Label132.TabIndex = 203
        Me.Label132.Text = "Relative permittivity U"
        Me.Label132.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'grpEMExtensive
        '
        Me.grpEMExtensive.Controls.Add(Me.txtResistance)
        Me.grpEMExtensive.Controls.Add(Me.Label164)
        Me.grpEMExtensive.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpEMExtensive.Location = New System.Drawing.Point(276, 6)
        Me.grpEMExtensive.Name = "grpEMExtensive"
        Me.grpEMExtensive.Size = New System.Drawing.Size(327, 325)
        Me.grpEMExtensive.TabIndex = 22
        Me.grpEMExtensive.TabStop = False
        '
        'txtResistance
        '
        Me.txtResistance.Location = New System.Drawing.Point(141, 12)
        Me.txtResistance.Name = "txtResistance"
        Me.txtResistance.Size = New System.Drawing.Size(180, 21)
        Me.txtResistance.TabIndex = 121
        '
        'Label164
        '
        Me.Label164.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label164.AutoSize = True
        Me.Label164.Location = New System.Drawing.Point(6, 15)
        Me.Label164.Name = "Label164"
        Me.Label164.Size = New System.Drawing.Size(70, 15)
        Me.Label164.TabIndex = 205
        Me.Label164.Text = "Resistance"
        Me.Label164.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'grpEMIsotropic
        '
        Me.grpEMIsotropic.Controls.Add(Me.txtPermeability)
        Me.grpEMIsotropic.Controls.Add(Me.Label174)
        Me.grpEMIsotropic.Controls.Add(Me.txtConductivity)
        Me.grpEMIsotropic.Controls.Add(Me.Label36)
        Me.grpEMIsotropic.Controls.Add(Me.txtPermittivity)
        Me.grpEMIsotropic.Controls.Add(Me.Label134)
        Me.grpEMIsotropic.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpEMIsotropic.Location = New System.Drawing.Point(276, 6)
        Me.grpEMIsotropic.Name = "grpEMIsotropic"
        Me.grpEMIsotropic.Size = New System.Drawing.Size(327, 325)
        Me.grpEMIsotropic.TabIndex = 18
        Me.grpEMIsotropic.TabStop = False
        '
        'txtPermeability
        '
        Me.txtPermeability.Location = New System.Drawing.Point(141, 66)
        Me.txtPermeability.Name = "txtPermeability"
        Me.txtPermeability.Size = New System.Drawing.Size(180, 21)
        Me.txtPermeability.TabIndex = 124
        '
        'Label174
        '
        Me.Label174.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label174.AutoSize = True
        Me.Label174.Location = New System.Drawing.Point(6, 69)
        Me.Label174.Name = "Label174"
        Me.Label174.Size = New System.Drawing.Size(126, 15)
        Me.Label174.TabIndex = 209
        Me.Label174.Text = "Magnetic permeability"
        Me.Label174.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtConductivity
        '
        Me.txtConductivity.Location = New System.Drawing.Point(141, 12)
        Me.txtConductivity.Name = "txtConductivity"
        Me.txtConductivity.Size = New System.Drawing.Size(180, 21)
        Me.txtConductivity.TabIndex = 122
        '
        'Label36
        '
        Me.Label36.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(6, 15)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(72, 15)
        Me.Label36.TabIndex = 207
        Me.Label36.Text = "Conductivity"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPermittivity
        '
        Me.txtPermittivity.Location = New System.Drawing.Point(141, 39)
        Me.txtPermittivity.Name = "txtPermittivity"
        Me.txtPermittivity.Size = New System.Drawing.Size(180, 21)
        Me.txtPermittivity.TabIndex = 123
        '
        'Label134
        '
        Me.Label134.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label134.AutoSize = True
        Me.Label134.Location = New System.Drawing.Point(6, 42)
        Me.Label134.Name = "Label134"
        Me.Label134.Size = New System.Drawing.Size(111, 15)
        Me.Label134.TabIndex = 203
        Me.Label134.Text = "Relative permittivity"
        Me.Label134.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox105
        '
        Me.TextBox105.Location = New System.Drawing.Point(141, 95)
        Me.TextBox105.Name = "TextBox105"
        Me.TextBox105.Size = New System.Drawing.Size(180, 20)
        Me.TextBox105.TabIndex = 210
        '
        'Label123
        '
        Me.Label123.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label123.AutoSize = True
        Me.Label123.Location = New System.Drawing.Point(6, 98)
        Me.Label123.Name = "Label123"
        Me.Label123.Size = New System.Drawing.Size(83, 13)
        Me.Label123.TabIndex = 209
        Me.Label123.Text = "Specific storage"
        Me.Label123.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox106
        '
        Me.TextBox106.Location = New System.Drawing.Point(141, 68)
        Me.TextBox106.Name = "TextBox106"
        Me.TextBox106.Size = New System.Drawing.Size(180, 20)
        Me.TextBox106.TabIndex = 208
        '
        'Label124
        '
        Me.Label124.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label124.AutoSize = True
        Me.Label124.Location = New System.Drawing.Point(6, 71)
        Me.Label124.Name = "Label124"
        Me.Label124.Size = New System.Drawing.Size(89, 13)
        Me.Label124.TabIndex = 207
        Me.Label124.Text = "Darcy constant Z"
        Me.Label124.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox107
        '
        Me.TextBox107.Location = New System.Drawing.Point(141, 41)
        Me.TextBox107.Name = "TextBox107"
        Me.TextBox107.Size = New System.Drawing.Size(180, 20)
        Me.TextBox107.TabIndex = 206
        '
        'Label125
        '
        Me.Label125.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label125.AutoSize = True
        Me.Label125.Location = New System.Drawing.Point(6, 44)
        Me.Label125.Name = "Label125"
        Me.Label125.Size = New System.Drawing.Size(89, 13)
        Me.Label125.TabIndex = 205
        Me.Label125.Text = "Darcy constant Y"
        Me.Label125.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox108
        '
        Me.TextBox108.Location = New System.Drawing.Point(141, 14)
        Me.TextBox108.Name = "TextBox108"
        Me.TextBox108.Size = New System.Drawing.Size(180, 20)
        Me.TextBox108.TabIndex = 204
        '
        'Label126
        '
        Me.Label126.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label126.AutoSize = True
        Me.Label126.Location = New System.Drawing.Point(6, 17)
        Me.Label126.Name = "Label126"
        Me.Label126.Size = New System.Drawing.Size(89, 13)
        Me.Label126.TabIndex = 203
        Me.Label126.Text = "Darcy constant X"
        Me.Label126.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox109
        '
        Me.TextBox109.Location = New System.Drawing.Point(141, 41)
        Me.TextBox109.Name = "TextBox109"
        Me.TextBox109.Size = New System.Drawing.Size(180, 20)
        Me.TextBox109.TabIndex = 206
        '
        'Label127
        '
        Me.Label127.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label127.AutoSize = True
        Me.Label127.Location = New System.Drawing.Point(6, 44)
        Me.Label127.Name = "Label127"
        Me.Label127.Size = New System.Drawing.Size(83, 13)
        Me.Label127.TabIndex = 205
        Me.Label127.Text = "Specific storage"
        Me.Label127.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox110
        '
        Me.TextBox110.Location = New System.Drawing.Point(141, 14)
        Me.TextBox110.Name = "TextBox110"
        Me.TextBox110.Size = New System.Drawing.Size(180, 20)
        Me.TextBox110.TabIndex = 204
        '
        'Label128
        '
        Me.Label128.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label128.AutoSize = True
        Me.Label128.Location = New System.Drawing.Point(6, 17)
        Me.Label128.Name = "Label128"
        Me.Label128.Size = New System.Drawing.Size(79, 13)
        Me.Label128.TabIndex = 203
        Me.Label128.Text = "Darcy constant"
        Me.Label128.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(556, 384)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 125
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'frmMaterial
        '
        Me.AcceptButton = Me.cmdClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(643, 422)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.Tab1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMaterial"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Materials"
        Me.Tab1.ResumeLayout(False)
        Me.TabPageGeometric.ResumeLayout(False)
        Me.TabPageGeometric.PerformLayout()
        Me.grpPlate.ResumeLayout(False)
        Me.grpPlate.PerformLayout()
        Me.grpT.ResumeLayout(False)
        Me.grpT.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpL.ResumeLayout(False)
        Me.grpL.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpRectTube.ResumeLayout(False)
        Me.grpRectTube.PerformLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpC.ResumeLayout(False)
        Me.grpC.PerformLayout()
        CType(Me.Picture2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpUniformCircularTube.ResumeLayout(False)
        Me.grpUniformCircularTube.PerformLayout()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpCircularBar.ResumeLayout(False)
        Me.grpCircularBar.PerformLayout()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpRectBar.ResumeLayout(False)
        Me.grpRectBar.PerformLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpI.ResumeLayout(False)
        Me.grpI.PerformLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraSR.ResumeLayout(False)
        Me.fraSR.PerformLayout()
        Me.grpUniformGeneralSection.ResumeLayout(False)
        Me.grpUniformGeneralSection.PerformLayout()
        Me.grpTaperedGeneralSection.ResumeLayout(False)
        Me.grpTaperedGeneralSection.PerformLayout()
        Me.TabPageMechanical.ResumeLayout(False)
        Me.TabPageMechanical.PerformLayout()
        Me.grpAnisotropicSolid.ResumeLayout(False)
        Me.grpAnisotropicSolid.PerformLayout()
        Me.grpAnisotropicPlate.ResumeLayout(False)
        Me.grpAnisotropicPlate.PerformLayout()
        Me.grpOrthotropicSolid.ResumeLayout(False)
        Me.grpOrthotropicSolid.PerformLayout()
        Me.grpSpring.ResumeLayout(False)
        Me.grpSpring.PerformLayout()
        Me.grpMeIsotropic.ResumeLayout(False)
        Me.grpMeIsotropic.PerformLayout()
        Me.grpLaminate.ResumeLayout(False)
        Me.grpLaminate.PerformLayout()
        Me.TabPageThermal.ResumeLayout(False)
        Me.TabPageThermal.PerformLayout()
        Me.grpThTempDep.ResumeLayout(False)
        Me.grpThTempDep.PerformLayout()
        Me.grpThIsotropic.ResumeLayout(False)
        Me.grpThIsotropic.PerformLayout()
        Me.grpThOrthotropicLocal.ResumeLayout(False)
        Me.grpThOrthotropicLocal.PerformLayout()
        Me.TabPageFluid.ResumeLayout(False)
        Me.TabPageFluid.PerformLayout()
        Me.grpFlNewtonian.ResumeLayout(False)
        Me.grpFlNewtonian.PerformLayout()
        Me.grpFlHerschelBulkley.ResumeLayout(False)
        Me.grpFlHerschelBulkley.PerformLayout()
        Me.TabPageEM.ResumeLayout(False)
        Me.TabPageEM.PerformLayout()
        Me.grpEMOrthotropic.ResumeLayout(False)
        Me.grpEMOrthotropic.PerformLayout()
        Me.grpEMExtensive.ResumeLayout(False)
        Me.grpEMExtensive.PerformLayout()
        Me.grpEMIsotropic.ResumeLayout(False)
        Me.grpEMIsotropic.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
