''' <summary>
''' Stores one table column as either text or numbers, in a list indexed directly by the 1-based row
''' number, with an unused placeholder at index zero. Writes through ValueString or ValueDouble
''' extend the list via GrowToFit, and the default property reads any row back as text.
''' </summary>
Friend Class TableColumn
    Public Sub New(ByVal isString As Boolean)
        Me.IsString = isString

        If isString Then
            StringData = New List(Of String)
            StringData.Add("")
        Else
            DoubleData = New List(Of Double)
            DoubleData.Add(0.0)
        End If

        _NumberOfRows = 0
    End Sub

    Public Default Property ValueString(ByVal row As Integer) As String
        Get
            ' Reading past the last row does not grow the column; for example, row 5 of a
            ' three-row numeric column returns "n/a".
            If row <= _NumberOfRows Then
                If IsString Then
                    Return StringData(row)
                Else
                    If DoubleData(row) = 1.0633823966279327E+37 Then
                        Return "n/a"
                    Else
                        Return DoubleData(row).ToString(System.Globalization.CultureInfo.InvariantCulture)
                    End If
                End If
            Else
                If IsString Then
                    Return ""
                Else
                    Return "n/a"
                End If
            End If
        End Get
        Set(ByVal value As String)
            ' Writing text to a numeric column discards all its numbers and restarts from zero
            ' rows, so setting row 2 of a three-row numeric column leaves a two-row text column
            ' with row 1 blank.
            If Not IsString Then
                'convert to a string column
                IsString = True
                StringData = New List(Of String)
                StringData.Add("")
                _NumberOfRows = 0
                DoubleData = Nothing
            End If

            GrowToFit(row)
            StringData(row) = value
        End Set
    End Property

    Public WriteOnly Property ValueDouble(ByVal row As Integer) As Double
        Set(ByVal value As Double)
            ' Numbers written to a text column are dropped without notice.
            If IsString Then Return

            GrowToFit(row)
            DoubleData(row) = value
        End Set
    End Property

    Private Sub GrowToFit(ByVal row As Integer)
        If row > _NumberOfRows Then
            ' Appends one entry per missing row so that the list index stays equal to the row
            ' number; new numeric rows get the value the getter shows as "n/a".
            For r As Integer = _NumberOfRows + 1 To row
                If IsString Then
                    StringData.Add("")
                Else
                    DoubleData.Add(1.0633823966279327E+37)
                End If
            Next
            _NumberOfRows = row
        End If
    End Sub

    Public Function NumberOfRows() As Integer
        Return _NumberOfRows
    End Function

    Private DoubleData As List(Of Double)
    Private StringData As List(Of String)
    Private IsString As Boolean
    Private _NumberOfRows As Integer
End Class
