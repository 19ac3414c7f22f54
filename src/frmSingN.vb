''' <summary>
''' Adds one node to the project model from three text boxes, read either as Cartesian X, Y, Z or as
''' a polar radius and angle in degrees in the Z = 0 plane. The two option handlers relabel the
''' boxes and hide the third one to match the chosen mode.
''' </summary>
Friend Class frmSingN
	Inherits System.Windows.Forms.Form
	Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command1.Click
		Const Degrees_to_Radians As Double = 0.017453292519943295
		Dim Radians, Radius, X, Y, Z As Double

		If otpCartesian.Checked = True Then
			' Val gives 0 for blank or non-numeric text, so an empty box puts the node at zero on
			' that axis.
			X = Val(Text1.Text)
			Y = Val(Text2.Text)
			Z = Val(Text3.Text)
		Else
			Radius = Val(Text1.Text)
			' For radius 2 and angle 90, Radians is about 1.5708, so X is near 0 and Y is 2.
			Radians = Degrees_to_Radians * Val(Text2.Text)
			X = Radius * System.Math.Cos(Radians)
			Y = Radius * System.Math.Sin(Radians)
			Z = 0
		End If

		Project.MDLmodel.AddNode(X, Y, Z)
		Project.MDLmodel.NamedSelections.CurrentType(Project.MDLmodel) = SelectionType.Nodes
		WindowView.RefreshAll()
	End Sub

	Private Sub Command2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command2.Click
		Me.Hide()
	End Sub

	Private Sub frmSingN_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Me.Top = frmModel.pnlRender.Top
		Me.Left = frmModel.pnlRender.Left
	End Sub

	Private Sub otpCartesian_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles otpCartesian.CheckedChanged
		Label4.Visible = True
		Text3.Visible = True
		Label2.Text = "X:"
		Label3.Text = "Y:"
	End Sub

	Private Sub optPolar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPolar.CheckedChanged
		Label4.Visible = False
		Text3.Visible = False
		Label2.Text = "Radius:"
		Label3.Text = "Angle in degrees:"
	End Sub
End Class
