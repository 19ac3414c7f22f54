' Builds one quadrilateral mesh patch, picked by an integer component code, from a comma-separated
' parameter string, and returns it as a ModelData. Each case runs the same steps. It splits the
' string and parses the fields with Val, creates a fixed number of nodes with AddNode(0, 0, 0),
' then overwrites their x and y by 1-based index (and z for codes 1 to 3). Next it adds
' SolidQuadrilateral elements that name those node numbers and, for some codes, passes the patch
' to ZRotateSingleComp_F according to a 1 to 4 selector. Because the element lists are written
' against the node numbering, any change to node order or count must be matched in the AddElement
' calls.
Imports System.Math

Partial Friend Class MeshTools

#Region "  SINGLE COMPS  "

    ''' <summary>
    ''' Dispatches on ComponentIndex and returns the filled ModelData. If the code has no matching
    ''' Case, it returns the freshly constructed ModelData with nothing added. Neither parameter is
    ''' reassigned here, so passing them ByRef has no effect on the caller. Any runtime error in any
    ''' case jumps to ErrorHandler, so callers must expect Nothing as well as a mesh.
    ''' </summary>
    Public Shared Function SingleComps_F(ByRef ComponentIndex As Integer, ByRef InpString As String) As ModelData

        Dim Substrings() As String
        Dim i, j, k, CompCount As Integer
        Dim Resultdata As ModelData

        Dim ElCount As Integer

        Dim RotationAngle As Integer

        ' These locals are shared by all cases. Because only one Case runs per call, each case
        ' sets the ones it reads before using them.
        Dim xx, pitch, radius, theta, thetastep, thicknessc, YOffset As Double
        Dim checker1 As Double
        ' This starts at 8 and is only overwritten by codes 1 to 3, which read it from the string.
        ' Code 20 relies on this initial 8 to split its quarter arc into 8 steps of 11.25 degrees.
        Dim QuarterCount As Integer = 8

        ' Indices 1 to 13 hold the radial stations for codes 1 to 3, and index 0 is never read.
        ' The stations run from 10 to 44, so dims(j) - 10 spans 0 to 34, which matches checker1.
        Dim dims(13) As Double

        '-------------------------------------------------------
        Dim r As Double

        Dim ThicknessRect As Double

        ' A missing field (Substrings index out of range) or a failure inside ModelData or
        ' ZRotateSingleComp_F lands here. Non-numeric text does not, because Val returns 0 for it,
        ' and the mesh is then built with zeros.
        On Error GoTo ErrorHandler

        ' Every case writes into this one object, and it is what gets returned on success.
        Resultdata = New ModelData(False)

        Select Case ComponentIndex

            ' Builds a graded annular quarter sector lifted onto a sphere of the given radius.
            ' There are QuarterCount + 1 rays from 0 to 90 degrees with 13 radial stations on each
            ' ray.
            Case 1 'Annular Sectors A 0
                ' Expected fields are thicknessc, radius, QuarterCount, in that order. Extra
                ' fields are ignored.
                Substrings = Split(InpString, ",")
                thicknessc = Val(Substrings(0))
                radius = Val(Substrings(1))
                ' Val returns a Double and the assignment rounds it to an Integer, so "2.5"
                ' becomes 2. QuarterCount sets both the node count and the angular step.
                QuarterCount = Val(Substrings(2))

                'create nodes 
                For i = 1 To (QuarterCount + 1) * 13
                    ' Nodes are created first so the indexed writes below have slots to fill. For
                    ' QuarterCount = 8 that is 9 rays × 13 = 117 nodes, numbered ray by ray.
                    Resultdata.AddNode(0, 0, 0)
                Next i

                ' The gaps between stations are 1, 1, 2, 2.5, 3, 3.5, 4, 4, 4, 4, 3, 2. Spacing is
                ' finest at the inner edge, widest in the middle and narrows again toward the
                ' outer edge.
                dims(1) = 10 + 0
                dims(2) = 11 + 0
                dims(3) = 12 + 0
                dims(4) = 14 + 0
                dims(5) = 16.5 + 0
                dims(6) = 19.5 + 0
                dims(7) = 23 + 0
                dims(8) = 27 + 0
                dims(9) = 31 + 0
                dims(10) = 35 + 0
                dims(11) = 39 + 0
                dims(12) = 42 + 0
                dims(13) = 44 + 0

                ' The ray angle step. With QuarterCount = 8 this is pi/16, or 11.25 degrees, and
                ' the last ray lands exactly on 90 degrees.
                thetastep = PI / 2 / QuarterCount

                ' There are 12 quads between two neighbouring rays (13 stations give 12 gaps) and
                ' QuarterCount strips of them.
                CompCount = 12 * QuarterCount

                ' This is the full span dims(13) - dims(1), so station j maps linearly from
                ' thicknessc (j = 1) to radius (j = 13).
                checker1 = 34
                ' The radial distance covered between the inner edge at thicknessc and the outer
                ' edge at radius.
                pitch = (radius - thicknessc)
                theta = 0

                k = 0
                ' Node k = (i - 1) × 13 + j, so consecutive nodes run outward along one ray and
                ' the next ray starts 13 numbers later. The element loop below depends on this
                ' numbering.
                For i = 1 To QuarterCount + 1

                    For j = 1 To 13
                        k = k + 1
                        ' Polar-to-Cartesian conversion for x. Example: thicknessc = 2 and radius
                        ' = 36 give pitch = 34 and a station radius of dims(j) - 8. That is 2 at j
                        ' = 1, 8.5 at j = 5 and 36 at j = 13.
                        Resultdata(k, False) = (pitch / checker1 * (dims(j) - 10) + thicknessc) * Math.Cos(theta)
                        Resultdata.YGlobal(k, False) = (pitch / checker1 * (dims(j) - 10) + thicknessc) * Math.Sin(theta)
                    Next j
                    theta = theta + thetastep
                Next i


                ' Runs after every x and y is set, because it reads them back from Resultdata.
                For i = 1 To k
                    ' The in-plane distance from the origin, recomputed from the stored
                    ' coordinates rather than kept from the loop above.
                    r = Math.Sqrt(Resultdata(i, False) * Resultdata(i, False) + Resultdata.YGlobal(i, False) * Resultdata.YGlobal(i, False))
                    ' Puts each node on the sphere of radius radius centred at the origin. With
                    ' radius = 36, r = 2 gives z ≈ 35.94 and r = 36 gives z = 0. Abs keeps the
                    ' square root real when rounding makes r slightly exceed radius.
                    Resultdata.ZGlobal(i, False) = Math.Sqrt(Math.Abs(radius * radius - (r * r)))
                Next i

                ElCount = 0
                For i = 1 To CompCount
                    ' Each quad joins stations e+1 and e+2 on one ray to the same stations (+13)
                    ' on the next ray. With ElCount = 0 this gives {1, 2, 15, 14}.
                    Resultdata.AddElement(ShapeType.SolidQuadrilateral, {ElCount + 1, ElCount + 2, ElCount + 2 + 13, ElCount + 1 + 13})
                    ElCount = ElCount + 2
                    ' ElCount normally advances by 1. When it reaches a multiple of 13 (13, 26,
                    ' ...) the -1 is skipped, so it jumps by 2 past the end of the strip. This
                    ' keeps any quad from joining the outer node of one ray to the inner node of
                    ' the next. Traced, ElCount runs 0 to 11, then 13 to 24, then 26 onward.
                    If ElCount Mod 13 <> 0 Then
                        ElCount = ElCount - 1
                    End If
                Next i

            ' The same planform as code 1 but with different station grading. The z profile is a
            ' spherical cap over most of the span and a small circular rounding near the outer
            ' edge.
            Case 2 'Annular Sectors B and H
                Substrings = Split(InpString, ",")
                ' Expected fields are thicknessc, radius, ThicknessRect, QuarterCount.
                thicknessc = Val(Substrings(0))
                radius = Val(Substrings(1))
                ThicknessRect = Val(Substrings(2))

                QuarterCount = Val(Substrings(3))

                'create nodes 
                For i = 1 To (QuarterCount + 1) * 13
                    Resultdata.AddNode(0, 0, 0)
                Next i

                ' The gaps here are 1, 1, 2, 3, 5, 5, 6, 6, 3, 1, 0.5, 0.5, which sum to 34.
                ' Stations are coarse in the middle and packed tightly at the outer edge where the
                ' rounding profile takes over.
                dims(1) = 10 + 0
                dims(2) = 11 + 0
                dims(3) = 12 + 0
                dims(4) = 14 + 0
                dims(5) = 17 + 0
                dims(6) = 22 + 0
                dims(7) = 27 + 0
                dims(8) = 33 + 0
                dims(9) = 39 + 0
                dims(10) = 42 + 0
                dims(11) = 43 + 0
                dims(12) = 43.5 + 0
                dims(13) = 44 + 0


                thetastep = PI / 2 / QuarterCount

                CompCount = 12 * QuarterCount

                checker1 = 34
                pitch = (radius - thicknessc)
                theta = 0

                k = 0
                For i = 1 To QuarterCount + 1

                    For j = 1 To 13
                        k = k + 1
                        Resultdata(k, False) = (pitch / checker1 * (dims(j) - 10) + thicknessc) * Math.Cos(theta)
                        Resultdata.YGlobal(k, False) = (pitch / checker1 * (dims(j) - 10) + thicknessc) * Math.Sin(theta)
                    Next j
                    theta = theta + thetastep
                Next i

                ' These names are declared inside the Case block, so each Case has its own copies
                ' and code 3 can declare them again.
                Dim sphradius As Double
                Dim spherethick As Double
                Dim spradius As Double
                Dim cylradius As Double
                Dim cylSpan As Double

                Dim t2 As Double

                ' Example with radius = 10 and ThicknessRect = 5: spradius = 20, sphradius = 20,
                ' spherethick = 3.87 - 2.275 = 1.595, cylradius = 10 and cylSpan = 1.
                spradius = radius * 2

                sphradius = spradius
                spherethick = 0.1935 * spradius - 0.455 * ThicknessRect
                cylradius = ThicknessRect * 2
                cylSpan = cylradius * 0.1
                ' t2 is how far inside the outer edge the profile switches from the cap to the
                ' rounding formula. With cylSpan = 1, t2 = 1 - cos 55° ≈ 0.4264, so the switch is
                ' at r ≈ 9.5736 for radius = 10.
                t2 = cylSpan * (1 - Math.Cos(55 * PI / 180))

                For i = 1 To k
                    r = Math.Sqrt(Resultdata(i, False) * Resultdata(i, False) + Resultdata.YGlobal(i, False) * Resultdata.YGlobal(i, False))
                    If r < radius - t2 Then
                        ' The two spherethick terms cancel, leaving z = radius - (sphradius -
                        ' sqrt(sphradius² - r²)), which is radius minus the sagitta of the sphere
                        ' at r. At r = 0, z equals radius, 10 in the example.
                        Resultdata.ZGlobal(i, False) = Math.Sqrt(Math.Abs(sphradius ^ 2 - (r ^ 2))) - sphradius + spherethick + (radius - spherethick)
                    Else
                        ' A circle of radius cylSpan centred at r = radius - cylSpan, raised by
                        ' radius - spherethick. At r = radius the square root is 0, so z = radius
                        ' - spherethick, which is 8.405 in the example.
                        Resultdata.ZGlobal(i, False) = Math.Sqrt(Math.Abs(cylSpan ^ 2 - (r - radius + cylSpan) ^ 2)) + (radius - spherethick)
                    End If
                Next i

                ElCount = 0
                For i = 1 To CompCount
                    ' The same strip numbering and skip as code 1, since the node layout (13 per
                    ' ray) is identical.
                    Resultdata.AddElement(ShapeType.SolidQuadrilateral, {ElCount + 1, ElCount + 2, ElCount + 2 + 13, ElCount + 1 + 13})
                    ElCount = ElCount + 2
                    If ElCount Mod 13 <> 0 Then
                        ElCount = ElCount - 1
                    End If
                Next i

            ' Identical to code 2 in parsing, station grading, node and element layout. Only the
            ' z-profile constants below differ.
            Case 3 'Annular Sectors B and H
                Substrings = Split(InpString, ",")
                thicknessc = Val(Substrings(0))
                radius = Val(Substrings(1))
                ThicknessRect = Val(Substrings(2))

                QuarterCount = Val(Substrings(3))

                'create nodes 
                For i = 1 To (QuarterCount + 1) * 13
                    Resultdata.AddNode(0, 0, 0)
                Next i

                dims(1) = 10 + 0
                dims(2) = 11 + 0
                dims(3) = 12 + 0
                dims(4) = 14 + 0
                dims(5) = 17 + 0
                dims(6) = 22 + 0
                dims(7) = 27 + 0
                dims(8) = 33 + 0
                dims(9) = 39 + 0
                dims(10) = 42 + 0
                dims(11) = 43 + 0
                dims(12) = 43.5 + 0
                dims(13) = 44 + 0


                thetastep = PI / 2 / QuarterCount

                CompCount = 12 * QuarterCount

                checker1 = 34
                pitch = (radius - thicknessc)
                theta = 0

                k = 0
                For i = 1 To QuarterCount + 1

                    For j = 1 To 13
                        k = k + 1
                        Resultdata(k, False) = (pitch / checker1 * (dims(j) - 10) + thicknessc) * Math.Cos(theta)
                        Resultdata.YGlobal(k, False) = (pitch / checker1 * (dims(j) - 10) + thicknessc) * Math.Sin(theta)
                    Next j
                    theta = theta + thetastep
                Next i

                Dim sphradius As Double
                Dim spherethick As Double
                Dim spradius As Double
                Dim cylradius As Double
                Dim cylSpan As Double

                Dim t2 As Double

                spradius = radius * 2

                ' The cap sphere is 0.8 × 2 × radius here instead of 2 × radius. With radius = 10
                ' and ThicknessRect = 5: sphradius = 16, spherethick = 5.1 - 3.175 = 1.925,
                ' cylSpan = 1.54 and t2 ≈ 0.6567.
                sphradius = 0.8 * spradius
                spherethick = 0.255 * spradius - 0.635 * ThicknessRect
                cylradius = ThicknessRect * 2
                cylSpan = cylradius * 0.154
                t2 = cylSpan * (1 - Math.Cos(55 * PI / 180))

                For i = 1 To k
                    r = Math.Sqrt(Resultdata(i, False) * Resultdata(i, False) + Resultdata.YGlobal(i, False) * Resultdata.YGlobal(i, False))
                    If r < radius - t2 Then
                        ' As in code 2, spherethick cancels. At r = 0, z = radius (10 in the
                        ' example) even though the sphere is smaller.
                        Resultdata.ZGlobal(i, False) = Math.Sqrt(Math.Abs(sphradius ^ 2 - (r ^ 2))) - sphradius + spherethick + (radius - spherethick)
                    Else
                        ' At r = radius this gives z = radius - spherethick, which is 8.075 with
                        ' the example values.
                        Resultdata.ZGlobal(i, False) = Math.Sqrt(Math.Abs(cylSpan ^ 2 - (r - radius + cylSpan) ^ 2)) + (radius - spherethick)
                    End If
                Next i

                ElCount = 0
                For i = 1 To CompCount
                    Resultdata.AddElement(ShapeType.SolidQuadrilateral, {ElCount + 1, ElCount + 2, ElCount + 2 + 13, ElCount + 1 + 13})
                    ElCount = ElCount + 2
                    If ElCount Mod 13 <> 0 Then
                        ElCount = ElCount - 1
                    End If
                Next i


            ' A fixed quarter-disc pattern of 61 nodes and 48 quads, defined on a unit scale and
            ' then multiplied by radius. The z coordinates stay as AddNode set them.
            Case 14 'Triangular element
                ' Expected fields are radius, then a rotation selector from 1 to 4.
                Substrings = Split(InpString, ",")

                radius = Val(Substrings(0))
                RotationAngle = Val(Substrings(1))

                For j = 1 To 61
                    Resultdata.AddNode(0, 0, 0)
                Next

                ' Nodes 1 to 9 lie on the x axis at eighths from 0 to 1. Nodes 1, 10, 19, 28, 37,
                ' 46, 53, 58 and 61 climb the y axis in eighths. The last node of each row forms
                ' the outer edge, at distance about 1 from node 1 (0.9808² + 0.1951² ≈ 1 for node
                ' 18).
                Resultdata(1, False) = 0.0#
                Resultdata.YGlobal(1, False) = 0.0#
                Resultdata(2, False) = 1 / 8
                Resultdata.YGlobal(2, False) = 0.0#
                Resultdata(3, False) = 1 / 4
                Resultdata.YGlobal(3, False) = 0.0#
                Resultdata(4, False) = 3 / 8
                Resultdata.YGlobal(4, False) = 0.0#
                Resultdata(5, False) = 1 / 2
                Resultdata.YGlobal(5, False) = 0.0#
                Resultdata(6, False) = 5 / 8
                Resultdata.YGlobal(6, False) = 0.0#
                Resultdata(7, False) = 3 / 4
                Resultdata.YGlobal(7, False) = 0.0#
                Resultdata(8, False) = 7 / 8
                Resultdata.YGlobal(8, False) = 0.0#
                Resultdata(9, False) = 1
                Resultdata.YGlobal(9, False) = 0.0#

                ' Rows 10 to 18, 19 to 27 and 28 to 36 each have 9 nodes, so the lower part is a
                ' regular 8-wide grid. Each row's quads pair node n with node n + 9.
                Resultdata(10, False) = 0.0# 'x10
                Resultdata.YGlobal(10, False) = 0.125# 'y10
                Resultdata(11, False) = 0.125# 'x11
                Resultdata.YGlobal(11, False) = 0.0885# 'y11
                Resultdata(12, False) = 0.2134# 'x12
                Resultdata.YGlobal(12, False) = 0.08825# 'y12
                Resultdata(13, False) = 0.3384# 'x13
                Resultdata.YGlobal(13, False) = 0.0884# 'y13
                Resultdata(14, False) = 0.4634# 'x14
                Resultdata.YGlobal(14, False) = 0.0884# 'y14
                Resultdata(15, False) = 0.57935# 'x15
                Resultdata.YGlobal(15, False) = 0.1105# 'y15
                Resultdata(16, False) = 0.6951# 'x16
                Resultdata.YGlobal(16, False) = 0.1326# 'y16
                Resultdata(17, False) = 0.83795# 'x17
                Resultdata.YGlobal(17, False) = 0.16385# 'y17
                Resultdata(18, False) = 0.9808# 'x18
                Resultdata.YGlobal(18, False) = 0.1951# 'y18

                Resultdata(19, False) = 0.0# 'x19
                Resultdata.YGlobal(19, False) = 0.25# 'y19
                Resultdata(20, False) = 0.0884# 'x20
                Resultdata.YGlobal(20, False) = 0.2134# 'y20
                Resultdata(21, False) = 0.1768# 'x21
                Resultdata.YGlobal(21, False) = 0.1768# 'y21
                Resultdata(22, False) = 0.3018# 'x22
                Resultdata.YGlobal(22, False) = 0.1768# 'y22
                Resultdata(23, False) = 0.4268# 'x23
                Resultdata.YGlobal(23, False) = 0.1768# 'y23
                Resultdata(24, False) = 0.5335# 'x24
                Resultdata.YGlobal(24, False) = 0.221# 'y24
                Resultdata(25, False) = 0.6402# 'x25
                Resultdata.YGlobal(25, False) = 0.2652# 'y25
                Resultdata(26, False) = 0.7821# 'x26
                Resultdata.YGlobal(26, False) = 0.32395# 'y26
                Resultdata(27, False) = 0.9239# 'x27
                Resultdata.YGlobal(27, False) = 0.3827# 'y27

                Resultdata(28, False) = 0.0# 'x28
                Resultdata.YGlobal(28, False) = 0.375# 'y28
                Resultdata(29, False) = 0.0884# 'x29
                Resultdata.YGlobal(29, False) = 0.3384# 'y29
                Resultdata(30, False) = 0.1768# 'x30
                Resultdata.YGlobal(30, False) = 0.3018# 'y30
                Resultdata(31, False) = 0.2835# 'x31
                Resultdata.YGlobal(31, False) = 0.2835# 'y31
                Resultdata(32, False) = 0.39015# 'x32
                Resultdata.YGlobal(32, False) = 0.2652# 'y32
                Resultdata(33, False) = 0.4877# 'x33
                Resultdata.YGlobal(33, False) = 0.3314# 'y33
                Resultdata(34, False) = 0.5866# 'x34
                Resultdata.YGlobal(34, False) = 0.39775# 'y34
                Resultdata(35, False) = 0.7004# 'x35
                Resultdata.YGlobal(35, False) = 0.47133# 'y35
                Resultdata(36, False) = 0.8315# 'x36
                Resultdata.YGlobal(36, False) = 0.5556# 'y36

                ' This row bends. Nodes 37 to 41 run from the y axis down to (0.3535, 0.3535), and
                ' nodes 41 to 45 follow the diagonal x = y out to (0.7071, 0.7071). The upper rows
                ' below attach to that diagonal part.
                Resultdata(37, False) = 0.0# 'x37
                Resultdata.YGlobal(37, False) = 0.5# 'y37
                Resultdata(38, False) = 0.0884# 'x38
                Resultdata.YGlobal(38, False) = 0.4634# 'y38
                Resultdata(39, False) = 0.1768# 'x39
                Resultdata.YGlobal(39, False) = 0.4268# 'y39
                Resultdata(40, False) = 0.2652# 'x40
                Resultdata.YGlobal(40, False) = 0.3902# 'y40
                Resultdata(41, False) = 0.3535# 'x41
                Resultdata.YGlobal(41, False) = 0.3535# 'y41
                Resultdata(42, False) = 0.4419# 'x42
                Resultdata.YGlobal(42, False) = 0.4419# 'y42
                Resultdata(43, False) = 0.5303# 'x43
                Resultdata.YGlobal(43, False) = 0.5303# 'y43
                Resultdata(44, False) = 0.6187# 'x44
                Resultdata.YGlobal(44, False) = 0.6187# 'y44
                Resultdata(45, False) = 0.7071# 'x45
                Resultdata.YGlobal(45, False) = 0.7071# 'y45

                ' The rows above the diagonal shrink to 7, 5 and 4 nodes. Their last nodes (52,
                ' 57, 60, 61) continue the outer edge from 45 round to (0, 1).
                Resultdata(46, False) = 0.0
                Resultdata.YGlobal(46, False) = 0.625#
                Resultdata(47, False) = 0.1105#
                Resultdata.YGlobal(47, False) = 0.57935#
                Resultdata(48, False) = 0.221#
                Resultdata.YGlobal(48, False) = 0.5335#
                Resultdata(49, False) = 0.3315#
                Resultdata.YGlobal(49, False) = 0.4877#
                Resultdata(50, False) = 0.3978#
                Resultdata.YGlobal(50, False) = 0.5853#
                Resultdata(51, False) = 0.4765#
                Resultdata.YGlobal(51, False) = 0.7084#
                Resultdata(52, False) = 0.5556#
                Resultdata.YGlobal(52, False) = 0.8315#

                Resultdata(53, False) = 0.0
                Resultdata.YGlobal(53, False) = 0.75#
                Resultdata(54, False) = 0.1326#
                Resultdata.YGlobal(54, False) = 0.6951#
                Resultdata(55, False) = 0.2652#
                Resultdata.YGlobal(55, False) = 0.6402#
                Resultdata(56, False) = 0.32395#
                Resultdata.YGlobal(56, False) = 0.78205#
                Resultdata(57, False) = 0.3827#
                Resultdata.YGlobal(57, False) = 0.9239#

                Resultdata(58, False) = 0.0
                Resultdata.YGlobal(58, False) = 0.875#
                Resultdata(59, False) = 0.16385#
                Resultdata.YGlobal(59, False) = 0.83795#
                Resultdata(60, False) = 0.1951#
                Resultdata.YGlobal(60, False) = 0.9808#
                Resultdata(61, False) = 0.0#
                Resultdata.YGlobal(61, False) = 1.0#

                ' Scaling happens only after every unit coordinate is written, so the table above
                ' must stay in unit form. For radius = 2, node 9 ends at (2, 0) and node 61 at (0,
                ' 2).
                For i = 1 To 61
                    Resultdata(i, False) = Resultdata(i, False) * radius
                    Resultdata.YGlobal(i, False) = Resultdata.YGlobal(i, False) * radius
                Next

                ' Four rows of 8 quads cover the regular grid, each quad written as {n, n+1, n+10,
                ' n+9}.
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {1, 2, 11, 10})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {2, 3, 12, 11})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {3, 4, 13, 12})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {4, 5, 14, 13})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {5, 6, 15, 14})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {6, 7, 16, 15})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {7, 8, 17, 16})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {8, 9, 18, 17})

                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {10, 11, 20, 19})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {11, 12, 21, 20})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {12, 13, 22, 21})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {13, 14, 23, 22})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {14, 15, 24, 23})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {15, 16, 25, 24})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {16, 17, 26, 25})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {17, 18, 27, 26})

                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {19, 20, 29, 28})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {20, 21, 30, 29})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {21, 22, 31, 30})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {22, 23, 32, 31})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {23, 24, 33, 32})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {24, 25, 34, 33})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {25, 26, 35, 34})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {26, 27, 36, 35})

                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {28, 29, 38, 37})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {29, 30, 39, 38})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {30, 31, 40, 39})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {31, 32, 41, 40})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {32, 33, 42, 41})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {33, 34, 43, 42})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {34, 35, 44, 43})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {35, 36, 45, 44})

                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {37, 38, 47, 46})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {38, 39, 48, 47})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {39, 40, 49, 48})
                ' This quad closes the strip against the diagonal by using nodes 41 and 42 of the
                ' bent row as two of its corners. That is why the row has 4 quads, not 8.
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {40, 41, 42, 49})

                ' From here, each upper strip has 4 quads. The rightmost quad of each strip uses
                ' two diagonal nodes (42 to 45) as its lower edge, so the pattern turns from
                ' horizontal rows to columns along x = y.
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {46, 47, 54, 53})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {47, 48, 55, 54})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {48, 49, 50, 55})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {49, 42, 43, 50})


                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {53, 54, 59, 58})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {54, 55, 56, 59})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {55, 50, 51, 56})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {50, 43, 44, 51})

                ' The last strip reaches the top corner: {58, 59, 60, 61} meets the y axis at node
                ' 61.
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {58, 59, 60, 61})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {59, 56, 57, 60})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {56, 51, 52, 57})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {51, 44, 45, 52})

                ' RotationAngle is a selector, not an angle. Value 2 passes -270, 3 passes -180
                ' and 4 passes -90 to ZRotateSingleComp_F; 1 or any other value leaves the patch
                ' as built.
                If RotationAngle = 2 Then
                    ZRotateSingleComp_F(Resultdata, -270)
                End If
                If RotationAngle = 3 Then
                    ZRotateSingleComp_F(Resultdata, -180)
                End If
                If RotationAngle = 4 Then
                    ZRotateSingleComp_F(Resultdata, -90)
                End If

            ' A quarter fan of 6 rays at 18-degree steps, each with 5 nodes. Four extra nodes fill
            ' the gap between the fan's innermost arc and the origin.
            Case 40 'Triangular element half 8 oct mesh part 1
                ' Expected fields are radius, then the 1 to 4 selector, which here picks both the
                ' fill layout and the rotation.
                Substrings = Split(InpString, ",")

                radius = Val(Substrings(0))
                RotationAngle = Val(Substrings(1))

                ' 30 fan nodes (6 rays × 5) plus the 4 fill nodes 31 to 34.
                For j = 1 To 34
                    Resultdata.AddNode(0, 0, 0)
                Next

                j = 1
                ' i is the ray angle in degrees: 0, 18, 36, 54, 72, 90. The first node of each ray
                ' sits at 0.125 × radius, so rays start at nodes 1, 6, 11, 16, 21 and 26.
                For i = 0 To 90 Step 18
                    Resultdata(j, False) = 0.125 * radius * Math.Cos(i * PI / 180)
                    Resultdata.YGlobal(j, False) = 0.125 * radius * Math.Sin(i * PI / 180)
                    j = j + 1


                    ' The remaining four nodes of the ray are at 0.25, 0.5, 0.75 and 1.0 × radius.
                    ' With radius = 8 the ray has nodes at distances 1, 2, 4, 6 and 8.
                    For k = 1 To 4
                        Resultdata(j, False) = k * 0.25 * radius * Math.Cos(i * PI / 180)
                        Resultdata.YGlobal(j, False) = k * 0.25 * radius * Math.Sin(i * PI / 180)
                        j = j + 1
                    Next
                Next

                ' Selectors 1 and 3 put the fill nodes on the x axis, under the inner nodes of the
                ' 90-, 72-, 54- and 36-degree rays. Node 32's x is 0.125r cos 72°, the same as
                ' node 21's x. Node 31 is at the origin because cos(pi/2) is effectively 0.
                If RotationAngle = 1 Or RotationAngle = 3 Then
                    Resultdata(31, False) = Math.Cos(PI / 2) * radius * 0.125
                    Resultdata.YGlobal(31, False) = 0
                    Resultdata(32, False) = Math.Cos(0.4 * PI) * radius * 0.125
                    Resultdata.YGlobal(32, False) = 0
                    Resultdata(33, False) = Math.Cos(0.3 * PI) * radius * 0.125
                    Resultdata.YGlobal(33, False) = 0
                    Resultdata(34, False) = Math.Cos(0.2 * PI) * radius * 0.125
                    Resultdata.YGlobal(34, False) = 0
                End If

                ' Selectors 2 and 4 put the fill nodes on the y axis instead. Since cos 72° = sin
                ' 18°, node 32 is level with node 6, node 33 with node 11 and node 34 with node
                ' 16.
                If RotationAngle = 2 Or RotationAngle = 4 Then
                    Resultdata.YGlobal(31, False) = Math.Cos(PI / 2) * radius * 0.125
                    Resultdata(31, False) = 0
                    Resultdata.YGlobal(32, False) = Math.Cos(0.4 * PI) * radius * 0.125
                    Resultdata(32, False) = 0
                    Resultdata.YGlobal(33, False) = Math.Cos(0.3 * PI) * radius * 0.125
                    Resultdata(33, False) = 0
                    Resultdata.YGlobal(34, False) = Math.Cos(0.2 * PI) * radius * 0.125
                    Resultdata(34, False) = 0
                End If

                ' Five strips of 4 quads join ray m's nodes to the matching nodes of the next ray
                ' (+5), starting with {1, 2, 7, 6}.
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {1, 2, 7, 6})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {2, 3, 8, 7})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {3, 4, 9, 8})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {4, 5, 10, 9})

                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {6, 7, 12, 11})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {7, 8, 13, 12})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {8, 9, 14, 13})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {9, 10, 15, 14})

                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {11, 12, 17, 16})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {12, 13, 18, 17})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {13, 14, 19, 18})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {14, 15, 20, 19})

                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {16, 17, 22, 21})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {17, 18, 23, 22})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {18, 19, 24, 23})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {19, 20, 25, 24})

                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {21, 22, 27, 26})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {22, 23, 28, 27})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {23, 24, 29, 28})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {24, 25, 30, 29})

                ' Four quads fill the region between the x-axis fill nodes and the inner arc. Each
                ' uses two fill nodes and two inner-arc nodes, ending with {34, 1, 6, 11} at node
                ' 1 on the x axis.
                If RotationAngle = 1 Or RotationAngle = 3 Then
                    Resultdata.AddElement(ShapeType.SolidQuadrilateral, {31, 32, 21, 26})
                    Resultdata.AddElement(ShapeType.SolidQuadrilateral, {32, 33, 16, 21})
                    Resultdata.AddElement(ShapeType.SolidQuadrilateral, {33, 34, 11, 16})
                    Resultdata.AddElement(ShapeType.SolidQuadrilateral, {34, 1, 6, 11})
                End If

                ' The mirror fill for the y-axis layout. It starts at node 31 (origin) and node 1
                ' and ends at node 26 on the y axis. The winding is reversed to match the swapped
                ' layout.
                If RotationAngle = 2 Or RotationAngle = 4 Then
                    Resultdata.AddElement(ShapeType.SolidQuadrilateral, {32, 31, 1, 6})
                    Resultdata.AddElement(ShapeType.SolidQuadrilateral, {33, 32, 6, 11})
                    Resultdata.AddElement(ShapeType.SolidQuadrilateral, {34, 33, 11, 16})
                    Resultdata.AddElement(ShapeType.SolidQuadrilateral, {26, 34, 16, 21})
                End If

                ' Same selector-to-rotation mapping as code 14. The rotation is applied after the
                ' x- or y-axis fill has been chosen.
                If RotationAngle = 2 Then
                    ZRotateSingleComp_F(Resultdata, -270)
                End If
                If RotationAngle = 3 Then
                    ZRotateSingleComp_F(Resultdata, -180)
                End If
                If RotationAngle = 4 Then
                    ZRotateSingleComp_F(Resultdata, -90)
                End If


            ' A band between two sides of a square of half-side xx/2 and a quarter circle of the
            ' given radius, meshed as 8 segments × 2 quads.
            Case 20 'Rectangular element half 8 oct mesh part 1
                Substrings = Split(InpString, ",")

                ' Expected fields are xx, radius, then the 1 to 4 selector.
                xx = Val(Substrings(0))
                radius = Val(Substrings(1))
                RotationAngle = Val(Substrings(2))

                For j = 1 To 27
                    Resultdata.AddNode(0, 0, 0)
                Next

                ' QuarterCount is not read from the string here, so it keeps its initial 8 and
                ' theta = pi/16. Eight steps then reach 90 degrees at node 18.
                theta = (PI / 2) / QuarterCount

                pitch = xx / 2

                ' Nodes 1 to 9 trace an L. They go down x = -pitch from (-pitch, 0) to the corner
                ' (-pitch, -pitch), then along y = -pitch to (0, -pitch), each in quarter steps.
                Resultdata(1, False) = -pitch
                Resultdata.YGlobal(1, False) = 0

                Resultdata(2, False) = -pitch
                Resultdata.YGlobal(2, False) = -pitch / 4

                Resultdata(3, False) = -pitch
                Resultdata.YGlobal(3, False) = -2 * pitch / 4

                Resultdata(4, False) = -pitch
                Resultdata.YGlobal(4, False) = -3 * pitch / 4

                Resultdata(5, False) = -pitch
                Resultdata.YGlobal(5, False) = -pitch

                Resultdata(6, False) = -3 * pitch / 4
                Resultdata.YGlobal(6, False) = -pitch

                Resultdata(7, False) = -2 * pitch / 4
                Resultdata.YGlobal(7, False) = -pitch

                Resultdata(8, False) = -1 * pitch / 4
                Resultdata.YGlobal(8, False) = -pitch

                Resultdata(9, False) = 0
                Resultdata.YGlobal(9, False) = -pitch

                ' Nodes 10 to 18 lie on the circle of radius radius in the third quadrant, from
                ' (-radius, 0) to (0, -radius). With radius = 5, node 14 is at (-3.536, -3.536).
                Resultdata(10, False) = -radius
                Resultdata.YGlobal(10, False) = 0

                Resultdata(11, False) = -radius * Math.Cos(theta)
                Resultdata.YGlobal(11, False) = -radius * Math.Sin(theta)

                Resultdata(12, False) = -radius * Math.Cos(theta * 2)
                Resultdata.YGlobal(12, False) = -radius * Math.Sin(theta * 2)

                Resultdata(13, False) = -radius * Math.Cos(theta * 3)
                Resultdata.YGlobal(13, False) = -radius * Math.Sin(theta * 3)

                Resultdata(14, False) = -radius * Math.Cos(theta * 4)
                Resultdata.YGlobal(14, False) = -radius * Math.Sin(theta * 4)

                Resultdata(15, False) = -radius * Math.Cos(theta * 5)
                Resultdata.YGlobal(15, False) = -radius * Math.Sin(theta * 5)

                Resultdata(16, False) = -radius * Math.Cos(theta * 6)
                Resultdata.YGlobal(16, False) = -radius * Math.Sin(theta * 6)

                Resultdata(17, False) = -radius * Math.Cos(theta * 7)
                Resultdata.YGlobal(17, False) = -radius * Math.Sin(theta * 7)

                Resultdata(18, False) = -radius * Math.Cos(theta * 8)
                Resultdata.YGlobal(18, False) = -radius * Math.Sin(theta * 8)

                ' Nodes 19 to 27 are midpoints between each L node and the arc node with the same
                ' position in its row. They depend on 1 to 18 being set first. With xx = 4 and
                ' radius = 5, node 23 is midway between (-2, -2) and (-3.536, -3.536), at (-2.768,
                ' -2.768).
                Resultdata(19, False) = (Resultdata(1, False) + Resultdata(10, False)) / 2
                Resultdata.YGlobal(19, False) = (Resultdata.YGlobal(1, False) + Resultdata.YGlobal(10, False)) / 2

                Resultdata(20, False) = (Resultdata(2, False) + Resultdata(11, False)) / 2
                Resultdata.YGlobal(20, False) = (Resultdata.YGlobal(2, False) + Resultdata.YGlobal(11, False)) / 2

                Resultdata(21, False) = (Resultdata(3, False) + Resultdata(12, False)) / 2
                Resultdata.YGlobal(21, False) = (Resultdata.YGlobal(3, False) + Resultdata.YGlobal(12, False)) / 2

                Resultdata(22, False) = (Resultdata(4, False) + Resultdata(13, False)) / 2
                Resultdata.YGlobal(22, False) = (Resultdata.YGlobal(4, False) + Resultdata.YGlobal(13, False)) / 2

                Resultdata(23, False) = (Resultdata(5, False) + Resultdata(14, False)) / 2
                Resultdata.YGlobal(23, False) = (Resultdata.YGlobal(5, False) + Resultdata.YGlobal(14, False)) / 2

                Resultdata(24, False) = (Resultdata(6, False) + Resultdata(15, False)) / 2
                Resultdata.YGlobal(24, False) = (Resultdata.YGlobal(6, False) + Resultdata.YGlobal(15, False)) / 2

                Resultdata(25, False) = (Resultdata(7, False) + Resultdata(16, False)) / 2
                Resultdata.YGlobal(25, False) = (Resultdata.YGlobal(7, False) + Resultdata.YGlobal(16, False)) / 2

                Resultdata(26, False) = (Resultdata(8, False) + Resultdata(17, False)) / 2
                Resultdata.YGlobal(26, False) = (Resultdata.YGlobal(8, False) + Resultdata.YGlobal(17, False)) / 2

                Resultdata(27, False) = (Resultdata(9, False) + Resultdata(18, False)) / 2
                Resultdata.YGlobal(27, False) = (Resultdata.YGlobal(9, False) + Resultdata.YGlobal(18, False)) / 2

                ' For each of the 8 segments, one quad runs from the L row to the midpoint row and
                ' one from the midpoint row to the arc row, giving 16 quads.
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {2, 20, 19, 1})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {20, 11, 10, 19})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {3, 21, 20, 2})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {21, 12, 11, 20})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {4, 22, 21, 3})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {22, 13, 12, 21})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {5, 23, 22, 4})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {23, 14, 13, 22})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {5, 6, 24, 23})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {23, 24, 15, 14})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {6, 7, 25, 24})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {24, 25, 16, 15})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {7, 8, 26, 25})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {25, 26, 17, 16})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {8, 9, 27, 26})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {26, 27, 18, 17})

                ' Codes 20, 21 and 22 use a different mapping from codes 14, 24 and 40. Selector 1
                ' passes -180, 2 passes -90 and 4 passes -270; 3 leaves the patch unrotated.
                If RotationAngle = 1 Then
                    ZRotateSingleComp_F(Resultdata, -180)
                End If
                If RotationAngle = 2 Then
                    ZRotateSingleComp_F(Resultdata, -90)
                End If
                If RotationAngle = 4 Then
                    ZRotateSingleComp_F(Resultdata, -270)
                End If

            ' The same L inner edge and element layout as code 20. The outer edge is straight
            ' segments in place of an arc.
            Case 21 'Small square element half 8 oct mesh part 1
                Substrings = Split(InpString, ",")

                ' Expected fields are xx, YOffset, then the 1 to 4 selector.
                xx = Val(Substrings(0))
                YOffset = Val(Substrings(1))
                RotationAngle = Val(Substrings(2))

                For j = 1 To 27
                    Resultdata.AddNode(0, 0, 0)
                Next

                theta = (PI / 2) / QuarterCount

                ' The outer edge's half-size is YOffset / 2, stored in radius so the shared
                ' coordinate pattern below can use it.
                radius = YOffset / 2
                pitch = xx / 2

                Resultdata(1, False) = -pitch
                Resultdata.YGlobal(1, False) = 0

                Resultdata(2, False) = -pitch
                Resultdata.YGlobal(2, False) = -pitch / 4

                Resultdata(3, False) = -pitch
                Resultdata.YGlobal(3, False) = -2 * pitch / 4

                Resultdata(4, False) = -pitch
                Resultdata.YGlobal(4, False) = -3 * pitch / 4

                Resultdata(5, False) = -pitch
                Resultdata.YGlobal(5, False) = -pitch

                Resultdata(6, False) = -3 * pitch / 4
                Resultdata.YGlobal(6, False) = -pitch

                Resultdata(7, False) = -2 * pitch / 4
                Resultdata.YGlobal(7, False) = -pitch

                Resultdata(8, False) = -1 * pitch / 4
                Resultdata.YGlobal(8, False) = -pitch

                Resultdata(9, False) = 0
                Resultdata.YGlobal(9, False) = -pitch

                ' Nodes 10 to 12 run down x = -radius and nodes 16 to 18 run along y = -radius.
                ' Each segment has length radius × tan(pi/8) ≈ 0.4142 × radius, split in two.
                Resultdata(10, False) = -radius
                Resultdata.YGlobal(10, False) = 0

                Resultdata(11, False) = -radius
                Resultdata.YGlobal(11, False) = -radius * Math.Tan(PI / 4 / 2) / 2

                Resultdata(12, False) = -radius
                Resultdata.YGlobal(12, False) = -radius * Math.Tan(PI / 4 / 2) / 1

                Resultdata(16, False) = -radius * Math.Tan(PI / 4 / 2) / 1
                Resultdata.YGlobal(16, False) = -radius

                Resultdata(17, False) = -radius * Math.Tan(PI / 4 / 2) / 2
                Resultdata.YGlobal(17, False) = -radius

                Resultdata(18, False) = 0
                Resultdata.YGlobal(18, False) = -radius

                ' Node 14 must come after 12 and 16, and nodes 13 and 15 after 14, because each is
                ' a midpoint of earlier nodes. With YOffset = 10, node 14 is the midpoint of (-5,
                ' -2.071) and (-2.071, -5), which is (-3.536, -3.536). That is the point code 20
                ' puts at 45 degrees for the same radius.
                Resultdata(14, False) = (Resultdata(12, False) + Resultdata(16, False)) / 2
                Resultdata.YGlobal(14, False) = (Resultdata.YGlobal(12, False) + Resultdata.YGlobal(16, False)) / 2

                Resultdata(13, False) = (Resultdata(12, False) + Resultdata(14, False)) / 2
                Resultdata.YGlobal(13, False) = (Resultdata.YGlobal(12, False) + Resultdata.YGlobal(14, False)) / 2

                Resultdata(15, False) = (Resultdata(14, False) + Resultdata(16, False)) / 2
                Resultdata.YGlobal(15, False) = (Resultdata.YGlobal(14, False) + Resultdata.YGlobal(16, False)) / 2

                ' The mid row is built the same way as in code 20, from the now-complete rows 1 to
                ' 18.
                Resultdata(19, False) = (Resultdata(1, False) + Resultdata(10, False)) / 2
                Resultdata.YGlobal(19, False) = (Resultdata.YGlobal(1, False) + Resultdata.YGlobal(10, False)) / 2

                Resultdata(20, False) = (Resultdata(2, False) + Resultdata(11, False)) / 2
                Resultdata.YGlobal(20, False) = (Resultdata.YGlobal(2, False) + Resultdata.YGlobal(11, False)) / 2

                Resultdata(21, False) = (Resultdata(3, False) + Resultdata(12, False)) / 2
                Resultdata.YGlobal(21, False) = (Resultdata.YGlobal(3, False) + Resultdata.YGlobal(12, False)) / 2

                Resultdata(22, False) = (Resultdata(4, False) + Resultdata(13, False)) / 2
                Resultdata.YGlobal(22, False) = (Resultdata.YGlobal(4, False) + Resultdata.YGlobal(13, False)) / 2

                Resultdata(23, False) = (Resultdata(5, False) + Resultdata(14, False)) / 2
                Resultdata.YGlobal(23, False) = (Resultdata.YGlobal(5, False) + Resultdata.YGlobal(14, False)) / 2

                Resultdata(24, False) = (Resultdata(6, False) + Resultdata(15, False)) / 2
                Resultdata.YGlobal(24, False) = (Resultdata.YGlobal(6, False) + Resultdata.YGlobal(15, False)) / 2

                Resultdata(25, False) = (Resultdata(7, False) + Resultdata(16, False)) / 2
                Resultdata.YGlobal(25, False) = (Resultdata.YGlobal(7, False) + Resultdata.YGlobal(16, False)) / 2

                Resultdata(26, False) = (Resultdata(8, False) + Resultdata(17, False)) / 2
                Resultdata.YGlobal(26, False) = (Resultdata.YGlobal(8, False) + Resultdata.YGlobal(17, False)) / 2

                Resultdata(27, False) = (Resultdata(9, False) + Resultdata(18, False)) / 2
                Resultdata.YGlobal(27, False) = (Resultdata.YGlobal(9, False) + Resultdata.YGlobal(18, False)) / 2

                ' The 16 quads repeat code 20's list, so the two codes differ only in where nodes
                ' 10 to 18 sit.
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {2, 20, 19, 1})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {20, 11, 10, 19})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {3, 21, 20, 2})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {21, 12, 11, 20})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {4, 22, 21, 3})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {22, 13, 12, 21})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {5, 23, 22, 4})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {23, 14, 13, 22})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {5, 6, 24, 23})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {23, 24, 15, 14})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {6, 7, 25, 24})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {24, 25, 16, 15})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {7, 8, 26, 25})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {25, 26, 17, 16})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {8, 9, 27, 26})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {26, 27, 18, 17})

                ' Same selector mapping as code 20.
                If RotationAngle = 1 Then
                    ZRotateSingleComp_F(Resultdata, -180)
                End If
                If RotationAngle = 2 Then
                    ZRotateSingleComp_F(Resultdata, -90)
                End If
                If RotationAngle = 4 Then
                    ZRotateSingleComp_F(Resultdata, -270)
                End If

            ' Like code 21, but the outer edge follows the square corner itself. The two quads
            ' touching that corner are each split into three, giving 32 nodes and 20 quads.
            Case 22 'small rectangular element half 8 oct mesh part 1
                Substrings = Split(InpString, ",")

                xx = Val(Substrings(0))
                YOffset = Val(Substrings(1))
                RotationAngle = Val(Substrings(2))

                For j = 1 To 32
                    Resultdata.AddNode(0, 0, 0)
                Next

                theta = (PI / 2) / QuarterCount

                radius = YOffset / 2
                pitch = xx / 2

                Resultdata(1, False) = -pitch
                Resultdata.YGlobal(1, False) = 0

                Resultdata(2, False) = -pitch
                Resultdata.YGlobal(2, False) = -pitch / 4

                Resultdata(3, False) = -pitch
                Resultdata.YGlobal(3, False) = -2 * pitch / 4

                Resultdata(4, False) = -pitch
                Resultdata.YGlobal(4, False) = -3 * pitch / 4

                Resultdata(5, False) = -pitch
                Resultdata.YGlobal(5, False) = -pitch

                Resultdata(6, False) = -3 * pitch / 4
                Resultdata.YGlobal(6, False) = -pitch

                Resultdata(7, False) = -2 * pitch / 4
                Resultdata.YGlobal(7, False) = -pitch

                Resultdata(8, False) = -1 * pitch / 4
                Resultdata.YGlobal(8, False) = -pitch

                Resultdata(9, False) = 0
                Resultdata.YGlobal(9, False) = -pitch

                ' Nodes 10 to 14 run down x = -radius in quarter steps to the corner (-radius,
                ' -radius), and nodes 14 to 18 run along y = -radius to (0, -radius). With YOffset
                ' = 10 the steps are 1.25 long.
                Resultdata(10, False) = -radius
                Resultdata.YGlobal(10, False) = 0

                Resultdata(11, False) = -radius
                Resultdata.YGlobal(11, False) = -radius / 4

                Resultdata(12, False) = -radius
                Resultdata.YGlobal(12, False) = -2 * radius / 4

                Resultdata(13, False) = -radius
                Resultdata.YGlobal(13, False) = -3 * radius / 4

                Resultdata(14, False) = -radius
                Resultdata.YGlobal(14, False) = -radius

                Resultdata(15, False) = -radius + radius / 4
                Resultdata.YGlobal(15, False) = -radius

                Resultdata(16, False) = -radius + 2 * radius / 4
                Resultdata.YGlobal(16, False) = -radius

                Resultdata(17, False) = -radius + 3 * radius / 4
                Resultdata.YGlobal(17, False) = -radius

                Resultdata(18, False) = -radius + 4 * radius / 4
                Resultdata.YGlobal(18, False) = -radius

                ' Midpoint row as in code 20. It must be filled before nodes 28 to 32, which read
                ' nodes 22, 23 and 24.
                Resultdata(19, False) = (Resultdata(1, False) + Resultdata(10, False)) / 2
                Resultdata.YGlobal(19, False) = (Resultdata.YGlobal(1, False) + Resultdata.YGlobal(10, False)) / 2

                Resultdata(20, False) = (Resultdata(2, False) + Resultdata(11, False)) / 2
                Resultdata.YGlobal(20, False) = (Resultdata.YGlobal(2, False) + Resultdata.YGlobal(11, False)) / 2

                Resultdata(21, False) = (Resultdata(3, False) + Resultdata(12, False)) / 2
                Resultdata.YGlobal(21, False) = (Resultdata.YGlobal(3, False) + Resultdata.YGlobal(12, False)) / 2

                Resultdata(22, False) = (Resultdata(4, False) + Resultdata(13, False)) / 2
                Resultdata.YGlobal(22, False) = (Resultdata.YGlobal(4, False) + Resultdata.YGlobal(13, False)) / 2

                Resultdata(23, False) = (Resultdata(5, False) + Resultdata(14, False)) / 2
                Resultdata.YGlobal(23, False) = (Resultdata.YGlobal(5, False) + Resultdata.YGlobal(14, False)) / 2

                Resultdata(24, False) = (Resultdata(6, False) + Resultdata(15, False)) / 2
                Resultdata.YGlobal(24, False) = (Resultdata.YGlobal(6, False) + Resultdata.YGlobal(15, False)) / 2

                Resultdata(25, False) = (Resultdata(7, False) + Resultdata(16, False)) / 2
                Resultdata.YGlobal(25, False) = (Resultdata.YGlobal(7, False) + Resultdata.YGlobal(16, False)) / 2

                Resultdata(26, False) = (Resultdata(8, False) + Resultdata(17, False)) / 2
                Resultdata.YGlobal(26, False) = (Resultdata.YGlobal(8, False) + Resultdata.YGlobal(17, False)) / 2

                Resultdata(27, False) = (Resultdata(9, False) + Resultdata(18, False)) / 2
                Resultdata.YGlobal(27, False) = (Resultdata.YGlobal(9, False) + Resultdata.YGlobal(18, False)) / 2

                ' Node 28 is the average of the four corners of quad 22-23-14-13. It becomes the
                ' shared interior point of the three quads that replace that quad.
                Resultdata(28, False) = (Resultdata(22, False) + Resultdata(23, False) + Resultdata(14, False) + Resultdata(13, False)) / 4
                Resultdata.YGlobal(28, False) = (Resultdata.YGlobal(22, False) + Resultdata.YGlobal(23, False) + Resultdata.YGlobal(14, False) + Resultdata.YGlobal(13, False)) / 4

                ' Nodes 29, 32 and 31 are edge midpoints (23-14, 13-14 and 15-14). Together with
                ' the centroids 28 and 30, each corner quad can be divided into three. Their
                ' assignment order is free because they read only rows 13 to 23.
                Resultdata(29, False) = (Resultdata(23, False) + Resultdata(14, False)) / 2
                Resultdata.YGlobal(29, False) = (Resultdata.YGlobal(23, False) + Resultdata.YGlobal(14, False)) / 2

                Resultdata(30, False) = (Resultdata(24, False) + Resultdata(23, False) + Resultdata(14, False) + Resultdata(15, False)) / 4
                Resultdata.YGlobal(30, False) = (Resultdata.YGlobal(24, False) + Resultdata.YGlobal(23, False) + Resultdata.YGlobal(14, False) + Resultdata.YGlobal(15, False)) / 4

                Resultdata(32, False) = (Resultdata(13, False) + Resultdata(14, False)) / 2
                Resultdata.YGlobal(32, False) = (Resultdata.YGlobal(13, False) + Resultdata.YGlobal(14, False)) / 2

                Resultdata(31, False) = (Resultdata(15, False) + Resultdata(14, False)) / 2
                Resultdata.YGlobal(31, False) = (Resultdata.YGlobal(15, False) + Resultdata.YGlobal(14, False)) / 2

                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {2, 20, 19, 1})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {20, 11, 10, 19})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {3, 21, 20, 2})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {21, 12, 11, 20})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {4, 22, 21, 3})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {22, 13, 12, 21})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {5, 23, 22, 4})
                ' These three quads, built around centroid 28, take the place of code 20's single
                ' quad {23, 14, 13, 22}.
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {23, 29, 28, 22})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {29, 14, 32, 28})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {28, 32, 13, 22})
                ' These three quads, built around centroid 30, take the place of code 20's single
                ' quad {23, 24, 15, 14}.
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {23, 24, 30, 29})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {29, 30, 31, 14})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {30, 24, 15, 31})

                ' The remaining quads match code 20's list, so in total 16 - 2 + 6 = 20 quads are
                ' added.
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {5, 6, 24, 23})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {6, 7, 25, 24})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {24, 25, 16, 15})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {7, 8, 26, 25})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {25, 26, 17, 16})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {8, 9, 27, 26})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {26, 27, 18, 17})

                ' Same mapping as codes 20 and 21, only checked in a different order.
                If RotationAngle = 2 Then
                    ZRotateSingleComp_F(Resultdata, -90)
                End If

                If RotationAngle = 1 Then
                    ZRotateSingleComp_F(Resultdata, -180)
                End If
                If RotationAngle = 4 Then
                    ZRotateSingleComp_F(Resultdata, -270)
                End If

            ' The same 61-node, 48-quad topology as code 14. Its outer edge is a polygon in place
            ' of the unit-circle points, and the pattern is scaled to half the given value.
            Case 24 'Triangular element        half oct 1 mesh part 1
                Substrings = Split(InpString, ",")


                radius = Val(Substrings(0))
                RotationAngle = Val(Substrings(1))

                ' The unit pattern is scaled by half the parsed value. An input of 4 gives a patch
                ' whose outer corner nodes reach 2 along each axis.
                radius = radius * 1 / 2

                For j = 1 To 61
                    Resultdata.AddNode(0, 0, 0)
                Next

                Resultdata(1, False) = 0.0#
                Resultdata.YGlobal(1, False) = 0.0#
                Resultdata(2, False) = 1 / 8
                Resultdata.YGlobal(2, False) = 0.0#
                Resultdata(3, False) = 1 / 4
                Resultdata.YGlobal(3, False) = 0.0#
                Resultdata(4, False) = 3 / 8
                Resultdata.YGlobal(4, False) = 0.0#
                Resultdata(5, False) = 1 / 2
                Resultdata.YGlobal(5, False) = 0.0#
                Resultdata(6, False) = 5 / 8
                Resultdata.YGlobal(6, False) = 0.0#
                Resultdata(7, False) = 3 / 4
                Resultdata.YGlobal(7, False) = 0.0#
                Resultdata(8, False) = 7 / 8
                Resultdata.YGlobal(8, False) = 0.0#
                Resultdata(9, False) = 1
                Resultdata.YGlobal(9, False) = 0.0#

                Resultdata(10, False) = 0.0# 'x10
                Resultdata.YGlobal(10, False) = 0.125# 'y10
                Resultdata(11, False) = 0.125# 'x11
                Resultdata.YGlobal(11, False) = 0.0885# 'y11
                Resultdata(12, False) = 0.2134# 'x12
                Resultdata.YGlobal(12, False) = 0.08825# 'y12
                Resultdata(13, False) = 0.3384# 'x13
                Resultdata.YGlobal(13, False) = 0.0884# 'y13
                Resultdata(14, False) = 0.4634# 'x14
                Resultdata.YGlobal(14, False) = 0.0884# 'y14
                Resultdata(15, False) = 0.57935# 'x15
                Resultdata.YGlobal(15, False) = 0.1105# 'y15
                Resultdata(16, False) = 0.6951# 'x16
                Resultdata.YGlobal(16, False) = 0.1326# 'y16
                Resultdata(17, False) = 0.83795# 'x17
                Resultdata.YGlobal(17, False) = 0.16385# 'y17
                ' This differs from code 14: nodes 9, 18 and 27 share x = 1. Node 18 is the
                ' midpoint of nodes 9 (1, 0) and 27 (1, 0.41421).
                Resultdata(18, False) = 1# 'x18
                Resultdata.YGlobal(18, False) = 0.20711# 'y18

                Resultdata(19, False) = 0.0# 'x19
                Resultdata.YGlobal(19, False) = 0.25# 'y19
                Resultdata(20, False) = 0.0884# 'x20
                Resultdata.YGlobal(20, False) = 0.2134# 'y20
                Resultdata(21, False) = 0.1768# 'x21
                Resultdata.YGlobal(21, False) = 0.1768# 'y21
                Resultdata(22, False) = 0.3018# 'x22
                Resultdata.YGlobal(22, False) = 0.1768# 'y22
                Resultdata(23, False) = 0.4268# 'x23
                Resultdata.YGlobal(23, False) = 0.1768# 'y23
                Resultdata(24, False) = 0.5335# 'x24
                Resultdata.YGlobal(24, False) = 0.221# 'y24
                Resultdata(25, False) = 0.6402# 'x25
                Resultdata.YGlobal(25, False) = 0.2652# 'y25
                Resultdata(26, False) = 0.7821# 'x26
                Resultdata.YGlobal(26, False) = 0.32395# 'y26
                Resultdata(27, False) = 1# 'x27
                Resultdata.YGlobal(27, False) = 0.41421# 'y27

                Resultdata(28, False) = 0.0# 'x28
                Resultdata.YGlobal(28, False) = 0.375# 'y28
                Resultdata(29, False) = 0.0884# 'x29
                Resultdata.YGlobal(29, False) = 0.3384# 'y29
                Resultdata(30, False) = 0.1768# 'x30
                Resultdata.YGlobal(30, False) = 0.3018# 'y30
                Resultdata(31, False) = 0.2835# 'x31
                Resultdata.YGlobal(31, False) = 0.2835# 'y31
                Resultdata(32, False) = 0.39015# 'x32
                Resultdata.YGlobal(32, False) = 0.2652# 'y32
                Resultdata(33, False) = 0.4877# 'x33
                Resultdata.YGlobal(33, False) = 0.3314# 'y33
                Resultdata(34, False) = 0.5866# 'x34
                Resultdata.YGlobal(34, False) = 0.39775# 'y34
                Resultdata(35, False) = 0.7004# 'x35
                Resultdata.YGlobal(35, False) = 0.47133# 'y35
                ' Node 36 is the midpoint of nodes 27 (1, 0.41421) and 45 (0.7071, 0.7071), so the
                ' edge from 27 to 45 is straight.
                Resultdata(36, False) = 0.85355# 'x36
                Resultdata.YGlobal(36, False) = 0.56066# 'y36

                Resultdata(37, False) = 0.0# 'x37
                Resultdata.YGlobal(37, False) = 0.5# 'y37
                Resultdata(38, False) = 0.0884# 'x38
                Resultdata.YGlobal(38, False) = 0.4634# 'y38
                Resultdata(39, False) = 0.1768# 'x39
                Resultdata.YGlobal(39, False) = 0.4268# 'y39
                Resultdata(40, False) = 0.2652# 'x40
                Resultdata.YGlobal(40, False) = 0.3902# 'y40
                Resultdata(41, False) = 0.3535# 'x41
                Resultdata.YGlobal(41, False) = 0.3535# 'y41
                Resultdata(42, False) = 0.4419# 'x42
                Resultdata.YGlobal(42, False) = 0.4419# 'y42
                Resultdata(43, False) = 0.5303# 'x43
                Resultdata.YGlobal(43, False) = 0.5303# 'y43
                Resultdata(44, False) = 0.6187# 'x44
                Resultdata.YGlobal(44, False) = 0.6187# 'y44
                Resultdata(45, False) = 0.7071# 'x45
                Resultdata.YGlobal(45, False) = 0.7071# 'y45

                Resultdata(46, False) = 0.0#
                Resultdata.YGlobal(46, False) = 0.625
                Resultdata(47, False) = 0.1105#
                Resultdata.YGlobal(47, False) = 0.57935#
                Resultdata(48, False) = 0.221#
                Resultdata.YGlobal(48, False) = 0.5335#
                Resultdata(49, False) = 0.3315#
                Resultdata.YGlobal(49, False) = 0.4877#
                Resultdata(50, False) = 0.3978#
                Resultdata.YGlobal(50, False) = 0.5853#
                Resultdata(51, False) = 0.4765#
                Resultdata.YGlobal(51, False) = 0.7084#
                ' Likewise, node 52 is the midpoint of nodes 45 and 57, keeping the edge from 45
                ' to 57 straight.
                Resultdata(52, False) = 0.56066#
                Resultdata.YGlobal(52, False) = 0.85355#

                Resultdata(53, False) = 0.0#
                Resultdata.YGlobal(53, False) = 0.75#
                Resultdata(54, False) = 0.1326#
                Resultdata.YGlobal(54, False) = 0.6951#
                Resultdata(55, False) = 0.2652#
                Resultdata.YGlobal(55, False) = 0.6402#
                Resultdata(56, False) = 0.32395#
                Resultdata.YGlobal(56, False) = 0.78205#
                ' Nodes 57, 60 and 61 share y = 1, mirroring nodes 9, 18 and 27 across the
                ' diagonal. Node 60 is the midpoint of 57 and 61.
                Resultdata(57, False) = 0.41421#
                Resultdata.YGlobal(57, False) = 1#

                Resultdata(58, False) = 0.0#
                Resultdata.YGlobal(58, False) = 0.875#
                Resultdata(59, False) = 0.16385#
                Resultdata.YGlobal(59, False) = 0.83795#
                Resultdata(60, False) = 0.20711#
                Resultdata.YGlobal(60, False) = 1#
                Resultdata(61, False) = 0.0#
                Resultdata.YGlobal(61, False) = 1.0#

                ' As in code 14, scaling must follow the full table. Here it uses the halved
                ' radius.
                For i = 1 To 61
                    Resultdata(i, False) = Resultdata(i, False) * radius
                    Resultdata.YGlobal(i, False) = Resultdata.YGlobal(i, False) * radius
                Next

                ' The connectivity is exactly code 14's. Only node positions differ, so changes to
                ' one list should be mirrored in the other.
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {1, 2, 11, 10})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {2, 3, 12, 11})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {3, 4, 13, 12})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {4, 5, 14, 13})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {5, 6, 15, 14})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {6, 7, 16, 15})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {7, 8, 17, 16})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {8, 9, 18, 17})

                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {10, 11, 20, 19})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {11, 12, 21, 20})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {12, 13, 22, 21})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {13, 14, 23, 22})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {14, 15, 24, 23})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {15, 16, 25, 24})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {16, 17, 26, 25})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {17, 18, 27, 26})

                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {19, 20, 29, 28})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {20, 21, 30, 29})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {21, 22, 31, 30})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {22, 23, 32, 31})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {23, 24, 33, 32})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {24, 25, 34, 33})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {25, 26, 35, 34})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {26, 27, 36, 35})

                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {28, 29, 38, 37})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {29, 30, 39, 38})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {30, 31, 40, 39})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {31, 32, 41, 40})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {32, 33, 42, 41})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {33, 34, 43, 42})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {34, 35, 44, 43})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {35, 36, 45, 44})

                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {37, 38, 47, 46})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {38, 39, 48, 47})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {39, 40, 49, 48})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {40, 41, 42, 49})

                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {46, 47, 54, 53})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {47, 48, 55, 54})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {48, 49, 50, 55})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {49, 42, 43, 50})


                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {53, 54, 59, 58})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {54, 55, 56, 59})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {55, 50, 51, 56})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {50, 43, 44, 51})

                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {58, 59, 60, 61})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {59, 56, 57, 60})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {56, 51, 52, 57})
                Resultdata.AddElement(ShapeType.SolidQuadrilateral, {51, 44, 45, 52})

                ' Same selector mapping as codes 14 and 40, only checked in the opposite order.
                If RotationAngle = 4 Then
                    ZRotateSingleComp_F(Resultdata, -90)
                End If
                If RotationAngle = 3 Then
                    ZRotateSingleComp_F(Resultdata, -180)
                End If
                If RotationAngle = 2 Then
                    ZRotateSingleComp_F(Resultdata, -270)
                End If


        End Select

        ' The normal exit. Returning here keeps successful calls from falling through into the
        ' error handler below.
        Return Resultdata

ErrorHandler:
        ' Shows a modal message for any failure during construction, whatever the case or cause.
        MsgBox("Error while creating component mesh. Check the parameters.", MsgBoxStyle.Critical)

        ' Whatever Resultdata held when the error hit is discarded, so callers must check for
        ' Nothing before using the result.
        Return Nothing

    End Function

#End Region

End Class
