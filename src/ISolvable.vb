''' <summary>
''' Equation sink taking nodal constraints, per-load-case nodal loads by PointLoadType, and element
''' stiffness matrices.
''' </summary>
Public Interface ISolvable
    Sub ApplyConstraint(ByVal nodeId As Integer, ByVal dof As PointLoadType, ByVal value As Double)
    Sub ApplyLoad(ByVal nodeId As Integer, ByVal dof As PointLoadType, ByVal value As Double, ByVal loadCaseId As Integer)
    Sub ApplyStiffnessMatrix(ByVal matrix As ElementMatrix)
End Interface
