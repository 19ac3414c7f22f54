<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEquationCurve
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
        Me.components = New System.ComponentModel.Container
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.lblX = New System.Windows.Forms.Label
        Me.lblY = New System.Windows.Forms.Label
        Me.lblZ = New System.Windows.Forms.Label
        Me.lblIntro = New System.Windows.Forms.Label
        Me.lblpMiddle = New System.Windows.Forms.Label
        Me.lblNumElem = New System.Windows.Forms.Label
        Me.grpGeometry = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtZeqn = New System.Windows.Forms.RichTextBox
        Me.txtYeqn = New System.Windows.Forms.RichTextBox
        Me.txtXeqn = New System.Windows.Forms.RichTextBox
        Me.txtPmax = New System.Windows.Forms.RichTextBox
        Me.txtPmin = New System.Windows.Forms.RichTextBox
        Me.grpMesh = New System.Windows.Forms.GroupBox
        Me.txtNumElem = New System.Windows.Forms.RichTextBox
        Me.optFollowP = New System.Windows.Forms.RadioButton
        Me.optCurveLength = New System.Windows.Forms.RadioButton
        Me.lstPredefined = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Label3 = New System.Windows.Forms.Label
        Me.grpGeometry.SuspendLayout()
        Me.grpMesh.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(487, 353)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 9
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
        Me.cmdCancel.Location = New System.Drawing.Point(566, 353)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 10
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'lblX
        '
        Me.lblX.AutoSize = True
        Me.lblX.Location = New System.Drawing.Point(6, 50)
        Me.lblX.Name = "lblX"
        Me.lblX.Size = New System.Drawing.Size(24, 15)
        Me.lblX.TabIndex = 8
        Me.lblX.Text = "X ="
        '
        'lblY
        '
        Me.lblY.AutoSize = True
        Me.lblY.Location = New System.Drawing.Point(6, 77)
        Me.lblY.Name = "lblY"
        Me.lblY.Size = New System.Drawing.Size(24, 15)
        Me.lblY.TabIndex = 9
        Me.lblY.Text = "Y ="
        '
        'lblZ
        '
        Me.lblZ.AutoSize = True
        Me.lblZ.Location = New System.Drawing.Point(6, 104)
        Me.lblZ.Name = "lblZ"
        Me.lblZ.Size = New System.Drawing.Size(24, 15)
        Me.lblZ.TabIndex = 10
        Me.lblZ.Text = "Z ="
        '
        'lblIntro
        '
        Me.lblIntro.AutoSize = True
        Me.lblIntro.Location = New System.Drawing.Point(12, 9)
        Me.lblIntro.Name = "lblIntro"
        Me.lblIntro.Size = New System.Drawing.Size(350, 15)
        Me.lblIntro.TabIndex = 11
        Me.lblIntro.Text = "Specify a strip of line elements parametrically as functions of p."
        '
        'lblpMiddle
        '
        Me.lblpMiddle.AutoSize = True
        Me.lblpMiddle.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblpMiddle.Location = New System.Drawing.Point(335, 23)
        Me.lblpMiddle.Name = "lblpMiddle"
        Me.lblpMiddle.Size = New System.Drawing.Size(40, 15)
        Me.lblpMiddle.TabIndex = 12
        Me.lblpMiddle.Text = "p final"
        '
        'lblNumElem
        '
        Me.lblNumElem.AutoSize = True
        Me.lblNumElem.Location = New System.Drawing.Point(6, 17)
        Me.lblNumElem.Name = "lblNumElem"
        Me.lblNumElem.Size = New System.Drawing.Size(120, 15)
        Me.lblNumElem.TabIndex = 18
        Me.lblNumElem.Text = "Number of elements"
        '
        'grpGeometry
        '
        Me.grpGeometry.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpGeometry.Controls.Add(Me.Label1)
        Me.grpGeometry.Controls.Add(Me.txtZeqn)
        Me.grpGeometry.Controls.Add(Me.txtYeqn)
        Me.grpGeometry.Controls.Add(Me.txtXeqn)
        Me.grpGeometry.Controls.Add(Me.txtPmax)
        Me.grpGeometry.Controls.Add(Me.txtPmin)
        Me.grpGeometry.Controls.Add(Me.lblX)
        Me.grpGeometry.Controls.Add(Me.lblY)
        Me.grpGeometry.Controls.Add(Me.lblZ)
        Me.grpGeometry.Controls.Add(Me.lblpMiddle)
        Me.grpGeometry.Location = New System.Drawing.Point(12, 27)
        Me.grpGeometry.Name = "grpGeometry"
        Me.grpGeometry.Size = New System.Drawing.Size(627, 137)
        Me.grpGeometry.TabIndex = 19
        Me.grpGeometry.TabStop = False
        Me.grpGeometry.Text = "Geometry"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(37, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 15)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "p initial"
        '
        'txtZeqn
        '
        Me.txtZeqn.Location = New System.Drawing.Point(36, 101)
        Me.txtZeqn.Multiline = False
        Me.txtZeqn.Name = "txtZeqn"
        Me.txtZeqn.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.txtZeqn.Size = New System.Drawing.Size(585, 21)
        Me.txtZeqn.TabIndex = 4
        Me.txtZeqn.Text = ""
        '
        'txtYeqn
        '
        Me.txtYeqn.Location = New System.Drawing.Point(36, 74)
        Me.txtYeqn.Multiline = False
        Me.txtYeqn.Name = "txtYeqn"
        Me.txtYeqn.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.txtYeqn.Size = New System.Drawing.Size(585, 21)
        Me.txtYeqn.TabIndex = 3
        Me.txtYeqn.Text = ""
        '
        'txtXeqn
        '
        Me.txtXeqn.Location = New System.Drawing.Point(36, 47)
        Me.txtXeqn.Multiline = False
        Me.txtXeqn.Name = "txtXeqn"
        Me.txtXeqn.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.txtXeqn.Size = New System.Drawing.Size(585, 21)
        Me.txtXeqn.TabIndex = 2
        Me.txtXeqn.Text = ""
        '
        'txtPmax
        '
        Me.txtPmax.Location = New System.Drawing.Point(381, 20)
        Me.txtPmax.Multiline = False
        Me.txtPmax.Name = "txtPmax"
        Me.txtPmax.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.txtPmax.Size = New System.Drawing.Size(240, 21)
        Me.txtPmax.TabIndex = 1
        Me.txtPmax.Text = ""
        '
        'txtPmin
        '
        Me.txtPmin.Location = New System.Drawing.Point(89, 20)
        Me.txtPmin.Multiline = False
        Me.txtPmin.Name = "txtPmin"
        Me.txtPmin.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.txtPmin.Size = New System.Drawing.Size(240, 21)
        Me.txtPmin.TabIndex = 0
        Me.txtPmin.Text = ""
        '
        'grpMesh
        '
        Me.grpMesh.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpMesh.Controls.Add(Me.txtNumElem)
        Me.grpMesh.Controls.Add(Me.optFollowP)
        Me.grpMesh.Controls.Add(Me.optCurveLength)
        Me.grpMesh.Controls.Add(Me.lblNumElem)
        Me.grpMesh.Location = New System.Drawing.Point(12, 170)
        Me.grpMesh.Name = "grpMesh"
        Me.grpMesh.Size = New System.Drawing.Size(627, 87)
        Me.grpMesh.TabIndex = 20
        Me.grpMesh.TabStop = False
        Me.grpMesh.Text = "Mesh"
        '
        'txtNumElem
        '
        Me.txtNumElem.Location = New System.Drawing.Point(133, 14)
        Me.txtNumElem.Multiline = False
        Me.txtNumElem.Name = "txtNumElem"
        Me.txtNumElem.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.txtNumElem.Size = New System.Drawing.Size(153, 21)
        Me.txtNumElem.TabIndex = 5
        Me.txtNumElem.Text = ""
        '
        'optFollowP
        '
        Me.optFollowP.AutoSize = True
        Me.optFollowP.Location = New System.Drawing.Point(6, 60)
        Me.optFollowP.Name = "optFollowP"
        Me.optFollowP.Size = New System.Drawing.Size(293, 19)
        Me.optFollowP.TabIndex = 7
        Me.optFollowP.TabStop = True
        Me.optFollowP.Text = "Change in p is constant between adjacent nodes"
        Me.optFollowP.UseVisualStyleBackColor = True
        '
        'optCurveLength
        '
        Me.optCurveLength.AutoSize = True
        Me.optCurveLength.Checked = True
        Me.optCurveLength.Location = New System.Drawing.Point(6, 35)
        Me.optCurveLength.Name = "optCurveLength"
        Me.optCurveLength.Size = New System.Drawing.Size(467, 19)
        Me.optCurveLength.TabIndex = 6
        Me.optCurveLength.TabStop = True
        Me.optCurveLength.Text = "Distance along curve is constant between adjacent nodes (uniform element size)"
        Me.optCurveLength.UseVisualStyleBackColor = True
        '
        'lstPredefined
        '
        Me.lstPredefined.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lstPredefined.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstPredefined.Location = New System.Drawing.Point(124, 263)
        Me.lstPredefined.Name = "lstPredefined"
        Me.lstPredefined.Size = New System.Drawing.Size(238, 115)
        Me.lstPredefined.SmallImageList = Me.ImageList1
        Me.lstPredefined.TabIndex = 8
        Me.lstPredefined.UseCompatibleStateImageBehavior = False
        Me.lstPredefined.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Width = 210
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 263)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(106, 15)
        Me.Label3.TabIndex = 22
        Me.Label3.Text = "Predefined curves"
        '
        'frmEquationCurve
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(651, 390)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lstPredefined)
        Me.Controls.Add(Me.grpMesh)
        Me.Controls.Add(Me.grpGeometry)
        Me.Controls.Add(Me.lblIntro)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEquationCurve"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Curve Generator"
        Me.grpGeometry.ResumeLayout(False)
        Me.grpGeometry.PerformLayout()
        Me.grpMesh.ResumeLayout(False)
        Me.grpMesh.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblX As System.Windows.Forms.Label
    Friend WithEvents lblY As System.Windows.Forms.Label
    Friend WithEvents lblZ As System.Windows.Forms.Label
    Friend WithEvents lblIntro As System.Windows.Forms.Label
    Friend WithEvents lblpMiddle As System.Windows.Forms.Label
    Friend WithEvents lblNumElem As System.Windows.Forms.Label
    Friend WithEvents grpGeometry As System.Windows.Forms.GroupBox
    Friend WithEvents grpMesh As System.Windows.Forms.GroupBox
    Friend WithEvents optFollowP As System.Windows.Forms.RadioButton
    Friend WithEvents optCurveLength As System.Windows.Forms.RadioButton
    Friend WithEvents lstPredefined As System.Windows.Forms.ListView
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents txtPmin As System.Windows.Forms.RichTextBox
    Friend WithEvents txtPmax As System.Windows.Forms.RichTextBox
    Friend WithEvents txtNumElem As System.Windows.Forms.RichTextBox
    Friend WithEvents txtXeqn As System.Windows.Forms.RichTextBox
    Friend WithEvents txtZeqn As System.Windows.Forms.RichTextBox
    Friend WithEvents txtYeqn As System.Windows.Forms.RichTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
