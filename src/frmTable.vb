''' <summary>
''' Lets the user choose which results of a model go into a table, builds that table and copies it
''' to the clipboard as tab-separated text. Setup must run first: it stores the model, shows the
''' step list that matches the model's active field value group, fills each list from the model plus
''' any extra names held in the saved options, restores the saved choices and then builds the table
''' once. cmdUpdate_Click reads the current controls back into a TableOptions through
''' ReadOptionsFromForm, has the model fill a TableData from those options, and renders the result
''' into lstTable. The "all" check boxes and the radio buttons only change other controls; they
''' never rebuild the table themselves.
''' </summary>
Friend Class frmTable
    Inherits System.Windows.Forms.Form

    Dim ListOfFieldValues As SortedList = New SortedList()
    ''' <summary>
    ''' Set by Setup and read by cmdUpdate_Click, so every update depends on Setup having stored a
    ''' model first.
    ''' </summary>
    Dim CurrentModel As ModelData
    Sub Setup(ByVal model As ModelData, ByVal options As TableOptions)
        CurrentModel = model

        ' The label text and the visibility of the "all" box follow the type of the active group;
        ' any other group type hides both.
        If TypeOf model.ActiveFieldValueGroup Is Lisa8.TimeStepCollection Then
            lblSteps.Text = "Time"
            chkStepsAll.Visible = True
        ElseIf TypeOf model.ActiveFieldValueGroup Is Lisa8.ModeCollection Then
            lblSteps.Text = "Modes"
            chkStepsAll.Visible = True
        ElseIf TypeOf model.ActiveFieldValueGroup Is Lisa8.LoadCaseCollection Then
            lblSteps.Text = "Load cases"
            chkStepsAll.Visible = True
        Else
            lblSteps.Visible = False
            chkStepsAll.Visible = False
        End If

        ' Modes from the model are listed first, then saved modes the model lacks are appended so
        ' they can still be shown and checked. Example: model modes 1, 2, 3 and saved modes 2, 5
        ' give the list 1, 2, 3, 5.
        If TypeOf model.ActiveFieldValueGroup Is ModeCollection Then
            For Each mode As Integer In model.Modes.ModesNumbers
                lstModes.Items.Add(CStr(mode))
            Next
            For Each mode As Integer In options.GetModes()
                Dim found As Boolean = False
                For Each ltvm As ListViewItem In lstModes.Items
                    ' Compared as integers through valint, not as text.
                    If valint(ltvm.Text) = mode Then
                        found = True
                    End If
                Next

                If Not found Then
                    Dim newitem As New ListViewItem(CStr(mode))
                    lstModes.Items.Add(newitem)
                End If
            Next

            lstModes.Visible = True
        End If

        ' Same merge as for modes, but load cases are matched by their exact text.
        If TypeOf model.ActiveFieldValueGroup Is LoadCaseCollection Then
            For Each lc As String In model.LoadCases.Names
                lstLoadCases.Items.Add(lc)
            Next
            For Each lc As String In options.GetLoadCases()
                Dim found As Boolean = False
                For Each ltvc As ListViewItem In lstLoadCases.Items
                    If ltvc.Text = lc Then
                        found = True
                    End If
                Next

                If Not found Then
                    Dim newitem As New ListViewItem(lc)
                    lstLoadCases.Items.Add(newitem)
                End If
            Next

            lstLoadCases.Visible = True
        End If

        If TypeOf model.ActiveFieldValueGroup Is TimeStepCollection Then
            pnlTimes.Visible = True
        End If

        ' Clear also removes the groups, so both groups are created and added again on each call.
        lstComponentsAndSelections.Clear()
        Dim componentsGroup As New ListViewGroup("components", "Components")
        Dim namedSelectionsGroup As New ListViewGroup("namedselections", "Named selections")

        lstComponentsAndSelections.Groups.Add(componentsGroup)
        lstComponentsAndSelections.Groups.Add(namedSelectionsGroup)

        For Each fvn As String In model.Components.Names
            Dim lvi As New ListViewItem(fvn)
            ' The tag separates components ("c") from named selections ("n"), because one name can
            ' exist in both groups; the duplicate checks here and ReadOptionsFromForm test both
            ' text and tag. Example: a component "A" and a named selection "A" become two separate
            ' items.
            lvi.Tag = "c"
            lvi.Group = componentsGroup
            lstComponentsAndSelections.Items.Add(lvi)
        Next
        For Each fvn As String In options.GetComponentNames()
            Dim found As Boolean = False
            For Each ltv As ListViewItem In lstComponentsAndSelections.Items
                If ltv.Text = fvn And ltv.Tag = "c" Then
                    found = True
                End If
            Next

            If Not found Then
                Dim lvi As New ListViewItem(fvn)
                lvi.Tag = "c"
                lvi.Group = componentsGroup
                lstComponentsAndSelections.Items.Add(lvi)
            End If
        Next

        For Each fvn As String In model.NamedSelections.Names
            Dim lvi As New ListViewItem(fvn)
            lvi.Tag = "n"
            lvi.Group = namedSelectionsGroup
            lstComponentsAndSelections.Items.Add(lvi)
        Next
        For Each fvn As String In options.GetNamedSelectionNames()
            Dim found As Boolean = False
            For Each ltv As ListViewItem In lstComponentsAndSelections.Items
                If ltv.Text = fvn And ltv.Tag = "n" Then
                    found = True
                End If
            Next

            If Not found Then
                Dim lvi As New ListViewItem(fvn)
                lvi.Tag = "n"
                lvi.Group = namedSelectionsGroup
                lstComponentsAndSelections.Items.Add(lvi)
            End If
        Next

        lstFieldValues.Clear()
        For Each fv As FieldValueType In model.FieldValueTypes()
            Dim lvi As New ListViewItem(FieldValueName(fv))
            ' The FieldValueType itself is kept in Tag so that ReadOptionsFromForm can cast it
            ' back; duplicates are found by the display name from FieldValueName instead.
            lvi.Tag = fv
            lstFieldValues.Items.Add(lvi)
        Next
        For Each fv As FieldValueType In options.GetFieldValues()
            Dim found As Boolean = False
            For Each ltv As ListViewItem In lstFieldValues.Items
                If ltv.Text = FieldValueName(fv) Then
                    found = True
                End If
            Next

            If Not found Then
                Dim lvi As New ListViewItem(FieldValueName(fv))
                lvi.Tag = fv
                lstFieldValues.Items.Add(lvi)
            End If
        Next

        ' Checking runs only after every list is filled, so entries appended from the saved
        ' options above are checked too.
        For Each m As Integer In options.GetModes()
            For Each ltvm As ListViewItem In lstModes.Items
                If valint(ltvm.Text) = m Then
                    ltvm.Checked = True
                End If
            Next
        Next
        For Each lc As String In options.GetLoadCases()
            For Each ltvc As ListViewItem In lstLoadCases.Items
                If ltvc.Text = lc Then
                    ltvc.Checked = True
                End If
            Next
        Next

        txtTimeFrom.Text = options.StartTime
        ' This end time value is shown as an empty box, and ReadOptionsFromForm turns an empty box
        ' back into the same value, so the setting survives a round trip through the form.
        If options.EndTime = 1.0633823966279327E+37 Then
            txtTimeTo.Text = ""
        Else
            txtTimeTo.Text = options.EndTime
        End If

        For Each s As String In options.GetComponentNames()
            For Each lstv As ListViewItem In lstComponentsAndSelections.Items
                If lstv.Text = s And lstv.Tag = "c" Then
                    lstv.Checked = True
                End If
            Next
        Next
        For Each s As String In options.GetNamedSelectionNames()
            For Each lstv As ListViewItem In lstComponentsAndSelections.Items
                If lstv.Text = s And lstv.Tag = "n" Then
                    lstv.Checked = True
                End If
            Next
        Next
        For Each f As FieldValueType In options.GetFieldValues()
            For Each lstv2 As ListViewItem In lstFieldValues.Items
                If lstv2.Text = FieldValueName(f) Then
                    lstv2.Checked = True
                End If
            Next
        Next

        ' After these lines the element button matches ElementValues and the node button holds its
        ' opposite; changing rdoElemValues also raises its CheckedChanged handler, which enables
        ' or disables chkMaterials to match.
        rdoElemValues.Checked = Not options.ElementValues
        rdoElemValues.Checked = options.ElementValues
        rdoNodeValues.Checked = Not options.ElementValues

        chkMaterials.Checked = options.ShowMaterials
        chkCoords.Checked = options.ShowNodeCoordinates

        txtFileName.Text = options.SaveOnSolveFileName

        ' Builds the table from the restored options just as a click on the update button would.
        cmdUpdate_Click(Nothing, Nothing)
    End Sub

    Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
        ' The header row is built from the column texts and separated by tabs, followed by one
        ' line per row: the selected rows when any are selected, otherwise all rows.
        Dim sb As New System.Text.StringBuilder
        Dim FirstColumn As Boolean = True
        For Each c As ColumnHeader In lstTable.Columns
            If FirstColumn Then
                sb.Append(c.Text)
            Else
                sb.Append(vbTab + c.Text)
            End If
            FirstColumn = False
        Next
        sb.Append(vbNewLine)

        If lstTable.SelectedItems.Count > 0 Then
            For Each li As ListViewItem In lstTable.SelectedItems
                BuildCopyText(sb, li)
            Next
        Else
            For Each li As ListViewItem In lstTable.Items
                BuildCopyText(sb, li)
            Next
        End If

        If sb.Length <> 0 Then
            My.Computer.Clipboard.Clear()
            My.Computer.Clipboard.SetText(sb.ToString)
        End If
    End Sub
    ''' <summary>
    ''' SubItems includes the first column as its first entry, so the row's cells are joined by tabs
    ''' and the line ends with a newline. Example: cells "1" and "2.5" give "1", a tab, "2.5" and a
    ''' newline.
    ''' </summary>
    Private Sub BuildCopyText(ByRef CopyText As System.Text.StringBuilder, ByRef SelectedRow As ListViewItem)
        Dim FirstCell As Boolean = True
        For Each li As ListViewItem.ListViewSubItem In SelectedRow.SubItems
            If FirstCell Then
                CopyText.Append(li.Text)
            Else
                CopyText.Append(vbTab + li.Text)
            End If
            FirstCell = False
        Next
        CopyText.Append(vbNewLine)
    End Sub
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        ' Options are read from the controls on every click, so any change made since Setup is
        ' applied.
        Dim resultTable As New TableData(ReadOptionsFromForm)

        CurrentModel.FillTable(resultTable)

        resultTable.ToListView(lstTable, lblProgress)
    End Sub

    ''' <summary>
    ''' The function name serves as the result variable. Only checked list items become options, the
    ''' time boxes are parsed with valdbl, and the file name is set only when the box is not blank;
    ''' otherwise the new TableOptions keeps its own value.
    ''' </summary>
    Public Function ReadOptionsFromForm() As TableOptions
        ReadOptionsFromForm = New TableOptions
        ReadOptionsFromForm.ElementValues = rdoElemValues.Checked
        ReadOptionsFromForm.ShowMaterials = chkMaterials.Checked
        ReadOptionsFromForm.ShowNodeCoordinates = chkCoords.Checked

        For Each lvi As ListViewItem In lstModes.CheckedItems
            ' Mode items hold the mode number as text, so it is parsed back with valint.
            ReadOptionsFromForm.AddMode(valint(lvi.Text))
        Next
        For Each lvi As ListViewItem In lstLoadCases.CheckedItems
            ReadOptionsFromForm.AddLoadCase(lvi.Text)
        Next

        ReadOptionsFromForm.StartTime = valdbl((txtTimeFrom.Text))

        ' A blank or whitespace-only box means an open end and maps to the same value that Setup
        ' shows as empty.
        If txtTimeTo.Text.Trim = "" Then
            ReadOptionsFromForm.EndTime = 1.0633823966279327E+37
        Else
            ReadOptionsFromForm.EndTime = valdbl((txtTimeTo.Text))
        End If

        For Each lvi As ListViewItem In lstComponentsAndSelections.CheckedItems
            ' The tag alone decides whether the name is added as a component or as a named
            ' selection.
            If lvi.Tag = "c" Then
                ReadOptionsFromForm.AddComponent(lvi.Text)
            ElseIf lvi.Tag = "n" Then
                ReadOptionsFromForm.AddNamedSelection(lvi.Text)
            End If
        Next

        For Each lvi As ListViewItem In lstFieldValues.CheckedItems
            ' Tag holds the FieldValueType that Setup stored, so the cast recovers the original
            ' value.
            ReadOptionsFromForm.AddFieldValue(CType(lvi.Tag, FieldValueType))
        Next

        If txtFileName.Text.Trim <> "" Then
            ReadOptionsFromForm.SaveOnSolveFileName = txtFileName.Text
        End If
    End Function

    Private Sub rdoElemValues_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoElemValues.CheckedChanged
        ' Materials are offered only for element values; this runs whenever either radio button
        ' changes the element button's state.
        chkMaterials.Enabled = rdoElemValues.Checked
    End Sub

    Private Sub lstComponentsAndSelections_ItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs) Handles lstComponentsAndSelections.ItemChecked
        ' Redraws the list after each change to a check box.
        lstComponentsAndSelections.Refresh()
    End Sub

    Private Sub chkFieldValuesAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFieldValuesAll.CheckedChanged
        ' Checking or unchecking every item one by one also raises ItemChecked for each item.
        For Each lvi As ListViewItem In lstFieldValues.Items
            lvi.Checked = chkFieldValuesAll.Checked
        Next
    End Sub

    Private Sub chkComponentsAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkComponentsAll.CheckedChanged
        For Each lvi As ListViewItem In lstComponentsAndSelections.Items
            lvi.Checked = chkComponentsAll.Checked
        Next
    End Sub

    Private Sub chkStepsAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStepsAll.CheckedChanged
        ' At most one step control is visible after Setup, and they are tested in the order modes,
        ' load cases, then times.
        If lstModes.Visible Then
            For Each lvi As ListViewItem In lstModes.Items
                lvi.Checked = chkStepsAll.Checked
            Next
        ElseIf lstLoadCases.Visible Then
            For Each lvi As ListViewItem In lstLoadCases.Items
                lvi.Checked = chkStepsAll.Checked
            Next
        ElseIf pnlTimes.Visible Then
            ' For times, "all" means a start of 0 with an empty end box, which reads back as an
            ' open end; clearing it sets both boxes to 0.
            If chkStepsAll.Checked Then
                txtTimeFrom.Text = 0
                txtTimeTo.Text = ""
            Else
                txtTimeFrom.Text = 0
                txtTimeTo.Text = 0
            End If
        End If
    End Sub
End Class
