''' <summary>
''' Computes section properties for a family of beam profiles, each identified by a negative integer
''' code and sized by up to four dimensions A to D. The properties are area, centroid, second
''' moments, principal axes, torsion constant and the normal stress at a point. The results build on
''' one another: Shape_Area feeds Centroid, Centroid feeds the Shape_Iyy, Shape_Izz and Shape_Iyz
''' moments, and those feed ConvertIToPrinc and PrincipalAngle, which in turn serve NormalStress and
''' CornerToPrincipalCentroidal. Nothing is cached, so every public call recomputes the chain from
''' the raw dimensions. An unrecognised code matches no Select Case branch, so most results stay at
''' zero, while Shape_Area reports 1.
''' </summary>
Module BeamShapes

    ''' <summary>
    ''' Every Select Case in the module matches ShapeID against these codes. The parameters are
    ''' Integer and these are Short, so each comparison widens the constant.
    ''' </summary>
    Public Const SHAPE_C As Short = -1
    Public Const SHAPE_T As Short = -2
    Public Const SHAPE_L As Short = -3
    Public Const SHAPE_I As Short = -4
    Public Const SHAPE_BOX As Short = -5
    Public Const SHAPE_RECT As Short = -6
    Public Const SHAPE_TUBE As Short = -7
    Public Const SHAPE_ROUND_BAR As Short = -8
    Public Const SHAPE_N As Short = -9
    Public Const SHAPE_U As Short = -10
    Public Const SHAPE_T2 As Short = -11
    Public Const SHAPE_H As Short = -12

    ''' <summary>
    ''' The stress comes from biaxial bending about the principal axes plus axial force over the
    ''' area, so Y and Z must already be principal centroidal coordinates, such as those produced by
    ''' CornerToPrincipalCentroidal. Example: SHAPE_RECT with A=2, B=1 gives principal Iyy=0.1667,
    ''' Izz=0.6667 and area 2. With MBz=1, Y=1, MBy=0 and TensileForce=2 the result is 1/0.6667 +
    ''' 2/2 = 2.5.
    ''' </summary>
    Public Function NormalStress(ByRef Y As Double, ByRef Z As Double, ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double, ByRef MBy As Double, ByRef MBz As Double, ByRef TensileForce As Double) As Double
        'returns the normal stress at coord (Y,Z)
        'using Lathrop's Eq 10.2
        Dim Iyy As Double, Izz As Double, Ratio As Double, BendingStress As Double
        Dim FStress As Double

        Iyy = Princ_Iyy(ShapeID, A, B, C, D)
        Izz = Princ_Izz(ShapeID, A, B, C, D)
        ' With these signs, a positive MBz at positive Y adds tension and a positive MBy at
        ' positive Z adds compression. A zero principal moment, as for an unrecognised shape,
        ' makes this Double division yield Infinity or NaN rather than raise an error.
        BendingStress = MBy * -Z / Iyy + MBz * Y / Izz
        ' Shape_Area substitutes 1 for a zero area, so this division stays finite even for an
        ' unrecognised ShapeID.
        FStress = BendingStress + TensileForce / Shape_Area(ShapeID, A, B, C, D)
        NormalStress = FStress
    End Function

    ''' <summary>
    ''' Each check runs in turn, and every failing check overwrites ans. The message returned is
    ''' therefore from the last failing check, not the first. Example: SHAPE_C with A=B=C=D=1 fails
    ''' only B &lt; 2C and returns that message. With all four dimensions 0, only the positivity
    ''' check fails, because 0 &lt; 0 is false in the later checks. Or evaluates both sides, so
    ''' every comparison in a line is evaluated.
    ''' </summary>
    Public Function ValidateDimensions(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As String
        'returns "" (empty string) if the dimensions are OK,
        'else returns error message
        Dim ans As String = ""

        Select Case ShapeID
            Case SHAPE_C
                If A <= 0 Or B <= 0 Or C <= 0 Or D <= 0 Then ans = "Dimensions must be greater than zero"
                If B < 2 * C Then ans = "Dimension b cannot be less than 2c"
                If A < D Then ans = "Dimension a cannot be less than d"
                ' Requires c and d to be within a factor of two of each other. For example, c=1
                ' with d=2.5 fails, while c=1 with d=2 passes.
                If D > 2 * C Or C > 2 * D Then ans = "Dimensions c and d cannot differ by more than a factor of 2"

            Case SHAPE_T
                If A <= 0 Or B <= 0 Or C <= 0 Or D <= 0 Then ans = "Dimensions must be greater than zero"
                If A < B Then ans = "Dimension a cannot be less than b"
                If A < C Then ans = "Dimension a cannot be less than c"
                If D < B Then ans = "Dimension d cannot be less than b"

            Case SHAPE_L
                If A <= 0 Or B <= 0 Or C <= 0 Then ans = "Dimensions must be greater than zero"
                If A < C Then ans = "Dimension a cannot be less than c"
                If B < 2 * C Then ans = "Dimension b cannot be less than 2c"

            Case SHAPE_I
                If A <= 0 Or B <= 0 Or C <= 0 Or D <= 0 Then ans = "Dimensions must be greater than zero"
                If B < D Then ans = "Dimension b cannot be less than d"
                If B < C Then ans = "Dimension b cannot be less than c"
                If A < 2 * C + D Then ans = "Dimension a cannot be less than 2c+d"

            Case SHAPE_BOX
                If A <= 0 Or B <= 0 Or C <= 0 Then ans = "Dimensions must be greater than zero"
                If A < 2 * C Then ans = "Dimension a cannot be less than 2c"
                If B < 2 * C Then ans = "Dimension b cannot be less than 2c"

            Case SHAPE_RECT
                If A <= 0 Or B <= 0 Then ans = "Dimensions must be greater than zero"

            ' For the tube only A is checked for sign. B only has to not exceed A, which matches A
            ' and B being the outer and inner radii used in Shape_Area.
            Case SHAPE_TUBE
                If A <= 0 Then ans = "Dimensions must be greater than zero"
                If A < B Then ans = "Dimension a cannot be less than b"

            Case SHAPE_ROUND_BAR
                If A <= 0 Then ans = "Dimensions must be greater than zero"

            Case SHAPE_N
                If A <= 0 Or B <= 0 Or C <= 0 Then ans = "Dimensions must be greater than zero"
                If B < 2 * C Then ans = "Dimension b cannot be less than 2c"
                If A < C Then ans = "Dimension a cannot be less than c"

            Case SHAPE_U
                If A <= 0 Or B <= 0 Or C <= 0 Then ans = "Dimensions must be greater than zero"
                If B < 2 * C Then ans = "Dimension b cannot be less than 2c"
                If A < C Then ans = "Dimension a cannot be less than c"

            ' SHAPE_T2 is checked only for positive dimensions, with no proportion rules between
            ' them.
            Case SHAPE_T2
                If A <= 0 Or B <= 0 Or C <= 0 Or D <= 0 Then ans = "Dimensions must be greater than zero"

            Case SHAPE_H
                If A <= 0 Or B <= 0 Or C <= 0 Or D <= 0 Then ans = "Dimensions must be greater than zero"
                If A < 2 * C Then ans = "Dimension a cannot be less than 2c"

            ' Shapes with no branch get an empty string back, so Shape_J goes on to compute for
            ' them.
            Case Else

                'New Shapes

        End Select
        ValidateDimensions = ans
    End Function


    ''' <summary>
    ''' The caller supplies the area and moments directly, so no shape code or centroid is involved.
    ''' The moments should still be principal centroidal values for the combined formula to hold.
    ''' </summary>
    Public Function NormalStressNonPreDef(ByRef Y As Double, ByRef Z As Double, ByRef AREA As Double, ByRef Iyy As Double, ByRef Izz As Double, ByRef MBy As Double, ByRef MBz As Double, ByRef TensileForce As Double) As Double
        'returns the normal stress at coord (Y,Z)
        'using Lathrop's Eq 10.2
        'for non-predefined shapes
        Dim Ratio As Double, BendingStress As Double, FStress As Double

        ' When NonZero judges Z to be zero, the MBy term is skipped entirely. Evaluating it with a
        ' zero Iyy would compute (MBy*0)/0, which is NaN, so points on the Y axis still get a
        ' finite stress when Iyy is zero.
        If NonZero(Z) Then
            BendingStress = MBy * -Z / Iyy + MBz * Y / Izz
            FStress = BendingStress + TensileForce / AREA
            NormalStressNonPreDef = FStress
        Else
            BendingStress = MBz * Y / Izz
            FStress = BendingStress + TensileForce / AREA
            NormalStressNonPreDef = FStress
        End If

    End Function


    ''' <summary>
    ''' Returns the Y offset from the centroid to one of two extreme edges, chosen by PointID 1 or
    ''' 2. For T, N, U and T2 the offset is measured from the corner origin minus YC. For the
    ''' symmetric shapes it is plus or minus half of A, or of B for SHAPE_H. For the round shapes it
    ''' is plus or minus the radius A. Any other PointID, and SHAPE_C and SHAPE_L, leave y at 0.
    ''' </summary>
    Public Function CoordPlane(ByRef PointID As Integer, ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double
        'point ID for points at end screws
        'not being used
        Dim YC As Double, ZC As Double
        Dim y As Double

        ' Only the T, N, U and T2 branches read YC. ZC is computed but not used here.
        Call Centroid(ShapeID, A, B, C, D, YC, ZC)

        Select Case ShapeID
            Case SHAPE_T
                Select Case PointID
                    Case 1
                        y = -YC
                    Case 2
                        y = D + C - YC
                End Select
            Case SHAPE_I
                Select Case PointID
                    Case 1
                        y = -A / 2
                    Case 2
                        y = A / 2
                End Select
            Case SHAPE_BOX
                Select Case PointID
                    Case 1
                        y = -A / 2
                    Case 2
                        y = A / 2
                End Select
            Case SHAPE_RECT
                Select Case PointID
                    Case 1
                        y = -A / 2
                    Case 2
                        y = A / 2
                End Select
            Case SHAPE_TUBE
                Select Case PointID
                    Case 1
                        y = -A
                    Case 2
                        y = A
                End Select
            Case SHAPE_ROUND_BAR
                Select Case PointID
                    Case 1
                        y = -(A)
                    Case 2
                        y = A
                End Select
            Case SHAPE_N
                Select Case PointID
                    Case 1
                        y = A - YC
                    Case 2
                        y = -YC
                End Select
            Case SHAPE_U
                Select Case PointID
                    Case 1
                        y = -YC
                    Case 2
                        y = A - YC
                End Select
            Case SHAPE_T2
                Select Case PointID
                    Case 1
                        y = D + C - YC
                    Case 2
                        y = -YC
                End Select
            Case SHAPE_H
                Select Case PointID
                    Case 1
                        y = -B / 2
                    Case 2
                        y = B / 2
                End Select
            Case Else
                'New Shapes
                y = 0
        End Select
        CoordPlane = y
    End Function

    ''' <summary>
    ''' Writes corner coordinates into YVal and ZVal in the frame that Centroid uses, with its
    ''' origin at the lower corner of the bounding box. For the round shapes the four points are the
    ''' top, left, bottom and right of a circle of radius A centred at (A, A). Because the outputs
    ''' are ByRef, a PointID outside 1 to 4, or a shape with no branch, leaves the caller's previous
    ''' values unchanged.
    ''' </summary>
    Public Sub Coords(ByRef PointID As Integer, ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double, ByRef YVal As Double, ByRef ZVal As Double)
        Select Case ShapeID
            Case SHAPE_C
                Select Case PointID
                    Case 1
                        YVal = 0
                        ZVal = A
                    Case 2
                        YVal = 0
                        ZVal = 0
                    Case 3
                        YVal = B
                        ZVal = 0
                    Case 4
                        YVal = B
                        ZVal = A
                End Select

            ' The T stem has width B and is centred on the flange width A, so its base corners sit
            ' at A/2 plus or minus B/2. The flange top lies at D + C.
            Case SHAPE_T
                Select Case PointID
                    Case 1
                        YVal = 0
                        ZVal = A / 2 + B / 2
                    Case 2
                        YVal = 0
                        ZVal = A / 2 - B / 2
                    Case 3
                        YVal = D + C
                        ZVal = 0
                    Case 4
                        YVal = D + C
                        ZVal = A
                End Select

            Case SHAPE_L
                Select Case PointID
                    Case 1
                        YVal = 0
                        ZVal = A
                    Case 2
                        YVal = 0
                        ZVal = 0
                    Case 3
                        YVal = B
                        ZVal = A - C
                    Case 4
                        YVal = B
                        ZVal = A
                End Select

            Case SHAPE_I
                Select Case PointID
                    Case 1
                        YVal = 0
                        ZVal = B
                    Case 2
                        YVal = 0
                        ZVal = 0
                    Case 3
                        YVal = A
                        ZVal = 0
                    Case 4
                        YVal = A
                        ZVal = B
                End Select

            Case SHAPE_BOX
                Select Case PointID
                    Case 1
                        YVal = 0
                        ZVal = B
                    Case 2
                        YVal = 0
                        ZVal = 0
                    Case 3
                        YVal = A
                        ZVal = 0
                    Case 4
                        YVal = A
                        ZVal = B
                End Select

            Case SHAPE_RECT
                Select Case PointID
                    Case 1
                        YVal = 0
                        ZVal = B
                    Case 2
                        YVal = 0
                        ZVal = 0
                    Case 3
                        YVal = A
                        ZVal = 0
                    Case 4
                        YVal = A
                        ZVal = B
                End Select

            Case SHAPE_TUBE
                Select Case PointID
                    Case 1
                        YVal = A
                        ZVal = 2 * A
                    Case 2
                        YVal = 0
                        ZVal = A
                    Case 3
                        YVal = A
                        ZVal = 0
                    Case 4
                        YVal = 2 * A
                        ZVal = A
                End Select

            Case SHAPE_ROUND_BAR
                Select Case PointID
                    Case 1
                        YVal = A
                        ZVal = 2 * A
                    Case 2
                        YVal = 0
                        ZVal = A
                    Case 3
                        YVal = A
                        ZVal = 0
                    Case 4
                        YVal = 2 * A
                        ZVal = A
                End Select

            Case Else

                'New Shapes

        End Select
    End Sub

    ''' <summary>
    ''' Converts in place a corner-origin point into principal centroidal coordinates. It shifts the
    ''' point by the centroid, expresses it as R and an angle theta with Y = R sin(theta) and Z = -R
    ''' cos(theta), then rotates it by the principal angle. Example: SHAPE_RECT with A=2, B=1 has
    ''' principal angle 0, so corner (2, 1) becomes (1, 0.5).
    ''' </summary>
    Public Sub CornerToPrincipalCentroidal(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double, ByRef CoordY As Double, ByRef CoordZ As Double)
        Dim CentY As Double, CentZ As Double
        Dim R As Double
        Dim Delta_Theta As Double
        Dim InitialTheta As Double

        Call Centroid(ShapeID, A, B, C, D, CentY, CentZ)

        CoordY = CoordY - CentY
        CoordZ = CoordZ - CentZ
        R = Math.Sqrt(CoordY ^ 2 + CoordZ ^ 2)
        ' The two branches recover theta over the whole circle, because ArcSin alone covers only
        ' half of it. Checking both cases, sin(theta) = Y/R and -cos(theta) = Z/R. When R is 0 the
        ' point is the centroid, InitialTheta stays 0, and both outputs become 0 because they are
        ' scaled by R.
        If R > 0 Then
            If CoordY >= 0 Then
                InitialTheta = Math.PI / 2 + ArcSin(CoordZ / R)
            Else
                InitialTheta = Math.PI * 3 / 2 - ArcSin(CoordZ / R)
            End If
        End If
        ' The rotation uses the principal angle from the raw moments, the same quantity
        ' PrincipalAngle returns. For shapes with a zero product of inertia the rotation is zero
        ' and only the centroid shift applies.
        Delta_Theta = InitialTheta - PrincipalAngle(ShapeID, A, B, C, D)
        CoordY = R * Math.Sin(Delta_Theta)
        CoordZ = -R * Math.Cos(Delta_Theta)

    End Sub

    ''' <summary>
    ''' Replaces the two moments in place with their principal values, computed as the mean plus or
    ''' minus the Mohr's circle radius. The larger value goes to whichever of Iyy and Izz was
    ''' already larger, and a tie goes to Izz. Iyz is read but left unchanged. Example: Iyy=4,
    ''' Izz=2, Iyz=1 gives a radius of sqrt(8)/2, about 1.414, so Iyy becomes 4.414 and Izz becomes
    ''' 1.586.
    ''' </summary>
    Private Sub ConvertIToPrinc(ByRef Iyy As Double, ByRef Izz As Double, ByRef Iyz As Double)
        Dim Imax As Double, Imin As Double

        Imax = (Iyy + Izz) / 2 + Math.Sqrt((Iyy - Izz) ^ 2 + 4 * (Iyz ^ 2)) / 2
        Imin = (Iyy + Izz) / 2 - Math.Sqrt((Iyy - Izz) ^ 2 + 4 * (Iyz ^ 2)) / 2
        If Iyy > Izz Then
            Iyy = Imax
            Izz = Imin
        Else
            Iyy = Imin
            Izz = Imax
        End If

    End Sub

    ''' <summary>
    ''' The coordinates are in the same corner-origin frame as Coords. For N, U, T2 and H only CentY
    ''' is set, so CentZ keeps whatever the caller passed in. Every caller in this module passes a
    ''' freshly declared local, which is 0.
    ''' </summary>
    Private Sub Centroid(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double, ByRef CentY As Double, ByRef CentZ As Double)
        'returns the coords of the centroid

        Select Case ShapeID
            Case SHAPE_C
                CentY = B / 2
                CentZ = A - (A ^ 2 * C + D ^ 2 / 2 * (B - 2 * C)) / Shape_Area(ShapeID, A, B, C, D)
            Case SHAPE_T
                ' The stem runs from y=0 to D and the flange from D to D+C. Example: A=4, C=1,
                ' B=1, D=3 gives area 7 and CentY = ((0.5+3)*4 + 1.5*3)/7 = 18.5/7, about 2.643.
                CentY = ((C / 2 + D) * A * C + (D / 2) * B * D) / Shape_Area(ShapeID, A, B, C, D)
                CentZ = A / 2
            Case SHAPE_L
                CentY = (C ^ 2 / 2 * A + (B + C) / 2 * (B - C) * C) / Shape_Area(ShapeID, A, B, C, D)
                CentZ = (A ^ 2 / 2 * C + C * (A - (C) / 2) * (B - C)) / Shape_Area(ShapeID, A, B, C, D)
            Case SHAPE_I
                CentY = A / 2
                CentZ = B / 2
            Case SHAPE_BOX
                CentY = A / 2
                CentZ = B / 2
            Case SHAPE_RECT
                CentY = A / 2
                CentZ = B / 2
            Case SHAPE_TUBE
                ' The round shapes are centred at (A, A), with A acting as the outer radius,
                ' consistent with the area pi*A^2.
                CentY = A
                CentZ = A
            Case SHAPE_ROUND_BAR
                CentY = A
                CentZ = A
            Case SHAPE_N
                CentY = (B * C * (A - C / 2) + A ^ 2 * C) / Shape_Area(ShapeID, A, B, C, D)
            Case SHAPE_U
                CentY = (B * C ^ 2 / 2 + A ^ 2 * C) / Shape_Area(ShapeID, A, B, C, D)
            Case SHAPE_T2
                CentY = (A * C ^ 2 / 2 + B * D * (D / 2 + C)) / Shape_Area(ShapeID, A, B, C, D)
            Case SHAPE_H
                CentY = B / 2
            Case Else

                'New Shapes

        End Select
    End Sub

    ''' <summary>
    ''' Returns the integral of z squared over the section, taken about the centroidal axis parallel
    ''' to Y. The result is built from rectangle parts, each contributing its own moment plus a
    ''' parallel-axis term that uses CentZ. The local named Izz carries the returned value. Example:
    ''' SHAPE_RECT gives A*B^3/12, which for A=2, B=1 is 0.1667.
    ''' </summary>
    Private Function Shape_Iyy(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double
        'returns Iyy
        Dim CentY As Double, CentZ As Double
        Dim Izz As Double

        Call Centroid(ShapeID, A, B, C, D, CentY, CentZ)

        Select Case ShapeID
            Case SHAPE_C
                Izz = (2 * ((C * A ^ 3) / 12 + A * C * (A / 2 - CentZ) ^ 2) + ((B - 2 * C) * D ^ 3) / 12 + (B - 2 * C) * D * (D / 2 - (A - CentZ)) ^ 2)
            Case SHAPE_T
                ' The T is symmetric about z = A/2, so its parts need no parallel-axis terms here.
                Izz = (D * B ^ 3 / 12 + C * A ^ 3 / 12)
            Case SHAPE_L
                Izz = (C * A ^ 3 / 12 + A * C * (A / 2 - CentZ) ^ 2 + (B - C) * C ^ 3 / 12 + C * (B - C) * (C / 2 - (A - CentZ)) ^ 2)
            Case SHAPE_I
                Izz = (C * B ^ 3 / 6 + (A - 2 * C) * D ^ 3 / 12)
            Case SHAPE_BOX
                Izz = (A * B ^ 3 / 12 - (A - 2 * C) * (B - 2 * C) ^ 3 / 12)
            Case SHAPE_RECT
                Izz = (A * B ^ 3 / 12)
            Case SHAPE_TUBE
                ' A and B are the outer and inner radii, so this value equals half of the tube's J
                ' in Shape_J.
                Izz = (Math.PI / 4) * (A ^ 4 - B ^ 4)
            Case SHAPE_ROUND_BAR
                Izz = (Math.PI / 4) * (A ^ 4)
            Case SHAPE_N
                'not yet defined
                Izz = 1
            Case SHAPE_U
                'not yet defined
                Izz = 1
            Case SHAPE_T2
                'not yet defined
                Izz = 1
            Case SHAPE_H
                'not yet defined
                Izz = 1
            Case Else

                'New Shapes

        End Select
        Shape_Iyy = Izz

    End Function

    ''' <summary>
    ''' Returns the integral of y squared over the section, taken about the centroidal axis parallel
    ''' to Z, with parallel-axis offsets measured from CentY. The local named Iyy carries the
    ''' returned value. Example: SHAPE_RECT gives B*A^3/12, which for A=2, B=1 is 0.6667.
    ''' </summary>
    Private Function Shape_Izz(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double
        'returns Izz
        Dim CentY As Double, CentZ As Double
        Dim Iyy As Double

        Call Centroid(ShapeID, A, B, C, D, CentY, CentZ)


        Select Case ShapeID
            Case SHAPE_C
                Iyy = 2 * (A * C ^ 3 / 12 + A * C * (B / 2 - C / 2) ^ 2) + D * (B - 2 * C) ^ 3 / 12
            Case SHAPE_T
                Iyy = B * D ^ 3 / 12 + B * D * (D / 2 - CentY) ^ 2 + A * C ^ 3 / 12 + A * C * (C / 2 + D - CentY) ^ 2
            Case SHAPE_L
                Iyy = (A - C) * C ^ 3 / 12 + (A - C) * C * (C / 2 - CentY) ^ 2 + C * B ^ 3 / 12 + C * B * (B / 2 - CentY) ^ 2

            Case SHAPE_I
                ' The web spans A - 2C between the flanges. Each flange of thickness C is offset
                ' by A/2 - C/2 from the centroid, and both flanges are counted through the factor
                ' 2.
                Iyy = D * (A - 2 * C) ^ 3 / 12 + 2 * (B * C ^ 3 / 12 + B * C * (A / 2 - C / 2) ^ 2)
            Case SHAPE_BOX
                Iyy = (B * A ^ 3 / 12 - (B - 2 * C) * (A - 2 * C) ^ 3 / 12)
            Case SHAPE_RECT
                Iyy = (B * A ^ 3 / 12)
            Case SHAPE_TUBE
                Iyy = (Math.PI / 4) * (A ^ 4 - B ^ 4)
            Case SHAPE_ROUND_BAR
                Iyy = (Math.PI / 4) * (A ^ 4)
            Case SHAPE_N
                Iyy = (B * C ^ 3 / 12 + B * C * (A - C / 2 - CentY) ^ 2 + 2 * (C * (A - C) ^ 3 / 12 + (A - C) * C * (A / 2 - CentY) ^ 2))
            Case SHAPE_U
                Iyy = (B * C ^ 3 / 12 + B * C * (C / 2 - CentY) ^ 2 + 2 * (C * (A - C) ^ 3 / 12 + (A - C) * C * ((A - C) / 2 + C - CentY) ^ 2))
            Case SHAPE_T2
                Iyy = (A * C ^ 3 / 12 + A * C * (C / 2 - CentY) ^ 2 + B * D ^ 3 / 12 + B * D * (D / 2 + C - CentY) ^ 2)
            Case SHAPE_H
                Iyy = ((A - 2 * C) * D ^ 3 / 12 + C * B ^ 3 / 6)
            Case Else

                'New Shapes

        End Select
        Shape_Izz = Iyy

    End Function

    ''' <summary>
    ''' Returns the product of inertia about the centroid. Only SHAPE_L gets a nonzero value. For
    ''' each shape set to 0 here, PrincipalAngle returns 0 and ConvertIToPrinc leaves the moments
    ''' unrotated.
    ''' </summary>
    Private Function Shape_Iyz(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double
        'returns Iyz
        Dim CentY As Double, CentZ As Double
        Dim Iyz_ As Double

        Call Centroid(ShapeID, A, B, C, D, CentY, CentZ)


        Select Case ShapeID
            Case SHAPE_C
                Iyz_ = 0
            Case SHAPE_T
                Iyz_ = 0
            Case SHAPE_L
                ' A rectangle has no product of inertia about its own centroid, so only the area
                ' times centroid offsets of each leg counts. The upright leg, C by A, is centred
                ' at (C/2, A/2). The other leg, (B-C) by C, is centred at ((B+C)/2, A - C/2).
                Iyz_ = ((C / 2 - CentY) * (A / 2 - CentZ) * C * A + (B / 2 + C / 2 - CentY) * (A - C / 2 - CentZ) * (B - C) * C)


            Case SHAPE_I
                Iyz_ = 0
            Case SHAPE_BOX
                Iyz_ = 0
            Case SHAPE_RECT
                Iyz_ = 0
            Case SHAPE_TUBE
                Iyz_ = 0
            Case SHAPE_ROUND_BAR
                Iyz_ = 0
            Case SHAPE_N
                '*************** incorrect
                Iyz_ = 0
            Case SHAPE_U
                '*************** incorrect
                Iyz_ = 0
            Case SHAPE_T2
                '*************** incorrect
                Iyz_ = 0
            Case SHAPE_H
                '*************** incorrect
                Iyz_ = 0
            Case Else

                'New Shapes

        End Select
        Shape_Iyz = Iyz_

    End Function

    ''' <summary>
    ''' Each call recomputes all three moments, and through them the centroid and area. NormalStress
    ''' therefore runs the whole chain twice, once here and once in Princ_Izz. The returned value is
    ''' the principal moment assigned to the Y slot by ConvertIToPrinc.
    ''' </summary>
    Public Function Princ_Iyy(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double
        'returns prinicpal Iyy
        Dim CentY As Double, CentZ As Double
        Dim Iyy As Double, Izz As Double, Iyz_ As Double

        Iyy = Shape_Iyy(ShapeID, A, B, C, D)
        Izz = Shape_Izz(ShapeID, A, B, C, D)
        Iyz_ = Shape_Iyz(ShapeID, A, B, C, D)
        ConvertIToPrinc(Iyy, Izz, Iyz_)
        Princ_Iyy = Iyy

    End Function

    Public Function Princ_Izz(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double
        'returns prinicpal Izz
        Dim CentY As Double, CentZ As Double
        Dim Iyy As Double, Izz As Double, Iyz_ As Double

        Iyy = Shape_Iyy(ShapeID, A, B, C, D)
        Izz = Shape_Izz(ShapeID, A, B, C, D)
        Iyz_ = Shape_Iyz(ShapeID, A, B, C, D)
        ConvertIToPrinc(Iyy, Izz, Iyz_)
        Princ_Izz = Izz

    End Function

    ''' <summary>
    ''' Estimates the torsion constant. Open sections are modelled as rectangular plates, each worth
    ''' b*t^3 times (1/3 minus an end correction), with a junction term Gamma*Eff_Width^4 added
    ''' where plates meet. Closed and round sections use their own closed-form expressions. If
    ''' validation returns a message, or the shape has no branch here (N, U, T2, H), the result is
    ''' left at its default of 0.
    ''' </summary>
    Public Function Shape_J(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double
        Dim J As Double, J1 As Double, J2 As Double, J3 As Double, J4 As Double
        'dimensions
        Dim Bigwidth As Double, Bigthick As Double, Smallwidth As Double, Smallthick As Double
        Dim Gamma As Double '=J2/J1
        Dim Eff_Width As Double
        'things
        Dim Smallest As Double, Biggest As Double

        If ValidateDimensions(ShapeID, A, B, C, D) <> "" Then
            'else: error
        Else
            Select Case ShapeID
                Case SHAPE_C
                    'designate largest and smallest terms
                    If C > D Then
                        Bigwidth = A
                        Bigthick = C
                        Smallwidth = B / 2 - C
                        Smallthick = D
                    Else
                        Bigwidth = B / 2
                        Bigthick = D
                        Smallwidth = A - D
                        Smallthick = C
                    End If

                    J1 = 1 - (Bigthick ^ 4 / (12 * Bigwidth ^ 4))
                    J1 = 1 / 3 - 0.21 * Bigthick / Bigwidth * J1
                    J1 = Bigwidth * Bigthick ^ 3 * J1

                    J2 = 1 - (Smallthick ^ 4 / (192 * Smallwidth ^ 4))
                    J2 = 1 / 3 - 0.105 * Smallthick / Smallwidth * J2
                    J2 = Smallwidth * Smallthick ^ 3 * J2

                    Gamma = Smallthick / Bigthick * 0.07
                    ' This width expression depends only on the two thicknesses, not on the plate
                    ' widths.
                    Eff_Width = 2 * (Smallthick + Bigthick - Math.Sqrt(2 * Bigthick * Smallthick))
                    J = 2 * (J1 + J2 + Gamma * Eff_Width ^ 4)

                Case SHAPE_T
                    J1 = 1 - (C ^ 4 / (12 * A ^ 4))
                    J1 = 1 / 3 - 0.21 * C / A * J1
                    J1 = A * C ^ 3 * J1

                    J2 = 1 - (B ^ 4 / (192 * D ^ 4))
                    J2 = 1 / 3 - 0.105 * B / D * J2
                    J2 = D * B ^ 3 * J2

                    If C < B Then
                        Smallest = C
                        Biggest = B
                    Else
                        Smallest = B
                        Biggest = C
                    End If
                    Gamma = Smallest / Biggest * 0.15
                    ' When the stem width B is under 2C, the junction width is C + B^2/(4C). For
                    ' example, C=1 and B=1 give 1.25. Otherwise it is just B.
                    If B < 2 * C Then
                        Eff_Width = C + B ^ 2 / (4 * C)
                    Else
                        Eff_Width = B
                    End If
                    J = J1 + J2 + Gamma * Eff_Width ^ 4
                Case SHAPE_L
                    J1 = 1 - (C ^ 4 / (12 * A ^ 4))
                    J1 = 1 / 3 - 0.21 * C / A * J1
                    J1 = A * C ^ 3 * J1

                    J2 = 1 - (C ^ 4 / (192 * (B - C) ^ 4))
                    J2 = 1 / 3 - 0.105 * C / (B - C) * J2
                    J2 = (B - C) * C ^ 3 * J2

                    'the angle is effectively a tee, with
                    'a width equal to C, and the gamma and
                    'eff width that of the tee
                    Gamma = 0.07
                    ' (4 - 2*sqrt(2))*C is about 1.172*C, with a fixed Gamma of 0.07 in place of a
                    ' thickness ratio.
                    Eff_Width = (4 - 2 * Math.Sqrt(2)) * C

                    J = J1 + J2 + Gamma * Eff_Width ^ 4
                Case SHAPE_I
                    J1 = 1 - (C ^ 4 / (12 * B ^ 4))
                    J1 = 1 / 3 - 0.21 * C / B * J1
                    J1 = B * C ^ 3 * J1

                    ' The web, of depth A - 2C, uses the plain b*t^3/3 term with no end
                    ' correction.
                    J2 = 1 / 3 * (A - 2 * C) * D ^ 3

                    If C < D Then
                        Smallest = C
                        Biggest = D
                    Else
                        Smallest = D
                        Biggest = C
                    End If
                    Gamma = Smallest / Biggest * 0.15
                    If D < 2 * C Then
                        Eff_Width = C + D ^ 2 / (4 * C)
                    Else
                        Eff_Width = D
                    End If

                    ' The total counts two flanges and two web-to-flange junctions, and the web
                    ' once.
                    J = 2 * J1 + J2 + 2 * Gamma * Eff_Width ^ 4
                Case SHAPE_BOX
                    'hollow equivalent I shape, t = C:
                    J1 = A * C + B * C - 2 * C ^ 2 '(same as I shape area)
                    ' J1 here equals C*((A-C)+(B-C)), so J reduces to
                    ' 2*C*(A-C)^2*(B-C)^2/((A-C)+(B-C)), with the wall midline taken as the
                    ' enclosed outline. Example: A=B=2, C=0.5 gives J1=1.5 and J = 2.53125/1.5 =
                    ' 1.6875.
                    J = 2 * C ^ 2 * (A - C) ^ 2 * (B - C) ^ 2 / J1

                Case SHAPE_RECT
                    ' The smaller side is treated as the thickness. Example: A=2, B=1 gives J1 =
                    ' 1/3 - 0.21*0.5*(1 - 1/192), about 0.2289, so J is about 2*1*0.2289 = 0.4578.
                    If A > B Then
                        Bigthick = B
                        Bigwidth = A
                    Else
                        Bigthick = A
                        Bigwidth = B
                    End If
                    'same as open tee formula
                    J1 = 1 - (Bigthick ^ 4 / (12 * Bigwidth ^ 4))
                    J1 = 1 / 3 - 0.21 * Bigthick / Bigwidth * J1
                    J = Bigwidth * Bigthick ^ 3 * J1
                Case SHAPE_TUBE
                    J = Math.PI * (A ^ 4 - B ^ 4) / 2
                Case SHAPE_ROUND_BAR
                    J = Math.PI * A ^ 4 / 2
                Case Else

                    'New Shapes

            End Select
            Shape_J = J
        End If

    End Function

    ''' <summary>
    ''' Each area is a sum of rectangles or circles from the same dimensions that Centroid uses.
    ''' Example: SHAPE_I with A=10, B=5, C=1, D=0.5 gives (10-2)*0.5 + 2*5*1 = 14.
    ''' </summary>
    Public Function Shape_Area(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double

        'returns area of shape
        Dim Area As Double

        Select Case ShapeID
            Case SHAPE_C
                Area = (2 * A * C + (B - 2 * C) * D)
            Case SHAPE_T
                Area = (A * C + B * D)
            Case SHAPE_L
                Area = (A * C + (B - C) * C)
            Case SHAPE_I
                Area = ((A - 2 * C) * D + 2 * B * C)
            Case SHAPE_BOX
                Area = (2 * A * C + 2 * (B - 2 * C) * C)
            Case SHAPE_RECT
                Area = (A * B)
            Case SHAPE_TUBE
                Area = (Math.PI * A ^ 2 - Math.PI * B ^ 2)
            Case SHAPE_ROUND_BAR
                Area = (Math.PI * A ^ 2)
            Case SHAPE_N
                ' N and U share this area, one plate of B by C plus two legs of (A - C) by C. The
                ' two shapes differ only in how Centroid and Shape_Izz place those parts.
                Area = (B * C + (A - C) * C * 2)
            Case SHAPE_U
                Area = (B * C + (A - C) * C * 2)
            Case SHAPE_T2
                Area = (A * C + B * D)
            Case SHAPE_H
                Area = (A - 2 * C) * D + 2 * B * C
            Case Else

                'New Shapes

        End Select
        ' An area of exactly 0, which includes every unrecognised ShapeID, is reported as 1 so
        ' that callers dividing by area stay finite. A negative area from inconsistent dimensions
        ' is returned unchanged.
        If Area = 0 Then Area = 1
        Shape_Area = Area
    End Function

    ''' <summary>
    ''' Returns the principal axis angle in radians from the raw, non-principal moments. A zero Iyz
    ''' gives 0 whatever the moments are. Equal moments with a nonzero Iyz give pi/4. Otherwise the
    ''' result is half the arctangent, which lies between -pi/4 and pi/4. Example: Iyy=4, Izz=2,
    ''' Iyz=1 gives atan(-1)/2 = -pi/8, about -0.3927.
    ''' </summary>
    Public Function PrincipalAngle(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double
        Dim Iyy As Double, Izz As Double, Iyz As Double
        Dim P As Double


        Iyy = Shape_Iyy(ShapeID, A, B, C, D)
        Izz = Shape_Izz(ShapeID, A, B, C, D)
        Iyz = Shape_Iyz(ShapeID, A, B, C, D)

        ' These are exact Double comparisons, so a product of inertia that is only near zero still
        ' goes through the arctangent branch.
        If Iyz = 0 Then
            P = 0
        ElseIf Iyy - Izz = 0 Then
            P = Math.PI / 4
        Else
            P = Math.Atan(-2 * Iyz / (Iyy - Izz)) / 2
        End If
        PrincipalAngle = P

    End Function


End Module
