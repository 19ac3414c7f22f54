<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangeShape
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
        Me.Command2 = New System.Windows.Forms.Button()
        Me.Command1 = New System.Windows.Forms.Button()
        Me.lblTri3 = New System.Windows.Forms.Label()
        Me.lblQuad4 = New System.Windows.Forms.Label()
        Me.lblQuad8 = New System.Windows.Forms.Label()
        Me.lblQuad9 = New System.Windows.Forms.Label()
        Me.lblTet4 = New System.Windows.Forms.Label()
        Me.lblPyr5 = New System.Windows.Forms.Label()
        Me.lblWedge6 = New System.Windows.Forms.Label()
        Me.lblHex8 = New System.Windows.Forms.Label()
        Me.opt36 = New System.Windows.Forms.RadioButton()
        Me.opt43 = New System.Windows.Forms.RadioButton()
        Me.optq48 = New System.Windows.Forms.RadioButton()
        Me.opt89 = New System.Windows.Forms.RadioButton()
        Me.optq84 = New System.Windows.Forms.RadioButton()
        Me.opt410 = New System.Windows.Forms.RadioButton()
        Me.opt48 = New System.Windows.Forms.RadioButton()
        Me.opt513 = New System.Windows.Forms.RadioButton()
        Me.opt615 = New System.Windows.Forms.RadioButton()
        Me.opt820 = New System.Windows.Forms.RadioButton()
        Me.opt84 = New System.Windows.Forms.RadioButton()
        Me.opt85 = New System.Windows.Forms.RadioButton()
        Me.opt86 = New System.Windows.Forms.RadioButton()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.opt98 = New System.Windows.Forms.RadioButton()
        Me.opt34 = New System.Windows.Forms.RadioButton()
        Me.opt63 = New System.Windows.Forms.RadioButton()
        Me.lblTri6 = New System.Windows.Forms.Label()
        Me.opt104 = New System.Windows.Forms.RadioButton()
        Me.lblTet10 = New System.Windows.Forms.Label()
        Me.opt135 = New System.Windows.Forms.RadioButton()
        Me.lblPyr13 = New System.Windows.Forms.Label()
        Me.opt156 = New System.Windows.Forms.RadioButton()
        Me.lblWedge15 = New System.Windows.Forms.Label()
        Me.opt208 = New System.Windows.Forms.RadioButton()
        Me.lblHex20 = New System.Windows.Forms.Label()
        Me.opt96 = New System.Windows.Forms.RadioButton()
        Me.SuspendLayout()
        '
        'Command2
        '
        Me.Command2.BackColor = System.Drawing.SystemColors.Control
        Me.Command2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Command2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Command2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command2.Location = New System.Drawing.Point(382, 364)
        Me.Command2.Name = "Command2"
        Me.Command2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command2.Size = New System.Drawing.Size(73, 25)
        Me.Command2.TabIndex = 23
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
        Me.Command1.Location = New System.Drawing.Point(303, 364)
        Me.Command1.Name = "Command1"
        Me.Command1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command1.Size = New System.Drawing.Size(73, 25)
        Me.Command1.TabIndex = 22
        Me.Command1.Text = "OK"
        Me.Command1.UseVisualStyleBackColor = False
        '
        'lblTri3
        '
        Me.lblTri3.AutoSize = True
        Me.lblTri3.Location = New System.Drawing.Point(12, 33)
        Me.lblTri3.Name = "lblTri3"
        Me.lblTri3.Size = New System.Drawing.Size(24, 15)
        Me.lblTri3.TabIndex = 16
        Me.lblTri3.Text = "tri3"
        '
        'lblQuad4
        '
        Me.lblQuad4.AutoSize = True
        Me.lblQuad4.Location = New System.Drawing.Point(12, 83)
        Me.lblQuad4.Name = "lblQuad4"
        Me.lblQuad4.Size = New System.Drawing.Size(42, 15)
        Me.lblQuad4.TabIndex = 17
        Me.lblQuad4.Text = "quad4"
        '
        'lblQuad8
        '
        Me.lblQuad8.AutoSize = True
        Me.lblQuad8.Location = New System.Drawing.Point(12, 108)
        Me.lblQuad8.Name = "lblQuad8"
        Me.lblQuad8.Size = New System.Drawing.Size(42, 15)
        Me.lblQuad8.TabIndex = 18
        Me.lblQuad8.Text = "quad8"
        '
        'lblQuad9
        '
        Me.lblQuad9.AutoSize = True
        Me.lblQuad9.Location = New System.Drawing.Point(12, 133)
        Me.lblQuad9.Name = "lblQuad9"
        Me.lblQuad9.Size = New System.Drawing.Size(42, 15)
        Me.lblQuad9.TabIndex = 19
        Me.lblQuad9.Text = "quad9"
        '
        'lblTet4
        '
        Me.lblTet4.AutoSize = True
        Me.lblTet4.Location = New System.Drawing.Point(12, 158)
        Me.lblTet4.Name = "lblTet4"
        Me.lblTet4.Size = New System.Drawing.Size(27, 15)
        Me.lblTet4.TabIndex = 20
        Me.lblTet4.Text = "tet4"
        '
        'lblPyr5
        '
        Me.lblPyr5.AutoSize = True
        Me.lblPyr5.Location = New System.Drawing.Point(12, 208)
        Me.lblPyr5.Name = "lblPyr5"
        Me.lblPyr5.Size = New System.Drawing.Size(30, 15)
        Me.lblPyr5.TabIndex = 21
        Me.lblPyr5.Text = "pyr5"
        '
        'lblWedge6
        '
        Me.lblWedge6.AutoSize = True
        Me.lblWedge6.Location = New System.Drawing.Point(12, 258)
        Me.lblWedge6.Name = "lblWedge6"
        Me.lblWedge6.Size = New System.Drawing.Size(51, 15)
        Me.lblWedge6.TabIndex = 22
        Me.lblWedge6.Text = "wedge6"
        '
        'lblHex8
        '
        Me.lblHex8.AutoSize = True
        Me.lblHex8.Location = New System.Drawing.Point(12, 308)
        Me.lblHex8.Name = "lblHex8"
        Me.lblHex8.Size = New System.Drawing.Size(33, 15)
        Me.lblHex8.TabIndex = 23
        Me.lblHex8.Text = "hex8"
        '
        'opt36
        '
        Me.opt36.AutoSize = True
        Me.opt36.Location = New System.Drawing.Point(122, 31)
        Me.opt36.Name = "opt36"
        Me.opt36.Size = New System.Drawing.Size(42, 19)
        Me.opt36.TabIndex = 1
        Me.opt36.TabStop = True
        Me.opt36.Text = "tri6"
        Me.opt36.UseVisualStyleBackColor = True
        '
        'opt43
        '
        Me.opt43.AutoSize = True
        Me.opt43.Location = New System.Drawing.Point(188, 81)
        Me.opt43.Name = "opt43"
        Me.opt43.Size = New System.Drawing.Size(60, 19)
        Me.opt43.TabIndex = 5
        Me.opt43.TabStop = True
        Me.opt43.Text = "2 x tri3"
        Me.opt43.UseVisualStyleBackColor = True
        '
        'optq48
        '
        Me.optq48.AutoSize = True
        Me.optq48.Location = New System.Drawing.Point(122, 81)
        Me.optq48.Name = "optq48"
        Me.optq48.Size = New System.Drawing.Size(60, 19)
        Me.optq48.TabIndex = 4
        Me.optq48.TabStop = True
        Me.optq48.Text = "quad8"
        Me.optq48.UseVisualStyleBackColor = True
        '
        'opt89
        '
        Me.opt89.AutoSize = True
        Me.opt89.Location = New System.Drawing.Point(122, 106)
        Me.opt89.Name = "opt89"
        Me.opt89.Size = New System.Drawing.Size(60, 19)
        Me.opt89.TabIndex = 6
        Me.opt89.TabStop = True
        Me.opt89.Text = "quad9"
        Me.opt89.UseVisualStyleBackColor = True
        '
        'optq84
        '
        Me.optq84.AutoSize = True
        Me.optq84.Location = New System.Drawing.Point(188, 106)
        Me.optq84.Name = "optq84"
        Me.optq84.Size = New System.Drawing.Size(60, 19)
        Me.optq84.TabIndex = 7
        Me.optq84.TabStop = True
        Me.optq84.Text = "quad4"
        Me.optq84.UseVisualStyleBackColor = True
        '
        'opt410
        '
        Me.opt410.AutoSize = True
        Me.opt410.Location = New System.Drawing.Point(122, 156)
        Me.opt410.Name = "opt410"
        Me.opt410.Size = New System.Drawing.Size(52, 19)
        Me.opt410.TabIndex = 10
        Me.opt410.TabStop = True
        Me.opt410.Text = "tet10"
        Me.opt410.UseVisualStyleBackColor = True
        '
        'opt48
        '
        Me.opt48.AutoSize = True
        Me.opt48.Location = New System.Drawing.Point(180, 156)
        Me.opt48.Name = "opt48"
        Me.opt48.Size = New System.Drawing.Size(69, 19)
        Me.opt48.TabIndex = 11
        Me.opt48.TabStop = True
        Me.opt48.Text = "4 x hex8"
        Me.opt48.UseVisualStyleBackColor = True
        '
        'opt513
        '
        Me.opt513.AutoSize = True
        Me.opt513.Location = New System.Drawing.Point(122, 206)
        Me.opt513.Name = "opt513"
        Me.opt513.Size = New System.Drawing.Size(55, 19)
        Me.opt513.TabIndex = 13
        Me.opt513.TabStop = True
        Me.opt513.Text = "pyr13"
        Me.opt513.UseVisualStyleBackColor = True
        '
        'opt615
        '
        Me.opt615.AutoSize = True
        Me.opt615.Location = New System.Drawing.Point(122, 256)
        Me.opt615.Name = "opt615"
        Me.opt615.Size = New System.Drawing.Size(76, 19)
        Me.opt615.TabIndex = 15
        Me.opt615.TabStop = True
        Me.opt615.Text = "wedge15"
        Me.opt615.UseVisualStyleBackColor = True
        '
        'opt820
        '
        Me.opt820.AutoSize = True
        Me.opt820.Location = New System.Drawing.Point(122, 306)
        Me.opt820.Name = "opt820"
        Me.opt820.Size = New System.Drawing.Size(58, 19)
        Me.opt820.TabIndex = 17
        Me.opt820.TabStop = True
        Me.opt820.Text = "hex20"
        Me.opt820.UseVisualStyleBackColor = True
        '
        'opt84
        '
        Me.opt84.AutoSize = True
        Me.opt84.Location = New System.Drawing.Point(186, 306)
        Me.opt84.Name = "opt84"
        Me.opt84.Size = New System.Drawing.Size(63, 19)
        Me.opt84.TabIndex = 18
        Me.opt84.TabStop = True
        Me.opt84.Text = "5 x tet4"
        Me.opt84.UseVisualStyleBackColor = True
        '
        'opt85
        '
        Me.opt85.AutoSize = True
        Me.opt85.Location = New System.Drawing.Point(255, 306)
        Me.opt85.Name = "opt85"
        Me.opt85.Size = New System.Drawing.Size(66, 19)
        Me.opt85.TabIndex = 19
        Me.opt85.TabStop = True
        Me.opt85.Text = "6 x pyr5"
        Me.opt85.UseVisualStyleBackColor = True
        '
        'opt86
        '
        Me.opt86.AutoSize = True
        Me.opt86.Location = New System.Drawing.Point(327, 306)
        Me.opt86.Name = "opt86"
        Me.opt86.Size = New System.Drawing.Size(87, 19)
        Me.opt86.TabIndex = 20
        Me.opt86.TabStop = True
        Me.opt86.Text = "2 x wedge6"
        Me.opt86.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(12, 9)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(82, 15)
        Me.Label10.TabIndex = 40
        Me.Label10.Text = "Change from:"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(119, 9)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(67, 15)
        Me.Label11.TabIndex = 41
        Me.Label11.Text = "Change to:"
        '
        'opt98
        '
        Me.opt98.AutoSize = True
        Me.opt98.Location = New System.Drawing.Point(122, 131)
        Me.opt98.Name = "opt98"
        Me.opt98.Size = New System.Drawing.Size(60, 19)
        Me.opt98.TabIndex = 8
        Me.opt98.TabStop = True
        Me.opt98.Text = "quad8"
        Me.opt98.UseVisualStyleBackColor = True
        '
        'opt34
        '
        Me.opt34.AutoSize = True
        Me.opt34.Location = New System.Drawing.Point(170, 31)
        Me.opt34.Name = "opt34"
        Me.opt34.Size = New System.Drawing.Size(78, 19)
        Me.opt34.TabIndex = 2
        Me.opt34.TabStop = True
        Me.opt34.Text = "3 x quad4"
        Me.opt34.UseVisualStyleBackColor = True
        '
        'opt63
        '
        Me.opt63.AutoSize = True
        Me.opt63.Location = New System.Drawing.Point(122, 56)
        Me.opt63.Name = "opt63"
        Me.opt63.Size = New System.Drawing.Size(42, 19)
        Me.opt63.TabIndex = 3
        Me.opt63.TabStop = True
        Me.opt63.Text = "tri3"
        Me.opt63.UseVisualStyleBackColor = True
        '
        'lblTri6
        '
        Me.lblTri6.AutoSize = True
        Me.lblTri6.Location = New System.Drawing.Point(12, 58)
        Me.lblTri6.Name = "lblTri6"
        Me.lblTri6.Size = New System.Drawing.Size(24, 15)
        Me.lblTri6.TabIndex = 44
        Me.lblTri6.Text = "tri6"
        '
        'opt104
        '
        Me.opt104.AutoSize = True
        Me.opt104.Location = New System.Drawing.Point(122, 181)
        Me.opt104.Name = "opt104"
        Me.opt104.Size = New System.Drawing.Size(45, 19)
        Me.opt104.TabIndex = 12
        Me.opt104.TabStop = True
        Me.opt104.Text = "tet4"
        Me.opt104.UseVisualStyleBackColor = True
        '
        'lblTet10
        '
        Me.lblTet10.AutoSize = True
        Me.lblTet10.Location = New System.Drawing.Point(12, 183)
        Me.lblTet10.Name = "lblTet10"
        Me.lblTet10.Size = New System.Drawing.Size(34, 15)
        Me.lblTet10.TabIndex = 46
        Me.lblTet10.Text = "tet10"
        '
        'opt135
        '
        Me.opt135.AutoSize = True
        Me.opt135.Location = New System.Drawing.Point(122, 231)
        Me.opt135.Name = "opt135"
        Me.opt135.Size = New System.Drawing.Size(48, 19)
        Me.opt135.TabIndex = 14
        Me.opt135.TabStop = True
        Me.opt135.Text = "pyr5"
        Me.opt135.UseVisualStyleBackColor = True
        '
        'lblPyr13
        '
        Me.lblPyr13.AutoSize = True
        Me.lblPyr13.Location = New System.Drawing.Point(12, 233)
        Me.lblPyr13.Name = "lblPyr13"
        Me.lblPyr13.Size = New System.Drawing.Size(37, 15)
        Me.lblPyr13.TabIndex = 48
        Me.lblPyr13.Text = "pyr13"
        '
        'opt156
        '
        Me.opt156.AutoSize = True
        Me.opt156.Location = New System.Drawing.Point(122, 281)
        Me.opt156.Name = "opt156"
        Me.opt156.Size = New System.Drawing.Size(69, 19)
        Me.opt156.TabIndex = 16
        Me.opt156.TabStop = True
        Me.opt156.Text = "wedge6"
        Me.opt156.UseVisualStyleBackColor = True
        '
        'lblWedge15
        '
        Me.lblWedge15.AutoSize = True
        Me.lblWedge15.Location = New System.Drawing.Point(12, 283)
        Me.lblWedge15.Name = "lblWedge15"
        Me.lblWedge15.Size = New System.Drawing.Size(58, 15)
        Me.lblWedge15.TabIndex = 50
        Me.lblWedge15.Text = "wedge15"
        '
        'opt208
        '
        Me.opt208.AutoSize = True
        Me.opt208.Location = New System.Drawing.Point(122, 331)
        Me.opt208.Name = "opt208"
        Me.opt208.Size = New System.Drawing.Size(51, 19)
        Me.opt208.TabIndex = 21
        Me.opt208.TabStop = True
        Me.opt208.Text = "hex8"
        Me.opt208.UseVisualStyleBackColor = True
        '
        'lblHex20
        '
        Me.lblHex20.AutoSize = True
        Me.lblHex20.Location = New System.Drawing.Point(12, 333)
        Me.lblHex20.Name = "lblHex20"
        Me.lblHex20.Size = New System.Drawing.Size(40, 15)
        Me.lblHex20.TabIndex = 52
        Me.lblHex20.Text = "hex20"
        '
        'opt96
        '
        Me.opt96.AutoSize = True
        Me.opt96.Location = New System.Drawing.Point(188, 131)
        Me.opt96.Name = "opt96"
        Me.opt96.Size = New System.Drawing.Size(60, 19)
        Me.opt96.TabIndex = 9
        Me.opt96.TabStop = True
        Me.opt96.Text = "2 x tri6"
        Me.opt96.UseVisualStyleBackColor = True
        '
        'frmChangeShape
        '
        Me.AcceptButton = Me.Command1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.Command2
        Me.ClientSize = New System.Drawing.Size(467, 401)
        Me.Controls.Add(Me.opt96)
        Me.Controls.Add(Me.opt208)
        Me.Controls.Add(Me.lblHex20)
        Me.Controls.Add(Me.opt156)
        Me.Controls.Add(Me.lblWedge15)
        Me.Controls.Add(Me.opt135)
        Me.Controls.Add(Me.lblPyr13)
        Me.Controls.Add(Me.opt104)
        Me.Controls.Add(Me.lblTet10)
        Me.Controls.Add(Me.opt63)
        Me.Controls.Add(Me.lblTri6)
        Me.Controls.Add(Me.opt34)
        Me.Controls.Add(Me.opt98)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.opt86)
        Me.Controls.Add(Me.opt85)
        Me.Controls.Add(Me.opt84)
        Me.Controls.Add(Me.opt820)
        Me.Controls.Add(Me.opt615)
        Me.Controls.Add(Me.opt513)
        Me.Controls.Add(Me.opt48)
        Me.Controls.Add(Me.opt410)
        Me.Controls.Add(Me.optq84)
        Me.Controls.Add(Me.opt89)
        Me.Controls.Add(Me.optq48)
        Me.Controls.Add(Me.opt43)
        Me.Controls.Add(Me.opt36)
        Me.Controls.Add(Me.lblHex8)
        Me.Controls.Add(Me.lblWedge6)
        Me.Controls.Add(Me.lblPyr5)
        Me.Controls.Add(Me.lblTet4)
        Me.Controls.Add(Me.lblQuad9)
        Me.Controls.Add(Me.lblQuad8)
        Me.Controls.Add(Me.lblQuad4)
        Me.Controls.Add(Me.lblTri3)
        Me.Controls.Add(Me.Command2)
        Me.Controls.Add(Me.Command1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmChangeShape"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Change Shape"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents Command2 As System.Windows.Forms.Button
    Public WithEvents Command1 As System.Windows.Forms.Button
    Friend WithEvents lblTri3 As System.Windows.Forms.Label
    Friend WithEvents lblQuad4 As System.Windows.Forms.Label
    Friend WithEvents lblQuad8 As System.Windows.Forms.Label
    Friend WithEvents lblQuad9 As System.Windows.Forms.Label
    Friend WithEvents lblTet4 As System.Windows.Forms.Label
    Friend WithEvents lblPyr5 As System.Windows.Forms.Label
    Friend WithEvents lblWedge6 As System.Windows.Forms.Label
    Friend WithEvents lblHex8 As System.Windows.Forms.Label
    Friend WithEvents opt36 As System.Windows.Forms.RadioButton
    Friend WithEvents opt43 As System.Windows.Forms.RadioButton
    Friend WithEvents optq48 As System.Windows.Forms.RadioButton
    Friend WithEvents opt89 As System.Windows.Forms.RadioButton
    Friend WithEvents optq84 As System.Windows.Forms.RadioButton
    Friend WithEvents opt410 As System.Windows.Forms.RadioButton
    Friend WithEvents opt48 As System.Windows.Forms.RadioButton
    Friend WithEvents opt513 As System.Windows.Forms.RadioButton
    Friend WithEvents opt615 As System.Windows.Forms.RadioButton
    Friend WithEvents opt820 As System.Windows.Forms.RadioButton
    Friend WithEvents opt84 As System.Windows.Forms.RadioButton
    Friend WithEvents opt85 As System.Windows.Forms.RadioButton
    Friend WithEvents opt86 As System.Windows.Forms.RadioButton
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents opt98 As System.Windows.Forms.RadioButton
    Friend WithEvents opt34 As System.Windows.Forms.RadioButton
    Friend WithEvents opt63 As System.Windows.Forms.RadioButton
    Friend WithEvents lblTri6 As System.Windows.Forms.Label
    Friend WithEvents opt104 As System.Windows.Forms.RadioButton
    Friend WithEvents lblTet10 As System.Windows.Forms.Label
    Friend WithEvents opt135 As System.Windows.Forms.RadioButton
    Friend WithEvents lblPyr13 As System.Windows.Forms.Label
    Friend WithEvents opt156 As System.Windows.Forms.RadioButton
    Friend WithEvents lblWedge15 As System.Windows.Forms.Label
    Friend WithEvents opt208 As System.Windows.Forms.RadioButton
    Friend WithEvents lblHex20 As System.Windows.Forms.Label
    Friend WithEvents opt96 As System.Windows.Forms.RadioButton
End Class
