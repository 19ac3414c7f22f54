' Builds element stiffness and mass matrices for solid and shell elements, and the rotation
' matrices that relate element axes to global axes. Solid stiffness goes to GenericMatrix with 3
' DOF per node. Shell routines first get a 3x3 orientation matrix from
' OrientationTransformMatrixShell and pass it to SH_TRANSFM with the nodal coordinates. They then
' assemble membrane, bending and shear parts into an array with 6 DOF per node. Stiffness is
' rotated back with SH_UntransformK. Line elements get their own orientation matrix, and
' IsParallelToZ picks the reference direction for vertical members.
Imports System.Math

Partial Class ElementMatrices

    ''' <summary>
    ''' Copies the 1-based elasticity array into a LittleMatrix and has GenericMatrix build the
    ''' stiffness. The result is copied into an ElementMatrix with 3 DOF per node; row and column 0
    ''' of Elasticity are never read.
    ''' </summary>
    Private Shared Function StiffnessSolid(ByVal ThisElement As ElementWrapper, ByVal Elasticity As Double(,)) As ElementMatrix

        Dim ElasticityLM As New LittleMatrix(UBound(Elasticity, 1), UBound(Elasticity, 2))
        For i1 As Integer = 1 To UBound(Elasticity, 1)
            For j1 As Integer = 1 To UBound(Elasticity, 2)
                ElasticityLM(i1, j1) = Elasticity(i1, j1)
            Next
        Next

        'compute stiffness matrix
        Dim Kstiff As LittleMatrix = GenericMatrix(ThisElement, ElasticityLM, 3, 6, False, 0.0, 3, ThisElement.GetAllX(), ThisElement.GetAllY(), ThisElement.GetAllZ())

        Dim thiselementmatrix As New ElementMatrix(ThisElement.EType, 3, ThisElement.Links, False)
        Dim i As Integer
        Dim j As Integer

        ' Only the leading 3·EType square is copied (24 rows for an 8-node solid), so Kstiff must
        ' be at least that large.
        For i = 1 To 3 * ThisElement.EType
            For j = 1 To 3 * ThisElement.EType
                thiselementmatrix(i, j) = Kstiff(i, j)
            Next
        Next
        StiffnessSolid = thiselementmatrix
    End Function

#Region "Shell Mass matrices"

    ''' <summary>
    ''' Fills the top-left 2·EType square of m with a consistent in-plane mass: two DOF per node, no
    ''' coupling between the two directions. Each direction's entries sum to RHO·T·area. EType
    ''' values other than 3, 4, 6 and 8 leave m untouched.
    ''' </summary>
    Private Shared Sub MassConsistentPlane(ByRef m(,) As Double, ByRef X() As Double, ByRef Y() As Double, ByRef EType As Integer, ByRef T As Double, ByRef RHO As Double)

        Dim AREA1 As Double, AREA2 As Double, AREA As Double
        Dim I As Integer, J As Integer, DA1 As Double
        Dim Y1 As Double, Y2 As Double
        Dim X1 As Double, X2 As Double

        ' The integer pattern is built once and then scaled by a single factor, so only the area
        ' and the divisor differ between element types.
        Dim IGPM(32, 32) As Integer

        For I = 1 To 32
            For J = I To 32
                IGPM(J, I) = 0
            Next
        Next

        ' DOFs whose indices differ by an even number point in the same direction: diagonal 2,
        ' same-direction partners 1, cross-direction entries 0. Offsets past 2·EType land outside
        ' the block and are never read.
        For I = 1 To 2 * EType
            IGPM(I, I) = 2
            IGPM(I, I + 2) = 1
            IGPM(I, I + 4) = 1
            IGPM(I, I + 6) = 1
            IGPM(I, I + 8) = 1
            IGPM(I, I + 10) = 1
            IGPM(I, I + 12) = 1
            IGPM(I, I + 14) = 1
            IGPM(I, I + 16) = 1
        Next
        ' Mirrors the upper pattern into the lower triangle, but only inside the 2·EType block
        ' that the scaling loops use.
        For I = 1 To (2 * EType)
            For J = I To (2 * EType)
                IGPM(J, I) = IGPM(I, J)
            Next
        Next

        ' Unit right triangle (0,0),(1,0),(0,1): X1=-1, Y1=0, X2=1, Y2=-1, so AREA1=0.5. With
        ' RHO=T=1, DA1=0.5/12, m(1,1)=1/12 and m(1,3)=1/24.
        If (EType = 3) Then

            X1 = X(1) - X(2)
            Y1 = Y(1) - Y(2)
            X2 = X(2) - X(3)
            Y2 = Y(2) - Y(3)
            AREA1 = 0.5 * Abs(X1 * Y2 - X2 * Y1)
            DA1 = RHO * T * AREA1 / 12.0
            For I = 1 To 6
                For J = 1 To 6
                    m(I, J) = IGPM(I, J) * DA1
                Next J
            Next I

        ElseIf (EType = 4) Then
            ' A quad's area is the sum of triangles 1-2-3 and 3-4-1, which holds for convex quads
            ' numbered around the boundary.
            X1 = X(1) - X(2)
            Y1 = Y(1) - Y(2)
            X2 = X(2) - X(3)
            Y2 = Y(2) - Y(3)
            AREA1 = 0.5 * Abs(X1 * Y2 - X2 * Y1)

            X1 = X(3) - X(4)
            Y1 = Y(3) - Y(4)
            X2 = X(4) - X(1)
            Y2 = Y(4) - Y(1)
            AREA2 = 0.5 * Abs(X1 * Y2 - X2 * Y1)

            AREA = AREA1 + AREA2
            ' Each quad row sums to 2+1+1+1=5 and there are 4 rows per direction, so dividing by
            ' 20 makes the total equal RHO·T·area; 42 and 72 follow the same rule for 6 and 8
            ' nodes.
            DA1 = RHO * T * AREA / 20.0
            For I = 1 To 8
                For J = 1 To 8
                    m(I, J) = IGPM(I, J) * DA1
                Next J
            Next I

        ElseIf (EType = 6) Then
            ' Corner nodes of the 6- and 8-node elements sit at odd indices, so only nodes 1, 3, 5
            ' (and 7) enter the area.
            X1 = X(1) - X(3)
            Y1 = Y(1) - Y(3)
            X2 = X(3) - X(5)
            Y2 = Y(3) - Y(5)
            AREA1 = 0.5 * Abs(X1 * Y2 - X2 * Y1)
            DA1 = RHO * T * AREA1 / 42.0
            For I = 1 To 12
                For J = 1 To 12
                    m(I, J) = IGPM(I, J) * DA1
                Next J
            Next I

        ElseIf (EType = 8) Then
            X1 = X(1) - X(3)
            Y1 = Y(1) - Y(3)
            X2 = X(3) - X(5)
            Y2 = Y(3) - Y(5)
            AREA1 = 0.5 * Abs(X1 * Y2 - X2 * Y1)

            X1 = X(5) - X(7)
            Y1 = Y(5) - Y(7)
            X2 = X(7) - X(1)
            Y2 = Y(7) - Y(1)
            AREA2 = 0.5 * Abs(X1 * Y2 - X2 * Y1)

            AREA = AREA1 + AREA2
            DA1 = RHO * T * AREA / 72.0
            For I = 1 To 16
                For J = 1 To 16
                    m(I, J) = IGPM(I, J) * DA1
                Next J
            Next I

        End If

    End Sub

    ''' <summary>
    ''' Rotates the element into its shell frame, builds the in-plane mass there, and spreads it
    ''' into m with 6 DOF per node. The three rotational DOFs of each node stay zero. The array m is
    ''' filled through its reference, so the caller sees the result.
    ''' </summary>
    Private Shared Sub MassConsistentShell(ByVal ThisElement As ElementWrapper, ByVal Density As Double, ByVal Thickness As Double, ByVal XL() As Double, ByVal YL() As Double, ByVal ZL() As Double, ByVal m(,) As Double, ByVal analysisType As ModelDataBase.AnalysisTypeType, ByVal material As MaterialWrapper)
        Dim SH_T(3, 3) As Double
        Call OrientationTransformMatrixShell(ThisElement, SH_T)
        Call SH_TRANSFM(ThisElement, XL, YL, ZL, SH_T)
        Dim mb(16, 16) As Double

        ' The area is taken from XL and YL only, so it relies on SH_TRANSFM having placed the
        ' nodes in the shell plane.
        Call MassConsistentPlane(mb, XL, YL, ThisElement.EType, Thickness, Density)

        ' Clearing is required because only three translational diagonals per node pair are
        ' written below.
        Array.Clear(m, 0, m.Length)
        For I1 As Integer = 1 To ThisElement.EType
            For J1 As Integer = 1 To ThisElement.EType
                m((I1 - 1) * 6 + 1, (J1 - 1) * 6 + 1) = mb((I1 - 1) * 2 + 1, (J1 - 1) * 2 + 1)
                m((I1 - 1) * 6 + 2, (J1 - 1) * 6 + 2) = mb((I1 - 1) * 2 + 2, (J1 - 1) * 2 + 2)
                ' The out-of-plane DOF reuses the mb y-y entry; same-direction entries in mb are
                ' identical for x and y, so w gets the same translational mass.
                m((I1 - 1) * 6 + 3, (J1 - 1) * 6 + 3) = mb((I1 - 1) * 2 + 2, (J1 - 1) * 2 + 2)
            Next
        Next
    End Sub

#End Region

#Region "Orientation of elements"
    ''' <summary>
    ''' Rows of B are the local axes in global components: row 1 is the unit member axis, rows 2 and
    ''' 3 complete a right-handed set. The two nodes must differ, because Width divides the
    ''' differences.
    ''' </summary>
    Public Shared Sub OrientationTransformMatrixLine2(ByVal ThisElement As ElementWrapper, ByRef B(,) As Double, ByVal is3d As Boolean)
        Dim Theta As Double, Width As Double, CT As Double, ST As Double, CPSI As Double
        Dim DUM(3) As Double
        ' Orientation.Angle is read in degrees and is used only in the VectorV branch.
        Theta = ThisElement.Orientation.Angle * PI / 180.0
        Width = Sqrt((ThisElement.GetX(2) - ThisElement.GetX(1)) ^ 2 + (ThisElement.GetY(2) - ThisElement.GetY(1)) ^ 2 + (ThisElement.GetZ(2) - ThisElement.GetZ(1)) ^ 2)
        CT = (ThisElement.GetX(2) - ThisElement.GetX(1)) / Width
        ST = (ThisElement.GetY(2) - ThisElement.GetY(1)) / Width
        CPSI = (ThisElement.GetZ(2) - ThisElement.GetZ(1)) / Width

        ' VectorV branch: the reference vector is made perpendicular to the member axis, then
        ' turned about that axis by Theta.
        If (is3d And ThisElement.Orientation.Way = OrientationType.VectorV) Then

            B(1, 1) = CT : B(1, 2) = ST : B(1, 3) = CPSI

            ' DUM = axis × V, and the next step takes DUM × axis, which leaves the component of V
            ' normal to the axis.
            DUM(1) = B(1, 2) * ThisElement.Orientation.VectorZ - B(1, 3) * ThisElement.Orientation.VectorY
            DUM(2) = B(1, 3) * ThisElement.Orientation.VectorX - B(1, 1) * ThisElement.Orientation.VectorZ
            DUM(3) = B(1, 1) * ThisElement.Orientation.VectorY - B(1, 2) * ThisElement.Orientation.VectorX

            B(2, 1) = DUM(2) * B(1, 3) - DUM(3) * B(1, 2)
            B(2, 2) = DUM(3) * B(1, 1) - DUM(1) * B(1, 3)
            B(2, 3) = DUM(1) * B(1, 2) - DUM(2) * B(1, 1)

            ' V must not be parallel to the member axis, or A is zero.
            Dim A As Double = Sqrt(B(2, 1) ^ 2 + B(2, 2) ^ 2 + B(2, 3) ^ 2)
            Dim AV1 As Double = B(2, 1) / A, AV2 As Double = B(2, 2) / A, AV3 As Double = B(2, 3) / A

            ' Rodrigues rotation of AV about the unit axis by Theta; alfa holds axis·AV·(1−cos
            ' Theta), which is near zero because AV is already normal to the axis.
            Dim alfa As Double = (B(1, 1) * AV1 + B(1, 2) * AV2 + B(1, 3) * AV3) * (1.0 - Cos(Theta))
            B(2, 1) = B(1, 1) * alfa + AV1 * Cos(Theta) + (-B(1, 3) * AV2 + B(1, 2) * AV3) * Sin(Theta)
            B(2, 2) = B(1, 2) * alfa + AV2 * Cos(Theta) + (B(1, 3) * AV1 - B(1, 1) * AV3) * Sin(Theta)
            B(2, 3) = B(1, 3) * alfa + AV3 * Cos(Theta) + (-B(1, 2) * AV1 + B(1, 1) * AV2) * Sin(Theta)

            ' Row 3 = row 1 × row 2 gives the third axis.
            B(3, 1) = B(1, 2) * B(2, 3) - B(1, 3) * B(2, 2)
            B(3, 2) = B(1, 3) * B(2, 1) - B(1, 1) * B(2, 3)
            B(3, 3) = B(1, 1) * B(2, 2) - B(1, 2) * B(2, 1)

        ElseIf Not is3d Then
            'Only case 2D
            Width = Sqrt((ThisElement.GetX(2) - ThisElement.GetX(1)) ^ 2 + (ThisElement.GetY(2) - ThisElement.GetY(1)) ^ 2)
            CT = (ThisElement.GetX(2) - ThisElement.GetX(1)) / Width
            ST = (ThisElement.GetY(2) - ThisElement.GetY(1)) / Width
            B(1, 1) = CT : B(1, 2) = ST : B(1, 3) = 0.0

            B(2, 1) = -ST : B(2, 2) = CT : B(2, 3) = 0.0

            B(3, 1) = 0.0 : B(3, 2) = 0.0 : B(3, 3) = 1.0

        Else

            ' 3D without VectorV: row 2 is horizontal and normal to the member. Member
            ' (0,0,0)→(3,4,0) gives rows (0.6,0.8,0), (−0.8,0.6,0), (0,0,1).
            B(1, 1) = CT : B(1, 2) = ST : B(1, 3) = CPSI

            ' For a vertical member CT and ST are near zero, so global Y is used as row 2 to avoid
            ' dividing by nearly zero.
            If IsParallelToZ(ThisElement) Then
                B(2, 1) = 0.0
                B(2, 2) = 1.0
                B(2, 3) = 0.0
            Else
                B(2, 1) = -B(1, 2) / Sqrt(CT ^ 2 + ST ^ 2)
                B(2, 2) = B(1, 1) / Sqrt(CT ^ 2 + ST ^ 2)
                B(2, 3) = 0.0
            End If

            ' Shortened cross product row 1 × row 2, valid because B(2,3) is zero in both
            ' sub-branches.
            B(3, 1) = -B(1, 3) * B(2, 2)
            B(3, 2) = B(1, 3) * B(2, 1)
            B(3, 3) = B(1, 1) * B(2, 2) - B(1, 2) * B(2, 1)

        End If

    End Sub

    Public Shared Function IsParallelToZ(ByVal ThisElement As ElementWrapper) As Boolean
        Dim DX As Double = ThisElement.GetX(2) - ThisElement.GetX(1)
        Dim DY As Double = ThisElement.GetY(2) - ThisElement.GetY(1)
        Dim DZ As Double = ThisElement.GetZ(2) - ThisElement.GetZ(1)
        ' True when horizontal length is under 1e-4 of the vertical span, in either direction.
        ' DX=0.0001, DZ=10 gives 1e-5, so true. DZ=0 gives false, including when all three
        ' differences are zero.
        Return Abs(Sqrt(DX ^ 2 + DY ^ 2) / DZ) < 0.0001
    End Function

    ''' <summary>
    ''' Unlike OrientationTransformMatrixLine2, the local axes go into the columns of B: column 1
    ''' local x, column 2 local y, column 3 the unit shell normal.
    ''' </summary>
    Public Shared Sub OrientationTransformMatrixShell(ByVal ThisElement As ElementWrapper, ByRef B(,) As Double)

        Dim DUM(3) As Double, VN(3) As Double, VA(3) As Double, VC(3) As Double, VT(3) As Double
        Dim SHXYZ(3, 9) As Double, SSA(3) As Double, SSB(3) As Double, SSC(3) As Double, SSVN(3) As Double, SSP3(3) As Double

        Dim AA As Double, BB As Double, CC As Double, TMAG As Double
        Dim I As Integer

        ' SHXYZ has room for 9 nodes, the largest element handled.
        For I = 1 To ThisElement.EType
            SHXYZ(1, I) = ThisElement.GetX(I)
            SHXYZ(2, I) = ThisElement.GetY(I)
            SHXYZ(3, I) = ThisElement.GetZ(I)
        Next I

        ' For quads, SSA/SSB/SSC/SSVN are the midpoints of edges 1-2, 2-3, 3-4 and 4-1.
        ' Higher-order elements use the corner nodes 1, 3, 5, 7.
        If (ThisElement.Shape = ShapeType.QUAD4) Then
            For I = 1 To 3
                SSA(I) = 0.5 * (SHXYZ(I, 1) + SHXYZ(I, 2))
                SSB(I) = 0.5 * (SHXYZ(I, 2) + SHXYZ(I, 3))
                SSC(I) = 0.5 * (SHXYZ(I, 3) + SHXYZ(I, 4))
                SSVN(I) = 0.5 * (SHXYZ(I, 4) + SHXYZ(I, 1))
            Next
        ElseIf (ThisElement.Shape = ShapeType.QUAD8 Or ThisElement.Shape = ShapeType.QUAD9) Then
            For I = 1 To 3
                SSA(I) = 0.5 * (SHXYZ(I, 1) + SHXYZ(I, 3))
                SSB(I) = 0.5 * (SHXYZ(I, 3) + SHXYZ(I, 5))
                SSC(I) = 0.5 * (SHXYZ(I, 5) + SHXYZ(I, 7))
                SSVN(I) = 0.5 * (SHXYZ(I, 7) + SHXYZ(I, 1))
            Next
        ElseIf (ThisElement.Shape = ShapeType.TRI3) Then
            ' For TRI3 the points are the nodes themselves, so VA becomes edge 1→2 and VC edge
            ' 1→3.
            For I = 1 To 3
                SSA(I) = SHXYZ(I, 1)
                SSB(I) = SHXYZ(I, 2)
                SSC(I) = SHXYZ(I, 3)
                SSVN(I) = SHXYZ(I, 1)
            Next
        ElseIf (ThisElement.Shape = ShapeType.TRI6) Then
            For I = 1 To 3
                ' For TRI6, SSVN equals SSA, so VA and VC both start at the midpoint of corner
                ' edge 1-3.
                SSA(I) = 0.5 * (SHXYZ(I, 1) + SHXYZ(I, 3))
                SSB(I) = 0.5 * (SHXYZ(I, 3) + SHXYZ(I, 5))
                SSC(I) = 0.5 * (SHXYZ(I, 5) + SHXYZ(I, 1))
                SSVN(I) = 0.5 * (SHXYZ(I, 1) + SHXYZ(I, 3))
            Next
        End If
        For I = 1 To 3
            VA(I) = SSB(I) - SSVN(I)
            VC(I) = SSC(I) - SSA(I)
        Next
        AA = VectorMagnitude(VA)
        BB = VectorMagnitude(VC)
        ' The normal is VA × VC, so it follows the node numbering by the right-hand rule; a
        ' degenerate element gives CC=0.
        VN(1) = VA(2) * VC(3) - VA(3) * VC(2)
        VN(2) = VA(3) * VC(1) - VA(1) * VC(3)
        VN(3) = VA(1) * VC(2) - VA(2) * VC(1)
        CC = VectorMagnitude(VN)
        VN(1) = VN(1) / CC
        VN(2) = VN(2) / CC
        VN(3) = VN(3) / CC


        ' The default local x is the first edge (node 1→2, or 1→3 where node 2 is mid-side),
        ' projected onto the shell plane.
        If (ThisElement.Orientation.Way = OrientationType.DefaultWay) Then
            'default way
            If (ThisElement.Shape = ShapeType.QUAD4 Or ThisElement.Shape = ShapeType.TRI3) Then
                DUM(1) = ThisElement.GetX(2) - ThisElement.GetX(1) : DUM(2) = ThisElement.GetY(2) - ThisElement.GetY(1) : DUM(3) = ThisElement.GetZ(2) - ThisElement.GetZ(1)
            ElseIf (ThisElement.Shape = ShapeType.QUAD8 Or ThisElement.Shape = ShapeType.QUAD9 Or ThisElement.Shape = ShapeType.TRI6) Then
                DUM(1) = ThisElement.GetX(3) - ThisElement.GetX(1) : DUM(2) = ThisElement.GetY(3) - ThisElement.GetY(1) : DUM(3) = ThisElement.GetZ(3) - ThisElement.GetZ(1)
            End If
            Dim TempLM = New LittleMatrix(3, 3)
            ' TempLM is I − n·nᵀ, which removes the component along the unit normal from the
            ' vector it multiplies.
            TempLM(1, 1) = 1.0 - VN(1) ^ 2 : TempLM(1, 2) = -VN(1) * VN(2) : TempLM(1, 3) = -VN(1) * VN(3)
            TempLM(2, 1) = -VN(2) * VN(1) : TempLM(2, 2) = 1.0 - VN(2) ^ 2 : TempLM(2, 3) = -VN(2) * VN(3)
            TempLM(3, 1) = -VN(3) * VN(1) : TempLM(3, 2) = -VN(3) * VN(2) : TempLM(3, 3) = 1.0 - VN(3) ^ 2
            TempLM.MatrixVectorMultiply(DUM(1), DUM(2), DUM(3))

        ElseIf ThisElement.Orientation.Way = OrientationType.VectorU Then

            ' (n × U) × n equals U − (U·n)n, the projection of the user vector U onto the shell
            ' plane; U must not be parallel to the normal.
            VT(1) = VN(2) * ThisElement.Orientation.VectorZ - VN(3) * ThisElement.Orientation.VectorY
            VT(2) = VN(3) * ThisElement.Orientation.VectorX - VN(1) * ThisElement.Orientation.VectorZ
            VT(3) = VN(1) * ThisElement.Orientation.VectorY - VN(2) * ThisElement.Orientation.VectorX

            DUM(1) = VT(2) * VN(3) - VT(3) * VN(2)
            DUM(2) = VT(3) * VN(1) - VT(1) * VN(3)
            DUM(3) = VT(1) * VN(2) - VT(2) * VN(1)
        End If

        ' Only DefaultWay and VectorU assign DUM, so local x needs one of them.
        TMAG = VectorMagnitude(DUM)
        DUM(1) = DUM(1) / TMAG
        DUM(2) = DUM(2) / TMAG
        DUM(3) = DUM(3) / TMAG
        ' Local y = normal × local x, which keeps the frame right-handed and orthonormal.
        SSP3(1) = VN(2) * DUM(3) - VN(3) * DUM(2)
        SSP3(2) = VN(3) * DUM(1) - VN(1) * DUM(3)
        SSP3(3) = VN(1) * DUM(2) - VN(2) * DUM(1)

        B(1, 1) = DUM(1) : B(1, 2) = SSP3(1) : B(1, 3) = VN(1)
        B(2, 1) = DUM(2) : B(2, 2) = SSP3(2) : B(2, 3) = VN(2)
        B(3, 1) = DUM(3) : B(3, 2) = SSP3(3) : B(3, 3) = VN(3)
    End Sub

    ''' <summary>
    ''' Works only for QUAD4, QUAD8 and QUAD9; for any other shape the output arguments are left as
    ''' they were. The result is a unit vector derived from the quad's mid-edge vectors.
    ''' </summary>
    Public Shared Sub ConvertLegacyShellOrientationToUVector(ByVal ThisElement As ElementWrapper, ByRef orientationUx As Double, ByRef orientationUy As Double, ByRef orientationUz As Double)

        Dim DUM(3) As Double, VA(3) As Double, VC(3) As Double
        Dim SHXYZ(3, 9) As Double, SSA(3) As Double, SSB(3) As Double, SSC(3) As Double, SSVN(3) As Double

        Dim AA As Double, BB As Double, CC As Double, TMAG As Double
        Dim I As Integer
        Dim ANG As Double

        If (ThisElement.Shape = ShapeType.QUAD4 Or ThisElement.Shape = ShapeType.QUAD8 Or ThisElement.Shape = ShapeType.QUAD9) Then
            For I = 1 To ThisElement.EType
                SHXYZ(1, I) = ThisElement.GetX(I)
                SHXYZ(2, I) = ThisElement.GetY(I)
                SHXYZ(3, I) = ThisElement.GetZ(I)
            Next I
            If (ThisElement.Shape = ShapeType.QUAD4) Then
                For I = 1 To 3
                    SSA(I) = 0.5 * (SHXYZ(I, 1) + SHXYZ(I, 2))
                    SSB(I) = 0.5 * (SHXYZ(I, 2) + SHXYZ(I, 3))
                    SSC(I) = 0.5 * (SHXYZ(I, 3) + SHXYZ(I, 4))
                    SSVN(I) = 0.5 * (SHXYZ(I, 4) + SHXYZ(I, 1))
                Next
            ElseIf (ThisElement.Shape = ShapeType.QUAD8 Or ThisElement.Shape = ShapeType.QUAD9) Then
                For I = 1 To 3
                    SSA(I) = 0.5 * (SHXYZ(I, 1) + SHXYZ(I, 3))
                    SSB(I) = 0.5 * (SHXYZ(I, 3) + SHXYZ(I, 5))
                    SSC(I) = 0.5 * (SHXYZ(I, 5) + SHXYZ(I, 7))
                    SSVN(I) = 0.5 * (SHXYZ(I, 7) + SHXYZ(I, 1))
                Next
            End If
            For I = 1 To 3
                ' VA joins the midpoints of edges 4-1 and 3-4, and VC joins those of edges 1-2 and
                ' 2-3.
                VA(I) = SSC(I) - SSVN(I)
                VC(I) = SSB(I) - SSA(I)
            Next
            AA = VectorMagnitude(VA)
            CC = VectorMagnitude(VC)
            ' BB first holds the cosine of the angle between VA and VC.
            BB = VA(1) * VC(1) + VA(2) * VC(2) + VA(3) * VC(3)
            BB = BB / (AA * CC)
            ' Atan(−x/√(1−x²)) + π/2 is the arccosine of x, so BB becomes the angle in radians. At
            ' x=±1 the division by zero gives infinities, which still yield 0 or π.
            BB = Atan(-BB / Sqrt(-BB * BB + 1)) + 2 * Atan(1)
            ' 1.57079632679488 is π/2. VA ⟂ VC gives ANG=0, so U is VA; a 60° angle gives ANG=15°.
            ANG = 0.5 * (1.57079632679488 - BB)
            ' Rotates VA about global Z by ANG; its Z component is kept unchanged.
            DUM(1) = Cos(ANG) * VA(1) - Sin(ANG) * VA(2)
            DUM(2) = Sin(ANG) * VA(1) + Cos(ANG) * VA(2)
            DUM(3) = VA(3)
            TMAG = VectorMagnitude(DUM)
            orientationUx = DUM(1) / TMAG
            orientationUy = DUM(2) / TMAG
            orientationUz = DUM(3) / TMAG
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Builds a 6-DOF-per-node shell stiffness from membrane, plate bending and transverse shear,
    ''' working in the shell frame. It then rotates the matrix to global axes. KSTIFF is sized for 9
    ''' nodes × 6 DOF.
    ''' </summary>
    Private Shared Function SH_MINDLINShell(ByVal ThisElement As ElementWrapper, ByRef Stiffness As PlateAndShellStiffness, ByVal thickness As Double) As ElementMatrix
        Dim MinDiag As Double
        Dim IU As Integer, IV As Integer, IW As Integer, IRX As Integer, IRY As Integer
        Dim thiselementmatrix As ElementMatrix
        Dim SH_T(3, 3) As Double
        Dim XL(20) As Double
        Dim YL(20) As Double
        Dim ZL(20) As Double
        Dim KSTIFF(54, 54) As Double

        Call OrientationTransformMatrixShell(ThisElement, SH_T)
        ' The arrays returned here replace the 20-element allocations above.
        XL = ThisElement.GetAllX()
        YL = ThisElement.GetAllY()
        ZL = ThisElement.GetAllZ()
        ' SH_T must be computed before this call, since the coordinates are brought into the frame
        ' it defines.
        Call SH_TRANSFM(ThisElement, XL, YL, ZL, SH_T)
        ' The three parts are added into the same KSTIFF; SH_MEMB writes only node blocks with J1
        ' ≥ I1, and the lower triangle is rebuilt later.
        Call SH_MEMB(thickness, ThisElement, XL, YL, KSTIFF, Stiffness, False)
        Call SH_MINDLINPlateBending(ThisElement, KSTIFF, Stiffness, XL, YL, False)
        Call SH_MINDLINPlateShear(ThisElement, KSTIFF, Stiffness, XL, YL, ThisElement.ReducedIntegrationShear())

        ' DOF 6 of each node gets no stiffness from the three parts, so it receives 1e-8 of the
        ' smallest other diagonal. Diagonals 2e5, 2e5, 1e4, 50, 60 give 5e-7.
        For I1 As Integer = 1 To ThisElement.EType
            IU = (I1 - 1) * 6 + 1
            IV = (I1 - 1) * 6 + 2
            IW = (I1 - 1) * 6 + 3
            IRX = (I1 - 1) * 6 + 4
            IRY = (I1 - 1) * 6 + 5
            MinDiag = KSTIFF(IU, IU)
            If MinDiag > KSTIFF(IV, IV) Then
                MinDiag = KSTIFF(IV, IV)
            End If
            If MinDiag > KSTIFF(IW, IW) Then
                MinDiag = KSTIFF(IW, IW)
            End If
            If MinDiag > KSTIFF(IRX, IRX) Then
                MinDiag = KSTIFF(IRX, IRX)
            End If
            If MinDiag > KSTIFF(IRY, IRY) Then
                MinDiag = KSTIFF(IRY, IRY)
            End If
            KSTIFF(I1 * 6, I1 * 6) = 0.00000001 * MinDiag
        Next

        ' Copies upper to lower so the contributors only need the upper triangle, and
        ' SH_UntransformK gets a full symmetric matrix.
        For I1 As Integer = 1 To 6 * ThisElement.EType
            For J1 As Integer = I1 To 6 * ThisElement.EType
                KSTIFF(J1, I1) = KSTIFF(I1, J1)
            Next
        Next

        ' Rotates the stiffness from shell axes to global axes using the same SH_T that
        ' transformed the coordinates.
        Call SH_UntransformK(KSTIFF, SH_T)

        thiselementmatrix = New ElementMatrix(ThisElement.EType, 6, ThisElement.Links, True)
        For I1 As Integer = 1 To ThisElement.EType * 6
            For J1 As Integer = 1 To ThisElement.EType * 6
                thiselementmatrix(I1, J1) = KSTIFF(I1, J1)
            Next
        Next
        SH_MINDLINShell = thiselementmatrix
    End Function

    ''' <summary>
    ''' Integrates Bᵀ·D·B·t·detJ over the Gauss points to get the 2-DOF-per-node membrane stiffness.
    ''' The u/v node blocks with J1 ≥ I1 are added into DOFs 1 and 2 of each node in KSTIFF.
    ''' </summary>
    Private Shared Sub SH_MEMB(ByVal thickness As Double, ByVal ThisElement As ElementWrapper, ByRef X() As Double, ByRef Y() As Double, ByRef KSTIFF(,) As Double, ByRef Stiffness As PlateAndShellStiffness, ByVal reducedIntegration As Boolean)
        Dim BMat As LittleMatrix, BTD As LittleMatrix
        Dim DNDS(9) As Double
        Dim DNDR(9) As Double
        Dim NDOF As Integer
        Dim DMat As LittleMatrix
        Dim NSTR As Integer
        Dim JINV(2, 2) As Double
        Dim DETJ As Double
        Dim JAC(2, 2) As Double
        Dim DXY(2, ThisElement.EType) As Double
        Dim WT As Double
        Dim IGP As Integer

        NDOF = 2
        NSTR = 3
        Dim KMEMB As New LittleMatrix(NDOF * ThisElement.EType, NDOF * ThisElement.EType)
        BTD = New LittleMatrix(NDOF * ThisElement.EType, NSTR)
        BMat = New LittleMatrix(NSTR, NDOF * ThisElement.EType)
        DMat = New LittleMatrix(NSTR, NSTR)

        ' Rows and columns 1, 2 and 6 of Stiffness.Membrane form the 3x3 matrix that links the two
        ' normal strains and the in-plane shear strain.
        DMat(1, 1) = Stiffness.Membrane(1, 1)
        DMat(1, 2) = Stiffness.Membrane(1, 2)
        DMat(1, 3) = Stiffness.Membrane(1, 6)
        DMat(2, 1) = Stiffness.Membrane(2, 1)
        DMat(2, 2) = Stiffness.Membrane(2, 2)
        DMat(2, 3) = Stiffness.Membrane(2, 6)
        DMat(3, 1) = Stiffness.Membrane(6, 1)
        DMat(3, 2) = Stiffness.Membrane(6, 2)
        DMat(3, 3) = Stiffness.Membrane(6, 6)

        ' BMat is not cleared between points, because each point overwrites the same entries and
        ' the others stay zero.
        For IGP = 1 To ThisElement.NumberOfGaussianPoints(reducedIntegration)
            ThisElement.ShapeFunctionDerivatives(ThisElement.GP_R(IGP, reducedIntegration), ThisElement.GP_S(IGP, reducedIntegration), 0.0, DNDR, DNDS, Nothing, Nothing)
            Call SH_Jacobian(DNDR, DNDS, DETJ, X, Y, ThisElement.EType, JINV, JAC)
            ' DXY holds dN/dx and dN/dy for each node, got by multiplying the r,s derivatives by
            ' the inverse Jacobian.
            Call SH_MatrixMultiplyJinvD(DXY, DNDR, DNDS, ThisElement.EType, JINV)
            For I1 As Integer = 1 To ThisElement.EType
                ' Strain rows: εx = ∂N/∂x·u, εy = ∂N/∂y·v, γxy = ∂N/∂y·u + ∂N/∂x·v.
                BMat(1, (I1 - 1) * 2 + 1) = DXY(1, I1)
                BMat(2, (I1 - 1) * 2 + 2) = DXY(2, I1)
                BMat(3, (I1 - 1) * 2 + 1) = DXY(2, I1)
                BMat(3, (I1 - 1) * 2 + 2) = DXY(1, I1)
            Next
            WT = ThisElement.GaussWeight(IGP, reducedIntegration) * thickness
            ' BTD is cleared at each point, while KMEMB is not, so KMEMB collects the sum over all
            ' Gauss points.
            BTD.Clear()
            BTD.MatrixMatrixMultiply(BMat, DMat, 1.0, True, False)
            KMEMB.MatrixMatrixMultiply(BTD, BMat, WT * DETJ, False, False)
        Next

        ' Contributions are added rather than assigned, so whatever KSTIFF already holds is kept.
        For I1 As Integer = 1 To ThisElement.EType
            For J1 As Integer = I1 To ThisElement.EType
                KSTIFF((I1 - 1) * 6 + 1, (J1 - 1) * 6 + 1) = KSTIFF((I1 - 1) * 6 + 1, (J1 - 1) * 6 + 1) + KMEMB((I1 - 1) * 2 + 1, (J1 - 1) * 2 + 1)
                KSTIFF((I1 - 1) * 6 + 1, (J1 - 1) * 6 + 2) = KSTIFF((I1 - 1) * 6 + 1, (J1 - 1) * 6 + 2) + KMEMB((I1 - 1) * 2 + 1, (J1 - 1) * 2 + 2)
                KSTIFF((I1 - 1) * 6 + 2, (J1 - 1) * 6 + 1) = KSTIFF((I1 - 1) * 6 + 2, (J1 - 1) * 6 + 1) + KMEMB((I1 - 1) * 2 + 2, (J1 - 1) * 2 + 1)
                KSTIFF((I1 - 1) * 6 + 2, (J1 - 1) * 6 + 2) = KSTIFF((I1 - 1) * 6 + 2, (J1 - 1) * 6 + 2) + KMEMB((I1 - 1) * 2 + 2, (J1 - 1) * 2 + 2)
            Next
        Next
    End Sub

End Class
