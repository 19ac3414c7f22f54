<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoadComponentEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.grpComponent = New System.Windows.Forms.GroupBox
        Me.optUndefined = New System.Windows.Forms.RadioButton
        Me.optConstant = New System.Windows.Forms.RadioButton
        Me.optTimeList = New System.Windows.Forms.RadioButton
        Me.rtbData = New System.Windows.Forms.RichTextBox
        Me.dgvTable = New System.Windows.Forms.DataGridView
        Me.mnuTable = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.grpComponent.SuspendLayout()
        CType(Me.dgvTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuTable.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpComponent
        '
        Me.grpComponent.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grpComponent.Controls.Add(Me.optUndefined)
        Me.grpComponent.Controls.Add(Me.optConstant)
        Me.grpComponent.Controls.Add(Me.optTimeList)
        Me.grpComponent.Controls.Add(Me.dgvTable)
        Me.grpComponent.Controls.Add(Me.rtbData)
        Me.grpComponent.Location = New System.Drawing.Point(3, 3)
        Me.grpComponent.Name = "grpComponent"
        Me.grpComponent.Size = New System.Drawing.Size(232, 201)
        Me.grpComponent.TabIndex = 20
        Me.grpComponent.TabStop = False
        Me.grpComponent.Text = "X"
        '
        'optUndefined
        '
        Me.optUndefined.AutoSize = True
        Me.optUndefined.Location = New System.Drawing.Point(161, 20)
        Me.optUndefined.Name = "optUndefined"
        Me.optUndefined.Size = New System.Drawing.Size(55, 19)
        Me.optUndefined.TabIndex = 23
        Me.optUndefined.TabStop = True
        Me.optUndefined.Text = "None"
        Me.optUndefined.UseVisualStyleBackColor = True
        '
        'optConstant
        '
        Me.optConstant.AutoSize = True
        Me.optConstant.Location = New System.Drawing.Point(11, 20)
        Me.optConstant.Name = "optConstant"
        Me.optConstant.Size = New System.Drawing.Size(75, 19)
        Me.optConstant.TabIndex = 21
        Me.optConstant.TabStop = True
        Me.optConstant.Text = "Constant"
        Me.optConstant.UseVisualStyleBackColor = True
        '
        'optTimeList
        '
        Me.optTimeList.AutoSize = True
        Me.optTimeList.Location = New System.Drawing.Point(92, 20)
        Me.optTimeList.Name = "optTimeList"
        Me.optTimeList.Size = New System.Drawing.Size(55, 19)
        Me.optTimeList.TabIndex = 22
        Me.optTimeList.TabStop = True
        Me.optTimeList.Text = "Table"
        Me.optTimeList.UseVisualStyleBackColor = True
        '
        'rtbData
        '
        Me.rtbData.AcceptsTab = True
        Me.rtbData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbData.Location = New System.Drawing.Point(11, 45)
        Me.rtbData.Multiline = False
        Me.rtbData.Name = "rtbData"
        Me.rtbData.Size = New System.Drawing.Size(205, 140)
        Me.rtbData.TabIndex = 25
        Me.rtbData.Text = ""
        Me.rtbData.WordWrap = False
        '
        'dgvTable
        '
        Me.dgvTable.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvTable.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvTable.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgvTable.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.dgvTable.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvTable.ContextMenuStrip = Me.mnuTable
        Me.dgvTable.Location = New System.Drawing.Point(11, 45)
        Me.dgvTable.Name = "dgvTable"
        Me.dgvTable.RowHeadersVisible = False
        Me.dgvTable.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvTable.Size = New System.Drawing.Size(205, 140)
        Me.dgvTable.TabIndex = 24
        '
        'mnuTable
        '
        Me.mnuTable.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem})
        Me.mnuTable.Name = "mnuTable"
        Me.mnuTable.Size = New System.Drawing.Size(145, 48)
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.CopyToolStripMenuItem.Text = "Copy"
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.PasteToolStripMenuItem.Text = "Paste"
        '
        'LoadComponentEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpComponent)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "LoadComponentEditor"
        Me.Size = New System.Drawing.Size(238, 252)
        Me.grpComponent.ResumeLayout(False)
        Me.grpComponent.PerformLayout()
        CType(Me.dgvTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuTable.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpComponent As System.Windows.Forms.GroupBox
    Friend WithEvents rtbData As System.Windows.Forms.RichTextBox
    Friend WithEvents optConstant As System.Windows.Forms.RadioButton
    Friend WithEvents optTimeList As System.Windows.Forms.RadioButton
    Friend WithEvents optUndefined As System.Windows.Forms.RadioButton
    Friend WithEvents dgvTable As System.Windows.Forms.DataGridView
    Friend WithEvents mnuTable As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
