' Builds a chain of nodes and two-node elements in the project model from three parametric
' expressions x(p), y(p) and z(p) evaluated over a range of p. Picking a predefined shape asks for
' its dimensions in an input box and writes the matching expressions, p range and element count
' into the text boxes. Each of those boxes is re-parsed on every change and its invalid characters
' are shown in red. OK parses every box, chooses the p values either evenly in p or evenly along
' the curve's length, adds one node per value with an element to the node before it, and then
' closes the form.
Imports CommonCode

Public Class frmEquationCurve

    ''' <summary>
    ''' These texts are both the list item captions and the keys matched in lstPredefined_Click, so
    ''' one text serves both roles and renaming a constant changes both.
    ''' </summary>
    Private Const PreDefLine As String = "Straight line"
    Private Const PreDefLineGrad As String = "Straight line with graduated mesh"
    Private Const PreDefCenterStartEndArc As String = "Center and start point arc"
    Private Const PreDef3PtArc As String = "Three point arc"
    Private Const PreDefEllipse As String = "Circle/ellipse"
    Private Const PreDefParabola As String = "Parabola"

    ''' <summary>
    ''' The image indexes follow the order of the Add calls (0 to 4), and each list item below
    ''' refers to its picture by that index. The 192,192,192 grey is passed as the transparent
    ''' colour of each bitmap.
    ''' </summary>
    Private Sub frmEquationCurve_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Load picture to fill in ImageList
        ImageList1.Images.Clear()
        Call ImageList1.Images.Add(My.Resources.LINE, _
            System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer)))
        Call ImageList1.Images.Add(My.Resources.ArcCenterStart, _
            System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer)))
        Call ImageList1.Images.Add(My.Resources.Arc3Point, _
            System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer)))
        Call ImageList1.Images.Add(My.Resources.EllipseIcon, _
            System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer)))
        Call ImageList1.Images.Add(My.Resources.Polyshell, _
            System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer)))

        'Set predefined items
        lstPredefined.Items.Clear()
        ' The second argument is the image index, so the parabola item at index 4 shows the
        ' Polyshell picture.
        Call lstPredefined.Items.Add(PreDefLine, 0)
        Call lstPredefined.Items.Add(PreDefCenterStartEndArc, 1)
        Call lstPredefined.Items.Add(PreDef3PtArc, 2)
        Call lstPredefined.Items.Add(PreDefEllipse, 3)
        Call lstPredefined.Items.Add(PreDefParabola, 4)

    End Sub

    ''' <summary>
    ''' Pmin, Pmax and the element count are parsed as constant expressions. The three coordinate
    ''' expressions get p registered before parsing, and each evaluation sets p through
    ''' SetVariable(1, ...).
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        'Calculates x, y and z for each South boundary node by stepping along the specified
        'expressions, using Pmin, Pmax and NumElem.

        Dim x As Double
        Dim SoExp As InterpolationTable
        Dim CurveLength As Double

        Dim NElemSo(2) As Integer

        Dim MyExpression As New MathExpression(txtPmin.Text)
        MyExpression.Parse()
        Dim NumPt As Integer
        Dim Pval As Double, Pmin As Double, Pmax As Double
        Dim xstr As MathExpression
        Dim ystr As MathExpression
        Dim zstr As MathExpression

        Pmin = MyExpression.Evaluate()

        MyExpression = New MathExpression(txtPmax.Text)
        MyExpression.Parse()
        Pmax = MyExpression.Evaluate()

        xstr = New MathExpression(txtXeqn.Text)
        ystr = New MathExpression(txtYeqn.Text)
        zstr = New MathExpression(txtZeqn.Text)
        xstr.AddVariable("p")
        ystr.AddVariable("p")
        zstr.AddVariable("p")
        xstr.Parse()
        ystr.Parse()
        zstr.Parse()

        'Get intended number of line elements
        MyExpression = New MathExpression(txtNumElem.Text)
        MyExpression.Parse()
        ' NumPt is the number of elements, and the node loop runs from 0 to NumPt. For example,
        ' "10" gives 11 nodes joined by 10 elements.
        NumPt = Math.Round(Math.Round(MyExpression.Evaluate()))

        Dim x1#, y1#, z1#, xold#, yold#, zold#, xnew#, ynew#, znew#
        Dim PLen As Double, PRegion As Double, i As Integer

        If optCurveLength.Checked = True Then
            'Make an equally distanced mesh along the curve

            'Get table of p values. First make the interpolation table of p (South
            'boundary parameter) versus CurveLength.
            SoExp = New InterpolationTable(NumPt * 10 + 1)

            ' The table holds ten samples per element plus one. With NumPt = 4 there are 41 pairs,
            ' and p steps by (Pmax - Pmin)/40 from Pmin to exactly Pmax.
            For i = 0 To SoExp.NumPairs - 1
                'x is the p value being used
                x = Pmin + (Pmax - Pmin) * i / (SoExp.NumPairs - 1)
                xstr.SetVariable(1, x)
                ystr.SetVariable(1, x)
                zstr.SetVariable(1, x)

                'Evaluate the three equations at the current value of p
                x1 = xstr.Evaluate()
                y1 = ystr.Evaluate()
                z1 = zstr.Evaluate()

                'Now add a pair for CurveLength and p to the South boundary interpolation table
                If i = 0 Then
                    CurveLength = 0
                Else
                    ' The running length is the sum of straight chords between successive samples,
                    ' so it approximates the arc length and never decreases as i grows.
                    CurveLength = CurveLength + Math.Sqrt((x1 - xold) ^ 2 + (y1 - yold) ^ 2 + (z1 - zold) ^ 2)
                End If
                ' The key is the length so far and the value is p, which lets the node loop look
                ' up p from a wanted distance along the curve.
                SoExp.AddNextPair(CurveLength, x)
                ' Keeps this sample's point so the next iteration can measure the chord from it.
                xold = x1
                yold = y1
                zold = z1
            Next i

            'We have our interpolation table.To get uniform sized elements along the curve,
            'calculate the current arclength Plen by adding up the distances
            'between adjacent points, and get the corresponding value of the South
            'coordinate using linear interpolation to the table just made up.

            PLen = CurveLength / NumPt
        End If
        ' In curve-length mode, PLen is the total length divided into NumPt equal parts. Otherwise
        ' p itself is divided evenly.
        For i = 0 To NumPt
            If optCurveLength.Checked = True Then           'Use Plen to get Pval, based on p
                ' For example, CurveLength = 10 and NumPt = 4 give PLen = 2.5, and the targets 0,
                ' 2.5, 5, 7.5 and 10 are turned back into p values by interpolating in the table.
                PRegion = i * PLen
                Pval = SoExp.InterpolateLinear(PRegion)
            Else                                            'just make Pval have equal increments of p
                ' For example, Pmin = 0, Pmax = 1 and NumPt = 4 give p = 0, 0.25, 0.5, 0.75 and 1.
                Pval = Pmin + (Pmax - Pmin) * i / NumPt
            End If

            'Add the node
            Project.MDLmodel.AddNode(0, 0, 0)

            'Add elements. Only add if this is not the first node
            If (i > 0) Then
                ' NNGESGlobal is read after AddNode, so it refers to the node just added and
                ' NNGESGlobal - 1 to the one before it. Each element therefore links consecutive
                ' nodes.
                Project.MDLmodel.AddElement(ShapeType.RectHex, Project.MDLmodel.NNGESGlobal - 1, Project.MDLmodel.NNGESGlobal)

            End If

            ' The same p goes into all three expressions, so the node lies on the curve at that
            ' parameter.
            xstr.SetVariable(1, Pval)
            ystr.SetVariable(1, Pval)
            zstr.SetVariable(1, Pval)

            'Calculate the new node's position from the equations
            xnew = xstr.Evaluate
            ' A NaN or infinite result is not written, so that coordinate keeps the 0 given by
            ' AddNode(0, 0, 0). The same rule applies to y and z below.
            If Not (Double.IsNaN(xnew) Or Double.IsInfinity(xnew)) Then
                Project.MDLmodel.XGlobal(Project.MDLmodel.NNGESGlobal, False) = xnew
            End If

            ynew = ystr.Evaluate
            If Not (Double.IsNaN(ynew) Or Double.IsInfinity(ynew)) Then
                Project.MDLmodel.YGlobal(Project.MDLmodel.NNGESGlobal, False) = ynew
            End If

            znew = zstr.Evaluate
            If Not (Double.IsNaN(znew) Or Double.IsInfinity(znew)) Then
                Project.MDLmodel.ZGlobal(Project.MDLmodel.NNGESGlobal, False) = znew
            End If

        Next i
        Me.Close()
    End Sub

    ''' <summary>
    ''' CustomInputBox receives prompt and default pairs, and Result(k) holds the answer to the k-th
    ''' prompt. When the box returns Nothing, the text boxes stay unchanged. Writing the boxes here
    ''' also triggers the validation handler below.
    ''' </summary>
    Private Sub lstPredefined_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPredefined.Click
        Dim Result() As String
        Dim XStart#, YStart#, ZStart#, XEnd#, YEnd#, ZEnd#, XOther#, YOther#, ZOther#

        If lstPredefined.SelectedItems.Count <= 0 Then Exit Sub
        Select Case lstPredefined.SelectedItems(0).Text
            Case PreDefLine
                Result = CustomInputBox(PreDefLine, My.Resources.StraightLine, _
                    New String() {"X1", "", "Y1", "", "Z1", "", "X2", "", "Y2", "", "Z2", "", _
                    "Number of nodes", ""})
                If Result Is Nothing = False Then
                    txtPmin.Text = "0"
                    txtPmax.Text = "1"
                    ' The expressions interpolate linearly between the two points. With X1 = 2 and
                    ' X2 = 6 the text is "2*(1-p) + 6*p", which gives 4 at p = 0.5.
                    txtXeqn.Text = VALdbl(Result(0)) & "*(1-p) + " & VALdbl(Result(3)) & "*p"
                    txtYeqn.Text = VALdbl(Result(1)) & "*(1-p) + " & VALdbl(Result(4)) & "*p"
                    txtZeqn.Text = VALdbl(Result(2)) & "*(1-p) + " & VALdbl(Result(5)) & "*p"
                    optCurveLength.Checked = True
                    ' The entry counts nodes, and one fewer is the element count. The result is
                    ' clamped at zero, so "5" gives 4 elements.
                    txtNumElem.Text = Math.Max(CommonCode.VALint(Result(6)) - 1, 0)
                End If

            Case PreDefLineGrad
                Result = CustomInputBox(PreDefLineGrad, My.Resources.GraduatedLine, _
                    New String() {"R1", "", "R2", "", "H", ""})
                If Result Is Nothing = False Then
                    txtPmin.Text = "0"
                    txtPmax.Text = "pi"
                    ' As p runs from 0 to pi, (1+cos p)/2 falls from 1 to 0. Even steps in p
                    ' therefore bunch the nodes near both ends. At p = pi/2 the node is at x =
                    ' (R1+R2)/2 and y = H/2.
                    txtXeqn.Text = VALdbl(Result(0)) & "*(1+cos(p))/2 + " & VALdbl(Result(1)) & "*(1-cos(p))/2"
                    txtYeqn.Text = VALdbl(Result(2)) & "*(1+cos(p))/2"
                    txtZeqn.Text = "0"
                    optFollowP.Checked = True
                    txtNumElem.Text = 12
                End If

            ' P0 is the start point, P1 is read from the End Point prompts and P2 from the Other
            ' Point prompts.
            Case PreDef3PtArc
                'Specify start and end of an arc and an interior point
                Result = CustomInputBox(PreDef3PtArc, Nothing, _
                    New String() {"Start Point X", "", "Start Point Y", "", "Start Point Z", "", _
                    "End Point X", "", "End Point Y", "", "End Point Z", "", _
                    "Other Point X", "", "Other Point Y", "", "Other Point Z", "", _
                    "Number of Nodes", ""})
                If Result Is Nothing = False Then

                    Dim x0 As Double = CommonCode.VALdbl(Result(0))
                    Dim y0 As Double = CommonCode.VALdbl(Result(1))
                    Dim z0 As Double = CommonCode.VALdbl(Result(2))
                    Dim x1 As Double = CommonCode.VALdbl(Result(3))
                    Dim y1 As Double = CommonCode.VALdbl(Result(4))
                    Dim z1 As Double = CommonCode.VALdbl(Result(5))
                    Dim x2 As Double = CommonCode.VALdbl(Result(6))
                    Dim y2 As Double = CommonCode.VALdbl(Result(7))
                    Dim z2 As Double = CommonCode.VALdbl(Result(8))

                    Dim xp As Double, yp As Double, zp As Double
                    ' The normal of the plane through the three points is (P0-P1) x (P2-P1). Its
                    ' unit form becomes the third row of the local frame.
                    CommonCode.CrossProduct(x0 - x1, y0 - y1, z0 - z1, x2 - x1, y2 - y1, z2 - z1, xp, yp, zp)

                    Dim tot As Double = Math.Sqrt(xp ^ 2 + yp ^ 2 + zp ^ 2)
                    xp = xp / tot
                    yp = yp / tot
                    zp = zp / tot

                    Dim xa As Double = x0 - x1, ya As Double = y0 - y1, za As Double = z0 - z1
                    tot = Math.Sqrt(xa ^ 2 + ya ^ 2 + za ^ 2)
                    xa = xa / tot
                    ya = ya / tot
                    za = za / tot

                    Dim xb As Double, yb As Double, zb As Double
                    ' b = normal x a completes a right-handed orthonormal frame. With rows a, b
                    ' and normal, the matrix maps global points into coordinates where all three
                    ' points share the same local z.
                    CommonCode.CrossProduct(xp, yp, zp, xa, ya, za, xb, yb, zb)

                    Dim locm As New CommonCode.LittleMatrix(3, 3)

                    locm(1, 1) = xa : locm(1, 2) = ya : locm(1, 3) = za
                    locm(2, 1) = xb : locm(2, 2) = yb : locm(2, 3) = zb
                    locm(3, 1) = xp : locm(3, 2) = yp : locm(3, 3) = zp

                    locm.MatrixVectorMultiply(x0, y0, z0)
                    locm.MatrixVectorMultiply(x1, y1, z1)
                    locm.MatrixVectorMultiply(x2, y2, z2)

                    ' a, b and c are the in-plane side lengths, s is the semi-perimeter and h is
                    ' Heron's area. r = abc/(4h) is then the radius of the circle through the
                    ' three points.
                    Dim a As Double = Math.Sqrt((x0 - x1) ^ 2 + (y0 - y1) ^ 2)
                    Dim b As Double = Math.Sqrt((x0 - x2) ^ 2 + (y0 - y2) ^ 2)
                    Dim c As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
                    Dim s As Double = 1 / 2 * (a + b + c)
                    Dim h As Double = Math.Sqrt(s * (s - a) * (s - b) * (s - c))
                    Dim r As Double = a * b * c / (4 * h)

                    Dim xmid As Double = (x0 + x2) / 2
                    Dim ymid As Double = (y0 + y2) / 2
                    ' Both possible centres lie on the perpendicular bisector of P0-P2, offset by
                    ' sqrt(r^2 - (b/2)^2) along the unit normal of that chord. The one whose
                    ' distance to P1 best matches r is kept.
                    Dim xCenter As Double = xmid + Math.Sqrt(r ^ 2 - (b / 2) ^ 2) * (y0 - y2) / b
                    Dim yCenter As Double = ymid + Math.Sqrt(r ^ 2 - (b / 2) ^ 2) * (x2 - x0) / b
                    Dim xCenter2 As Double = xmid - Math.Sqrt(r ^ 2 - (b / 2) ^ 2) * (y0 - y2) / b
                    Dim yCenter2 As Double = ymid - Math.Sqrt(r ^ 2 - (b / 2) ^ 2) * (x2 - x0) / b
                    Dim xc As Double, yc As Double, zc As Double
                    If Math.Abs((xCenter - x1) ^ 2 + (yCenter - y1) ^ 2 - r ^ 2) < _
                        Math.Abs((xCenter2 - x1) ^ 2 + (yCenter2 - y1) ^ 2 - r ^ 2) Then
                        xc = xCenter
                        yc = yCenter
                    Else
                        xc = xCenter2
                        yc = yCenter2
                    End If
                    ' All three local points share one z, so the centre takes P0's local z.
                    zc = z0

                    Dim theta1 As Double = Math.Atan2(y0 - yc, x0 - xc)
                    Dim theta2 As Double = Math.Atan2(y1 - yc, x1 - xc)

                    Dim xdis As Double, Ydis As Double, Zdis As Double
                    ' The centre is taken back to global coordinates with the transpose, which
                    ' undoes the orthonormal rotation.
                    xdis = xc : Ydis = yc : Zdis = zc : locm.TransposeMatrixVectorMultiply(xdis, Ydis, Zdis)

                    ' Adding 360 degrees when the end angle is below the start angle makes the
                    ' sweep from theta1 run in the positive direction.
                    If (theta2 < theta1) Then
                        txtPmax.Text = (theta2 * 180 / Math.PI + 360) & "*pi/180"
                    Else
                        txtPmax.Text = (theta2 * 180 / Math.PI) & "*pi/180"
                    End If
                    ' The angles are written as degrees times pi/180 so the boxes read in degrees
                    ' while evaluating to radians. For example, theta = pi/2 is written as
                    ' 90*pi/180.
                    txtPmin.Text = (theta1 * 180 / Math.PI) & "*pi/180"
                    ' Row 1 of locm is the unit vector a and row 2 is b, so each expression is
                    ' centre + r*(a*cos p + b*sin p). For example, a = (1,0,0) and b = (0,1,0)
                    ' give x = xc + r*cos p.
                    txtXeqn.Text = xdis & " + " & locm(1, 1) & "*" & r & "*cos(p) + " & locm(2, 1) & "*" & r & "*sin(p)"
                    txtYeqn.Text = Ydis & " + " & locm(1, 2) & "*" & r & "*cos(p) + " & locm(2, 2) & "*" & r & "*sin(p)"
                    txtZeqn.Text = Zdis & " + " & locm(1, 3) & "*" & r & "*cos(p) + " & locm(2, 3) & "*" & r & "*sin(p)"
                    optFollowP.Checked = True
                    txtNumElem.Text = CommonCode.VALint(Result(9)) - 1
                End If

            Case PreDefCenterStartEndArc
                Result = CustomInputBox(PreDefCenterStartEndArc, Nothing, _
                    New String() {"Center X", "", "Center Y", "", "Center Z", "", _
                    "Start Point X", "", "Start Point Y", "", "Start Point Z", "", _
                    "End Point X", "", "End Point Y", "", "End Point Z", "", _
                    "Number of Nodes", ""})
                ' The normal comes from (start - centre) x (end - centre). This puts the end on
                ' the positive side of b below, so Theta lies between 0 and pi.
                If Not Result Is Nothing Then
                    Dim XCenter As Double, YCenter As Double, ZCenter As Double
                    XCenter = CommonCode.VALdbl(Result(0))
                    YCenter = CommonCode.VALdbl(Result(1))
                    ZCenter = CommonCode.VALdbl(Result(2))
                    XStart = CommonCode.VALdbl(Result(3))
                    YStart = CommonCode.VALdbl(Result(4))
                    ZStart = CommonCode.VALdbl(Result(5))
                    XEnd = CommonCode.VALdbl(Result(6))
                    YEnd = CommonCode.VALdbl(Result(7))
                    ZEnd = CommonCode.VALdbl(Result(8))

                    'First find the line normal to the plane of angle.
                    Dim XNormal As Double, YNormal As Double, ZNormal As Double
                    ' First vector on the plane is the vector from start to center, the second one
                    ' is a vector between the center and end.
                    CommonCode.CrossProduct(XStart - XCenter, YStart - YCenter, ZStart - ZCenter, _
                        XEnd - XCenter, YEnd - YCenter, ZEnd - ZCenter, XNormal, YNormal, ZNormal)
                    Dim tot As Double = System.Math.Sqrt(XNormal ^ 2 + YNormal ^ 2 + ZNormal ^ 2)
                    'Provided start and end and Center are not colinear, normalise the normal line. 
                    'Otherwise, if the start is above the end and they are one the same line,
                    'just take an arbitrary normal vector.
                    If NonZero(tot) Then
                        XNormal = XNormal / tot
                        YNormal = YNormal / tot
                        ZNormal = ZNormal / tot
                    Else
                        ' When the points are collinear, the fallback normal must not be parallel
                        ' to the start direction. A start almost straight above the centre (rise
                        ' more than ten times the horizontal offset) takes the x axis, and any
                        ' other start takes the z axis.
                        If ZStart - ZCenter > 10 * Math.Sqrt((XStart - XCenter) ^ 2 + (YStart - YCenter) ^ 2) _
                            Then
                            XNormal = 1
                            YNormal = 0
                            ZNormal = 0
                        Else
                            XNormal = 0
                            YNormal = 0
                            ZNormal = 1
                        End If
                    End If

                    'Find the unit vector between Start and Center
                    Dim Xa As Double, Ya As Double, Za As Double
                    Xa = XStart - XCenter : Ya = YStart - YCenter : Za = ZStart - ZCenter
                    tot = Math.Sqrt(Xa ^ 2 + Ya ^ 2 + Za ^ 2)
                    If NonZero(tot) Then
                        Xa = Xa / tot : Ya = Ya / tot : Za = Za / tot
                    Else
                        MsgBox("Error: Start point and center point cannot be the same.")
                    End If

                    'Now use the cross product of Normal X a to find the vector perpendicular
                    'to both a and Normal.
                    Dim Xb As Double, Yb As Double, Zb As Double
                    ' b = normal x a lies in the arc's plane, 90 degrees ahead of the start
                    ' direction. In local coordinates the start therefore sits on the +x axis.
                    CommonCode.CrossProduct(XNormal, YNormal, ZNormal, Xa, Ya, Za, Xb, Yb, Zb)

                    'Get the rotation matrix, change of coordinates vector to and
                    'change of coordinates vector from
                    Dim locm As New CommonCode.LittleMatrix(3, 3)

                    locm(1, 1) = Xa : locm(1, 2) = Ya : locm(1, 3) = Za
                    locm(2, 1) = Xb : locm(2, 2) = Yb : locm(2, 3) = Zb
                    locm(3, 1) = XNormal : locm(3, 2) = YNormal : locm(3, 3) = ZNormal

                    'Keep the center as entered and transform a copy into local coordinates
                    Dim XCenterLocal As Double = XCenter, YCenterLocal As Double = YCenter, ZCenterLocal As Double = ZCenter
                    locm.MatrixVectorMultiply(XCenterLocal, YCenterLocal, ZCenterLocal)
                    locm.MatrixVectorMultiply(XStart, YStart, ZStart)
                    locm.MatrixVectorMultiply(XEnd, YEnd, ZEnd)

                    ' The start lies along local x from the centre, so this difference is the
                    ' radius.
                    Dim Rdius As Double = XStart - XCenterLocal
                    ' The end angle is measured from the start direction in the local plane. For
                    ' example, an end a quarter turn round the normal gives Pmax = 90*pi/180.
                    Dim Theta As Double = Math.Atan2(YEnd - YCenterLocal, XEnd - XCenterLocal)
                    txtPmin.Text = "0"
                    txtPmax.Text = (Theta * 180 / Math.PI) & "*pi/180"
                    ' The expressions start at the global centre and add the radius along the
                    ' global a and b vectors taken from locm.
                    txtXeqn.Text = XCenter & " + " & locm(1, 1) & "*" & Rdius & "*cos(p) + " & locm(2, 1) & "*" & Rdius & "*sin(p)"
                    txtYeqn.Text = YCenter & " + " & locm(1, 2) & "*" & Rdius & "*cos(p) + " & locm(2, 2) & "*" & Rdius & "*sin(p)"
                    txtZeqn.Text = ZCenter & " + " & locm(1, 3) & "*" & Rdius & "*cos(p) + " & locm(2, 3) & "*" & Rdius & "*sin(p)"
                    optFollowP.Checked = True
                    txtNumElem.Text = CommonCode.VALint(Result(9)) - 1
                End If

            Case PreDefEllipse
                Result = CustomInputBox(PreDefEllipse, My.Resources.EllipseGenerator, _
                    New String() {"D1", "", "D2", ""})
                If Result Is Nothing = False Then
                    txtPmin.Text = "0"
                    txtPmax.Text = "2 * pi"
                    ' D1 and D2 are halved to get the semi-axes, and p covers a full turn. The
                    ' nodes at p = 0 and p = 2*pi fall on the same position but are added as
                    ' separate nodes.
                    txtXeqn.Text = VALdbl(Result(0)) / 2 & "*cos(p)"
                    txtYeqn.Text = VALdbl(Result(1)) / 2 & "*sin(p)"
                    txtZeqn.Text = "0"
                    optFollowP.Checked = True
                    txtNumElem.Text = 32
                End If

            Case PreDefParabola
                Result = CustomInputBox(PreDefParabola, My.Resources.Parabola, _
                    New String() {"R1", "", "R2", "", "R3", "", "H", ""})
                If Result Is Nothing = False Then

                    Dim r1 As Double = CommonCode.VALdbl(Result(0))
                    Dim r2 As Double = CommonCode.VALdbl(Result(1))
                    Dim r3 As Double = CommonCode.VALdbl(Result(2))
                    Dim h As Double = CommonCode.VALdbl(Result(3))

                    Dim coeff As Double, coeff2 As Double, coeff3 As Double
                    ' Parabola is coeff*x^2 + coeff2*x + coeff3. We know
                    ' 1. It passes through R1 at x = 0
                    ' 2. It passes through R2 at x = H/2
                    ' 3. It passes through R3 at x = H.

                    coeff3 = r1
                    ' These coefficients satisfy all three conditions. For example, R1 = 1, R2 =
                    ' 2, R3 = 1 and H = 2 give coeff = -1, coeff2 = 2 and coeff3 = 1, so x = -p^2
                    ' + 2p + 1, which is 1, 2 and 1 at p = 0, 1 and 2.
                    coeff = -4 / h ^ 2 * (r2 - (r3 + r1) / 2)
                    coeff2 = (r3 - r1) / h - coeff * h

                    txtPmin.Text = "0"
                    txtPmax.Text = h
                    txtXeqn.Text = coeff & "*p^2 + " & coeff2 & "*p + " & coeff3
                    ' p doubles as the y coordinate, so the profile runs from y = 0 to y = H with
                    ' x given by the parabola.
                    txtYeqn.Text = "p"
                    txtZeqn.Text = "0"
                    optFollowP.Checked = True
                    txtNumElem.Text = 10

                End If

        End Select

    End Sub

    ''' <summary>
    ''' One handler serves all six boxes. Only the three coordinate boxes register p, which matches
    ''' how cmdOK parses them.
    ''' </summary>
    Private Sub RichTextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPmin.TextChanged, txtPmax.TextChanged, txtNumElem.TextChanged, _
    txtXeqn.TextChanged, txtYeqn.TextChanged, txtZeqn.TextChanged
        Dim SenderBox As RichTextBox = sender
        Dim i%, OldSelStart%, OldSelLen%
        Dim e1 As MathExpression

        OldSelStart = SenderBox.SelectionStart
        OldSelLen = SenderBox.SelectionLength
        e1 = New MathExpression(SenderBox.Text)

        If SenderBox.Equals(txtXeqn) Or SenderBox.Equals(txtYeqn) Or SenderBox.Equals(txtZeqn) Then e1.AddVariable("p")
        e1.Parse()

        ' Each character is selected in turn and coloured red if the parser flags it, or otherwise
        ' given the box's fore colour. This also clears red from characters that have since become
        ' valid.
        For i = 0 To SenderBox.Text.Length - 1
            If e1.IsCharAnError(i) Then
                SenderBox.SelectionStart = i
                SenderBox.SelectionLength = 1
                SenderBox.SelectionColor = Color.Red
            Else
                SenderBox.SelectionStart = i
                SenderBox.SelectionLength = 1
                SenderBox.SelectionColor = SenderBox.ForeColor
            End If
        Next i
        ' Restores the caret and selection saved before the recolouring, so typing carries on
        ' where the user left it.
        SenderBox.SelectionStart = OldSelStart
        SenderBox.SelectionLength = OldSelLen

    End Sub

End Class
