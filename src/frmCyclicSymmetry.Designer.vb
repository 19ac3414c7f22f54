<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCyclicSymmetry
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
        Me.cboNsMaster = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.cboNsSlave = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.rdoZ = New System.Windows.Forms.RadioButton
        Me.rdoY = New System.Windows.Forms.RadioButton
        Me.rdoX = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblOutputSegments = New System.Windows.Forms.Label
        Me.txtNumSegments = New System.Windows.Forms.TextBox
        Me.txtOutputSegments = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'cboNsMaster
        '
        Me.cboNsMaster.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNsMaster.FormattingEnabled = True
        Me.cboNsMaster.Location = New System.Drawing.Point(205, 6)
        Me.cboNsMaster.Name = "cboNsMaster"
        Me.cboNsMaster.Size = New System.Drawing.Size(213, 23)
        Me.cboNsMaster.TabIndex = 0
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(139, 15)
        Me.Label4.TabIndex = 34
        Me.Label4.Text = "Master named selection"
        '
        'cboNsSlave
        '
        Me.cboNsSlave.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNsSlave.FormattingEnabled = True
        Me.cboNsSlave.Location = New System.Drawing.Point(205, 35)
        Me.cboNsSlave.Name = "cboNsSlave"
        Me.cboNsSlave.Size = New System.Drawing.Size(213, 23)
        Me.cboNsSlave.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 38)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(132, 15)
        Me.Label1.TabIndex = 36
        Me.Label1.Text = "Slave named selection"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(263, 152)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(342, 152)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'rdoZ
        '
        Me.rdoZ.AutoSize = True
        Me.rdoZ.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoZ.Location = New System.Drawing.Point(281, 64)
        Me.rdoZ.Name = "rdoZ"
        Me.rdoZ.Size = New System.Drawing.Size(32, 19)
        Me.rdoZ.TabIndex = 4
        Me.rdoZ.Text = "Z"
        Me.rdoZ.UseVisualStyleBackColor = True
        '
        'rdoY
        '
        Me.rdoY.AutoSize = True
        Me.rdoY.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoY.Location = New System.Drawing.Point(243, 64)
        Me.rdoY.Name = "rdoY"
        Me.rdoY.Size = New System.Drawing.Size(32, 19)
        Me.rdoY.TabIndex = 3
        Me.rdoY.Text = "Y"
        Me.rdoY.UseVisualStyleBackColor = True
        '
        'rdoX
        '
        Me.rdoX.AutoSize = True
        Me.rdoX.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoX.Location = New System.Drawing.Point(205, 64)
        Me.rdoX.Name = "rdoX"
        Me.rdoX.Size = New System.Drawing.Size(32, 19)
        Me.rdoX.TabIndex = 2
        Me.rdoX.Text = "X"
        Me.rdoX.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 66)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(98, 15)
        Me.Label2.TabIndex = 43
        Me.Label2.Text = "Axis of symmetry"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 92)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(124, 15)
        Me.Label3.TabIndex = 44
        Me.Label3.Text = "Number of segments"
        '
        'lblOutputSegments
        '
        Me.lblOutputSegments.AutoSize = True
        Me.lblOutputSegments.Location = New System.Drawing.Point(12, 119)
        Me.lblOutputSegments.Name = "lblOutputSegments"
        Me.lblOutputSegments.Size = New System.Drawing.Size(174, 15)
        Me.lblOutputSegments.TabIndex = 45
        Me.lblOutputSegments.Text = "Number of segments to output"
        '
        'txtNumSegments
        '
        Me.txtNumSegments.Location = New System.Drawing.Point(205, 89)
        Me.txtNumSegments.Name = "txtNumSegments"
        Me.txtNumSegments.Size = New System.Drawing.Size(85, 21)
        Me.txtNumSegments.TabIndex = 5
        '
        'txtOutputSegments
        '
        Me.txtOutputSegments.Location = New System.Drawing.Point(205, 116)
        Me.txtOutputSegments.Name = "txtOutputSegments"
        Me.txtOutputSegments.Size = New System.Drawing.Size(85, 21)
        Me.txtOutputSegments.TabIndex = 6
        '
        'frmCyclicSymmetry
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(427, 189)
        Me.Controls.Add(Me.txtOutputSegments)
        Me.Controls.Add(Me.txtNumSegments)
        Me.Controls.Add(Me.lblOutputSegments)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.rdoZ)
        Me.Controls.Add(Me.rdoY)
        Me.Controls.Add(Me.rdoX)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cboNsSlave)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cboNsMaster)
        Me.Controls.Add(Me.Label4)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCyclicSymmetry"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Cyclic Symmetry"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cboNsMaster As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cboNsSlave As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents rdoZ As System.Windows.Forms.RadioButton
    Friend WithEvents rdoY As System.Windows.Forms.RadioButton
    Friend WithEvents rdoX As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblOutputSegments As System.Windows.Forms.Label
    Friend WithEvents txtNumSegments As System.Windows.Forms.TextBox
    Friend WithEvents txtOutputSegments As System.Windows.Forms.TextBox
End Class
