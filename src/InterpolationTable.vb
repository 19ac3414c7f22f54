''' <summary>
''' Stores a fixed number of key/value pairs, filled in order, and returns values linearly
''' interpolated between neighbouring keys. InterpolationTableEnumerator walks the same two arrays
''' and yields each pair as a two-element array of key then value. Lookups use binary search, so
''' keys must be added in ascending order and the table should be full before it is queried.
''' </summary>
Public Class InterpolationTable
    Implements IEnumerable(Of Double())
    Dim Keys() As Double
    Dim Values() As Double
    Public ReadOnly NumPairs As Integer
    Dim CurrentPos As Integer

    Public Sub New(ByVal size As Integer)
        NumPairs = size
        ' The arrays hold exactly size entries; calling AddNextPair beyond that raises an index
        ' error.
        ReDim Keys(NumPairs - 1)
        ReDim Values(NumPairs - 1)
        CurrentPos = 0
    End Sub

    Public Function DeepCopy() As InterpolationTable
        Dim output As New InterpolationTable(NumPairs)
        Array.Copy(Keys, output.Keys, Keys.Length)
        Array.Copy(Values, output.Values, Values.Length)
        output.CurrentPos = CurrentPos
        Return output
    End Function

    Public Sub AddNextPair(ByVal key As Double, ByVal value As Double)
        Keys(CurrentPos) = key
        Values(CurrentPos) = value
        CurrentPos += 1
    End Sub

    Public Function HasValue() As Boolean
        Return NumPairs > 0
    End Function

    Public Function InterpolateLinear(ByVal desiredKey As Double) As Double
        Dim tScale, tInterpValue As Double
        ' A negative result is the bitwise complement of the index of the first larger key, and
        ' the Not expressions below recover that index.
        Dim foundPos As Integer = Array.BinarySearch(Keys, desiredKey)
        If NumPairs = 0 Then Return 0
        If foundPos >= 0 Then Return Values(foundPos)
        ' Keys beyond the last one are clamped to the last value.
        If foundPos < 0 And (Not foundPos) >= NumPairs Then Return Values(NumPairs - 1)
        If foundPos < 0 And (Not foundPos) < NumPairs Then
            ' Example: with keys 0 and 10 holding values 5 and 15, key 4 gives tScale 0.4 and
            ' 5*0.6 + 15*0.4 = 9. A key below the first one returns the first value.
            If (Not foundPos) > 0 Then
                tScale = (desiredKey - Keys((Not foundPos) - 1)) / (Keys(Not foundPos) - Keys((Not foundPos) - 1))
                Return Values((Not foundPos) - 1) * (1.0 - tScale) + Values(Not foundPos) * tScale
            Else : Return Values(0)
            End If
        End If
        Return tInterpValue
    End Function


    Public Function GetEnumerator() As IEnumerator(Of Double()) Implements IEnumerable(Of Double()).GetEnumerator
        Return New InterpolationTableEnumerator(Keys, Values)
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class

''' <summary>
''' Reads the arrays it was given by reference, so pairs added after it is created are visible.
''' Current builds a new two-element array on every call.
''' </summary>
Friend Class InterpolationTableEnumerator
    Implements IEnumerator(Of Double())

    Dim CurrentIndex As Integer
    Dim Keys() As Double
    Dim Values() As Double

    Public Sub New(ByVal keys() As Double, ByVal values() As Double)
        Me.Keys = keys
        Me.Values = values
        CurrentIndex = -1
    End Sub

    Public ReadOnly Property Current() As Double() Implements IEnumerator(Of Double()).Current
        Get
            Dim tOutput(1) As Double
            tOutput(0) = Keys(CurrentIndex)
            tOutput(1) = Values(CurrentIndex)
            Return tOutput
        End Get
    End Property

    Private ReadOnly Property IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Return Current
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        CurrentIndex += 1
        ' Runs over the whole array length, including slots that AddNextPair has not yet filled.
        Return CurrentIndex <= Keys.Length - 1
    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        CurrentIndex = -1
    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
