' Keeps time steps sparse by dividing the duration into numberOfTimeMarks − 1 equal intervals.
' UseIt returns True when a step's time falls in a different interval from the previous step's;
' repeat calls for the same step give the same answer.
Option Explicit On
Option Strict On
Option Compare Binary
Public Class Decimator
    Private TotalTime As Double
    Private NumberOfTimeMarkIntervals As Integer
    Private PreviousSequenceNumber As Integer
    Private PreviousTimeMarkNumber As Integer
    Private PreviousResult As Boolean
    Public Sub New(duration As Double, numberOfTimeMarks As Integer)
        TotalTime = duration
        NumberOfTimeMarkIntervals = numberOfTimeMarks - 1
        ' These starting values keep the first call from being taken as a repeat and make it
        ' return True.
        PreviousSequenceNumber = Integer.MaxValue
        PreviousTimeMarkNumber = -1
        PreviousResult = False
    End Sub
    Public Function UseIt(timeStepSequenceNumber As Integer, time As Double) As Boolean
        ' A numberOfTimeMarks of 0 gives -1 here, and then every step is used.
        If NumberOfTimeMarkIntervals = -1 Then
            Return True
        End If
        Dim result As Boolean
        ' With 4 intervals over 10.0, time 6.0 gives floor(2.4) = 2.
        Dim newTimeMarkNumber As Integer = CInt(Math.Floor(NumberOfTimeMarkIntervals * time / TotalTime))
        If timeStepSequenceNumber = PreviousSequenceNumber Then
            If newTimeMarkNumber = PreviousTimeMarkNumber Then
                result = PreviousResult
            Else
                ' The same step number at a different interval is rejected.
                Throw New Exception("E108281")
            End If
        Else
            If newTimeMarkNumber = PreviousTimeMarkNumber Then
                result = False
            Else
                result = True
            End If
        End If
        PreviousSequenceNumber = timeStepSequenceNumber
        PreviousTimeMarkNumber = newTimeMarkNumber
        PreviousResult = result
        Return result
    End Function
End Class
