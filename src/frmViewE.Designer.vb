<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmViewE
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
    Public WithEvents Command1 As System.Windows.Forms.Button
    Public WithEvents txtMinVal As System.Windows.Forms.TextBox
    Public WithEvents txtMaxVal As System.Windows.Forms.TextBox
    Public WithEvents chkAutomatic As System.Windows.Forms.CheckBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Command1 = New System.Windows.Forms.Button
        Me.txtMinVal = New System.Windows.Forms.TextBox
        Me.txtMaxVal = New System.Windows.Forms.TextBox
        Me.chkAutomatic = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Command1
        '
        Me.Command1.BackColor = System.Drawing.SystemColors.Control
        Me.Command1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Command1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Command1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command1.Location = New System.Drawing.Point(236, 84)
        Me.Command1.Name = "Command1"
        Me.Command1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command1.Size = New System.Drawing.Size(73, 25)
        Me.Command1.TabIndex = 3
        Me.Command1.Text = "OK"
        Me.Command1.UseVisualStyleBackColor = False
        '
        'txtMinVal
        '
        Me.txtMinVal.AcceptsReturn = True
        Me.txtMinVal.BackColor = System.Drawing.SystemColors.Window
        Me.txtMinVal.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMinVal.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMinVal.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMinVal.Location = New System.Drawing.Point(176, 57)
        Me.txtMinVal.MaxLength = 0
        Me.txtMinVal.Name = "txtMinVal"
        Me.txtMinVal.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMinVal.Size = New System.Drawing.Size(133, 21)
        Me.txtMinVal.TabIndex = 2
        Me.txtMinVal.Text = "0"
        '
        'txtMaxVal
        '
        Me.txtMaxVal.AcceptsReturn = True
        Me.txtMaxVal.BackColor = System.Drawing.SystemColors.Window
        Me.txtMaxVal.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMaxVal.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMaxVal.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMaxVal.Location = New System.Drawing.Point(176, 33)
        Me.txtMaxVal.MaxLength = 0
        Me.txtMaxVal.Name = "txtMaxVal"
        Me.txtMaxVal.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMaxVal.Size = New System.Drawing.Size(133, 21)
        Me.txtMaxVal.TabIndex = 1
        Me.txtMaxVal.Text = "0"
        '
        'chkAutomatic
        '
        Me.chkAutomatic.AutoSize = True
        Me.chkAutomatic.BackColor = System.Drawing.SystemColors.Control
        Me.chkAutomatic.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkAutomatic.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutomatic.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAutomatic.Location = New System.Drawing.Point(229, 8)
        Me.chkAutomatic.Name = "chkAutomatic"
        Me.chkAutomatic.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkAutomatic.Size = New System.Drawing.Size(80, 19)
        Me.chkAutomatic.TabIndex = 0
        Me.chkAutomatic.Text = "Automatic"
        Me.chkAutomatic.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(52, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(118, 15)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "Maximum field value"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(54, 60)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(116, 15)
        Me.Label2.TabIndex = 25
        Me.Label2.Text = "Minimum field value"
        '
        'frmViewE
        '
        Me.AcceptButton = Me.Command1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.Command1
        Me.ClientSize = New System.Drawing.Size(321, 117)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Command1)
        Me.Controls.Add(Me.txtMinVal)
        Me.Controls.Add(Me.txtMaxVal)
        Me.Controls.Add(Me.chkAutomatic)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 12)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmViewE"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Field Value Limits"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
#End Region 
End Class
