''' <summary>
''' One static analysis per element family, opened and solved as the user does (the Solution node's
''' Solve), checked against closed-form answers.
''' </summary>
Public Class ElementFamilyTests
    Inherits TestBase

    ' Steel-like but in round numbers; geometric, thermal and loads vary per test.
    Private Const Elastic As String = "<mechanical type=""Isotropic"" youngsmodulus=""1000"" poissonratio=""0.3"" density=""1"" />"

    ' An nx by ny mesh of quad4 (quad8 when quadratic) over [0, w] x [0, h], placed by at(x, y) ->
    ' {x, y, z}, with edge selections bottom, right, top, left (faces 1 to 4) and surface (face 5).
    Private Function Plate(ByVal nx As Integer, ByVal ny As Integer, ByVal w As Double, ByVal h As Double, ByVal quadratic As Boolean,
                           ByVal at As Func(Of Double, Double, Double()), ByVal analysis As String, ByVal material As String, ByVal loads As String) As String
        Dim ids As New Dictionary(Of String, Integer)
        Dim nodes, elems As New System.Text.StringBuilder
        Dim faces(5) As System.Text.StringBuilder
        For f = 1 To 5 : faces(f) = New System.Text.StringBuilder : Next
        Dim offsets = If(quadratic, {0, 0, 1, 0, 2, 0, 2, 1, 2, 2, 1, 2, 0, 2, 0, 1}, {0, 0, 2, 0, 2, 2, 0, 2})
        Dim e = 0
        For j = 0 To ny - 1
            For i = 0 To nx - 1
                e += 1
                Dim links As New List(Of Integer)
                For k = 0 To offsets.Length - 1 Step 2
                    Dim key = (2 * i + offsets(k)) & " " & (2 * j + offsets(k + 1))
                    If Not ids.ContainsKey(key) Then
                        ids(key) = ids.Count + 1
                        Dim c = at(w * (2 * i + offsets(k)) / (2 * nx), h * (2 * j + offsets(k + 1)) / (2 * ny))
                        nodes.Append("<node nid=""" & ids.Count & """ x=""" & c(0) & """ y=""" & c(1) & """ z=""" & c(2) & """ />")
                    End If
                    links.Add(ids(key))
                Next
                elems.Append("<elem eid=""" & e & """ shape=""" & If(quadratic, "quad8", "quad4") & """ nodes=""" & String.Join(" ", links) & """ />")
                For Each f In {If(j = 0, 1, 0), If(i = nx - 1, 2, 0), If(j = ny - 1, 3, 0), If(i = 0, 4, 0), 5}
                    If f > 0 Then faces(f).Append("<face eid=""" & e & """ faceid=""" & f & """ />")
                Next
            Next
        Next
        Dim s As New System.Text.StringBuilder("<liml8><analysis type=""" & analysis & """ />" & nodes.ToString)
        s.Append("<mat mid=""1"" name=""m"">" & material & "</mat><elset name=""plate"" color=""0"" material=""m"">" & elems.ToString & "</elset>")
        Dim names = {"", "bottom", "right", "top", "left", "surface"}
        For f = 1 To 5 : s.Append("<faceselection name=""" & names(f) & """>" & faces(f).ToString & "</faceselection>") : Next
        Return s.ToString & loads & "</liml8>"
    End Function

    ' The model node nearest to (x, y, z).
    Private Function NodeAt(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Integer
        Dim m = Project.GPHModel, best = 1
        For n = 1 To m.NNGESGlobal
            If (m.XGlobal(n) - x) ^ 2 + (m.YGlobal(n) - y) ^ 2 + (m.ZGlobal(n) - z) ^ 2 < (m.XGlobal(best) - x) ^ 2 + (m.YGlobal(best) - y) ^ 2 + (m.ZGlobal(best) - z) ^ 2 Then best = n
        Next
        Return best
    End Function

    Private Function Value(ByVal field As FieldValueType, ByVal x As Double, ByVal y As Double, Optional ByVal z As Double = 0) As Double
        Return Project.GPHModel.NodeFieldValue(field, NodeAt(x, y, z))
    End Function

    <Fact>
    Public Sub PlaneStressPlateInTensionCarriesForceOverArea()
        ' 10 x 2 plate 0.5 thick, held by rollers on the left and bottom edges, pulled by 3 on the right.
        Dim loads = "<displacement selection=""left"" axis=""1""><value>0</value></displacement><displacement selection=""bottom"" axis=""2""><value>0</value></displacement>" &
            "<force selection=""right""><x>3</x></force>"
        SolveFromTree(WriteFile("plate.liml", Plate(4, 1, 10, 2, False, Function(x, y) {x, y, 0}, "S20", "<geometric type=""plate"" thickness=""0.5"" />" & Elastic, loads)))

        ' F / A = 3 everywhere; u = F L / E A and, in plane stress, v = -nu σ h / E.
        For n = 1 To Project.GPHModel.NNGESGlobal
            Assert.Equal(3.0, Project.GPHModel.NodeFieldValue(FieldValueType.StressXX, n), 6)
            Assert.Equal(0.0, Project.GPHModel.NodeFieldValue(FieldValueType.StressYY, n), 6)
        Next
        Assert.Equal(0.03, Value(FieldValueType.DisplacementX, 10, 2), 6)
        Assert.Equal(-0.0018, Value(FieldValueType.DisplacementY, 10, 2), 6)
    End Sub

    <Fact>
    Public Sub AxisymmetricThickCylinderFollowsLame()
        ' Open-ended cylinder, radii 10 and 20, internal pressure 100: Lamé gives hoop stress
        ' p (a² + b²) / (b² - a²) inside and 2 p a² / (b² - a²) outside, and u = a (σθ - nu σr) / E.
        Dim loads = "<displacement selection=""bottom"" axis=""2""><value>0</value></displacement><surfacepressure selection=""left""><normal>100</normal></surfacepressure>"
        SolveFromTree(WriteFile("cylinder.liml", Plate(8, 1, 10, 1, True, Function(x, y) {10 + x, y, 0}, "SA0", Elastic, loads)))

        Assert.InRange(Value(FieldValueType.StressZZ, 10, 0), 165.0, 168.3)
        Assert.InRange(Value(FieldValueType.StressXX, 10, 0), -102.0, -98.0)
        Assert.InRange(Value(FieldValueType.StressZZ, 20, 0), 66.0, 67.3)
        Assert.InRange(Value(FieldValueType.DisplacementX, 10, 1), 0.995 * 1.96667, 1.005 * 1.96667)
    End Sub

    <Fact>
    Public Sub AxisymmetricRingUnderAxialPressure()
        ' Quad4 from r = 100 to 110, height 1, held axially at the bottom, pressure 5 on top:
        ' stress YY = -5 and the top moves p h / E = 0.005 down.
        Dim loads = "<displacement selection=""bottom"" axis=""2""><value>0</value></displacement><surfacepressure selection=""top""><normal>5</normal></surfacepressure>"
        SolveFromTree(WriteFile("ring.liml", Plate(4, 1, 10, 1, False, Function(x, y) {100 + x, y, 0}, "SA0", Elastic, loads)))

        ' The pressure is shared equally between an edge's nodes, within 1 % of the weighting by radius.
        For n = 1 To Project.GPHModel.NNGESGlobal
            Assert.InRange(Project.GPHModel.NodeFieldValue(FieldValueType.StressYY, n), -5.05, -4.95)
        Next
        Assert.Equal(-0.005, Value(FieldValueType.DisplacementY, 105, 1), 5)
    End Sub

    <Fact>
    Public Sub SimplySupportedShellPlateUnderPressure()
        ' Square plate 10 wide and 0.1 thick, edges held in translation, pressure 0.01: the thin
        ' plate centre deflection is 0.00406 q a^4 / D, D = E h³ / 12 (1 - nu²), and the centre
        ' moment 0.0479 q a² (its sign shows the stress recovery reads the rotations as the
        ' stiffness does).
        Dim edges = ""
        For Each side In {"bottom", "right", "top", "left"}
            For axis = 1 To 3
                edges &= "<displacement selection=""" & side & """ axis=""" & axis & """><value>0</value></displacement>"
            Next
        Next
        Dim material = "<geometric type=""plate"" thickness=""0.1"" />" & Elastic.Replace("1000", "100000")
        SolveFromTree(WriteFile("shell.liml", Plate(6, 6, 10, 10, True, Function(x, y) {x, y, 0}, "S30", material, edges & "<surfacepressure selection=""surface""><normal>0.01</normal></surfacepressure>")))

        Dim D = 100000 * 0.1 ^ 3 / 12 / (1 - 0.3 ^ 2)
        Assert.InRange(-Value(FieldValueType.DisplacementZ, 5, 5) / (0.00406 * 0.01 * 10 ^ 4 / D), 0.98, 1.02)
        Assert.InRange(-Value(FieldValueType.MomentU, 5, 5) / (0.0479 * 0.01 * 10 ^ 2), 0.97, 1.05)
    End Sub

    <Fact>
    Public Sub SolidBarUnderGravityAndCentrifugalLoad()
        ' Hanging under its own weight, g = 10 along the bar: σ = ρ g (L - x), 100 at the root and
        ' the tip moves ρ g L² / 2 E.
        ' The bar's section is centred on the x axis, and Poisson's ratio 0 lets the fixed end stay
        ' free of lateral stress.
        Dim material = Elastic.Replace("0.3", "0")
        SolveFromTree(WriteFile("gravity.liml", Bar(4, True, "S30", material, "<fix selection=""root"" /><gravity><x>10</x></gravity>", True)))
        Assert.Equal(100.0, Value(FieldValueType.StressXX, 0, 0), 6)
        Assert.Equal(50.0, Value(FieldValueType.StressXX, 5, 0), 6)
        Assert.Equal(0.5, Value(FieldValueType.DisplacementX, 10, 0), 6)

        ' Spinning at 2 about z through the root: σ = ρ ω² (L² - x²) / 2, to which quadratic elements
        ' of length h add ρ ω² h² / 12 at their ends (the displacement is cubic).
        SolveFromTree(WriteFile("spin.liml", Bar(4, True, "S30", material, "<fix selection=""root"" /><centrifugal><angularvelocity><z>2</z></angularvelocity></centrifugal>", True)))
        Assert.Equal(4 * (50 + 2.5 ^ 2 / 12), Value(FieldValueType.StressXX, 0, 0), 2)
        Assert.Equal(4 * (37.5 + 2.5 ^ 2 / 12), Value(FieldValueType.StressXX, 5, 0), 2)
        ' Nothing pulls along the rotation axis.
        Assert.Equal(0.0, Value(FieldValueType.DisplacementZ, 10, 0.5, 0.5), 9)
    End Sub

    <Fact>
    Public Sub ThermalPlateGradientMagnitude()
        ' A 10 x 2 plate 0.5 thick, tilted out of the xy plane, held at 20 on one end with 16 flowing
        ' in through the other: flux 16 / (2 · 0.5) = 16 everywhere, so k = 2 gives 100 at the inlet.
        Dim ends = "<heatflow selection=""left""><value>16</value></heatflow><temperature2 selection=""right""><value>20</value></temperature2>"
        Dim material = "<geometric type=""plate"" thickness=""0.5"" /><thermal type=""Isotropic"" thermalconductivity=""2"" />"
        SolveFromTree(WriteFile("fin.liml", Plate(5, 2, 10, 2, True, Function(x, y) {x, 0.6 * y, 0.8 * y}, "T30", material, ends)))

        For n = 1 To Project.GPHModel.NNGESGlobal
            Assert.Equal(16.0, Project.GPHModel.NodeFieldValue(FieldValueType.HeatFluxMag, n), 6)
        Next
        Assert.Equal(60.0, Value(FieldValueType.Temperature, 5, 0.6, 0.8), 6)
    End Sub
End Class
