''' <summary>
''' Edits mesher settings in a dialog. SetValues loads a MesherParameters object into the controls
''' and keeps the DeepCopy result as the form's working object. The user edits the text boxes,
''' grading trackbar, option buttons and refinement tree, and GetValues writes the controls back
''' into that working object and returns it. The FileName set by SetValues decides, at Load, which
''' controls are enabled and what kind of refinement the new-refinement button creates. SetValues
''' must therefore run before the form is shown, because Load reads FileName and the refinement
''' handlers use parameters.
''' </summary>
Friend Class frmCADmesher
    Public FileName As String
    Private parameters As MesherParameters

    Private Sub frmCADmesher_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Called directly so the quad-dominated checkbox matches the option buttons at load, since
        ' CheckedChanged fires only when the state changes.
        optSurface_CheckedChanged(Nothing, Nothing)
        If FileName.ToLower.EndsWith(".iges") Or FileName.ToLower.EndsWith(".igs") Then
            optSurface.Checked = True
            optVolume.Enabled = False
        Else
            optVolume.Enabled = True
        End If
        If FileName.ToLower.EndsWith(".stl") Then
            Me.Text = "Meshing Options"
            GroupBox1.Enabled = False
            Label3.Enabled = False
            txtelementspercurve.Enabled = False
            Label8.Enabled = False
            txtelementsperedge.Enabled = False
        ElseIf FileName = "2d" Then
            Me.Text = "Meshing Options"
            Label3.Enabled = False
            txtelementspercurve.Enabled = False
            Label8.Enabled = False
            txtelementsperedge.Enabled = False
            optVolume.Enabled = False
            optSurface.Checked = True
        Else
            Me.Text = "Meshing Options (" & FileName & ")"
            GroupBox1.Enabled = True
            Label3.Enabled = True
            txtelementspercurve.Enabled = True
            Label8.Enabled = True
            txtelementsperedge.Enabled = True
        End If
    End Sub

    Private Sub optSurface_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSurface.CheckedChanged
        If optSurface.Checked Then
            chkQuadDominated.Enabled = True
        Else
            chkQuadDominated.Enabled = False
        End If
    End Sub

    Public Sub SetValues(ByVal FileName As String, ByVal parameters As MesherParameters)
        Me.FileName = FileName
        Me.Text = "Meshing Options (" & FileName & ")"

        'mesher parameters
        Me.parameters = parameters.DeepCopy

        ' A zero value is shown as an empty box instead of "0".
        txtmaxh.Text = ToStringZeroIsBlank(parameters.globalSize)
        txtelementspercurve.Text = ToStringZeroIsBlank(parameters.ElementsPerCurve)
        txtelementsperedge.Text = ToStringZeroIsBlank(parameters.ElementsPerEdge)

        ' The trackbar works in tenths, and the value is clamped to its range. For example,
        ' Grading 0.35 gives 3.5, which Math.Round turns into 4, so GetValues later returns 0.4.
        Dim gradingtopass As Integer = Math.Round(parameters.Grading * 10)
        gradingtopass = Math.Max(gradingtopass, trkgrading.Minimum)
        gradingtopass = Math.Min(gradingtopass, trkgrading.Maximum)
        trkgrading.Value = gradingtopass

        ' Checking one option button clears the other, and optSurface_CheckedChanged then enables
        ' or disables chkQuadDominated to match.
        If parameters.VolumeMesh Then
            optVolume.Checked = True
        Else
            optSurface.Checked = True
        End If
        chkQuadDominated.Checked = parameters.QuadDominated
        chk2ndOrder.Checked = parameters.secondOrder

        'refinements
        tvRefinements.ImageList = frmModel.tvManager.ImageList
        RefreshRefinements()
    End Sub

    Private Sub RefreshRefinements()
        tvRefinements.Nodes.Clear()
        ' RefreshRefinements is passed as the after-change callback, so a change made through a
        ' node rebuilds the whole tree.
        tvRefinements.Nodes.AddRange(parameters.ManagerTreeNodes(New AfterChangeDelegate(AddressOf RefreshRefinements)).ToArray)
    End Sub

    Private Sub tvRefinements_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvRefinements.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim clicked As Point
            Dim selected As ManagerCustomTreeNode
            clicked = New Point(e.X, e.Y)
            ' A right-click selects the node under the cursor here, so the MouseClick handler
            ' opens the menu for that node and not for the earlier selection.
            selected = tvRefinements.GetNodeAt(clicked)
            If Not selected Is Nothing Then
                tvRefinements.SelectedNode = selected
            End If
        End If
    End Sub
    Private Sub tvRefinements_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvRefinements.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso Not tvRefinements.SelectedNode Is Nothing Then
            Dim selected As ManagerCustomTreeNode
            selected = tvRefinements.SelectedNode
            selected.ShowContextMenu(New Point(e.X, e.Y))
        End If
    End Sub
    Private Sub tvRefinements_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvRefinements.DoubleClick
        If Not tvRefinements.SelectedNode Is Nothing Then
            DirectCast(tvRefinements.SelectedNode, ManagerCustomTreeNode).DoDefaultAction()
        End If
    End Sub
    Private Sub tvRefinements_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvRefinements.KeyDown
        If Not tvRefinements.SelectedNode Is Nothing Then
            Select Case e.KeyCode
                Case Keys.Apps
                    ' The Apps (menu) key opens the context menu at the node's left edge, halfway
                    ' between its top and bottom.
                    DirectCast(tvRefinements.SelectedNode, ManagerCustomTreeNode).ShowContextMenu(New Point(tvRefinements.SelectedNode.Bounds.Left, (tvRefinements.SelectedNode.Bounds.Top + tvRefinements.SelectedNode.Bounds.Bottom) / 2))
            End Select
        End If
    End Sub

    Public Function GetValues() As MesherParameters
        ' This returns the form's own working object, so refinements added or removed in the tree
        ' are kept. A new object is made only when SetValues was never called.
        Dim result As MesherParameters = parameters
        If result Is Nothing Then result = New MesherParameters

        'mesher parameters
        result.ElementsPerCurve = valdbl(txtelementspercurve.Text)
        result.ElementsPerEdge = valdbl(txtelementsperedge.Text)

        ' Inverse of the multiply-by-10 in SetValues.
        result.Grading = trkgrading.Value / 10
        result.VolumeMesh = optVolume.Checked
        result.QuadDominated = Me.chkQuadDominated.Checked
        result.secondOrder = Me.chk2ndOrder.Checked
        result.globalSize = valdbl(txtmaxh.Text)

        Return result
    End Function

    Private Function ToStringZeroIsBlank(ByVal value As Double) As String
        If value = 0 Then Return ""
        ' The Double is converted to a String implicitly.
        Return value
    End Function

    Private Sub cmdNewRefinement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNewRefinement.Click
        Dim newrefine As IRefinement
        If FileName = "2d" Then
            newrefine = New NodeRefine()
        Else
            newrefine = New SphereRefine()
        End If

        ' The refinement is added before its editor opens, and it is deleted again if EditUI
        ' returns False.
        parameters.AddRefinement(newrefine)
        If newrefine.EditUI() Then
            RefreshRefinements()
        Else
            parameters.DeleteRefinement(newrefine)
        End If
    End Sub
End Class
