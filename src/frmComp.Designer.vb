<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmComp
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents Chk270360DEG As System.Windows.Forms.CheckBox
    Public WithEvents Chk180270DEG As System.Windows.Forms.CheckBox
    Public WithEvents Chk90180DEG As System.Windows.Forms.CheckBox
    Public WithEvents Chk090DEG As System.Windows.Forms.CheckBox
    Public WithEvents framePositions As System.Windows.Forms.GroupBox
    Public WithEvents txtParam As System.Windows.Forms.TextBox
    Public WithEvents Command2 As System.Windows.Forms.Button
    Public WithEvents Command1 As System.Windows.Forms.Button
    Public WithEvents Picture1 As System.Windows.Forms.PictureBox
    Public WithEvents ImageOctagon As System.Windows.Forms.PictureBox
    Public WithEvents ImageCircularPlate As System.Windows.Forms.PictureBox
    Public WithEvents ImageBox As System.Windows.Forms.PictureBox
    Public WithEvents ImagePolyshell As System.Windows.Forms.PictureBox
    Public WithEvents ImageSphere As System.Windows.Forms.PictureBox
    Public WithEvents LblParam As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmComp))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.framePositions = New System.Windows.Forms.GroupBox
        Me.Chk270360DEG = New System.Windows.Forms.CheckBox
        Me.Chk180270DEG = New System.Windows.Forms.CheckBox
        Me.Chk90180DEG = New System.Windows.Forms.CheckBox
        Me.Chk090DEG = New System.Windows.Forms.CheckBox
        Me.txtParam = New System.Windows.Forms.TextBox
        Me.Command2 = New System.Windows.Forms.Button
        Me.Command1 = New System.Windows.Forms.Button
        Me.Picture1 = New System.Windows.Forms.PictureBox
        Me.ImageOctagon = New System.Windows.Forms.PictureBox
        Me.ImageCircularPlate = New System.Windows.Forms.PictureBox
        Me.ImageBox = New System.Windows.Forms.PictureBox
        Me.ImagePolyshell = New System.Windows.Forms.PictureBox
        Me.ImageSphere = New System.Windows.Forms.PictureBox
        Me.LblParam = New System.Windows.Forms.Label
        Me.chkConcentric = New System.Windows.Forms.CheckBox
        Me.framePositions.SuspendLayout()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageOctagon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageCircularPlate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImagePolyshell, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageSphere, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'framePositions
        '
        Me.framePositions.BackColor = System.Drawing.SystemColors.Control
        Me.framePositions.Controls.Add(Me.Chk270360DEG)
        Me.framePositions.Controls.Add(Me.Chk180270DEG)
        Me.framePositions.Controls.Add(Me.Chk90180DEG)
        Me.framePositions.Controls.Add(Me.Chk090DEG)
        Me.framePositions.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.framePositions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.framePositions.Location = New System.Drawing.Point(280, 101)
        Me.framePositions.Name = "framePositions"
        Me.framePositions.Padding = New System.Windows.Forms.Padding(0)
        Me.framePositions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.framePositions.Size = New System.Drawing.Size(255, 105)
        Me.framePositions.TabIndex = 2
        Me.framePositions.TabStop = False
        Me.framePositions.Text = "Quadrants"
        '
        'Chk270360DEG
        '
        Me.Chk270360DEG.BackColor = System.Drawing.SystemColors.Control
        Me.Chk270360DEG.Checked = True
        Me.Chk270360DEG.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Chk270360DEG.Cursor = System.Windows.Forms.Cursors.Default
        Me.Chk270360DEG.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Chk270360DEG.ForeColor = System.Drawing.Color.Black
        Me.Chk270360DEG.Location = New System.Drawing.Point(136, 64)
        Me.Chk270360DEG.Name = "Chk270360DEG"
        Me.Chk270360DEG.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Chk270360DEG.Size = New System.Drawing.Size(97, 22)
        Me.Chk270360DEG.TabIndex = 5
        Me.Chk270360DEG.Text = "270*-360*"
        Me.Chk270360DEG.UseVisualStyleBackColor = False
        '
        'Chk180270DEG
        '
        Me.Chk180270DEG.BackColor = System.Drawing.SystemColors.Control
        Me.Chk180270DEG.Checked = True
        Me.Chk180270DEG.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Chk180270DEG.Cursor = System.Windows.Forms.Cursors.Default
        Me.Chk180270DEG.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Chk180270DEG.ForeColor = System.Drawing.Color.Black
        Me.Chk180270DEG.Location = New System.Drawing.Point(24, 64)
        Me.Chk180270DEG.Name = "Chk180270DEG"
        Me.Chk180270DEG.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Chk180270DEG.Size = New System.Drawing.Size(97, 22)
        Me.Chk180270DEG.TabIndex = 4
        Me.Chk180270DEG.Text = "180*-270*"
        Me.Chk180270DEG.UseVisualStyleBackColor = False
        '
        'Chk90180DEG
        '
        Me.Chk90180DEG.BackColor = System.Drawing.SystemColors.Control
        Me.Chk90180DEG.Checked = True
        Me.Chk90180DEG.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Chk90180DEG.Cursor = System.Windows.Forms.Cursors.Default
        Me.Chk90180DEG.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Chk90180DEG.ForeColor = System.Drawing.Color.Black
        Me.Chk90180DEG.Location = New System.Drawing.Point(24, 32)
        Me.Chk90180DEG.Name = "Chk90180DEG"
        Me.Chk90180DEG.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Chk90180DEG.Size = New System.Drawing.Size(97, 22)
        Me.Chk90180DEG.TabIndex = 2
        Me.Chk90180DEG.Text = "90*-180*"
        Me.Chk90180DEG.UseVisualStyleBackColor = False
        '
        'Chk090DEG
        '
        Me.Chk090DEG.BackColor = System.Drawing.SystemColors.Control
        Me.Chk090DEG.Checked = True
        Me.Chk090DEG.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Chk090DEG.Cursor = System.Windows.Forms.Cursors.Default
        Me.Chk090DEG.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Chk090DEG.ForeColor = System.Drawing.Color.Black
        Me.Chk090DEG.Location = New System.Drawing.Point(136, 32)
        Me.Chk090DEG.Name = "Chk090DEG"
        Me.Chk090DEG.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Chk090DEG.Size = New System.Drawing.Size(97, 22)
        Me.Chk090DEG.TabIndex = 3
        Me.Chk090DEG.Text = "0*-90*"
        Me.Chk090DEG.UseVisualStyleBackColor = False
        '
        'txtParam
        '
        Me.txtParam.AcceptsReturn = True
        Me.txtParam.BackColor = System.Drawing.SystemColors.Window
        Me.txtParam.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtParam.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtParam.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtParam.Location = New System.Drawing.Point(280, 62)
        Me.txtParam.MaxLength = 0
        Me.txtParam.Name = "txtParam"
        Me.txtParam.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtParam.Size = New System.Drawing.Size(255, 21)
        Me.txtParam.TabIndex = 1
        Me.txtParam.Text = "0,0,0,0"
        '
        'Command2
        '
        Me.Command2.BackColor = System.Drawing.SystemColors.Control
        Me.Command2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Command2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Command2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command2.Location = New System.Drawing.Point(464, 232)
        Me.Command2.Name = "Command2"
        Me.Command2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command2.Size = New System.Drawing.Size(73, 25)
        Me.Command2.TabIndex = 8
        Me.Command2.Text = "Cancel"
        Me.Command2.UseVisualStyleBackColor = False
        '
        'Command1
        '
        Me.Command1.BackColor = System.Drawing.SystemColors.Control
        Me.Command1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Command1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Command1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command1.Location = New System.Drawing.Point(376, 232)
        Me.Command1.Name = "Command1"
        Me.Command1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command1.Size = New System.Drawing.Size(73, 25)
        Me.Command1.TabIndex = 7
        Me.Command1.Text = "OK"
        Me.Command1.UseVisualStyleBackColor = False
        '
        'Picture1
        '
        Me.Picture1.BackColor = System.Drawing.Color.Yellow
        Me.Picture1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Picture1.InitialImage = Nothing
        Me.Picture1.Location = New System.Drawing.Point(16, 16)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.Size = New System.Drawing.Size(249, 241)
        Me.Picture1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Picture1.TabIndex = 7
        Me.Picture1.TabStop = False
        '
        'ImageOctagon
        '
        Me.ImageOctagon.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImageOctagon.Image = CType(resources.GetObject("ImageOctagon.Image"), System.Drawing.Image)
        Me.ImageOctagon.Location = New System.Drawing.Point(280, 309)
        Me.ImageOctagon.Name = "ImageOctagon"
        Me.ImageOctagon.Size = New System.Drawing.Size(222, 248)
        Me.ImageOctagon.TabIndex = 13
        Me.ImageOctagon.TabStop = False
        '
        'ImageCircularPlate
        '
        Me.ImageCircularPlate.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImageCircularPlate.Image = CType(resources.GetObject("ImageCircularPlate.Image"), System.Drawing.Image)
        Me.ImageCircularPlate.Location = New System.Drawing.Point(155, 337)
        Me.ImageCircularPlate.Name = "ImageCircularPlate"
        Me.ImageCircularPlate.Size = New System.Drawing.Size(222, 248)
        Me.ImageCircularPlate.TabIndex = 14
        Me.ImageCircularPlate.TabStop = False
        '
        'ImageBox
        '
        Me.ImageBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImageBox.Image = CType(resources.GetObject("ImageBox.Image"), System.Drawing.Image)
        Me.ImageBox.Location = New System.Drawing.Point(40, 640)
        Me.ImageBox.Name = "ImageBox"
        Me.ImageBox.Size = New System.Drawing.Size(185, 207)
        Me.ImageBox.TabIndex = 16
        Me.ImageBox.TabStop = False
        '
        'ImagePolyshell
        '
        Me.ImagePolyshell.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImagePolyshell.Image = CType(resources.GetObject("ImagePolyshell.Image"), System.Drawing.Image)
        Me.ImagePolyshell.Location = New System.Drawing.Point(565, 368)
        Me.ImagePolyshell.Name = "ImagePolyshell"
        Me.ImagePolyshell.Size = New System.Drawing.Size(235, 207)
        Me.ImagePolyshell.TabIndex = 17
        Me.ImagePolyshell.TabStop = False
        '
        'ImageSphere
        '
        Me.ImageSphere.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImageSphere.Image = CType(resources.GetObject("ImageSphere.Image"), System.Drawing.Image)
        Me.ImageSphere.Location = New System.Drawing.Point(61, 309)
        Me.ImageSphere.Name = "ImageSphere"
        Me.ImageSphere.Size = New System.Drawing.Size(181, 228)
        Me.ImageSphere.TabIndex = 24
        Me.ImageSphere.TabStop = False
        '
        'LblParam
        '
        Me.LblParam.BackColor = System.Drawing.Color.Transparent
        Me.LblParam.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblParam.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblParam.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblParam.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblParam.Location = New System.Drawing.Point(280, 24)
        Me.LblParam.Name = "LblParam"
        Me.LblParam.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblParam.Size = New System.Drawing.Size(255, 22)
        Me.LblParam.TabIndex = 0
        Me.LblParam.Text = "Values"
        '
        'chkConcentric
        '
        Me.chkConcentric.BackColor = System.Drawing.SystemColors.Control
        Me.chkConcentric.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkConcentric.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkConcentric.ForeColor = System.Drawing.Color.Black
        Me.chkConcentric.Location = New System.Drawing.Point(280, 217)
        Me.chkConcentric.Name = "chkConcentric"
        Me.chkConcentric.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkConcentric.Size = New System.Drawing.Size(97, 40)
        Me.chkConcentric.TabIndex = 6
        Me.chkConcentric.Text = "Concentric" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "nodes"
        Me.chkConcentric.UseVisualStyleBackColor = False
        '
        'frmComp
        '
        Me.AcceptButton = Me.Command1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.Command2
        Me.ClientSize = New System.Drawing.Size(552, 271)
        Me.Controls.Add(Me.ImageCircularPlate)
        Me.Controls.Add(Me.chkConcentric)
        Me.Controls.Add(Me.framePositions)
        Me.Controls.Add(Me.txtParam)
        Me.Controls.Add(Me.Command2)
        Me.Controls.Add(Me.Command1)
        Me.Controls.Add(Me.Picture1)
        Me.Controls.Add(Me.ImageBox)
        Me.Controls.Add(Me.ImagePolyshell)
        Me.Controls.Add(Me.ImageSphere)
        Me.Controls.Add(Me.LblParam)
        Me.Controls.Add(Me.ImageOctagon)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmComp"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Component Type"
        Me.framePositions.ResumeLayout(False)
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageOctagon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageCircularPlate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImagePolyshell, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageSphere, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents chkConcentric As System.Windows.Forms.CheckBox
#End Region
End Class
