' Declares part of a form's button, text box and label controls, and calls RefreshForm when the
' form loads.
Partial Class frmMaterial
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets Handles clauses bind methods to these controls' events.
    ''' </summary>
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents txtTheta As System.Windows.Forms.TextBox
    Public WithEvents Label165 As System.Windows.Forms.Label
    Public WithEvents txtCd As System.Windows.Forms.TextBox
    Public WithEvents lbld As System.Windows.Forms.Label

    Private Sub frmMaterial_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Load fires before the form is first shown, so whatever RefreshForm sets is in place at
        ' first display.
        RefreshForm()
    End Sub

End Class
