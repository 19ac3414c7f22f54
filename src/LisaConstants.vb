Friend Module LisaConstants
    ''' <summary>
    ''' The value that marks a result or setting as unset.
    ''' </summary>
    Public Const NaN As Double = 1.0633823966279327E+37
End Module
