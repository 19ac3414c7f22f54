' Stores one double per element and local node (up to 20 per element) in a grid that grows on
' demand, and tracks the running range of every value written through MaxAndMinClass. Writes go
' through the default Value property, which enlarges the grid, raises MaxElemID and feeds the
' range. Reads past MaxElemID return the fill constant instead of indexing. DeepCopy,
' CompareSolution and FillTable all work from the same grid, and ManagerTreeNode wraps the object
' for the manager tree.
#Region "Imports"

Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Graphics

#End Region

Friend Class ElementFieldValue
    Implements IFieldValueThing

    ''' <summary>
    ''' Indexed (localNode, elemID), with slot 0 of each dimension unused. The element id is the
    ''' last dimension because ReDim Preserve can only resize the last one.
    ''' </summary>
    Private Values(,) As Double
    ''' <summary>
    ''' Highest element id ever written. Count returns it, so ids below it that were never written
    ''' still count.
    ''' </summary>
    Private MaxElemID As Integer
    Private _MaxAndMin As New MaxAndMinClass

    Public ReadOnly Property MaxAndMin() As MaxAndMinClass Implements IFieldValueThing.MaxAndMin
        Get
            Return _MaxAndMin
        End Get
    End Property

    Sub New()
        Dim elem As Integer
        Dim localNode As Integer

        ReDim Values(20, 100)
        For elem = 1 To UBound(Values, 2)
            For localNode = 1 To 20
                Values(localNode, elem) = 1.0633823966279327E+37
            Next
        Next
    End Sub

    Default Public Property Value(ByVal elemID As Integer, ByVal localNode As Integer) As Double
        Get
            ' Ids above the highest written one return the fill constant without touching the
            ' array, even when the array is large enough. localNode must stay within 0 to 20.
            If elemID > MaxElemID Then Return 1.0633823966279327E+37
            Return Values(localNode, elemID)
        End Get
        Set(ByVal newValue As Double)

            Dim elem As Integer
            Dim OrigNoElements As Integer
            Dim i As Integer

            If elemID > UBound(Values, 2) Then
                OrigNoElements = UBound(Values, 2)
                ' Growth example: writing element 150 into a 100-column grid resizes it to (150 +
                ' 10) * 2 = 320 columns and fills columns 101 to 320 with the constant.
                ReDim Preserve Values(20, (elemID + 10) * 2)
                For elem = OrigNoElements + 1 To UBound(Values, 2)
                    For i = 1 To 20
                        Values(i, elem) = 1.0633823966279327E+37
                    Next
                Next
            End If

            MaxElemID = Math.Max(elemID, MaxElemID)
            ' Every write widens the auto range, overwrites included, so the range never shrinks
            ' when a value is replaced.
            _MaxAndMin.AddingValue(newValue)

            Values(localNode, elemID) = newValue

        End Set
    End Property

    Public Function DeepCopy() As ElementFieldValue

        Dim copy As New ElementFieldValue

        ' Cloning a Double array copies the numbers, so the copy and the original can be written
        ' independently.
        copy.Values = CType(Values.Clone, Double(,))
        copy.MaxElemID = Me.MaxElemID
        copy._MaxAndMin = Me._MaxAndMin.DeepCopy

        Return copy

    End Function

    Public Function Count() As Integer Implements IFieldValueThing.Count

        Return MaxElemID

    End Function

    Public Function ManagerTreeNode(ByVal theFieldValue As FieldValueClass, ByVal fieldValues As FieldValueCollection, ByVal fieldValue As FieldValueType) As TreeNode Implements IFieldValueThing.ManagerTreeNode

        Return New ManagerCustomTreeNode("Element values" _
            , New FieldValueThingOperations(theFieldValue _
            , 2 _
            , Me _
            , fieldValues _
            , fieldValue _
            ) _
        )

    End Function

    ''' <summary>
    ''' Scans every local node of elements 1 to MaxElemID and keeps the first pair with the largest
    ''' CompValues factor. Ids the trial set never wrote compare against its fill constant. Returns
    ''' Nothing when no factor exceeds zero.
    ''' </summary>
    Public Function CompareSolution(ByVal trialElementValue As ElementFieldValue _
                               , ByVal leadingText As String, ByVal maxAbsVal As Double) As String

        Dim error1 As Double
        Dim factor As Double
        Dim msg As String
        Dim refElemNo As Integer
        Dim refnodeNo As Integer
        Dim anodeNo As Integer
        Dim anElemId As Integer
        Dim aRefValue As Double
        Dim trialRefValue As Double

        error1 = 0.0#
        For anElemId = 1 To Me.MaxElemID
            For anodeNo = 1 To 20
                factor = CompValues(Me.Value(anElemId, anodeNo), trialElementValue.Value(anElemId, anodeNo), maxAbsVal)
                If factor > error1 Then
                    error1 = factor
                    refElemNo = anElemId
                    refnodeNo = anodeNo
                    aRefValue = Me.Value(anElemId, anodeNo)
                    trialRefValue = trialElementValue.Value(anElemId, anodeNo)
                End If
            Next
        Next

        If error1 > 0 Then

            msg = msg + leadingText
            ' The factor is shown as a percentage to four decimals, so 0.0123456 prints as
            ' 1.2346%.
            msg += Math.Round(error1 * 100, 4) & "% error at element " & refElemNo.ToString _
            & " node " & refnodeNo.ToString

            msg += " was " & ResultToText(aRefValue)

            msg += ", is now " & ResultToText(trialRefValue)

        End If

        Return msg

    End Function

    Public Sub FillTable(ByVal table As TableData, ByVal columnNo As Integer, ByVal startRow As Integer)

        Dim rowNo As Integer
        Dim elemNode As ElementNode

        rowNo = startRow

        ' Writes one row per element-node pair in the table's own order, starting at startRow.
        ' Values are read through the getter, so unwritten pairs show the fill constant.
        For Each elemNode In table.Options.GetElementNodes()
            table.ValueAt(rowNo, columnNo) = Value(elemNode.ElemId, elemNode.LocalNode)

            rowNo += 1
        Next

    End Sub

End Class
