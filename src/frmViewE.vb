''' <summary>
''' Edits the displayed maximum and minimum of a MaxAndMinClass. LoadSettings must run before the
''' form is used, because every handler reads MaxAndMin. OK applies either automatic or user values,
''' refreshes the views and closes. Typing in either box clears Automatic, and checking Automatic
''' fills both boxes with the automatic values without that clearing taking effect.
''' </summary>
Friend Class frmViewE
    Inherits System.Windows.Forms.Form

    Dim MaxAndMin As MaxAndMinClass
    ''' <summary>
    ''' Set while the checkbox handler writes the text boxes, so its own writes do not uncheck
    ''' Automatic.
    ''' </summary>
    Private DisableChangeEvents As Boolean


    '----Used to load the settings of the maximum /minimum field values form

    Sub LoadSettings(ByVal theMaxAndMin As MaxAndMinClass)

        MaxAndMin = theMaxAndMin

        ' Setting these texts fires TextChanged, which clears Automatic. Checked is therefore
        ' assigned last so that it ends up matching MaxAndMin.
        txtMaxVal.Text = CStr(MaxAndMin.DisplayMax)
        txtMinVal.Text = CStr(MaxAndMin.DisplayMin)
        chkAutomatic.Checked = MaxAndMin.Automatic

    End Sub

    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command1.Click

        ' When Automatic is checked, the text boxes are ignored.
        If chkAutomatic.Checked = True Then
            MaxAndMin.SetToAuto()
        Else
            ' Each box is parsed with valdbl and stored as the user maximum or minimum.
            MaxAndMin.SetUserMax(valdbl(txtMaxVal.Text))
            MaxAndMin.SetUserMin(valdbl(txtMinVal.Text))
        End If
        WindowView.RefreshAll()

        Me.Close()
    End Sub


    Private Sub txtMaxVal_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMaxVal.TextChanged
        If Not DisableChangeEvents Then chkAutomatic.Checked = False
    End Sub

    Private Sub txtMinVal_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMinVal.TextChanged
        If Not DisableChangeEvents Then chkAutomatic.Checked = False
    End Sub

    Private Sub chkAutomatic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutomatic.CheckedChanged
        If chkAutomatic.Checked Then
            ' Raising the flag keeps the text assignments below from unchecking the box that was
            ' just checked.
            DisableChangeEvents = True
            txtMaxVal.Text = CStr(MaxAndMin.AutoMax)
            txtMinVal.Text = CStr(MaxAndMin.AutoMin)
            DisableChangeEvents = False
        End If
    End Sub
End Class
