''' <summary>
''' Collects results as a grid of TableColumn objects addressed by 1-based row and column number,
''' with optional header names, and renders it into a ListView or a CSV file. Writes through ValueAt
''' and StringValueAt add columns as needed, and the row count is that of the longest column, so
''' shorter columns read back as blank or "n/a" at the bottom. The options are kept as a separate
''' copy made by DeepCopy.
''' </summary>
Friend Class TableData
    Public Sub New(ByVal options As TableOptions)
        ' Index zero is a placeholder, so Columns(c) matches column number c; it is never shown or
        ' written, since output loops start at 1.
        Columns.Add(New TableColumn(False))
        Me._Options = options.DeepCopy()
    End Sub

    Public Default WriteOnly Property HeaderName(ByVal columnNo As Integer) As String
        Set(ByVal value As String)
            ' Setting a header twice keeps the last name; a header for a column beyond the last
            ' written column is not output.
            Headers(columnNo) = value
        End Set
    End Property

    Public ReadOnly Property Options() As TableOptions
        Get
            Return _Options
        End Get
    End Property

    Public ReadOnly Property NumberOfRows() As Integer
        Get
            ' An empty table yields 0, which makes both output loops write no rows.
            Dim nrows As Integer = 0
            For Each C As TableColumn In Columns
                nrows = Math.Max(nrows, C.NumberOfRows())
            Next C
            Return nrows
        End Get
    End Property

    Public WriteOnly Property ValueAt(ByVal row As Integer, ByVal column As Integer) As Double
        Set(ByVal value As Double)
            GrowToFit(column)
            ' On a column that already holds text, the number is ignored.
            Columns.Item(column).ValueDouble(row) = value
        End Set
    End Property

    Public WriteOnly Property StringValueAt(ByVal row As Integer, ByVal column As Integer) As String
        Set(ByVal value As String)
            GrowToFit(column)
            ' A text value turns a numeric column into a text column and drops its earlier
            ' numbers.
            Columns(column).ValueString(row) = value
        End Set
    End Property

    Private Sub GrowToFit(ByVal column As Integer)
        If column > _NumberOfColumns Then
            For c As Integer = _NumberOfColumns + 1 To column
                ' New columns start numeric; a later StringValueAt on them converts them.
                Columns.Add(New TableColumn(False))
            Next
            _NumberOfColumns = column
        End If
    End Sub

    Public Sub ToListView(ByVal lstTable As System.Windows.Forms.ListView, ByVal progressLabel As System.Windows.Forms.Label)
        ' The progress label is only shown for large tables, placed near the horizontal middle of
        ' the list.
        If NumberOfRows > 1000 Then
            progressLabel.Left = lstTable.Left + lstTable.Width / 2 - 40
            progressLabel.Visible = True
        End If
        lstTable.BeginUpdate()
        lstTable.Clear()

        For H As Integer = 1 To _NumberOfColumns
            If Headers.ContainsKey(H) Then
                lstTable.Columns.Add(Headers(H))
            Else
                lstTable.Columns.Add("")
            End If
        Next H
        For R As Integer = 1 To NumberOfRows
            ' The loop runs on the calling thread, so the label is redrawn explicitly every 1000
            ' rows to show progress.
            If R Mod 1000 = 0 Then
                progressLabel.Text = "Row " & R & " / " & NumberOfRows
                progressLabel.Refresh()
            End If
            Dim item As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem
            For C As Integer = 1 To _NumberOfColumns
                Dim s As String = Columns(C)(R)
                ' The first column becomes the item's own text and the rest its sub-items, which
                ' keeps cells aligned with the headers.
                If C = 1 Then
                    item.Text = s
                Else
                    item.SubItems.Add(s)
                End If
            Next C
            lstTable.Items.Add(item)
        Next R
        lstTable.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
        lstTable.EndUpdate()
        progressLabel.Visible = False
    End Sub

    Public Sub ToCsvFile(ByVal fileName As String)
        ' An existing file is overwritten, not appended to.
        Using Writer As System.IO.StreamWriter = New System.IO.StreamWriter(fileName, False)
            Dim first As Boolean = True
            For H As Integer = 1 To _NumberOfColumns
                If Not first Then
                    Writer.Write(",")
                End If
                ' A column with no header gets an empty one, as in the list view. Headers are
                ' quoted and values are written as shown, quoted only when they hold a comma,
                ' quote or line break.
                Writer.Write("""" & If(Headers.ContainsKey(H), Headers(H), "").Replace("""", """""") & """")
                first = False
            Next H
            For R As Integer = 1 To NumberOfRows
                ' Each row starts with a line break, so the file has no trailing line break after
                ' the last row.
                Writer.WriteLine()
                first = True
                For C As Integer = 1 To _NumberOfColumns
                    If Not first Then
                        Writer.Write(",")
                    End If
                    Writer.Write(CsvField(Columns(C)(R)))
                    first = False
                Next C
            Next R
            Writer.Close()
        End Using
    End Sub

    Private Function CsvField(ByVal s As String) As String
        ' Examples: a,b becomes "a,b" and He said "hi" becomes "He said ""hi""", while plain text
        ' such as 3.5 is written unchanged.
        If s Is Nothing Then Return ""
        If s.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
            Return """" & s.Replace("""", """""") & """"
        End If
        Return s
    End Function

    ''' <summary>
    ''' Keyed by column number; columns without an entry get an empty header.
    ''' </summary>
    Private Headers As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
    Private _NumberOfColumns As Integer = 0
    Private _Options As TableOptions
    Private Columns As List(Of TableColumn) = New List(Of TableColumn) 'member zero is the model-read data, others are calculated data
End Class
