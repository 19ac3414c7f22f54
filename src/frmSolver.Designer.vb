<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSolver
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
        Me.txtMonitor = New System.Windows.Forms.TextBox
        Me.BackgroundSolver = New System.ComponentModel.BackgroundWorker
        Me.CurrentProgressBar = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'txtMonitor
        '
        Me.txtMonitor.AcceptsReturn = True
        Me.txtMonitor.BackColor = System.Drawing.Color.Cyan
        Me.txtMonitor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMonitor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMonitor.ForeColor = System.Drawing.Color.Black
        Me.txtMonitor.Location = New System.Drawing.Point(0, 0)
        Me.txtMonitor.Multiline = True
        Me.txtMonitor.Name = "txtMonitor"
        Me.txtMonitor.ReadOnly = True
        Me.txtMonitor.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtMonitor.Size = New System.Drawing.Size(416, 203)
        Me.txtMonitor.TabIndex = 28
        Me.txtMonitor.WordWrap = False
        '
        'BackgroundSolver
        '
        Me.BackgroundSolver.WorkerReportsProgress = True
        Me.BackgroundSolver.WorkerSupportsCancellation = True
        '
        'CurrentProgressBar
        '
        Me.CurrentProgressBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CurrentProgressBar.Location = New System.Drawing.Point(0, 203)
        Me.CurrentProgressBar.Name = "CurrentProgressBar"
        Me.CurrentProgressBar.Size = New System.Drawing.Size(416, 20)
        Me.CurrentProgressBar.Step = 1
        Me.CurrentProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.CurrentProgressBar.TabIndex = 30
        '
        'frmSolver
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(416, 223)
        Me.Controls.Add(Me.txtMonitor)
        Me.Controls.Add(Me.CurrentProgressBar)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinimumSize = New System.Drawing.Size(289, 225)
        Me.Name = "frmSolver"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "Solver"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtMonitor As System.Windows.Forms.TextBox
    Friend WithEvents BackgroundSolver As System.ComponentModel.BackgroundWorker
    Friend WithEvents CurrentProgressBar As System.Windows.Forms.ProgressBar

End Class
