''' <summary>
''' Groups five public 7-by-7 Double matrices, each indexed 0 to 6.
''' </summary>
Public Class PlateAndShellStiffness
    Public Q(6, 6) As Double
    Public Bending(6, 6) As Double
    Public Membrane(6, 6) As Double
    Public Coupling(6, 6) As Double
    Public Shear(6, 6) As Double
End Class
