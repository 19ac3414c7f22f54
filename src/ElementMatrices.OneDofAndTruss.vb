' Builds per-element matrices for one-unknown-per-node field problems (conductance and capacitance
' on line, plane and solid elements) and for truss and plane-beam members (stiffness, consistent
' or lumped mass, and 3D truss stress stiffness). Each routine reads node coordinates and shape
' data from an ElementWrapper and material data from the arguments or a MaterialWrapper. It then
' either returns a new ElementMatrix or writes into a caller-supplied array indexed from 1. The
' routines share no state; the only call chain here is MassOrStressStiffness3dTruss calling
' StressStiffnessTruss3D.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.math
Partial Friend Class ElementMatrices

    ''' <summary>
    ''' Fills m with a consistent capacitance matrix for a straight line element, scaled by
    ''' A*CPRHO*L. L is the distance between the two end nodes. Only LINE2 and LINE3 are handled,
    ''' and for any other shape m is left untouched.
    ''' </summary>
    Private Shared Sub CapacitanceMatrixLine(
ByVal ThisElement As ElementWrapper, _
ByRef m As Double(,), ByRef CPRHO As Double, _
ByRef A As Double)

        Dim xc As Double
        Dim yc As Double
        Dim zc As Double
        Dim L As Double

        ' For a two-node element, all four entries together add up to A*CPRHO*L. Example: A=1,
        ' CPRHO=1, L=3 gives m(1,1)=m(2,2)=1 and m(1,2)=m(2,1)=0.5, so each row sums to 1.5 and
        ' the total is 3.
        If ThisElement.Shape = ShapeType.LINE2 Then
            xc = ThisElement.GetX(2) - ThisElement.GetX(1)
            yc = ThisElement.GetY(2) - ThisElement.GetY(1)
            zc = ThisElement.GetZ(2) - ThisElement.GetZ(1)
            L = Sqrt(xc ^ 2 + yc ^ 2 + zc ^ 2)
            m(1, 1) = A * CPRHO * L / 6 * 2
            m(1, 2) = A * CPRHO * L / 6
            m(2, 1) = A * CPRHO * L / 6
            m(2, 2) = A * CPRHO * L / 6 * 2
        End If

        ' For a three-node element, L is measured from node 1 to node 3, so nodes 1 and 3 are the
        ' ends and node 2 is the one weighted 16/30. The nine weights (4,2,-1 / 2,16,2 / -1,2,4)
        ' add up to 30, so the whole matrix again sums to A*CPRHO*L, even though the
        ' corner-to-corner terms are negative.
        If ThisElement.Shape = ShapeType.LINE3 Then
            xc = ThisElement.GetX(3) - ThisElement.GetX(1)
            yc = ThisElement.GetY(3) - ThisElement.GetY(1)
            zc = ThisElement.GetZ(3) - ThisElement.GetZ(1)
            L = Sqrt(xc ^ 2 + yc ^ 2 + zc ^ 2)
            m(1, 1) = A * CPRHO * L / 30 * 4
            m(1, 2) = A * CPRHO * L / 30 * 2
            m(1, 3) = A * CPRHO * L / 30 * (-1)
            m(2, 1) = A * CPRHO * L / 30 * 2
            m(2, 2) = A * CPRHO * L / 30 * 16
            m(2, 3) = A * CPRHO * L / 30 * 2
            m(3, 1) = A * CPRHO * L / 30 * (-1)
            m(3, 2) = A * CPRHO * L / 30 * 2
            m(3, 3) = A * CPRHO * L / 30 * 4
        End If

    End Sub

    ''' <summary>
    ''' Builds the 2D conductance matrix, with one unknown per node, from diagonal conductivities
    ''' ETAX and ETAY. It passes them to GenericMatrix together with the thickness and the given
    ''' node coordinates. The result is then copied into an ElementMatrix tied to the element's
    ''' links.
    ''' </summary>
    Public Shared Function Conductance1dof2D(
ByVal ThisElement As ElementWrapper, ByRef ETAX As Double, _
ByRef ETAY As Double, ByVal Thickness As Double, _
ByVal X As Double(), ByVal Y As Double()) As ElementMatrix

        'ETAX, ETAY are the electric (x,y) or thermal (x,y) conductivities

        Dim btd As LittleMatrix
        ' btd is a diagonal conductivity tensor, and its off-diagonal terms stay at their default
        ' of zero, so no cross-coupling between x and y is introduced.
        btd = New LittleMatrix(2, 2)

        btd(1, 1) = ETAX
        btd(2, 2) = ETAY

        Dim k As LittleMatrix
        k = GenericMatrix(ThisElement, btd, 1, 2, False, Thickness, 2, _
          X, Y, Nothing)

        Dim s As ElementMatrix
        ' The ElementMatrix is sized with EType as the node count and 1 unknown per node. The copy
        ' loop below also uses EType as its bound, so both must agree with the size of k.
        s = New ElementMatrix(ThisElement.EType, 1, ThisElement.Links, _
          False)

        Dim i, j As Integer

        For i = 1 To ThisElement.EType
            For j = 1 To ThisElement.EType
                s(i, j) = k(i, j)
            Next j
        Next i

        Conductance1dof2D = s
    End Function

    ''' <summary>
    ''' Works like Conductance1dof2D but in 3D. It uses a 3x3 diagonal tensor, passes zero as the
    ''' thickness, and takes all three coordinate arrays directly from the element rather than from
    ''' the caller.
    ''' </summary>
    Private Shared Function Conductance1dof3D(
ByVal ThisElement As ElementWrapper, ByRef ETAX As Double, _
ByRef ETAY As Double, ByRef ETAZ As Double) As ElementMatrix

        'ETAX, ETAY are the electric (x,y) or thermal (x,y) conductivities

        Dim btd As New LittleMatrix(3, 3)
        btd(1, 1) = ETAX
        btd(2, 2) = ETAY
        btd(3, 3) = ETAZ

        Dim k As LittleMatrix

        k = GenericMatrix(ThisElement, btd, 1, 3, False, 0.0#, 3, ThisElement.GetAllX, _
          ThisElement.GetAllY, ThisElement.GetAllZ)

        Dim s As ElementMatrix

        s = New ElementMatrix(ThisElement.EType, 1, ThisElement.Links, False)

        Dim i, j As Integer

        For i = 1 To ThisElement.EType
            For j = 1 To ThisElement.EType
                s(i, j) = k(i, j)
            Next j
        Next i

        Conductance1dof3D = s
    End Function

    ''' <summary>
    ''' Accumulates a consistent capacitance matrix into m by Gauss integration of
    ''' S(j)*S(k)*DET*w*Thickness*CPRHO. Because of the +=, the caller must pass m already zeroed.
    ''' For TRI3 and QUAD4 with nonzero CPRHO, the integrated entries are afterwards overwritten by
    ''' a closed-form matrix based on area.
    ''' </summary>
    Private Shared Sub Capacitance1dof2D(ByVal ThisElement As ElementWrapper, _
ByRef m As Double(,), ByVal Thickness As Double, _
ByVal CPRHO As Double, ByVal X As Double(), ByVal Y As Double())

        'equivalent to coupling submodel SUBR36.

        Dim ig, j, k As Integer
        Dim w, DET, N_DX, N_DY, SDX, SDY, S1, S2, S3, S4, AT, A1, A2, DD As Double
        Dim DS(), S(), SD() As Double


        ' These arrays are sized to EType so that they can be indexed 1..EType, one slot per node,
        ' and they are reused at every Gauss point.
        ReDim DS(ThisElement.EType)
        ReDim SD(ThisElement.EType)
        ReDim S(ThisElement.EType)

        For ig = 1 To ThisElement.NumberOfGaussianPoints()

            w = ThisElement.GaussWeight(ig)
            ThisElement.ShapeFunctionDerivatives(ThisElement.GP_R(ig), _
              ThisElement.GP_S(ig), 0.0#, DS, SD, Nothing)
            ThisElement.ShapeFunctions(ThisElement.GP_R(ig), _
              ThisElement.GP_S(ig), 0.0#, S)
            ' When the element reports inverted node ordering for these coordinates, the
            ' shape-function values and both derivative arrays are reordered together. This keeps
            ' them consistent with X and Y before the Jacobian is formed.
            If ThisElement.Inverted(X, Y) Then
                ThisElement.InvertNodeValues(S)
                ThisElement.InvertNodeValues(DS)
                ThisElement.InvertNodeValues(SD)
            End If

            N_DX = 0.0#
            N_DY = 0.0#
            SDX = 0.0#
            SDY = 0.0#

            ' Accumulates the four Jacobian terms as sums of derivative times coordinate over all
            ' nodes. DS pairs with the first parametric direction and SD with the second.
            For j = 1 To ThisElement.EType
                N_DX += DS(j) * X(j)
                SDY += SD(j) * Y(j)
                N_DY += DS(j) * Y(j)
                SDX += SD(j) * X(j)
            Next j

            DET = N_DX * SDY - SDX * N_DY      'Jacobian of transformation

            ' A zero or negative determinant means the mapping is degenerate or folded.
            ' SolverJacobianError is called, and the loop then continues with that value.
            If DET <= 0.0# Then
                SolverJacobianError()
            End If

            For j = 1 To ThisElement.EType
                For k = 1 To ThisElement.EType
                    m(j, k) += w * DET * S(j) * S(k) * Thickness * CPRHO    'NB Pre 1993 version!!
                Next k
            Next j

        Next ig

        ' This block replaces the entries for nodes 1..3 or 1..4 with an area-based pattern: a
        ' diagonal of 2*A1 and off-diagonals of A1, or 2*DD and DD for QUAD4. When CPRHO is zero,
        ' or the shape is anything else, the Gauss-integrated result is kept.
        If NonZero(CPRHO) And _
          (ThisElement.Shape = ShapeType.TRI3 _
          Or ThisElement.Shape = ShapeType.QUAD4) Then
            Select Case ThisElement.Shape
                Case ShapeType.TRI3
                    S1 = X(1) - X(2)
                    S2 = Y(1) - Y(2)
                    S3 = X(2) - X(3)
                    S4 = Y(2) - Y(3)
                    ' The area is half the absolute 2D cross product of edges 1-2 and 2-3.
                    ' Example: nodes (0,0), (1,0), (0,1) give S1=-1, S2=0, S3=1, S4=-1, so AT =
                    ' 0.5. The nine entries then sum to 12*A1 = CPRHO*Thickness*AT.
                    AT = 1 / 2 * System.Math.Abs(S1 * S4 - S3 * S2)                     'triangle area
                    A1 = CPRHO * Thickness * AT / 12
                    For j = 1 To 3
                        For k = 1 To 3
                            m(j, k) = A1
                            If j = k Then
                                m(j, k) = 2 * A1
                            End If
                        Next
                    Next
                Case ShapeType.QUAD4
                    S1 = X(1) - X(2)
                    S2 = Y(1) - Y(2)
                    S3 = X(2) - X(3)
                    S4 = Y(2) - Y(3)
                    ' The quadrilateral's area is taken as the sum of triangles 1-2-3 and 3-4-1.
                    ' The 16 entries total 4*2DD + 12*DD = 20*DD, which is where the division by
                    ' 20 comes from.
                    AT = 1 / 2 * System.Math.Abs(S1 * S4 - S3 * S2)         'triangle area
                    S1 = X(3) - X(4)
                    S2 = Y(3) - Y(4)
                    S3 = X(4) - X(1)
                    S4 = Y(4) - Y(1)
                    A1 = 1 / 2 * System.Math.Abs(S1 * S4 - S3 * S2)         'triangle area
                    A2 = AT + A1
                    DD = CPRHO * Thickness * A2 / 20
                    For j = 1 To 4
                        For k = 1 To 4
                            m(j, k) = DD
                            If j = k Then
                                m(j, k) = 2 * DD
                            End If
                        Next
                    Next
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Overwrites m with a lumped-pattern capacitance matrix for TET4, WEDGE6 or HEX8. The pattern
    ''' is 2*DD on the diagonal and DD elsewhere. In each case the divisor for DD equals the sum of
    ''' the pattern's weights, so all entries together total CPRHO times the computed volume.
    ''' </summary>
    Private Shared Sub Capacitance1dof3D(
ByVal ThisElement As ElementWrapper, ByRef CPRHO As Double, _
ByRef m As Double(,))
        Dim i, j As Integer
        ' AA is reused for every determinant. Each block rewrites columns 2..4 of rows 1..4 with
        ' one node's x, y and z, leaving column 1 as it is.
        Dim AA(,) As Double = New Double(4, 4) {}
        Dim AM As Double
        Dim A As Double
        Dim A1 As Double
        Dim VT As Double
        Dim DD As Double
        Dim A2 As Double
        Dim A3 As Double
        Dim A4 As Double
        Select Case ThisElement.Shape
            Case ShapeType.TET4
                AA(1, 2) = ThisElement.GetX(1)
                AA(1, 3) = ThisElement.GetY(1)
                AA(1, 4) = ThisElement.GetZ(1)
                AA(2, 2) = ThisElement.GetX(2)
                AA(2, 3) = ThisElement.GetY(2)
                AA(2, 4) = ThisElement.GetZ(2)
                AA(3, 2) = ThisElement.GetX(3)
                AA(3, 3) = ThisElement.GetY(3)
                AA(3, 4) = ThisElement.GetZ(3)
                AA(4, 2) = ThisElement.GetX(4)
                AA(4, 3) = ThisElement.GetY(4)
                AA(4, 4) = ThisElement.GetZ(4)
                AM = Determinant4x4(AA)
                A = 1 / 6 * Abs(AM)                          ' volume of tetrahedron
                VT = CPRHO * A
                ' For TET4 the 4x4 pattern weights add up to 4*2 + 12*1 = 20, which is why DD is
                ' VT/20.
                DD = VT / 20
                For i = 1 To 4
                    For j = 1 To 4
                        m(i, j) = DD
                        If i = j Then
                            m(i, j) = 2 * DD
                        End If
                    Next
                Next
            ' The wedge volume is summed from three four-node groups: nodes (1,2,3,4), (6,5,4,3)
            ' and (4,5,2,3). Each group contributes one sixth of the absolute value of its
            ' determinant.
            Case ShapeType.WEDGE6
                AA(1, 2) = ThisElement.GetX(1)
                AA(1, 3) = ThisElement.GetY(1)
                AA(1, 4) = ThisElement.GetZ(1)
                AA(2, 2) = ThisElement.GetX(2)
                AA(2, 3) = ThisElement.GetY(2)
                AA(2, 4) = ThisElement.GetZ(2)
                AA(3, 2) = ThisElement.GetX(3)
                AA(3, 3) = ThisElement.GetY(3)
                AA(3, 4) = ThisElement.GetZ(3)
                AA(4, 2) = ThisElement.GetX(4)
                AA(4, 3) = ThisElement.GetY(4)
                AA(4, 4) = ThisElement.GetZ(4)
                AM = Determinant4x4(AA)
                A2 = 1 / 6 * Abs(AM)
                AA(1, 2) = ThisElement.GetX(6)
                AA(1, 3) = ThisElement.GetY(6)
                AA(1, 4) = ThisElement.GetZ(6)
                AA(2, 2) = ThisElement.GetX(5)
                AA(2, 3) = ThisElement.GetY(5)
                AA(2, 4) = ThisElement.GetZ(5)
                AA(3, 2) = ThisElement.GetX(4)
                AA(3, 3) = ThisElement.GetY(4)
                AA(3, 4) = ThisElement.GetZ(4)
                AA(4, 2) = ThisElement.GetX(3)
                AA(4, 3) = ThisElement.GetY(3)
                AA(4, 4) = ThisElement.GetZ(3)
                AM = Determinant4x4(AA)
                A3 = 1 / 6 * Abs(AM)
                AA(1, 2) = ThisElement.GetX(4)
                AA(1, 3) = ThisElement.GetY(4)
                AA(1, 4) = ThisElement.GetZ(4)
                AA(2, 2) = ThisElement.GetX(5)
                AA(2, 3) = ThisElement.GetY(5)
                AA(2, 4) = ThisElement.GetZ(5)
                AA(3, 2) = ThisElement.GetX(2)
                AA(3, 3) = ThisElement.GetY(2)
                AA(3, 4) = ThisElement.GetZ(2)
                AA(4, 2) = ThisElement.GetX(3)
                AA(4, 3) = ThisElement.GetY(3)
                AA(4, 4) = ThisElement.GetZ(3)
                AM = Determinant4x4(AA)
                A4 = 1 / 6 * Abs(AM)
                A = A2 + A3 + A4
                VT = CPRHO * A
                ' For six nodes the weights total 6*2 + 30*1 = 42, so the sum of all entries
                ' equals VT.
                DD = VT / 42
                For i = 1 To 6
                    For j = 1 To 6
                        m(i, j) = DD
                        If i = j Then
                            m(i, j) = 2 * DD
                        End If
                    Next
                Next
            ' The hexahedron volume is summed from five four-node groups: (1,6,8,5), (1,3,4,8),
            ' (6,3,7,8), (1,6,3,8) and (1,2,3,6).
            Case ShapeType.HEX8
                AA(1, 2) = ThisElement.GetX(1)
                AA(1, 3) = ThisElement.GetY(1)
                AA(1, 4) = ThisElement.GetZ(1)
                AA(2, 2) = ThisElement.GetX(6)
                AA(2, 3) = ThisElement.GetY(6)
                AA(2, 4) = ThisElement.GetZ(6)
                AA(3, 2) = ThisElement.GetX(8)
                AA(3, 3) = ThisElement.GetY(8)
                AA(3, 4) = ThisElement.GetZ(8)
                AA(4, 2) = ThisElement.GetX(5)
                AA(4, 3) = ThisElement.GetY(5)
                AA(4, 4) = ThisElement.GetZ(5)
                AM = Determinant4x4(AA)
                A2 = 1 / 6 * Abs(AM)
                AA(1, 2) = ThisElement.GetX(1)
                AA(1, 3) = ThisElement.GetY(1)
                AA(1, 4) = ThisElement.GetZ(1)
                AA(2, 2) = ThisElement.GetX(3)
                AA(2, 3) = ThisElement.GetY(3)
                AA(2, 4) = ThisElement.GetZ(3)
                AA(3, 2) = ThisElement.GetX(4)
                AA(3, 3) = ThisElement.GetY(4)
                AA(3, 4) = ThisElement.GetZ(4)
                AA(4, 2) = ThisElement.GetX(8)
                AA(4, 3) = ThisElement.GetY(8)
                AA(4, 4) = ThisElement.GetZ(8)
                AM = Determinant4x4(AA)
                A3 = 1 / 6 * Abs(AM)
                AA(1, 2) = ThisElement.GetX(6)
                AA(1, 3) = ThisElement.GetY(6)
                AA(1, 4) = ThisElement.GetZ(6)
                AA(2, 2) = ThisElement.GetX(3)
                AA(2, 3) = ThisElement.GetY(3)
                AA(2, 4) = ThisElement.GetZ(3)
                AA(3, 2) = ThisElement.GetX(7)
                AA(3, 3) = ThisElement.GetY(7)
                AA(3, 4) = ThisElement.GetZ(7)
                AA(4, 2) = ThisElement.GetX(8)
                AA(4, 3) = ThisElement.GetY(8)
                AA(4, 4) = ThisElement.GetZ(8)
                AM = Determinant4x4(AA)
                A4 = 1 / 6 * Abs(AM)
                AA(1, 2) = ThisElement.GetX(1)
                AA(1, 3) = ThisElement.GetY(1)
                AA(1, 4) = ThisElement.GetZ(1)
                AA(2, 2) = ThisElement.GetX(6)
                AA(2, 3) = ThisElement.GetY(6)
                AA(2, 4) = ThisElement.GetZ(6)
                AA(3, 2) = ThisElement.GetX(3)
                AA(3, 3) = ThisElement.GetY(3)
                AA(3, 4) = ThisElement.GetZ(3)
                AA(4, 2) = ThisElement.GetX(8)
                AA(4, 3) = ThisElement.GetY(8)
                AA(4, 4) = ThisElement.GetZ(8)
                AM = Determinant4x4(AA)
                A1 = 1 / 6 * Abs(AM)
                AA(1, 2) = ThisElement.GetX(1)
                AA(1, 3) = ThisElement.GetY(1)
                AA(1, 4) = ThisElement.GetZ(1)
                AA(2, 2) = ThisElement.GetX(2)
                AA(2, 3) = ThisElement.GetY(2)
                AA(2, 4) = ThisElement.GetZ(2)
                AA(3, 2) = ThisElement.GetX(3)
                AA(3, 3) = ThisElement.GetY(3)
                AA(3, 4) = ThisElement.GetZ(3)
                AA(4, 2) = ThisElement.GetX(6)
                AA(4, 3) = ThisElement.GetY(6)
                AA(4, 4) = ThisElement.GetZ(6)
                AM = Determinant4x4(AA)
                Dim A5 As Double = 1 / 6 * Abs(AM)
                A = A2 + A3 + A4 + _
                  A1 + A5
                VT = CPRHO * A
                ' For eight nodes the weights total 8*2 + 56*1 = 72, so the matrix again sums to
                ' CPRHO times the summed volume.
                DD = VT / 72
                For i = 1 To 8
                    For j = 1 To 8
                        m(i, j) = DD
                        If i = j Then
                            m(i, j) = 2 * DD
                        End If
                    Next
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Fills the four diagonal mass terms of a plane truss, two per node. A Spring material carries
    ''' no mass, so all four are zero.
    ''' </summary>
    Private Shared Sub MassMatrixPlaneTrussDiagonalLumped(
ByVal ThisElement As ElementWrapper, ByRef A As Double, _
ByRef RHO As Double, ByRef m As Double(), _
ByVal material As MaterialWrapper)

        If material.MechanicalType = MechanicalPropertiesType.Spring Then
            Dim i As Integer
            For i = 1 To 4
                m(i) = 0.0#
            Next
        Else
            Dim L As Double = ThisElement.Length2D()
            ' Each diagonal entry gets half of the total mass RHO*A*L, for both translational
            ' directions at each end. Example: RHO=2, A=3, L=1 gives 3 in each slot.
            m(1) = RHO * A * L / 2
            m(2) = RHO * A * L / 2
            m(3) = RHO * A * L / 2
            m(4) = RHO * A * L / 2
        End If
    End Sub

    ''' <summary>
    ''' Produces a lumped diagonal membrane mass by spreading Area2D*TH*RHO evenly over the nodes.
    ''' Each node receives that share in both of its two slots, so 2*EType entries are written.
    ''' </summary>
    Private Shared Sub MassMatrixMembraneDiagonalLumped(
ByVal thisElement As ElementWrapper, ByRef ITYPE As Integer, _
ByRef THIC As Double, ByRef m As Double(), ByRef RHO As Double)

        Dim S(9) As Double
        Dim DD As Double
        Dim TH As Double
        Dim ig, i, k As Integer

        For ig = 1 To thisElement.NumberOfGaussianPoints()
            ' A positive ITYPE uses THIC directly. Otherwise TH is interpolated from the nodal
            ' x-coordinates at the Gauss point, using the shape functions after any inversion
            ' reordering.
            If ITYPE > 0 Then
                TH = THIC
            Else
                thisElement.ShapeFunctions(thisElement.GP_R(ig), _
                  thisElement.GP_S(ig), 0.0#, S)
                If thisElement.Inverted(Nothing, Nothing) Then
                    thisElement.InvertNodeValues(S)
                End If
                TH = 0.0#
                For i = 1 To thisElement.EType
                    TH += S(i) * thisElement.GetX(i)
                Next i
            End If
        Next ig

        ' Example: EType=4, area 2, TH 0.1, RHO 1000 gives DD = 2*0.1*1000/4 = 50 in each of the 8
        ' entries.
        DD = thisElement.Area2D() * TH * RHO / thisElement.EType

        For k = 1 To 2 * thisElement.EType
            m(k) = DD
        Next k
    End Sub

    ''' <summary>
    ''' This is the 3D counterpart of the plane-truss lumped mass, with three translational slots
    ''' per node, six in all. Spring materials again get zero mass.
    ''' </summary>
    Private Shared Sub MassMatrixSpaceTrussDiagonalLumped(
ByVal ThisElement As ElementWrapper, ByRef A As Double, _
ByRef RHO As Double, ByRef m As Double(), _
ByVal material As MaterialWrapper)

        If material.MechanicalType = MechanicalPropertiesType.Spring Then
            Dim i As Integer
            For i = 1 To 6
                m(i) = 0.0#
            Next
        Else
            Dim L As Double = ThisElement.Length3D()
            m(1) = RHO * A * L / 2
            m(2) = RHO * A * L / 2
            m(3) = RHO * A * L / 2
            m(4) = RHO * A * L / 2
            m(5) = RHO * A * L / 2
            m(6) = RHO * A * L / 2
        End If
    End Sub

    ''' <summary>
    ''' Returns the 4x4 global stiffness of a two-node plane truss, with x and y at each node. It is
    ''' built as ka times the products of the direction cosines cs and sn.
    ''' </summary>
    Private Shared Function Stiffness2dTruss(
ByVal material As MaterialWrapper, _
ByVal ThisElement As ElementWrapper) As ElementMatrix

        Dim L, cs As Double
        Dim dx As Double = ThisElement.GetX(2) - ThisElement.GetX(1)
        Dim dy As Double = ThisElement.GetY(2) - ThisElement.GetY(1)
        L = Sqrt(dx ^ 2 + dy ^ 2)
        Dim sn As Double
        Dim s As ElementMatrix
        Dim ka As Double

        ' For a Spring material the spring constant is the axial stiffness itself. Otherwise it is
        ' FirstMechanical times the section area divided by the member length.
        If material.MechanicalType = MechanicalPropertiesType.Spring Then
            ka = material(MaterialProp.SpringConstant)
        Else
            ka = material(MaterialProp.FirstMechanical) * material.CalcArea1() / L
        End If

        s = New ElementMatrix(2, 2, ThisElement.Links, True)
        cs = dx / L
        sn = dy / L
        ' Only entries with column >= row are written here. Example: a horizontal member (dy=0)
        ' gives cs=1 and sn=0, so only s(1,1)=s(3,3)=ka and s(1,3)=-ka are nonzero.
        s(1, 1) = cs * cs * ka
        s(1, 2) = cs * sn * ka
        s(1, 3) = -cs ^ 2 * ka
        s(1, 4) = -cs * sn * ka
        s(2, 2) = sn ^ 2 * ka
        s(2, 3) = -cs * sn * ka
        s(2, 4) = -sn ^ 2 * ka
        s(3, 3) = cs * cs * ka
        s(3, 4) = cs * sn * ka
        s(4, 4) = sn ^ 2 * ka

        Stiffness2dTruss = s
    End Function

    ''' <summary>
    ''' Fills m with the 4x4 consistent mass of a plane truss. Like directions at the two ends are
    ''' coupled with weights 2 and 1, and everything is scaled by RHO*A*L/6.
    ''' </summary>
    Private Shared Sub MassMatrix2dTruss(ByRef RHO As Double, _
ByRef X As Double(), ByRef Y As Double(), ByRef A As Double, _
ByRef m As Double(,))

        Dim i, j As Integer
        Dim L As Double = Sqrt((X(2) - X(1)) ^ 2 + (Y(2) - Y(1)) ^ 2)

        ' The pattern couples x with x and y with y only. Each row sums to 3, so after scaling
        ' each row carries RHO*A*L/2, and each direction carries the full mass RHO*A*L.
        m(1, 1) = 2
        m(1, 2) = 0
        m(1, 3) = 1
        m(1, 4) = 0
        m(2, 1) = 0
        m(2, 2) = 2
        m(2, 3) = 0
        m(2, 4) = 1
        m(3, 1) = 1
        m(3, 2) = 0
        m(3, 3) = 2
        m(3, 4) = 0
        m(4, 1) = 0
        m(4, 2) = 1
        m(4, 3) = 0
        m(4, 4) = 2

        For i = 1 To 4
            For j = 1 To 4
                m(i, j) = m(i, j) * RHO * A * L / 6
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Returns the 6x6 global stiffness of a two-node space truss. Each entry is EA/L times the
    ''' product of two direction cosines, written as EA*da*db/L^3.
    ''' </summary>
    Private Shared Function Stiffness3dTruss(
ByVal material As MaterialWrapper, _
ByVal ThisElement As ElementWrapper) As ElementMatrix

        Dim EA, L As Double
        Dim dx As Double = ThisElement.GetX(2) - ThisElement.GetX(1)
        Dim dy As Double = ThisElement.GetY(2) - ThisElement.GetY(1)
        Dim dz As Double = ThisElement.GetZ(2) - ThisElement.GetZ(1)
        L = Sqrt(dx ^ 2 + dy ^ 2 + dz ^ 2)

        If material.MechanicalType = MechanicalPropertiesType.Spring Then
            ' Multiplying the spring constant by L makes EA/L equal the spring constant, so the
            ' same formula below serves both material kinds.
            EA = material(MaterialProp.SpringConstant) * L
        Else
            EA = material(MaterialProp.FirstMechanical) * material.CalcArea1()
        End If

        Dim s As ElementMatrix
        ' Example: for a member along x (dy=dz=0, dx=L), cx*dx = EA/L and every term involving dy
        ' or dz vanishes. The entry s(2,4) uses cx*dy, which equals cy*dx.
        Dim cx As Double = EA * dx / L ^ 3
        Dim cy As Double = EA * dy / L ^ 3
        Dim cz As Double = EA * dz / L ^ 3

        s = New ElementMatrix(2, 3, ThisElement.Links, True)
        s(1, 1) = cx * dx
        s(1, 2) = cx * dy
        s(1, 3) = cx * dz
        s(1, 4) = -cx * dx
        s(1, 5) = -cx * dy
        s(1, 6) = -cx * dz
        s(2, 2) = cy * dy
        s(2, 3) = cy * dz
        s(2, 4) = -cx * dy
        s(2, 5) = -cy * dy
        s(2, 6) = -cy * dz
        s(3, 3) = cz * dz
        s(3, 4) = -cx * dz
        s(3, 5) = -cy * dz
        s(3, 6) = -cz * dz
        s(4, 4) = cx * dx
        s(4, 5) = cx * dy
        s(4, 6) = cx * dz
        s(5, 5) = cy * dy
        s(5, 6) = cy * dz
        s(6, 6) = cz * dz

        Stiffness3dTruss = s
    End Function

    ''' <summary>
    ''' Fills m with either a 3D truss stress stiffness or its consistent mass, depending on the
    ''' analysis type. In both cases m is zeroed first, and rows and columns 1..6 are used.
    ''' </summary>
    Private Shared Sub MassOrStressStiffness3dTruss(
ByVal analysisType As ModelDataBase.AnalysisTypeType, _
ByRef m As Double(,), ByVal ElemID As Integer, _
ByVal material As MaterialWrapper, ByVal thisElement As ElementWrapper)

        Dim i, j As Integer

        For i = 1 To 6
            For j = 1 To 6
                m(i, j) = 0.0#
            Next j
        Next i

        ' For MaxCode analyses the stress stiffness is computed and then every entry is negated
        ' before it is returned.
        If analysisType = ModelDataBase.AnalysisTypeType.MaxCode Then
            StressStiffnessTruss3D(m, ElemID, thisElement)
            For i = 1 To 6
                For j = 1 To 6
                    m(i, j) = -m(i, j)
                Next j
            Next i
        Else
            ' This is a consistent mass pattern coupling like directions of the two nodes with
            ' weights 2 and 1. Scaling by totalMass/6 gives each direction half of
            ' Density*Area*Length per row.
            m(1, 1) = 2
            m(1, 4) = 1
            m(2, 2) = 2
            m(2, 5) = 1
            m(3, 3) = 2
            m(3, 6) = 1
            m(4, 1) = 1
            m(4, 4) = 2
            m(5, 2) = 1
            m(5, 5) = 2
            m(6, 3) = 1
            m(6, 6) = 2
            Dim totalMass As Double = material(MaterialProp.Density) * material.CalcArea1() * thisElement.Length3D()
            For i = 1 To 6
                For j = 1 To 6
                    m(i, j) = m(i, j) * totalMass / 6
                Next j
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Builds a 6x6 truss stress stiffness in local axes from the element's values returned by
    ''' Project. It then rotates the matrix to global axes as T-transpose times K times T,
    ''' overwriting stiffness.
    ''' </summary>
    Public Shared Sub StressStiffnessTruss3D(ByRef stiffness As Double(,), _
ByVal ElemID As Integer, ByVal thisElement As ElementWrapper)

        Dim i, j, n As Integer
        Dim f As Double
        Dim L As Double = thisElement.Length3D()

        For i = 1 To 6
            For j = 1 To 6
                stiffness(i, j) = 0.0#
            Next j
        Next i

        ' f is the sum of Project(ElemID,1,1) and Project(ElemID,2,2) divided by 2L, i.e. their
        ' average over the length. It is placed only on the two local transverse directions (2, 3,
        ' 5, 6), with a +f/-f pattern between the two nodes.
        f = (Project(ElemID, 1, 1) + Project(ElemID, 2, 2)) / (2 * L)
        stiffness(2, 2) = f
        stiffness(2, 5) = -f
        stiffness(3, 3) = f
        stiffness(3, 6) = -f
        stiffness(5, 2) = -f
        stiffness(5, 5) = f
        stiffness(6, 3) = -f
        stiffness(6, 6) = f

        Dim T(,) As Double
        Dim tmp(6, 6) As Double
        T = New Double(6, 6) {}

        ' T is freshly allocated, so all entries start at zero. The loop below copies T(1..3,1..3)
        ' into the block at rows and columns 4..6, which makes T block-diagonal with the same
        ' rotation at both nodes.
        OrientationTransformMatrixLine2(thisElement, T, True)

        For i = 1 To 3
            T(i + 3, 4) = T(i, 1)
            T(i + 3, 5) = T(i, 2)
            T(i + 3, 6) = T(i, 3)
        Next i

        ' tmp(i,j) sums T(n,i)*stiffness(n,j), so tmp holds T-transpose times the local matrix.
        For i = 1 To 6
            For j = 1 To 6
                tmp(i, j) = 0.0#
                For n = 1 To 6
                    tmp(i, j) = tmp(i, j) + T(n, i) * stiffness(n, j)
                Next n
            Next j
        Next i

        ' This multiplies tmp by T to complete the rotation. stiffness is reset to zero per entry
        ' before accumulating, because it now receives the global result.
        For i = 1 To 6
            For j = 1 To 6
                stiffness(i, j) = 0.0#
                For n = 1 To 6
                    stiffness(i, j) = stiffness(i, j) + tmp(i, n) * T(n, j)
                Next n
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Returns the 6x6 global stiffness of a two-node plane frame member with x, y and rotation at
    ''' each node. The axial and bending stiffnesses are rotated by the direction cosines cs and sn,
    ''' and only entries with column &gt;= row are written.
    ''' </summary>
    Public Shared Function Stiffness2dBeam(
ByVal material As MaterialWrapper, _
ByVal ThisElement As ElementWrapper) As ElementMatrix

        Dim k12, area, k6, cs, ka, k2 As Double
        Dim Izz As Double

        ' Chooses which principal second moment serves as the bending inertia, based on section
        ' type, and for I-sections also on orientation. Any other section type leaves Izz at zero,
        ' which drops the bending terms.
        Select Case material.GeometricType
            Case GeometricPropertiesType.CSection
                Izz = material.CalcPrincIyy()
            Case GeometricPropertiesType.TSection
                Izz = material.CalcPrincIzz()
            Case GeometricPropertiesType.ISection
                If ThisElement.Orientation.Way = OrientationType.OtherOrientation Then
                    Izz = material.CalcPrincIyy()
                Else
                    Izz = material.CalcPrincIzz()
                End If
            Case GeometricPropertiesType.RectangularBar, _
              GeometricPropertiesType.RectangularTube, _
              GeometricPropertiesType.CircularBar, _
              GeometricPropertiesType.UniformCircularTube, _
              GeometricPropertiesType.UniformGeneralSection
                Izz = material.CalcPrincIzz()
        End Select

        area = material.CalcArea1()
        Dim L, dx, dy As Double
        Dim s As ElementMatrix
        Dim sn As Double
        Dim Emod As Double = material(MaterialProp.FirstMechanical)

        s = New ElementMatrix(2, 3, ThisElement.Links, True)
        dx = ThisElement.GetX(2) - ThisElement.GetX(1)
        dy = ThisElement.GetY(2) - ThisElement.GetY(1)
        L = Sqrt(dx ^ 2 + dy ^ 2)
        cs = dx / L
        sn = dy / L
        ' ka is the axial stiffness EA/L. k12, k6 and k2 are the bending terms 12EI/L^3, 6EI/L^2
        ' and 2EI/L.
        ka = 1 * area * Emod / L
        k12 = 12 * Emod * Izz / L ^ 3
        k6 = 6 * Emod * Izz / L ^ 2
        k2 = 2 * Emod * Izz / L

        ' Example: a horizontal member (cs=1, sn=0) gives s(1,1)=ka, s(2,2)=k12, s(2,3)=k6 and
        ' s(1,2)=0. The axial and bending parts then separate cleanly.
        s(1, 1) = cs ^ 2 * ka + sn ^ 2 * k12
        s(1, 2) = sn * cs * ka - sn * cs * k12
        s(1, 3) = -sn * k6
        s(1, 4) = -cs ^ 2 * ka - sn ^ 2 * k12
        s(1, 5) = -sn * cs * ka + sn * cs * k12
        s(1, 6) = -sn * k6
        s(2, 2) = sn ^ 2 * ka + cs ^ 2 * k12
        s(2, 3) = cs * k6
        s(2, 4) = -sn * cs * ka + sn * cs * k12
        s(2, 5) = -sn ^ 2 * ka - cs ^ 2 * k12
        s(2, 6) = cs * k6
        ' The rotational diagonal is 2*k2, i.e. 4EI/L, and the coupling between the two end
        ' rotations is k2, i.e. 2EI/L.
        s(3, 3) = 2 * k2
        s(3, 4) = sn * k6
        s(3, 5) = -cs * k6
        s(3, 6) = k2
        s(4, 4) = cs ^ 2 * ka + sn ^ 2 * k12
        s(4, 5) = sn * cs * ka - sn * cs * k12
        s(4, 6) = sn * k6
        s(5, 5) = sn ^ 2 * ka + cs ^ 2 * k12
        s(5, 6) = -cs * k6
        s(6, 6) = 2 * k2

        Stiffness2dBeam = s
    End Function

End Class
