''' <summary>
''' Lists the point-load types the model rates useful for coupling in two matching combo boxes and
''' shows the selected nodes as a compact list; StartUp checks the all-pairs option, and picking an
''' entry in either box unchecks it.
''' </summary>
Friend Class frmCoupledDOFEdit

	Public Sub StartUp(ByVal model As ModelData)
		cboDOFM.Items.Clear()
		cboDOFS.Items.Clear()

		chkAllPairs.Enabled = True
		chkAllPairs.Checked = True
		Dim loadType As PointLoadType = PointLoadType.ForceX
		' Runs at least once, stepping every type from ForceX through 46 inclusive.
		Do
			If model.ValidityCoupledDOF(loadType) = VALID.USEFUL Then
				cboDOFM.Items.Add(NodePropertyCollection.APointLoad.TypeToTypeName(loadType))
				cboDOFS.Items.Add(NodePropertyCollection.APointLoad.TypeToTypeName(loadType))
			End If
			loadType += 1
		Loop Until loadType > 46

		' Blanks both boxes so that no type appears chosen.
		cboDOFM.SelectedText = ""
		cboDOFS.SelectedText = ""
		cboDOFM.Text = ""
		cboDOFS.Text = ""

		txtNodeS.Text = CommonCode.GenerateCompactList(model.SelectedNodes(False, True))
	End Sub

	Private Sub cboDOFM_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDOFM.SelectedIndexChanged
		chkAllPairs.Checked = False
	End Sub

	Private Sub cboDOFS_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDOFS.SelectedIndexChanged
		chkAllPairs.Checked = False
	End Sub
End Class
