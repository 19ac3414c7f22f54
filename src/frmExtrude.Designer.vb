<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExtrude
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents optXPos As System.Windows.Forms.RadioButton
	Friend WithEvents optXNeg As System.Windows.Forms.RadioButton
	Friend WithEvents optYPos As System.Windows.Forms.RadioButton
	Friend WithEvents optYNeg As System.Windows.Forms.RadioButton
	Friend WithEvents optZPos As System.Windows.Forms.RadioButton
	Friend WithEvents optZNeg As System.Windows.Forms.RadioButton
	Friend WithEvents lblDirection As System.Windows.Forms.Label
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents txtThickness As System.Windows.Forms.TextBox
	Friend WithEvents txtNumberOfElements As System.Windows.Forms.TextBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Command2 As System.Windows.Forms.Button
	Public WithEvents Command1 As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.optXPos = New System.Windows.Forms.RadioButton
		Me.optXNeg = New System.Windows.Forms.RadioButton
		Me.optYPos = New System.Windows.Forms.RadioButton
		Me.optYNeg = New System.Windows.Forms.RadioButton
		Me.optZPos = New System.Windows.Forms.RadioButton
		Me.optZNeg = New System.Windows.Forms.RadioButton
		Me.lblDirection = New System.Windows.Forms.Label
		Me.Label1 = New System.Windows.Forms.Label
		Me.txtThickness = New System.Windows.Forms.TextBox
		Me.txtNumberOfElements = New System.Windows.Forms.TextBox
		Me.Label2 = New System.Windows.Forms.Label
		Me.Command2 = New System.Windows.Forms.Button
		Me.Command1 = New System.Windows.Forms.Button
		Me.optNNeg = New System.Windows.Forms.RadioButton
		Me.optNPos = New System.Windows.Forms.RadioButton
		Me.SuspendLayout()
		'
		'optXPos
		'
		Me.optXPos.AutoSize = True
		Me.optXPos.Location = New System.Drawing.Point(12, 27)
		Me.optXPos.Name = "optXPos"
		Me.optXPos.Size = New System.Drawing.Size(39, 19)
		Me.optXPos.TabIndex = 0
		Me.optXPos.Text = "+X"
		Me.optXPos.UseVisualStyleBackColor = True
		'
		'optXNeg
		'
		Me.optXNeg.AutoSize = True
		Me.optXNeg.Location = New System.Drawing.Point(91, 27)
		Me.optXNeg.Name = "optXNeg"
		Me.optXNeg.Size = New System.Drawing.Size(36, 19)
		Me.optXNeg.TabIndex = 1
		Me.optXNeg.Text = "-X"
		Me.optXNeg.UseVisualStyleBackColor = True
		'
		'optYPos
		'
		Me.optYPos.AutoSize = True
		Me.optYPos.Location = New System.Drawing.Point(12, 52)
		Me.optYPos.Name = "optYPos"
		Me.optYPos.Size = New System.Drawing.Size(39, 19)
		Me.optYPos.TabIndex = 2
		Me.optYPos.Text = "+Y"
		Me.optYPos.UseVisualStyleBackColor = True
		'
		'optYNeg
		'
		Me.optYNeg.AutoSize = True
		Me.optYNeg.Location = New System.Drawing.Point(91, 52)
		Me.optYNeg.Name = "optYNeg"
		Me.optYNeg.Size = New System.Drawing.Size(36, 19)
		Me.optYNeg.TabIndex = 3
		Me.optYNeg.Text = "-Y"
		Me.optYNeg.UseVisualStyleBackColor = True
		'
		'optZPos
		'
		Me.optZPos.AutoSize = True
		Me.optZPos.Location = New System.Drawing.Point(12, 77)
		Me.optZPos.Name = "optZPos"
		Me.optZPos.Size = New System.Drawing.Size(39, 19)
		Me.optZPos.TabIndex = 4
		Me.optZPos.Text = "+Z"
		Me.optZPos.UseVisualStyleBackColor = True
		'
		'optZNeg
		'
		Me.optZNeg.AutoSize = True
		Me.optZNeg.Location = New System.Drawing.Point(91, 77)
		Me.optZNeg.Name = "optZNeg"
		Me.optZNeg.Size = New System.Drawing.Size(36, 19)
		Me.optZNeg.TabIndex = 5
		Me.optZNeg.Text = "-Z"
		Me.optZNeg.UseVisualStyleBackColor = True
		'
		'lblDirection
		'
		Me.lblDirection.AutoSize = True
		Me.lblDirection.Location = New System.Drawing.Point(9, 9)
		Me.lblDirection.Name = "lblDirection"
		Me.lblDirection.Size = New System.Drawing.Size(56, 15)
		Me.lblDirection.TabIndex = 6
		Me.lblDirection.Text = "Direction"
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(178, 9)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(64, 15)
		Me.Label1.TabIndex = 7
		Me.Label1.Text = "Thickness"
		'
		'txtThickness
		'
		Me.txtThickness.Location = New System.Drawing.Point(181, 27)
		Me.txtThickness.Name = "txtThickness"
		Me.txtThickness.Size = New System.Drawing.Size(191, 21)
		Me.txtThickness.TabIndex = 8
		'
		'txtNumberOfElements
		'
		Me.txtNumberOfElements.Location = New System.Drawing.Point(181, 72)
		Me.txtNumberOfElements.Name = "txtNumberOfElements"
		Me.txtNumberOfElements.Size = New System.Drawing.Size(191, 21)
		Me.txtNumberOfElements.TabIndex = 9
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Location = New System.Drawing.Point(178, 54)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(138, 15)
		Me.Label2.TabIndex = 10
		Me.Label2.Text = "Number of subdivisions"
		'
		'Command2
		'
		Me.Command2.BackColor = System.Drawing.SystemColors.Control
		Me.Command2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Command2.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Command2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Command2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Command2.Location = New System.Drawing.Point(299, 121)
		Me.Command2.Name = "Command2"
		Me.Command2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Command2.Size = New System.Drawing.Size(73, 25)
		Me.Command2.TabIndex = 11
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
		Me.Command1.Location = New System.Drawing.Point(220, 121)
		Me.Command1.Name = "Command1"
		Me.Command1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Command1.Size = New System.Drawing.Size(73, 25)
		Me.Command1.TabIndex = 10
		Me.Command1.Text = "OK"
		Me.Command1.UseVisualStyleBackColor = False
		'
		'optNNeg
		'
		Me.optNNeg.AutoSize = True
		Me.optNNeg.Location = New System.Drawing.Point(91, 102)
		Me.optNNeg.Name = "optNNeg"
		Me.optNNeg.Size = New System.Drawing.Size(70, 19)
		Me.optNNeg.TabIndex = 7
		Me.optNNeg.Text = "-Normal"
		Me.optNNeg.UseVisualStyleBackColor = True
		'
		'optNPos
		'
		Me.optNPos.AutoSize = True
		Me.optNPos.Checked = True
		Me.optNPos.Location = New System.Drawing.Point(12, 102)
		Me.optNPos.Name = "optNPos"
		Me.optNPos.Size = New System.Drawing.Size(73, 19)
		Me.optNPos.TabIndex = 6
		Me.optNPos.TabStop = True
		Me.optNPos.Text = "+Normal"
		Me.optNPos.UseVisualStyleBackColor = True
		'
		'frmExtrude
		'
		Me.AcceptButton = Me.Command1
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.CancelButton = Me.Command2
		Me.ClientSize = New System.Drawing.Size(387, 159)
		Me.Controls.Add(Me.optNNeg)
		Me.Controls.Add(Me.optNPos)
		Me.Controls.Add(Me.Command2)
		Me.Controls.Add(Me.Command1)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.txtNumberOfElements)
		Me.Controls.Add(Me.txtThickness)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.lblDirection)
		Me.Controls.Add(Me.optZNeg)
		Me.Controls.Add(Me.optZPos)
		Me.Controls.Add(Me.optYNeg)
		Me.Controls.Add(Me.optYPos)
		Me.Controls.Add(Me.optXNeg)
		Me.Controls.Add(Me.optXPos)
		Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmExtrude"
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.Text = "Extrude"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents optNNeg As System.Windows.Forms.RadioButton
	Friend WithEvents optNPos As System.Windows.Forms.RadioButton
#End Region 
End Class
