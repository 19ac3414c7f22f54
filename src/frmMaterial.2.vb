Partial Class frmMaterial
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' cmdClose, txtTheta, Label165, txtCd and lbld are the only Public controls here. Unlike the
    ''' Friend ones, they can be reached from outside this assembly.
    ''' </summary>
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents txtTheta As System.Windows.Forms.TextBox
    Public WithEvents Label165 As System.Windows.Forms.Label
    Public WithEvents txtCd As System.Windows.Forms.TextBox
    Public WithEvents lbld As System.Windows.Forms.Label

    ''' <summary>
    ''' The signature fits the form's Load event, but this file gives it no Handles clause, so
    ''' nothing here attaches it to that event. All of its work is done by RefreshForm.
    ''' </summary>
    Private Sub frmMaterial_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RefreshForm()
    End Sub

End Class
