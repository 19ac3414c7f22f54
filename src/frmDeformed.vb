''' <summary>
''' Lets the user pick which field value drives deformation along each of X, Y and Z, and the scale
''' factor to apply. RefreshForm fills the three combo boxes, and it prefers the displacement
''' components when the model has them. Whenever a combo box's text changes, ReadComboBoxes turns
''' the three texts back into field values, and SetDefaultFactor rescales the factor from them.
''' Command1 writes the factor and the three field values to the model, redraws every view and
''' closes the form.
''' </summary>
Public Class frmDeformed
    ''' <summary>
    ''' Per-axis choices, filled only by ReadComboBoxes, where zero means the text matched no field
    ''' value; SetDefaultFactor and Command1 read them.
    ''' </summary>
    Private XFieldValue As FieldValueType
    Private YFieldValue As FieldValueType
    Private ZFieldValue As FieldValueType

    Public Sub RefreshForm()
        Dim Data As ModelData
        Dim FV As FieldValueType

        Data = Project.GPHModel
        With cboX
            .Items.Clear()
        End With
        With cboY
            .Items.Clear()
        End With
        With cboZ
            .Items.Clear()
        End With

        cboX.Items.Add("<none>")
        cboY.Items.Add("<none>")
        cboZ.Items.Add("<none>")

        With cboX
            .Text = .Items(0)
        End With
        With cboY
            .Text = .Items(0)
        End With
        With cboZ
            .Text = .Items(0)
        End With

        ' Setting Text here raises TextChanged, so each default chosen reruns ReadComboBoxes and
        ' SetDefaultFactor.
        For Each FV In Data.FieldValueTypes
            cboX.Items.Add(FieldValueShortName(FV))
            cboY.Items.Add(FieldValueShortName(FV))
            cboZ.Items.Add(FieldValueShortName(FV))
            If FV = FieldValueType.DisplacementX Then
                cboX.Text = FieldValueShortName(FieldValueType.DisplacementX)
            End If
            If FV = FieldValueType.DisplacementY Then
                cboY.Text = FieldValueShortName(FieldValueType.DisplacementY)
            End If
            If FV = FieldValueType.DisplacementZ Then
                cboZ.Text = FieldValueShortName(FieldValueType.DisplacementZ)
            End If
        Next FV
        ' When no displacement component exists, Z falls back to the first field value listed, if
        ' there is one.
        If cboX.Text = cboX.Items(0) And cboY.Text = cboY.Items(0) And _
        cboZ.Text = cboZ.Items(0) And cboZ.Items.Count >= 2 Then
            cboZ.Text = cboZ.Items(1)
        End If
        ' Reads the final selections and sets the factor once all the defaults are settled.
        ReadComboBoxes()
        SetDefaultFactor()
    End Sub

    Public Sub SetDefaultFactor()
        'set the factor so that max displacement is 1/8 of the maximum dimension
        Dim Data As ModelData
        Dim minx As Double
        Dim maxx As Double
        Dim miny As Double
        Dim maxy As Double
        Dim minz As Double
        Dim maxz As Double
        Dim factor As Double
        Dim MaxDisp As Double
        Dim DGroup As IFieldValueGroup

        Data = Project.GPHModel
        DGroup = Data.ActiveFieldValueGroup
        ' Depends on the current axis fields, so ReadComboBoxes must have run first.
        MaxDisp = DGroup.MaximumDisplacement(XFieldValue, YFieldValue, ZFieldValue)

        Data.BoundingBox(maxx, maxy, maxz, minx, miny, minz, False)
        ' Keeps the largest of the three min-minus-max differences from the bounding box.
        If minx - maxx > miny - maxy Then
            factor = minx - maxx
        Else
            factor = miny - maxy
        End If
        If minz - maxz > factor Then
            factor = minz - maxz
        End If

        ' Example: largest extent 400 and MaxDisp 2 give 400 / 16 = 25, so the largest
        ' displacement draws as 50, one eighth of 400. A MaxDisp of zero leaves the box as it is.
        If MaxDisp <> 0 Then
            factor = factor / (MaxDisp * 8)
            txtFactor.Text = CSng(factor)
        End If
    End Sub

    Private Sub Command1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command1.Click
        ReadComboBoxes()
        ' The model is changed and the form closed only when the typed factor is finite; otherwise
        ' the form stays open.
        If Not Double.IsInfinity(valdbl(txtFactor.Text)) Then
            Project.GPHModel.DeformFactor = valdbl(txtFactor.Text)
            Project.GPHModel.DeformXFieldVal = XFieldValue
            Project.GPHModel.DeformYFieldVal = YFieldValue
            Project.GPHModel.DeformZFieldVal = ZFieldValue
            WindowView.RefreshAll()
            Me.Close()
        End If
    End Sub

    Private Sub Command2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command2.Click
        Me.Close()
    End Sub

    Private Sub ReadComboBoxes()
        Dim FV As FieldValueType

        XFieldValue = 0
        YFieldValue = 0
        ZFieldValue = 0
        For FV = FieldValueType.DisplacementMag To 115
            If cboX.Text = FieldValueShortName(FV) Then XFieldValue = FV
            If cboY.Text = FieldValueShortName(FV) Then YFieldValue = FV
            If cboZ.Text = FieldValueShortName(FV) Then ZFieldValue = FV
        Next
    End Sub

    ''' <summary>
    ''' Any axis change recomputes the factor, which overwrites a value the user typed.
    ''' </summary>
    Private Sub cbo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboX.TextChanged, cboY.TextChanged, cboZ.TextChanged
        ReadComboBoxes()
        SetDefaultFactor()
    End Sub

End Class
