''' <summary>
''' Dialog that revolves the faces passed in through SetupForm along a chosen axis, using the
''' entered thickness and element count, then refreshes the views and closes.
''' </summary>
Public Class frmRevolve
    Dim FaceList As System.Collections.ArrayList
    Public Sub SetupForm(ByVal faces As System.Collections.ArrayList)
        ' SetupForm must run before Command1 is clicked, because Revolve receives FaceList.
        FaceList = faces

    End Sub

    Private Sub Command1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command1.Click
        Dim Dir As Integer

        ' With a count of zero or less nothing is revolved, but the views still refresh and the
        ' form closes.
        If valint(txtNumberOfElements.Text) > 0 Then

            Dim NewNodes As New ArrayList
            Dim mark As Integer = Project.MDLmodel.NEGESGlobal

            ' Dir is 1, 2 or 3 for X, Y or Z, negated for the negative direction, and stays 0 if
            ' no option is checked.
            If optXPos.Checked Then Dir = 1
            If optYPos.Checked Then Dir = 2
            If optZPos.Checked Then Dir = 3

            If optXNeg.Checked Then Dir = -1
            If optYNeg.Checked Then Dir = -2
            If optZNeg.Checked Then Dir = -3

            MeshTools.Revolve(Project.MDLmodel, FaceList, Dir, valdbl(txtThickness.Text), valint(txtNumberOfElements.Text))

        End If
        WindowView.RefreshAll()
        Me.Close()
    End Sub
End Class
