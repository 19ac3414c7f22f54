''' <summary>
''' Holds one load quantity in one of three forms: a single constant, a time-sorted table of (time,
''' value) pairs interpolated linearly, or undefined. The form is fixed at construction, which can
''' come from an XML node list, the editor control, a step-indexed dictionary, or a plain value.
''' DataType decides which of _ConstantValue and TimeData is meaningful, and every query, writer and
''' UI method branches on it first. WriteLimlFile emits the same element shapes the XML constructor
''' reads back, so a component survives a write/read round trip in the same form. UiEditControl and
''' the editor constructor form the matching round trip through the UI.
''' </summary>
Public Class LoadComponent
    Private ReadOnly DataType As SpDataType
    Private ReadOnly _ConstantValue As Double
    Private ReadOnly TimeData As InterpolationTable
    Public Function DeepCopy() As LoadComponent
        ' Only the table needs its own copy; the undefined case goes through the Boolean
        ' constructor so that DataType stays Undefined rather than Constant.
        If DataType = SpDataType.TimeList Then
            Return New LoadComponent(_ConstantValue, TimeData.DeepCopy)
        ElseIf DataType = SpDataType.Undefined Then
            Return New LoadComponent(True)
        Else
            Return New LoadComponent(_ConstantValue, Nothing)
        End If
    End Function

    '** Constructors
    Public Sub New()
        DataType = SpDataType.Constant
    End Sub
    Public Sub New(ByVal unDefined As Boolean)
        DataType = SpDataType.Undefined
    End Sub
    Public Sub New(ByVal constantValue As Double, ByVal data As InterpolationTable)
        TimeData = data
        _ConstantValue = constantValue
        ' A non-null table always wins, so the constant passed alongside a table is kept but
        ' ignored by every query.
        If TimeData IsNot Nothing Then
            DataType = SpDataType.TimeList
        Else
            DataType = SpDataType.Constant
        End If
    End Sub
    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal componentName As String)
        '.. Check for node presence in XML file
        If xpiter.Current.MoveToChild(componentName, "") Then
            ' Elements are gathered into a sorted dictionary so the table is filled in ascending
            ' time order whatever the XML order; Add throws if two elements carry the same time.
            Dim ListForTable As New SortedDictionary(Of Double, Double)
            Dim timeDependent As Boolean
            Dim currantTime As Double
            Dim currentValue As Double
            Do
                ' The flag is overwritten on each pass, so only the last element decides whether
                ' the list is treated as time-dependent.
                timeDependent = xpiter.Current.GetAttribute("time", "") <> ""
                currantTime = valdbl(xpiter.Current.GetAttribute("time", ""))
                currentValue = valdbl(xpiter.Current.Value)
                ListForTable.Add(currantTime, currentValue)
            Loop While xpiter.Current.MoveToNext(componentName, "")
            ' Returns the navigator to the parent so the caller can look for further child names
            ' from the same position.
            xpiter.Current.MoveToParent()
            If timeDependent Then
                TimeData = New InterpolationTable(ListForTable.Count)
                For Each time In ListForTable.Keys
                    TimeData.AddNextPair(time, ListForTable.Item(time))
                Next
                DataType = SpDataType.TimeList
            Else
                _ConstantValue = ListForTable(0)
                DataType = SpDataType.Constant
            End If
        Else
            DataType = SpDataType.Undefined
        End If
    End Sub
    Public Sub New(ByVal UiEditData As LoadComponentEditor)
        ' Mirrors UiEditControl: the checked radio button picks the form, and the constant text or
        ' the grid rows are read back.
        If UiEditData.optConstant.Checked Then
            _ConstantValue = valdbl(UiEditData.rtbData.Text)
            DataType = SpDataType.Constant
        ElseIf UiEditData.optUndefined.Checked Then
            DataType = SpDataType.Undefined
        Else
            Dim ListForTable As New SortedDictionary(Of Double, Double)
            Dim currentTime As Double
            Dim currentValue As Double
            For Each row As DataGridViewRow In UiEditData.dgvTable.Rows
                ' The grid's placeholder row for new entries holds no data and is skipped.
                If Not row.IsNewRow Then
                    currentTime = row.Cells(0).Value
                    currentValue = row.Cells(1).Value
                    ' Unlike the XML constructor, the indexer is used here, so a repeated time in
                    ' the grid silently keeps the later row's value.
                    ListForTable(currentTime) = currentValue
                End If
            Next

            TimeData = New InterpolationTable(ListForTable.Count)
            For Each time In ListForTable.Keys
                TimeData.AddNextPair(time, ListForTable.Item(time))
            Next
            DataType = SpDataType.TimeList
        End If
    End Sub

    ''' <summary>
    ''' Builds a table at multiples of timeStepSize with zeros filling the skipped steps. Unless
    ''' constraint is set, an extra zero is placed one step before the first entry (only if that
    ''' step is not negative) and one step after the last. Example: {2:5, 4:7}, step 0.5, constraint
    ''' False gives (0.5,0) (1.0,5) (1.5,0) (2.0,7) (2.5,0). With constraint True it gives only the
    ''' middle three.
    ''' </summary>
    Public Sub New(ByVal timeStepList As Dictionary(Of Integer, Double), ByVal timeStepSize As Double, ByVal constraint As Boolean)
        If timeStepList IsNot Nothing Then
            Dim SortedTimeSteps As New SortedDictionary(Of Integer, Double)
            For Each i In timeStepList.Keys
                SortedTimeSteps.Add(i, timeStepList(i))
            Next
            ' An empty dictionary leaves TimeData unset and makes the component Undefined.
            If SortedTimeSteps.Count > 0 Then
                Dim max As Integer
                Dim min As Integer
                For Each ts In SortedTimeSteps.Keys
                    ' The last key of the sorted dictionary is the largest step.
                    max = ts
                Next
                For Each ts In SortedTimeSteps.Keys
                    ' min starts one step before the smallest key, so the filling loop below
                    ' begins exactly at that key.
                    min = ts - 1
                    Exit For
                Next
                ' tableLength must equal the number of AddNextPair calls; in the example 4 - 1 =
                ' 3, plus one trailing zero and one leading zero gives 5.
                Dim tableLength As Integer = max - min
                If constraint = False Then
                    tableLength += 1
                    If min >= 0 Then
                        tableLength += 1
                    End If
                End If
                TimeData = New InterpolationTable(tableLength)
                If constraint = False And min >= 0 Then
                    TimeData.AddNextPair(min * timeStepSize, 0)
                End If
                For Each ts In SortedTimeSteps.Keys
                    For i = min + 1 To ts - 1
                        TimeData.AddNextPair(i * timeStepSize, 0)
                    Next
                    TimeData.AddNextPair(ts * timeStepSize, SortedTimeSteps(ts))
                    ' Moving min to the step just written makes the next inner loop fill only the
                    ' gap after it.
                    min = ts
                Next
                If constraint = False Then
                    TimeData.AddNextPair((min + 1) * timeStepSize, 0)
                End If
                DataType = SpDataType.TimeList
            Else
                DataType = SpDataType.Undefined
            End If
        End If
    End Sub

    '** Query
    Public Function HasValueAtTime() As Boolean
        If DataType = SpDataType.Constant Then
            Return True
        ElseIf DataType = SpDataType.Undefined Then
            Return False
        End If
        ' A time list only counts as having a value if the table itself reports one.
        Return TimeData.HasValue
    End Function
    Public Function HasValueTimeless() As Boolean
        Return DataType = SpDataType.Constant
    End Function
    Public Function GetValueByTime(ByVal time As Double) As Double
        If DataType = SpDataType.Constant Then
            Return _ConstantValue
        ElseIf DataType = SpDataType.Undefined Then
            ' An undefined component reads as zero at any time.
            Return 0
        End If
        If time = 1.0633823966279327E+37 Then
            Return 0
        End If
        Return TimeData.InterpolateLinear(time)
    End Function

    '** Access
    Public ReadOnly Property ConstantValue() As Double
        Get
            If DataType = SpDataType.Constant Then
                Return _ConstantValue
            End If
            Return 0
        End Get
    End Property

    '** Output
    Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal componentName As String)
        ' Undefined writes no element at all, so reading the file back finds no child and gives
        ' Undefined again.
        Select Case DataType
            Case SpDataType.Constant
                Writer.WriteStartElement(componentName)
                Writer.WriteString(ConstantValue)
                Writer.WriteEndElement()
            Case SpDataType.TimeList
                For Each pair In TimeData
                    Writer.WriteStartElement(componentName)
                    ' The time attribute is what the XML constructor uses to tell a time list from
                    ' a constant.
                    Writer.WriteAttributeString("time", "", pair(0))
                    Writer.WriteString(pair(1))
                    Writer.WriteEndElement()
                Next
        End Select
    End Sub

    '** UI
    Public Function UiEditControl(ByVal componentName As String, ByVal allowTimeDependence As Boolean, ByVal allowNone As Boolean) As LoadComponentEditor
        Dim Control As New LoadComponentEditor
        Control.SuspendLayout()
        ' An option that is not allowed is still shown if the current data already uses that form,
        ' so existing data can be displayed.
        Control.optTimeList.Visible = allowTimeDependence Or DataType = SpDataType.TimeList
        Control.optUndefined.Visible = allowNone Or DataType = SpDataType.Undefined
        ' With only the constant form available, its radio button offers no choice and is hidden.
        If Not Control.optUndefined.Visible And Not Control.optTimeList.Visible Then
            Control.optConstant.Visible = False
        End If
        If DataType = SpDataType.Constant Then
            ' Setting Checked to False then True makes sure CheckedChanged fires even when the
            ' button was already checked, so the editor lays out its controls for that form.
            Control.optConstant.Checked = False
            Control.optConstant.Checked = True
            Control.rtbData.Text = ConstantValue
        ElseIf DataType = SpDataType.Undefined Then
            Control.optUndefined.Checked = False
            Control.optUndefined.Checked = True
            Control.rtbData.Text = ""
        Else
            Control.optTimeList.Checked = False
            Control.optTimeList.Checked = True
            Dim value() As Double
            For Each value In TimeData
                Control.TimeValues.Add(New TimeValuePair(value(0), value(1)))
            Next
        End If
        Control.grpComponent.Text = componentName
        Control.ResumeLayout()
        Return Control
    End Function
    Public Function GraphPoints(ByVal minTime As Double, ByVal maxTime As Double) As ZedGraph.PointPairList
        Dim points As New ZedGraph.PointPairList
        If DataType = SpDataType.Constant Then
            points.Add(minTime, ConstantValue)
            points.Add(maxTime, ConstantValue)
        ElseIf DataType = SpDataType.TimeList Then
            ' The curve starts and ends at values interpolated at the requested bounds; only table
            ' points strictly between the bounds are added in between. An undefined component
            ' yields an empty list.
            points.Add(minTime, TimeData.InterpolateLinear(minTime))
            For Each value In TimeData
                If value(0) > minTime And value(0) < maxTime Then
                    points.Add(value(0), value(1))
                End If
            Next
            points.Add(maxTime, TimeData.InterpolateLinear(maxTime))
        End If
        Return points
    End Function
End Class
