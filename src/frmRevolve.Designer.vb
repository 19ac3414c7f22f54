<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRevolve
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
        Me.Command2 = New System.Windows.Forms.Button
        Me.Command1 = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtNumberOfElements = New System.Windows.Forms.TextBox
        Me.txtThickness = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblDirection = New System.Windows.Forms.Label
        Me.optZNeg = New System.Windows.Forms.RadioButton
        Me.optZPos = New System.Windows.Forms.RadioButton
        Me.optYNeg = New System.Windows.Forms.RadioButton
        Me.optYPos = New System.Windows.Forms.RadioButton
        Me.optXNeg = New System.Windows.Forms.RadioButton
        Me.optXPos = New System.Windows.Forms.RadioButton
        Me.SuspendLayout()
        '
        'Command2
        '
        Me.Command2.BackColor = System.Drawing.SystemColors.Control
        Me.Command2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Command2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Command2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command2.Location = New System.Drawing.Point(296, 103)
        Me.Command2.Name = "Command2"
        Me.Command2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command2.Size = New System.Drawing.Size(73, 25)
        Me.Command2.TabIndex = 9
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
        Me.Command1.Location = New System.Drawing.Point(217, 103)
        Me.Command1.Name = "Command1"
        Me.Command1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command1.Size = New System.Drawing.Size(73, 25)
        Me.Command1.TabIndex = 8
        Me.Command1.Text = "OK"
        Me.Command1.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(175, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(138, 15)
        Me.Label2.TabIndex = 25
        Me.Label2.Text = "Number of subdivisions"
        '
        'txtNumberOfElements
        '
        Me.txtNumberOfElements.Location = New System.Drawing.Point(178, 72)
        Me.txtNumberOfElements.Name = "txtNumberOfElements"
        Me.txtNumberOfElements.Size = New System.Drawing.Size(191, 21)
        Me.txtNumberOfElements.TabIndex = 7
        '
        'txtThickness
        '
        Me.txtThickness.Location = New System.Drawing.Point(178, 27)
        Me.txtThickness.Name = "txtThickness"
        Me.txtThickness.Size = New System.Drawing.Size(191, 21)
        Me.txtThickness.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(175, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 15)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "Angle"
        '
        'lblDirection
        '
        Me.lblDirection.AutoSize = True
        Me.lblDirection.Location = New System.Drawing.Point(9, 10)
        Me.lblDirection.Name = "lblDirection"
        Me.lblDirection.Size = New System.Drawing.Size(98, 15)
        Me.lblDirection.TabIndex = 21
        Me.lblDirection.Text = "Axis of revolution"
        '
        'optZNeg
        '
        Me.optZNeg.AutoSize = True
        Me.optZNeg.Location = New System.Drawing.Point(67, 78)
        Me.optZNeg.Name = "optZNeg"
        Me.optZNeg.Size = New System.Drawing.Size(36, 19)
        Me.optZNeg.TabIndex = 5
        Me.optZNeg.TabStop = True
        Me.optZNeg.Text = "-Z"
        Me.optZNeg.UseVisualStyleBackColor = True
        '
        'optZPos
        '
        Me.optZPos.AutoSize = True
        Me.optZPos.Location = New System.Drawing.Point(12, 78)
        Me.optZPos.Name = "optZPos"
        Me.optZPos.Size = New System.Drawing.Size(39, 19)
        Me.optZPos.TabIndex = 4
        Me.optZPos.TabStop = True
        Me.optZPos.Text = "+Z"
        Me.optZPos.UseVisualStyleBackColor = True
        '
        'optYNeg
        '
        Me.optYNeg.AutoSize = True
        Me.optYNeg.Location = New System.Drawing.Point(67, 53)
        Me.optYNeg.Name = "optYNeg"
        Me.optYNeg.Size = New System.Drawing.Size(36, 19)
        Me.optYNeg.TabIndex = 3
        Me.optYNeg.TabStop = True
        Me.optYNeg.Text = "-Y"
        Me.optYNeg.UseVisualStyleBackColor = True
        '
        'optYPos
        '
        Me.optYPos.AutoSize = True
        Me.optYPos.Location = New System.Drawing.Point(12, 53)
        Me.optYPos.Name = "optYPos"
        Me.optYPos.Size = New System.Drawing.Size(39, 19)
        Me.optYPos.TabIndex = 2
        Me.optYPos.TabStop = True
        Me.optYPos.Text = "+Y"
        Me.optYPos.UseVisualStyleBackColor = True
        '
        'optXNeg
        '
        Me.optXNeg.AutoSize = True
        Me.optXNeg.Location = New System.Drawing.Point(67, 28)
        Me.optXNeg.Name = "optXNeg"
        Me.optXNeg.Size = New System.Drawing.Size(36, 19)
        Me.optXNeg.TabIndex = 1
        Me.optXNeg.TabStop = True
        Me.optXNeg.Text = "-X"
        Me.optXNeg.UseVisualStyleBackColor = True
        '
        'optXPos
        '
        Me.optXPos.AutoSize = True
        Me.optXPos.Location = New System.Drawing.Point(12, 28)
        Me.optXPos.Name = "optXPos"
        Me.optXPos.Size = New System.Drawing.Size(39, 19)
        Me.optXPos.TabIndex = 0
        Me.optXPos.TabStop = True
        Me.optXPos.Text = "+X"
        Me.optXPos.UseVisualStyleBackColor = True
        '
        'frmRevolve
        '
        Me.AcceptButton = Me.Command1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.Command2
        Me.ClientSize = New System.Drawing.Size(389, 142)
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
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRevolve"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Revolve"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents Command2 As System.Windows.Forms.Button
    Public WithEvents Command1 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtNumberOfElements As System.Windows.Forms.TextBox
    Friend WithEvents txtThickness As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblDirection As System.Windows.Forms.Label
    Friend WithEvents optZNeg As System.Windows.Forms.RadioButton
    Friend WithEvents optZPos As System.Windows.Forms.RadioButton
    Friend WithEvents optYNeg As System.Windows.Forms.RadioButton
    Friend WithEvents optYPos As System.Windows.Forms.RadioButton
    Friend WithEvents optXNeg As System.Windows.Forms.RadioButton
    Friend WithEvents optXPos As System.Windows.Forms.RadioButton
End Class
