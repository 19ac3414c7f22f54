''' <summary>
''' Keeps the form's inputs consistent with the chosen shape (sphere, cylinder or cone). On load,
''' and when a shape option or the Z axis option changes, one handler relabels the center/vertex and
''' radius/angle fields and enables, disables or forces the axis and movement options.
''' </summary>
Public Class frmSurfaceFit

  Private Sub frmSurfaceFit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Runs the handler directly so the controls match the initial shape; it ignores sender and e,
    ' so Nothing is fine.
    optShape_CheckedChanged(Nothing, Nothing)
  End Sub

  Private Sub optShape_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSphere.CheckedChanged, optCylinder.CheckedChanged, optCone.CheckedChanged, optAxisZ.CheckedChanged
    If optSphere.Checked Then
      optAxisX.Enabled = True
      optAxisY.Enabled = True
      grpCenterVertex.Text = "Center"
      lblRadiusAngle.Text = "Radius"
      grpAxis.Enabled = False
      optMoveZ.Enabled = True
      optMoveRadial.Enabled = True
    ElseIf optCylinder.Checked Then
      optAxisX.Enabled = True
      optAxisY.Enabled = True
      grpCenterVertex.Text = "Center"
      lblRadiusAngle.Text = "Radius"
      grpAxis.Enabled = True
      ' With a cylinder on the Z axis, Z movement is disabled and radial movement is selected
      ' instead.
      If optAxisZ.Checked Then
        optMoveZ.Enabled = False
        optMoveRadial.Checked = True
      Else
        optMoveZ.Enabled = True
      End If
      optMoveRadial.Enabled = True
    ElseIf optCone.Checked Then
      optAxisX.Enabled = False
      optAxisY.Enabled = False
      grpCenterVertex.Text = "Vertex"
      lblRadiusAngle.Text = "Angle (deg)"
      grpAxis.Enabled = True
      optMoveZ.Enabled = True
      ' A cone always uses Z movement, because radial movement is disabled below.
      optMoveZ.Checked = True
      optMoveRadial.Enabled = False
    End If

  End Sub

End Class
