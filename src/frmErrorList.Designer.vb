<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmErrorList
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
        components = New System.ComponentModel.Container
        lstErrors = New System.Windows.Forms.ListView
        ImageListIcons = New System.Windows.Forms.ImageList(components)
        SuspendLayout()
        '
        'lstErrors
        '
        lstErrors.Dock = System.Windows.Forms.DockStyle.Fill
        lstErrors.GridLines = True
        lstErrors.Location = New System.Drawing.Point(0, 0)
        lstErrors.Name = "lstErrors"
        lstErrors.Size = New System.Drawing.Size(537, 339)
        lstErrors.SmallImageList = ImageListIcons
        lstErrors.TabIndex = 1
        lstErrors.UseCompatibleStateImageBehavior = False
        lstErrors.View = System.Windows.Forms.View.Details
        '
        'ImageListIcons
        '
        ImageListIcons.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        ImageListIcons.ImageSize = New System.Drawing.Size(16, 16)
        ImageListIcons.TransparentColor = System.Drawing.Color.Transparent
        '
        'frmErrorList
        '
        AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        ClientSize = New System.Drawing.Size(537, 339)
        Controls.Add(lstErrors)
        Name = "frmErrorList"
        ShowIcon = False
        ShowInTaskbar = False
        Text = "Error List"
        ResumeLayout(False)

    End Sub
    Friend WithEvents lstErrors As System.Windows.Forms.ListView
    Friend WithEvents ImageListIcons As System.Windows.Forms.ImageList
End Class
