<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmElementProperties
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents Command1 As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents ImageTORUS12 As System.Windows.Forms.PictureBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmElementProperties))
        Me.cmdOK = New System.Windows.Forms.Button
        Me.chkTruss = New System.Windows.Forms.CheckBox
        Me.Command1 = New System.Windows.Forms.Button
        Me.ImageTORUS12 = New System.Windows.Forms.PictureBox
        Me.txtAngPrinc = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtNodes = New System.Windows.Forms.TextBox
        Me.lblElementNumbers = New System.Windows.Forms.Label
        Me.txtElements = New System.Windows.Forms.TextBox
        Me.txtShape = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtOrientationUX = New System.Windows.Forms.TextBox
        Me.txtOrientationUY = New System.Windows.Forms.TextBox
        Me.txtOrientationUZ = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.optOrientationDefault = New System.Windows.Forms.RadioButton
        Me.optOrientationOther = New System.Windows.Forms.RadioButton
        Me.optOrientationVectorU = New System.Windows.Forms.RadioButton
        Me.grpOrientation = New System.Windows.Forms.GroupBox
        Me.pnlVectorV = New System.Windows.Forms.Panel
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtOrientationVX = New System.Windows.Forms.TextBox
        Me.txtOrientationVY = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtOrientationVZ = New System.Windows.Forms.TextBox
        Me.optOrientationVectorV = New System.Windows.Forms.RadioButton
        Me.pnlVectorU = New System.Windows.Forms.Panel
        Me.cboComponent = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        CType(Me.ImageTORUS12, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpOrientation.SuspendLayout()
        Me.pnlVectorV.SuspendLayout()
        Me.pnlVectorU.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(410, 300)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(85, 29)
        Me.cmdOK.TabIndex = 15
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'chkTruss
        '
        Me.chkTruss.AutoSize = True
        Me.chkTruss.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkTruss.Location = New System.Drawing.Point(12, 294)
        Me.chkTruss.Name = "chkTruss"
        Me.chkTruss.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkTruss.Size = New System.Drawing.Size(58, 19)
        Me.chkTruss.TabIndex = 14
        Me.chkTruss.Text = "Truss"
        Me.chkTruss.UseVisualStyleBackColor = True
        '
        'Command1
        '
        Me.Command1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Command1.BackColor = System.Drawing.SystemColors.Control
        Me.Command1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Command1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Command1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command1.Location = New System.Drawing.Point(501, 300)
        Me.Command1.Name = "Command1"
        Me.Command1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command1.Size = New System.Drawing.Size(85, 29)
        Me.Command1.TabIndex = 16
        Me.Command1.Text = "Cancel"
        Me.Command1.UseVisualStyleBackColor = False
        '
        'ImageTORUS12
        '
        Me.ImageTORUS12.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImageTORUS12.Image = CType(resources.GetObject("ImageTORUS12.Image"), System.Drawing.Image)
        Me.ImageTORUS12.Location = New System.Drawing.Point(113, 853)
        Me.ImageTORUS12.Name = "ImageTORUS12"
        Me.ImageTORUS12.Size = New System.Drawing.Size(178, 119)
        Me.ImageTORUS12.TabIndex = 106
        Me.ImageTORUS12.TabStop = False
        Me.ImageTORUS12.Visible = False
        '
        'txtAngPrinc
        '
        Me.txtAngPrinc.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAngPrinc.Location = New System.Drawing.Point(21, 96)
        Me.txtAngPrinc.Name = "txtAngPrinc"
        Me.txtAngPrinc.Size = New System.Drawing.Size(129, 21)
        Me.txtAngPrinc.TabIndex = 13
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(9, 42)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(44, 15)
        Me.Label3.TabIndex = 225
        Me.Label3.Text = "Nodes"
        '
        'txtNodes
        '
        Me.txtNodes.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNodes.Location = New System.Drawing.Point(83, 39)
        Me.txtNodes.Name = "txtNodes"
        Me.txtNodes.Size = New System.Drawing.Size(502, 21)
        Me.txtNodes.TabIndex = 0
        '
        'lblElementNumbers
        '
        Me.lblElementNumbers.AutoSize = True
        Me.lblElementNumbers.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblElementNumbers.Location = New System.Drawing.Point(9, 15)
        Me.lblElementNumbers.Name = "lblElementNumbers"
        Me.lblElementNumbers.Size = New System.Drawing.Size(68, 15)
        Me.lblElementNumbers.TabIndex = 227
        Me.lblElementNumbers.Text = "Element(s)"
        '
        'txtElements
        '
        Me.txtElements.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtElements.Location = New System.Drawing.Point(83, 12)
        Me.txtElements.Name = "txtElements"
        Me.txtElements.ReadOnly = True
        Me.txtElements.Size = New System.Drawing.Size(502, 21)
        Me.txtElements.TabIndex = 228
        '
        'txtShape
        '
        Me.txtShape.Enabled = False
        Me.txtShape.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtShape.Location = New System.Drawing.Point(83, 66)
        Me.txtShape.Name = "txtShape"
        Me.txtShape.Size = New System.Drawing.Size(99, 21)
        Me.txtShape.TabIndex = 1
        Me.txtShape.TabStop = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(9, 69)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(43, 15)
        Me.Label4.TabIndex = 229
        Me.Label4.Text = "Shape"
        '
        'txtOrientationUX
        '
        Me.txtOrientationUX.Location = New System.Drawing.Point(21, 0)
        Me.txtOrientationUX.Name = "txtOrientationUX"
        Me.txtOrientationUX.Size = New System.Drawing.Size(129, 21)
        Me.txtOrientationUX.TabIndex = 7
        '
        'txtOrientationUY
        '
        Me.txtOrientationUY.Location = New System.Drawing.Point(21, 27)
        Me.txtOrientationUY.Name = "txtOrientationUY"
        Me.txtOrientationUY.Size = New System.Drawing.Size(129, 21)
        Me.txtOrientationUY.TabIndex = 8
        '
        'txtOrientationUZ
        '
        Me.txtOrientationUZ.Location = New System.Drawing.Point(21, 54)
        Me.txtOrientationUZ.Name = "txtOrientationUZ"
        Me.txtOrientationUZ.Size = New System.Drawing.Size(129, 21)
        Me.txtOrientationUZ.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(1, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(14, 15)
        Me.Label1.TabIndex = 256
        Me.Label1.Text = "X"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(1, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(14, 15)
        Me.Label2.TabIndex = 257
        Me.Label2.Text = "Y"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(1, 57)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(14, 15)
        Me.Label5.TabIndex = 258
        Me.Label5.Text = "Z"
        '
        'optOrientationDefault
        '
        Me.optOrientationDefault.AutoSize = True
        Me.optOrientationDefault.Location = New System.Drawing.Point(6, 20)
        Me.optOrientationDefault.Name = "optOrientationDefault"
        Me.optOrientationDefault.Size = New System.Drawing.Size(64, 19)
        Me.optOrientationDefault.TabIndex = 3
        Me.optOrientationDefault.TabStop = True
        Me.optOrientationDefault.Text = "Default"
        Me.optOrientationDefault.UseVisualStyleBackColor = True
        '
        'optOrientationOther
        '
        Me.optOrientationOther.AutoSize = True
        Me.optOrientationOther.Location = New System.Drawing.Point(89, 20)
        Me.optOrientationOther.Name = "optOrientationOther"
        Me.optOrientationOther.Size = New System.Drawing.Size(107, 19)
        Me.optOrientationOther.TabIndex = 4
        Me.optOrientationOther.TabStop = True
        Me.optOrientationOther.Text = "2nd orientation"
        Me.optOrientationOther.UseVisualStyleBackColor = True
        '
        'optOrientationVectorU
        '
        Me.optOrientationVectorU.AutoSize = True
        Me.optOrientationVectorU.Location = New System.Drawing.Point(217, 20)
        Me.optOrientationVectorU.Name = "optOrientationVectorU"
        Me.optOrientationVectorU.Size = New System.Drawing.Size(172, 19)
        Me.optOrientationVectorU.TabIndex = 5
        Me.optOrientationVectorU.TabStop = True
        Me.optOrientationVectorU.Text = "Direction of element U axis"
        Me.optOrientationVectorU.UseVisualStyleBackColor = True
        '
        'grpOrientation
        '
        Me.grpOrientation.Controls.Add(Me.pnlVectorV)
        Me.grpOrientation.Controls.Add(Me.optOrientationVectorV)
        Me.grpOrientation.Controls.Add(Me.pnlVectorU)
        Me.grpOrientation.Controls.Add(Me.optOrientationDefault)
        Me.grpOrientation.Controls.Add(Me.optOrientationVectorU)
        Me.grpOrientation.Controls.Add(Me.optOrientationOther)
        Me.grpOrientation.Location = New System.Drawing.Point(12, 95)
        Me.grpOrientation.Name = "grpOrientation"
        Me.grpOrientation.Size = New System.Drawing.Size(574, 193)
        Me.grpOrientation.TabIndex = 2
        Me.grpOrientation.TabStop = False
        Me.grpOrientation.Text = "Orientation"
        '
        'pnlVectorV
        '
        Me.pnlVectorV.Controls.Add(Me.Label10)
        Me.pnlVectorV.Controls.Add(Me.txtOrientationVX)
        Me.pnlVectorV.Controls.Add(Me.txtOrientationVY)
        Me.pnlVectorV.Controls.Add(Me.Label7)
        Me.pnlVectorV.Controls.Add(Me.Label8)
        Me.pnlVectorV.Controls.Add(Me.Label9)
        Me.pnlVectorV.Controls.Add(Me.txtAngPrinc)
        Me.pnlVectorV.Controls.Add(Me.txtOrientationVZ)
        Me.pnlVectorV.Location = New System.Drawing.Point(398, 45)
        Me.pnlVectorV.Name = "pnlVectorV"
        Me.pnlVectorV.Size = New System.Drawing.Size(156, 129)
        Me.pnlVectorV.TabIndex = 278
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(3, 78)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(107, 15)
        Me.Label10.TabIndex = 259
        Me.Label10.Text = "Rotate by angle (º)"
        '
        'txtOrientationVX
        '
        Me.txtOrientationVX.Location = New System.Drawing.Point(21, 0)
        Me.txtOrientationVX.Name = "txtOrientationVX"
        Me.txtOrientationVX.Size = New System.Drawing.Size(129, 21)
        Me.txtOrientationVX.TabIndex = 10
        '
        'txtOrientationVY
        '
        Me.txtOrientationVY.Location = New System.Drawing.Point(21, 27)
        Me.txtOrientationVY.Name = "txtOrientationVY"
        Me.txtOrientationVY.Size = New System.Drawing.Size(129, 21)
        Me.txtOrientationVY.TabIndex = 11
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(1, 30)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(14, 15)
        Me.Label7.TabIndex = 257
        Me.Label7.Text = "Y"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(1, 57)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(14, 15)
        Me.Label8.TabIndex = 258
        Me.Label8.Text = "Z"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(1, 3)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(14, 15)
        Me.Label9.TabIndex = 256
        Me.Label9.Text = "X"
        '
        'txtOrientationVZ
        '
        Me.txtOrientationVZ.Location = New System.Drawing.Point(21, 54)
        Me.txtOrientationVZ.Name = "txtOrientationVZ"
        Me.txtOrientationVZ.Size = New System.Drawing.Size(129, 21)
        Me.txtOrientationVZ.TabIndex = 12
        '
        'optOrientationVectorV
        '
        Me.optOrientationVectorV.AutoSize = True
        Me.optOrientationVectorV.Location = New System.Drawing.Point(398, 20)
        Me.optOrientationVectorV.Name = "optOrientationVectorV"
        Me.optOrientationVectorV.Size = New System.Drawing.Size(170, 19)
        Me.optOrientationVectorV.TabIndex = 6
        Me.optOrientationVectorV.TabStop = True
        Me.optOrientationVectorV.Text = "Direction of element V axis"
        Me.optOrientationVectorV.UseVisualStyleBackColor = True
        '
        'pnlVectorU
        '
        Me.pnlVectorU.Controls.Add(Me.txtOrientationUX)
        Me.pnlVectorU.Controls.Add(Me.txtOrientationUY)
        Me.pnlVectorU.Controls.Add(Me.Label2)
        Me.pnlVectorU.Controls.Add(Me.Label5)
        Me.pnlVectorU.Controls.Add(Me.Label1)
        Me.pnlVectorU.Controls.Add(Me.txtOrientationUZ)
        Me.pnlVectorU.Location = New System.Drawing.Point(217, 45)
        Me.pnlVectorU.Name = "pnlVectorU"
        Me.pnlVectorU.Size = New System.Drawing.Size(156, 79)
        Me.pnlVectorU.TabIndex = 276
        '
        'cboComponent
        '
        Me.cboComponent.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboComponent.FormattingEnabled = True
        Me.cboComponent.Location = New System.Drawing.Point(267, 66)
        Me.cboComponent.Name = "cboComponent"
        Me.cboComponent.Size = New System.Drawing.Size(318, 23)
        Me.cboComponent.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(189, 69)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(72, 15)
        Me.Label6.TabIndex = 277
        Me.Label6.Text = "Component"
        '
        'frmElementProperties
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.Command1
        Me.ClientSize = New System.Drawing.Size(598, 341)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.grpOrientation)
        Me.Controls.Add(Me.txtShape)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtElements)
        Me.Controls.Add(Me.lblElementNumbers)
        Me.Controls.Add(Me.txtNodes)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.chkTruss)
        Me.Controls.Add(Me.Command1)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.ImageTORUS12)
        Me.Controls.Add(Me.cboComponent)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 33)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmElementProperties"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Element Properties"
        CType(Me.ImageTORUS12, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpOrientation.ResumeLayout(False)
        Me.grpOrientation.PerformLayout()
        Me.pnlVectorV.ResumeLayout(False)
        Me.pnlVectorV.PerformLayout()
        Me.pnlVectorU.ResumeLayout(False)
        Me.pnlVectorU.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkTruss As System.Windows.Forms.CheckBox
    Friend WithEvents txtAngPrinc As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtNodes As System.Windows.Forms.TextBox
    Friend WithEvents lblElementNumbers As System.Windows.Forms.Label
    Friend WithEvents txtElements As System.Windows.Forms.TextBox
    Friend WithEvents txtShape As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtOrientationUX As System.Windows.Forms.TextBox
    Friend WithEvents txtOrientationUY As System.Windows.Forms.TextBox
    Friend WithEvents txtOrientationUZ As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents optOrientationDefault As System.Windows.Forms.RadioButton
    Friend WithEvents optOrientationOther As System.Windows.Forms.RadioButton
    Friend WithEvents optOrientationVectorU As System.Windows.Forms.RadioButton
    Friend WithEvents grpOrientation As System.Windows.Forms.GroupBox
    Friend WithEvents pnlVectorU As System.Windows.Forms.Panel
    Friend WithEvents cboComponent As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents pnlVectorV As System.Windows.Forms.Panel
    Friend WithEvents txtOrientationVX As System.Windows.Forms.TextBox
    Friend WithEvents txtOrientationVY As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtOrientationVZ As System.Windows.Forms.TextBox
    Friend WithEvents optOrientationVectorV As System.Windows.Forms.RadioButton
    Friend WithEvents Label10 As System.Windows.Forms.Label
#End Region
End Class
