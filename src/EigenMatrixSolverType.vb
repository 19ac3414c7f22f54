''' <summary>
''' Eigen matrix solver choices; ITERATIVE takes the next value, 2.
''' </summary>
Public Enum EigenMatrixSolverType
    UNSPECIFIED = 0
    DIRECT = 1
    ITERATIVE
End Enum
