''' <summary>
''' A form that shows a replaceable set of load component editors as child controls, plus a timeless
''' checkbox that switches off the start and end fields. SetLoadComponents swaps the whole editor
''' set at once and records the time-dependence flag.
''' </summary>
Public Class frmSelectionPropertyEditor
    Public LoadControls As IList(Of LoadComponentEditor)
    Public AllowTimeDependence As Boolean

    ''' <summary>
    ''' Checking timeless disables both start/end labels and text boxes; unchecking enables all four
    ''' again.
    ''' </summary>
    Private Sub chkTimeless_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTimeless.CheckedChanged
        If chkTimeless.Checked Then
            lblStart.Enabled = False
            lblEnd.Enabled = False
            txtStart.Enabled = False
            txtEnd.Enabled = False
        Else
            lblStart.Enabled = True
            lblEnd.Enabled = True
            txtStart.Enabled = True
            txtEnd.Enabled = True
        End If
    End Sub

    Public Sub SetLoadComponents(ByVal newLoadControls As IList(Of LoadComponentEditor), ByVal newAllowTimeDependence As Boolean)
        Me.AllowTimeDependence = newAllowTimeDependence

        ' The old editors are removed before the list is replaced so that they don't remain on the
        ' form beside the new ones.
        If Me.LoadControls IsNot Nothing Then
            For Each ctrl As LoadComponentEditor In Me.LoadControls
                Me.Controls.Remove(ctrl)
            Next
        End If

        Me.LoadControls = newLoadControls

        ' Passing Nothing removes the previous editors and adds none.
        If newLoadControls IsNot Nothing Then
            For Each ctrl As System.Windows.Forms.Control In Me.LoadControls
                Me.Controls.Add(ctrl)
            Next
        End If
    End Sub

End Class
