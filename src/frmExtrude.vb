''' <summary>
''' Extrudes faces passed in by SetupForm, which must run first; the click turns the checked option
''' into a direction code, calls MeshTools.Extrude, refreshes views and closes.
''' </summary>
Public Class frmExtrude
    Inherits System.Windows.Forms.Form
	
    Dim FaceList As ArrayList
	
    Public Sub SetupForm(ByVal faces As ArrayList)
		FaceList = faces
	End Sub
	
    Private Sub Command1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command1.Click
		Dim Dir As Integer
		' Counts of zero or less skip extrusion but still close the form.
		If valint(txtNumberOfElements.Text) > 0 Then
            Dim Renderables As New ArrayList
            Dim BaseNode As Integer = Project.MDLmodel.NEGESGlobal
			' Codes 1 to 4 pick X, Y, Z or N; negatives reverse them.
			If optXPos.Checked Then Dir = 1
			If optYPos.Checked Then Dir = 2
			If optZPos.Checked Then Dir = 3
			If optNPos.Checked Then Dir = 4
			
			If optXNeg.Checked Then Dir = -1
			If optYNeg.Checked Then Dir = -2
			If optZNeg.Checked Then Dir = -3
            If optNNeg.Checked Then Dir = -4
			Call MeshTools.Extrude(Project.MDLmodel, FaceList, Dir, valdbl(txtThickness.Text), valint(txtNumberOfElements.Text))
		End If
		WindowView.RefreshAll()
		Close()
	End Sub
End Class
