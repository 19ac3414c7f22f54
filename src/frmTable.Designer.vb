<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTable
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
        Me.lblSteps = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lstFieldValues = New System.Windows.Forms.ListView
        Me.lstTable = New System.Windows.Forms.ListView
        Me.cmdUpdate = New System.Windows.Forms.Button
        Me.rdoNodeValues = New System.Windows.Forms.RadioButton
        Me.rdoElemValues = New System.Windows.Forms.RadioButton
        Me.cmdCopy = New System.Windows.Forms.Button
        Me.chkCoords = New System.Windows.Forms.CheckBox
        Me.chkMaterials = New System.Windows.Forms.CheckBox
        Me.cmdOk = New System.Windows.Forms.Button
        Me.lstComponentsAndSelections = New System.Windows.Forms.ListView
        Me.Label1 = New System.Windows.Forms.Label
        Me.lstModes = New System.Windows.Forms.ListView
        Me.lstLoadCases = New System.Windows.Forms.ListView
        Me.txtTimeTo = New System.Windows.Forms.TextBox
        Me.txtTimeFrom = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.pnlTimes = New System.Windows.Forms.Panel
        Me.chkFieldValuesAll = New System.Windows.Forms.CheckBox
        Me.chkComponentsAll = New System.Windows.Forms.CheckBox
        Me.chkStepsAll = New System.Windows.Forms.CheckBox
        Me.lblProgress = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtFileName = New System.Windows.Forms.TextBox
        Me.pnlTimes.SuspendLayout()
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
        Me.cmdCancel.Location = New System.Drawing.Point(605, 344)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.cmdCancel.TabIndex = 15
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'lblSteps
        '
        Me.lblSteps.AutoSize = True
        Me.lblSteps.Location = New System.Drawing.Point(71, 9)
        Me.lblSteps.Name = "lblSteps"
        Me.lblSteps.Size = New System.Drawing.Size(14, 15)
        Me.lblSteps.TabIndex = 14
        Me.lblSteps.Text = "#"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(468, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(73, 15)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "Field values"
        '
        'lstFieldValues
        '
        Me.lstFieldValues.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstFieldValues.CheckBoxes = True
        Me.lstFieldValues.FullRowSelect = True
        Me.lstFieldValues.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstFieldValues.Location = New System.Drawing.Point(407, 27)
        Me.lstFieldValues.Name = "lstFieldValues"
        Me.lstFieldValues.Size = New System.Drawing.Size(273, 111)
        Me.lstFieldValues.TabIndex = 5
        Me.lstFieldValues.UseCompatibleStateImageBehavior = False
        Me.lstFieldValues.View = System.Windows.Forms.View.SmallIcon
        '
        'lstTable
        '
        Me.lstTable.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstTable.FullRowSelect = True
        Me.lstTable.GridLines = True
        Me.lstTable.HideSelection = False
        Me.lstTable.Location = New System.Drawing.Point(12, 174)
        Me.lstTable.Name = "lstTable"
        Me.lstTable.Size = New System.Drawing.Size(668, 151)
        Me.lstTable.TabIndex = 11
        Me.lstTable.UseCompatibleStateImageBehavior = False
        Me.lstTable.View = System.Windows.Forms.View.Details
        '
        'cmdUpdate
        '
        Me.cmdUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdUpdate.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUpdate.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUpdate.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUpdate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUpdate.Location = New System.Drawing.Point(605, 141)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdUpdate.Size = New System.Drawing.Size(75, 25)
        Me.cmdUpdate.TabIndex = 10
        Me.cmdUpdate.Text = "Update"
        Me.cmdUpdate.UseVisualStyleBackColor = False
        '
        'rdoNodeValues
        '
        Me.rdoNodeValues.AutoSize = True
        Me.rdoNodeValues.Checked = True
        Me.rdoNodeValues.Location = New System.Drawing.Point(263, 144)
        Me.rdoNodeValues.Name = "rdoNodeValues"
        Me.rdoNodeValues.Size = New System.Drawing.Size(94, 19)
        Me.rdoNodeValues.TabIndex = 8
        Me.rdoNodeValues.TabStop = True
        Me.rdoNodeValues.Text = "Node values"
        Me.rdoNodeValues.UseVisualStyleBackColor = True
        '
        'rdoElemValues
        '
        Me.rdoElemValues.AutoSize = True
        Me.rdoElemValues.Location = New System.Drawing.Point(370, 144)
        Me.rdoElemValues.Name = "rdoElemValues"
        Me.rdoElemValues.Size = New System.Drawing.Size(110, 19)
        Me.rdoElemValues.TabIndex = 9
        Me.rdoElemValues.Text = "Element values"
        Me.rdoElemValues.UseVisualStyleBackColor = True
        '
        'cmdCopy
        '
        Me.cmdCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCopy.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCopy.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCopy.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCopy.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCopy.Location = New System.Drawing.Point(378, 344)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCopy.Size = New System.Drawing.Size(140, 25)
        Me.cmdCopy.TabIndex = 13
        Me.cmdCopy.Text = "Copy to clipboard"
        Me.cmdCopy.UseVisualStyleBackColor = False
        '
        'chkCoords
        '
        Me.chkCoords.AutoSize = True
        Me.chkCoords.Checked = True
        Me.chkCoords.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCoords.Location = New System.Drawing.Point(15, 145)
        Me.chkCoords.Name = "chkCoords"
        Me.chkCoords.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkCoords.Size = New System.Drawing.Size(124, 19)
        Me.chkCoords.TabIndex = 6
        Me.chkCoords.Text = "Node coordinates"
        Me.chkCoords.UseVisualStyleBackColor = True
        '
        'chkMaterials
        '
        Me.chkMaterials.AutoSize = True
        Me.chkMaterials.Checked = True
        Me.chkMaterials.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMaterials.Location = New System.Drawing.Point(157, 145)
        Me.chkMaterials.Name = "chkMaterials"
        Me.chkMaterials.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkMaterials.Size = New System.Drawing.Size(76, 19)
        Me.chkMaterials.TabIndex = 7
        Me.chkMaterials.Text = "Materials"
        Me.chkMaterials.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOk.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(524, 344)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(75, 25)
        Me.cmdOk.TabIndex = 14
        Me.cmdOk.Text = "OK"
        Me.cmdOk.UseVisualStyleBackColor = False
        '
        'lstComponentsAndSelections
        '
        Me.lstComponentsAndSelections.CheckBoxes = True
        Me.lstComponentsAndSelections.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstComponentsAndSelections.Location = New System.Drawing.Point(180, 27)
        Me.lstComponentsAndSelections.Name = "lstComponentsAndSelections"
        Me.lstComponentsAndSelections.Size = New System.Drawing.Size(221, 111)
        Me.lstComponentsAndSelections.TabIndex = 3
        Me.lstComponentsAndSelections.UseCompatibleStateImageBehavior = False
        Me.lstComponentsAndSelections.View = System.Windows.Forms.View.SmallIcon
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(235, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(113, 15)
        Me.Label1.TabIndex = 97
        Me.Label1.Text = "Nodes or elements"
        '
        'lstModes
        '
        Me.lstModes.CheckBoxes = True
        Me.lstModes.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstModes.Location = New System.Drawing.Point(15, 27)
        Me.lstModes.Name = "lstModes"
        Me.lstModes.Size = New System.Drawing.Size(159, 111)
        Me.lstModes.TabIndex = 1
        Me.lstModes.UseCompatibleStateImageBehavior = False
        Me.lstModes.View = System.Windows.Forms.View.SmallIcon
        Me.lstModes.Visible = False
        '
        'lstLoadCases
        '
        Me.lstLoadCases.CheckBoxes = True
        Me.lstLoadCases.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstLoadCases.Location = New System.Drawing.Point(15, 27)
        Me.lstLoadCases.Name = "lstLoadCases"
        Me.lstLoadCases.Size = New System.Drawing.Size(159, 111)
        Me.lstLoadCases.TabIndex = 99
        Me.lstLoadCases.UseCompatibleStateImageBehavior = False
        Me.lstLoadCases.View = System.Windows.Forms.View.SmallIcon
        Me.lstLoadCases.Visible = False
        '
        'txtTimeTo
        '
        Me.txtTimeTo.Location = New System.Drawing.Point(49, 30)
        Me.txtTimeTo.Name = "txtTimeTo"
        Me.txtTimeTo.Size = New System.Drawing.Size(107, 21)
        Me.txtTimeTo.TabIndex = 100
        '
        'txtTimeFrom
        '
        Me.txtTimeFrom.Location = New System.Drawing.Point(49, 3)
        Me.txtTimeFrom.Name = "txtTimeFrom"
        Me.txtTimeFrom.Size = New System.Drawing.Size(107, 21)
        Me.txtTimeFrom.TabIndex = 101
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(-3, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(36, 15)
        Me.Label2.TabIndex = 102
        Me.Label2.Text = "From"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(-3, 33)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(20, 15)
        Me.Label4.TabIndex = 103
        Me.Label4.Text = "To"
        '
        'pnlTimes
        '
        Me.pnlTimes.Controls.Add(Me.txtTimeTo)
        Me.pnlTimes.Controls.Add(Me.Label4)
        Me.pnlTimes.Controls.Add(Me.txtTimeFrom)
        Me.pnlTimes.Controls.Add(Me.Label2)
        Me.pnlTimes.Location = New System.Drawing.Point(15, 27)
        Me.pnlTimes.Name = "pnlTimes"
        Me.pnlTimes.Size = New System.Drawing.Size(159, 111)
        Me.pnlTimes.TabIndex = 104
        Me.pnlTimes.Visible = False
        '
        'chkFieldValuesAll
        '
        Me.chkFieldValuesAll.AutoSize = True
        Me.chkFieldValuesAll.Location = New System.Drawing.Point(407, 8)
        Me.chkFieldValuesAll.Name = "chkFieldValuesAll"
        Me.chkFieldValuesAll.Size = New System.Drawing.Size(39, 19)
        Me.chkFieldValuesAll.TabIndex = 4
        Me.chkFieldValuesAll.Text = "All"
        Me.chkFieldValuesAll.UseVisualStyleBackColor = True
        '
        'chkComponentsAll
        '
        Me.chkComponentsAll.AutoSize = True
        Me.chkComponentsAll.Location = New System.Drawing.Point(180, 8)
        Me.chkComponentsAll.Name = "chkComponentsAll"
        Me.chkComponentsAll.Size = New System.Drawing.Size(39, 19)
        Me.chkComponentsAll.TabIndex = 2
        Me.chkComponentsAll.Text = "All"
        Me.chkComponentsAll.UseVisualStyleBackColor = True
        '
        'chkStepsAll
        '
        Me.chkStepsAll.AutoSize = True
        Me.chkStepsAll.Location = New System.Drawing.Point(15, 8)
        Me.chkStepsAll.Name = "chkStepsAll"
        Me.chkStepsAll.Size = New System.Drawing.Size(39, 19)
        Me.chkStepsAll.TabIndex = 0
        Me.chkStepsAll.Text = "All"
        Me.chkStepsAll.UseVisualStyleBackColor = True
        '
        'lblProgress
        '
        Me.lblProgress.AutoSize = True
        Me.lblProgress.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblProgress.Location = New System.Drawing.Point(18, 203)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(16, 17)
        Me.lblProgress.TabIndex = 108
        Me.lblProgress.Text = "#"
        Me.lblProgress.Visible = False
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(9, 328)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(157, 15)
        Me.Label5.TabIndex = 109
        Me.Label5.Text = "Write to csv file after solving"
        '
        'txtFileName
        '
        Me.txtFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFileName.Location = New System.Drawing.Point(12, 346)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(229, 21)
        Me.txtFileName.TabIndex = 12
        '
        'frmTable
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(692, 381)
        Me.Controls.Add(Me.txtFileName)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblProgress)
        Me.Controls.Add(Me.chkStepsAll)
        Me.Controls.Add(Me.chkComponentsAll)
        Me.Controls.Add(Me.chkFieldValuesAll)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lstComponentsAndSelections)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.chkMaterials)
        Me.Controls.Add(Me.chkCoords)
        Me.Controls.Add(Me.cmdCopy)
        Me.Controls.Add(Me.rdoElemValues)
        Me.Controls.Add(Me.rdoNodeValues)
        Me.Controls.Add(Me.cmdUpdate)
        Me.Controls.Add(Me.lstTable)
        Me.Controls.Add(Me.lstFieldValues)
        Me.Controls.Add(Me.lblSteps)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.lstModes)
        Me.Controls.Add(Me.pnlTimes)
        Me.Controls.Add(Me.lstLoadCases)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(600, 310)
        Me.Name = "frmTable"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "Table"
        Me.pnlTimes.ResumeLayout(False)
        Me.pnlTimes.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblSteps As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lstFieldValues As System.Windows.Forms.ListView
    Friend WithEvents lstTable As System.Windows.Forms.ListView
    Public WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents rdoNodeValues As System.Windows.Forms.RadioButton
    Friend WithEvents rdoElemValues As System.Windows.Forms.RadioButton
    Public WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents chkCoords As System.Windows.Forms.CheckBox
    Friend WithEvents chkMaterials As System.Windows.Forms.CheckBox
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents lstComponentsAndSelections As System.Windows.Forms.ListView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lstModes As System.Windows.Forms.ListView
    Friend WithEvents lstLoadCases As System.Windows.Forms.ListView
    Friend WithEvents txtTimeTo As System.Windows.Forms.TextBox
    Friend WithEvents txtTimeFrom As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pnlTimes As System.Windows.Forms.Panel
    Friend WithEvents chkFieldValuesAll As System.Windows.Forms.CheckBox
    Friend WithEvents chkComponentsAll As System.Windows.Forms.CheckBox
    Friend WithEvents chkStepsAll As System.Windows.Forms.CheckBox
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtFileName As System.Windows.Forms.TextBox
End Class
