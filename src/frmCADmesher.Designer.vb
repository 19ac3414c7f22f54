<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCADmesher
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
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtmaxh = New System.Windows.Forms.TextBox
        Me.txtelementspercurve = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.trkgrading = New System.Windows.Forms.TrackBar
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtelementsperedge = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.chkQuadDominated = New System.Windows.Forms.CheckBox
        Me.chk2ndOrder = New System.Windows.Forms.CheckBox
        Me.optVolume = New System.Windows.Forms.RadioButton
        Me.optSurface = New System.Windows.Forms.RadioButton
        Me.tvRefinements = New System.Windows.Forms.TreeView
        Me.cmdNewRefinement = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        CType(Me.trkgrading, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(407, 261)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 12
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(328, 261)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 11
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 15)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "Max. element size"
        '
        'txtmaxh
        '
        Me.txtmaxh.Location = New System.Drawing.Point(226, 15)
        Me.txtmaxh.Name = "txtmaxh"
        Me.txtmaxh.Size = New System.Drawing.Size(96, 21)
        Me.txtmaxh.TabIndex = 1
        '
        'txtelementspercurve
        '
        Me.txtelementspercurve.Location = New System.Drawing.Point(226, 42)
        Me.txtelementspercurve.Name = "txtelementspercurve"
        Me.txtelementspercurve.Size = New System.Drawing.Size(96, 21)
        Me.txtelementspercurve.TabIndex = 2
        Me.txtelementspercurve.Text = "1"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 45)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(196, 15)
        Me.Label3.TabIndex = 20
        Me.Label3.Text = "Min. number of elements per curve"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(54, 80)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(146, 15)
        Me.Label5.TabIndex = 25
        Me.Label5.Text = "Gradual (more elements)"
        '
        'trkgrading
        '
        Me.trkgrading.LargeChange = 1
        Me.trkgrading.Location = New System.Drawing.Point(8, 17)
        Me.trkgrading.Minimum = 1
        Me.trkgrading.Name = "trkgrading"
        Me.trkgrading.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.trkgrading.Size = New System.Drawing.Size(45, 87)
        Me.trkgrading.TabIndex = 4
        Me.trkgrading.Value = 3
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(54, 23)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(164, 15)
        Me.Label7.TabIndex = 28
        Me.Label7.Text = "Aggressive (fewer elements)"
        '
        'txtelementsperedge
        '
        Me.txtelementsperedge.Enabled = False
        Me.txtelementsperedge.Location = New System.Drawing.Point(226, 69)
        Me.txtelementsperedge.Name = "txtelementsperedge"
        Me.txtelementsperedge.Size = New System.Drawing.Size(96, 21)
        Me.txtelementsperedge.TabIndex = 3
        Me.txtelementsperedge.Text = "1"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Enabled = False
        Me.Label8.Location = New System.Drawing.Point(10, 72)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(195, 15)
        Me.Label8.TabIndex = 30
        Me.Label8.Text = "Min. number of elements per edge"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.trkgrading)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 103)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(309, 110)
        Me.GroupBox1.TabIndex = 33
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Size Grading"
        '
        'chkQuadDominated
        '
        Me.chkQuadDominated.AutoSize = True
        Me.chkQuadDominated.Location = New System.Drawing.Point(130, 245)
        Me.chkQuadDominated.Name = "chkQuadDominated"
        Me.chkQuadDominated.Size = New System.Drawing.Size(111, 19)
        Me.chkQuadDominated.TabIndex = 7
        Me.chkQuadDominated.Text = "Quad dominant"
        Me.chkQuadDominated.UseVisualStyleBackColor = True
        '
        'chk2ndOrder
        '
        Me.chk2ndOrder.AutoSize = True
        Me.chk2ndOrder.Location = New System.Drawing.Point(12, 269)
        Me.chk2ndOrder.Name = "chk2ndOrder"
        Me.chk2ndOrder.Size = New System.Drawing.Size(253, 19)
        Me.chk2ndOrder.TabIndex = 8
        Me.chk2ndOrder.Text = "Quadratic elements (with midside nodes)"
        Me.chk2ndOrder.UseVisualStyleBackColor = True
        '
        'optVolume
        '
        Me.optVolume.AutoSize = True
        Me.optVolume.Checked = True
        Me.optVolume.Location = New System.Drawing.Point(13, 219)
        Me.optVolume.Name = "optVolume"
        Me.optVolume.Size = New System.Drawing.Size(101, 19)
        Me.optVolume.TabIndex = 5
        Me.optVolume.TabStop = True
        Me.optVolume.Text = "Volume mesh"
        Me.optVolume.UseVisualStyleBackColor = True
        '
        'optSurface
        '
        Me.optSurface.AutoSize = True
        Me.optSurface.Location = New System.Drawing.Point(13, 244)
        Me.optSurface.Name = "optSurface"
        Me.optSurface.Size = New System.Drawing.Size(102, 19)
        Me.optSurface.TabIndex = 6
        Me.optSurface.Text = "Surface mesh"
        Me.optSurface.UseVisualStyleBackColor = True
        '
        'tvRefinements
        '
        Me.tvRefinements.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvRefinements.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvRefinements.Location = New System.Drawing.Point(331, 42)
        Me.tvRefinements.Name = "tvRefinements"
        Me.tvRefinements.Size = New System.Drawing.Size(149, 171)
        Me.tvRefinements.TabIndex = 9
        '
        'cmdNewRefinement
        '
        Me.cmdNewRefinement.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdNewRefinement.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNewRefinement.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNewRefinement.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNewRefinement.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNewRefinement.Location = New System.Drawing.Point(407, 219)
        Me.cmdNewRefinement.Name = "cmdNewRefinement"
        Me.cmdNewRefinement.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNewRefinement.Size = New System.Drawing.Size(73, 25)
        Me.cmdNewRefinement.TabIndex = 10
        Me.cmdNewRefinement.Text = "New"
        Me.cmdNewRefinement.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(328, 18)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(106, 15)
        Me.Label2.TabIndex = 43
        Me.Label2.Text = "Local refinements"
        '
        'frmCADmesher
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(492, 298)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdNewRefinement)
        Me.Controls.Add(Me.tvRefinements)
        Me.Controls.Add(Me.optSurface)
        Me.Controls.Add(Me.optVolume)
        Me.Controls.Add(Me.chk2ndOrder)
        Me.Controls.Add(Me.chkQuadDominated)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.txtelementsperedge)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtelementspercurve)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtmaxh)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCADmesher"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Meshing Options"
        CType(Me.trkgrading, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtmaxh As System.Windows.Forms.TextBox
    Friend WithEvents txtelementspercurve As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents trkgrading As System.Windows.Forms.TrackBar
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtelementsperedge As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkQuadDominated As System.Windows.Forms.CheckBox
    Friend WithEvents chk2ndOrder As System.Windows.Forms.CheckBox
    Friend WithEvents optVolume As System.Windows.Forms.RadioButton
    Friend WithEvents optSurface As System.Windows.Forms.RadioButton
    Friend WithEvents tvRefinements As System.Windows.Forms.TreeView
    Public WithEvents cmdNewRefinement As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
