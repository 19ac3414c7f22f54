''' <summary>
''' Edits one load component in a group box, with radio buttons for constant, time list or
''' undefined, a text box for the constant and a grid bound to TimeValues for the list. One handler
''' shared by all three buttons resizes the control and shows the matching input. The grid accepts
''' tab-separated rows pasted from the clipboard and copies its selection back out.
''' </summary>
Public Class LoadComponentEditor

    ''' <summary>
    ''' The grid's data source in time-list mode; LoadComponent fills it before display and reads
    ''' the grid rows back afterwards.
    ''' </summary>
    Public TimeValues As New ComponentModel.BindingList(Of TimeValuePair)

    ''' <summary>
    ''' Clearing the text box on every switch keeps a constant typed earlier from being read back
    ''' after the form changes.
    ''' </summary>
    Private Sub optTimeList_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optTimeList.CheckedChanged, optConstant.CheckedChanged, optUndefined.CheckedChanged
        rtbData.Clear()
        If optTimeList.Checked Then
            Me.Height = 246
            rtbData.Visible = False
            dgvTable.DataSource = TimeValues
            dgvTable.Visible = True
        ElseIf optConstant.Checked Then
            Me.Height = 140
            rtbData.Visible = True
            dgvTable.Visible = False
        ElseIf optUndefined.Checked Then
            Me.Height = 140
            rtbData.Visible = False
            dgvTable.Visible = False
        End If
    End Sub
    Private Sub dgvTable_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvTable.DataError
        ' Handling the event replaces the grid's default error dialog with a beep.
        Beep()
        e.Cancel = False
    End Sub

    Private Sub PasteToTable()
        Try
            Dim rowindex As Integer = If(dgvTable.CurrentCell IsNot Nothing, dgvTable.CurrentCell.RowIndex, 0)
            ' Discards any pending new row at the caret so pasted values land on real rows.
            TimeValues.CancelNew(rowindex)

            Dim splitters() As String = {vbCrLf, vbLf}
            Dim s As String = Clipboard.GetText()
            ' Splitting on both CRLF and LF accepts text from either line convention.
            Dim drows() As String = s.Split(splitters, StringSplitOptions.None)
            If drows(drows.Length - 1).Length = 0 Then
                ' Drops the empty piece after a trailing line break. Empty clipboard text gives a
                ' single empty piece, which this removes, so nothing is pasted.
                ReDim Preserve drows(UBound(drows) - 1)
            End If
            Dim currentrow As Integer = 0
            Dim currentCol As Integer = 0
            If dgvTable.CurrentCell IsNot Nothing Then
                currentrow = rowindex
                currentCol = dgvTable.CurrentCell.ColumnIndex
            End If
            For Each dataline As String In drows
                ' Rows past the end of the list are appended one at a time as the paste reaches
                ' them.
                If currentrow = TimeValues.Count Then
                    TimeValues.Add(New TimeValuePair)
                End If

                Dim items() As String = dataline.Split(vbTab)
                For icol As Integer = 0 To items.GetLength(0) - 1
                    ' Pasted columns start at the caret's column: index 0 sets Time, 1 sets Value,
                    ' and anything further right is ignored. With the caret in the value column,
                    ' "a<tab>b" puts a into Value and drops b.
                    Select Case currentCol + icol
                        Case 0
                            TimeValues.Item(currentrow).Time = valdbl(items(icol))
                        Case 1
                            TimeValues.Item(currentrow).Value = valdbl(items(icol))
                    End Select
                Next
                currentrow += 1
            Next
            ' Edits through Item do not notify the grid, so the bindings are refreshed to show
            ' them.
            TimeValues.ResetBindings()
        Catch ex As FormatException
        Catch ex As InvalidOperationException
            ' Probably in edit mode
            Beep()
            TimeValues.ResetBindings()
        Catch ex As NullReferenceException
        End Try
    End Sub

    Private Sub PasteToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PasteToolStripMenuItem.Click
        PasteToTable()
    End Sub
    Private Sub CopyToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyToolStripMenuItem.Click
        ' The True argument keeps the copied data on the clipboard after the application exits.
        Clipboard.SetDataObject(dgvTable.GetClipboardContent(), True)
    End Sub
End Class

''' <summary>
''' Row type for the grid; the parameterless constructor lets the binding list and the paste routine
''' create blank rows.
''' </summary>
Public Class TimeValuePair
    Public Sub New(ByVal time As Double, ByVal value As Double)
        _Time = time
        _Value = value
    End Sub
    Public Sub New()
    End Sub
    Public Property Time() As Double
    Public Property Value() As Double
End Class
