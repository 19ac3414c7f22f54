''' <summary>
''' Pairs a point's x, y and z with a maximum element size, all set together by the constructor.
''' </summary>
Public Structure RefinePoint
    Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal maxSize As Double)
        Me.x = x : Me.y = y : Me.z = z : Me.maxSize = maxSize
    End Sub
    Dim x As Double
    Dim y As Double
    Dim z As Double
    Dim maxSize As Double
End Structure
