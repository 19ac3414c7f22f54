' Stores one double per node id in a 1-D array that grows on demand and tracks the running range
' of every value written. Writes go through the default Value property, which enlarges the array,
' raises MaxNodeID and feeds MaxAndMinClass. Reads past MaxNodeID return the fill constant.
' CompareSolution can first rescale the trial set to the reference when the values form a mode
' shape.
#Region "Imports"

Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Graphics

#End Region

Friend Class NodeFieldValue
    Implements IFieldValueThing

    ''' <summary>
    ''' Slot 0 is unused; node ids start at 1.
    ''' </summary>
    Private Values() As Double
    Private MaxNodeID As Integer
    Private _MaxAndMin As New MaxAndMinClass

    Public ReadOnly Property MaxAndMin() As MaxAndMinClass Implements IFieldValueThing.MaxAndMin
        Get
            Return _MaxAndMin
        End Get
    End Property

    Sub New()
        Dim i As Integer

        ReDim Values(100)

        For i = 1 To UBound(Values)
            Values(i) = 1.0633823966279327E+37
        Next

    End Sub


    Default Public Property Value(ByVal nodeID As Integer) As Double
        Get
            ' Ids above MaxNodeID return the fill constant without indexing.
            If nodeID > MaxNodeID Then Return 1.0633823966279327E+37
            Return Values(nodeID)
        End Get
        Set(ByVal newValue As Double)

            Dim i As Integer
            Dim iOriglastNode As Integer

            If nodeID > UBound(Values) Then
                iOriglastNode = UBound(Values)
                ' Writing node 150 into a 101-slot array resizes it to (150 + 10) * 2 = 320 and
                ' fills slots 101 to 320 with the constant.
                ReDim Preserve Values((nodeID + 10) * 2)
                For i = iOriglastNode + 1 To UBound(Values)
                    Values(i) = 1.0633823966279327E+37
                Next
            End If

            MaxNodeID = Math.Max(nodeID, MaxNodeID)
            ' Overwrites also feed the range, so it can only widen.
            _MaxAndMin.AddingValue(newValue)

            Values(nodeID) = newValue

        End Set
    End Property

    Public Function DeepCopy() As NodeFieldValue

        Dim copy As New NodeFieldValue

        copy.Values = CType(Values.Clone, Double())
        copy.MaxNodeID = Me.MaxNodeID
        copy._MaxAndMin = Me.MaxAndMin.DeepCopy

        Return copy

    End Function

    Public Function Count() As Integer Implements IFieldValueThing.Count
        Return MaxNodeID
    End Function

    Public Function ManagerTreeNode(ByVal theFieldValue As FieldValueClass, ByVal fieldValues As FieldValueCollection, ByVal fieldValue As FieldValueType) As TreeNode Implements IFieldValueThing.ManagerTreeNode

        Return New ManagerCustomTreeNode("Node values" _
            , New FieldValueThingOperations(theFieldValue _
            , 1 _
            , Me _
            , fieldValues _
            , fieldValue) _
        )

    End Function

    Public Function CompareSolution(ByVal trialNodeValues As NodeFieldValue _
                                   , ByVal leadingText As String _
                                   , ByVal maxAbsVal As Double _
                                   , ByVal isModeShape As Boolean _
                                   ) As String

        Dim error1 As Double
        Dim factor As Double
        Dim msg As String
        Dim dofNumber As Integer
        Dim refNodeNo As Integer
        Dim trialRefValue As Double
        Dim refValue As Double
        Dim i As Integer

        ' For a mode shape, the trial values are scaled by refValue / trialRefValue taken at the
        ' reference's largest-magnitude node (the first such node on ties). With reference 2.0 and
        ' trial -4.0 there, the ratio is -0.5, so a trial value of -4.0 compares as 2.0. A trial
        ' value that NonZero rejects falls back to a ratio of 1 instead of being divided by.
        If isModeShape Then
            refValue = 0
            For i = 1 To Me.Count()
                If Math.Abs(Values(i)) > Math.Abs(refValue) Then
                    refValue = Values(i)
                    refNodeNo = i
                End If
            Next
            ' Reads the trial array directly, bypassing the getter's fill-constant return.
            trialRefValue = trialNodeValues.Values(refNodeNo)
            If NonZero(trialRefValue) = False Then
                refValue = 1
                trialRefValue = 1
            End If
        Else
            refValue = 1
            trialRefValue = 1
        End If

        error1 = 0.0#

        For i = 1 To Me.Count
            factor = CompValues(Values(i), trialNodeValues.Value(i) * refValue / trialRefValue, maxAbsVal)
            If factor > error1 Then
                error1 = factor
                dofNumber = i
            End If

        Next

        If error1 > 0 Then

            msg += leadingText

            msg += Math.Round(error1 * 100, 4) & "% error at node " & dofNumber.ToString

            msg += " was " & ResultToText(Value(dofNumber))

            ' The trial value is printed unscaled, as stored.
            msg += ", is now " & ResultToText(trialNodeValues.Value(dofNumber))

        End If

        Return msg

    End Function

    Public Sub FillTable(ByVal table As TableData, ByVal columnNo As Integer, ByVal startRow As Integer)

        Dim i As Integer
        Dim rowNo As Integer

        rowNo = startRow

        ' Reads the array directly rather than through the getter, so every node id in the table
        ' must be within the array's bounds. Ids past MaxNodeID but inside the array show the fill
        ' constant.
        For Each i In table.Options.GetNodes()

            table.ValueAt(rowNo, columnNo) = Values(i)

            rowNo += 1
        Next

    End Sub

End Class
