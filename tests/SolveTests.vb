''' <summary>
''' Solving as the user reaches it: the analysis node's Edit dialog, the Solution node's Solve (frmSolver
''' and its worker) and the batch commands of the program's exe, checked against hand calculations.
''' </summary>
Public Class SolveTests
    Inherits TestBase

    Private Const Steel As String = "<mechanical type=""Isotropic"" youngsmodulus=""1000"" poissonratio=""0"" density=""1"" />"
    Private Const Fixed As String = "<fix selection=""root"" />"
    Private Const TipDown As String = Fixed & "<force selection=""tip""><z>-1</z></force>"

    ' A 10 x 1 x 1 bar along x of n hexahedra (hex20 when quadratic) of material m, with face
    ' selections root (x = 0), tip (x = 10) and sides.
    Private Function Bar(ByVal n As Integer, ByVal quadratic As Boolean, ByVal analysis As String, ByVal material As String, ByVal loads As String) As String
        Dim ids As New Dictionary(Of String, Integer)
        Dim nodes, elems, sides As New System.Text.StringBuilder
        Dim edges = {1, 2, 2, 3, 3, 4, 4, 1, 1, 5, 2, 6, 3, 7, 4, 8, 5, 6, 6, 7, 7, 8, 8, 5}
        For e = 1 To n
            Dim p As New List(Of Double())
            For Each x In {10.0 * (e - 1) / n, 10.0 * e / n}
                p.AddRange({New Double() {x, 0, 0}, New Double() {x, 1, 0}, New Double() {x, 1, 1}, New Double() {x, 0, 1}})
            Next
            For k = 0 To If(quadratic, 22, -1) Step 2
                Dim a = p(edges(k) - 1), b = p(edges(k + 1) - 1)
                p.Add({(a(0) + b(0)) / 2, (a(1) + b(1)) / 2, (a(2) + b(2)) / 2})
            Next
            Dim links As New List(Of Integer)
            For Each c In p
                Dim key = String.Join(" ", c)
                If Not ids.ContainsKey(key) Then
                    ids(key) = ids.Count + 1
                    nodes.Append("<node nid=""" & ids.Count & """ x=""" & c(0) & """ y=""" & c(1) & """ z=""" & c(2) & """ />")
                End If
                links.Add(ids(key))
            Next
            elems.Append("<elem eid=""" & e & """ shape=""" & If(quadratic, "hex20", "hex8") & """ nodes=""" & String.Join(" ", links) & """ />")
            For f = 3 To 6 : sides.Append("<face eid=""" & e & """ faceid=""" & f & """ />") : Next
        Next
        Return "<liml8><analysis type=""" & analysis & """ maxmode=""2"" />" & nodes.ToString &
            "<mat mid=""1"" name=""m"">" & material & "</mat><elset name=""bar"" color=""0"" material=""m"">" & elems.ToString & "</elset>" &
            "<faceselection name=""root""><face eid=""1"" faceid=""1"" /></faceselection>" &
            "<faceselection name=""tip""><face eid=""" & n & """ faceid=""2"" /></faceselection>" &
            "<faceselection name=""sides"">" & sides.ToString & "</faceselection>" & loads & "</liml8>"
    End Function

    ' Opens the file as the program's start does (which builds the manager tree) and clicks Solve on
    ' the Solution node; returns the solver window's log once its worker has finished.
    Private Function SolveFromTree(ByVal file As String) As String
        Lisa8.My.MyProject.Forms.frmModel.OpenFile(file)
        Assert.NotNull(FindNode("Solution"))
        Dim operations As New ModelOperations(Project.GPHModel, Project)
        operations.GetMenu().Items(0).PerformClick()
        Dim solver = Lisa8.My.MyProject.Forms.frmSolver
        Do While solver.IsBusy
            System.Windows.Forms.Application.DoEvents()
        Loop
        System.Windows.Forms.Application.DoEvents()
        Return solver.txtMonitor.Text
    End Function

    ' The first node of the main window's manager tree whose text starts with the given text.
    Private Function FindNode(ByVal text As String, Optional ByVal nodes As System.Windows.Forms.TreeNodeCollection = Nothing) As ManagerCustomTreeNode
        For Each node As ManagerCustomTreeNode In If(nodes, Lisa8.My.MyProject.Forms.frmModel.tvManager.Nodes)
            If node.Text.StartsWith(text) Then Return node
            Dim found = FindNode(text, node.Nodes)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub AnalysisDialogSetsTypeAndSettings()
        Lisa8.My.MyProject.Forms.frmModel.OpenFile(WriteFile("bar.liml", Bar(1, False, "S30", Steel, "")))
        Dim dialog = Lisa8.My.MyProject.Forms.frmGlobalProperties
        Dim modesUsedByStatic, stepUsedByTransient As Boolean
        ' ShowDialog blocks, so the dialog is driven from its own Shown event, as a user would.
        Dim drive As EventHandler = Sub(s, e)
                                        modesUsedByStatic = dialog.txtNumberOfModes.Enabled
                                        dialog.cboAnalysisType.SelectedItem = "Thermal Transient"
                                        stepUsedByTransient = dialog.txtTimeStepSize.Enabled
                                        dialog.cboAnalysisType.SelectedItem = "Modal Vibration 3D Solid and Truss"
                                        dialog.txtNumberOfModes.Text = "4"
                                        dialog.cmdOK.PerformClick()
                                    End Sub
        AddHandler dialog.Shown, drive
        Try
            FindNode("Analysis <Static 3D>").DoDefaultAction()
        Finally
            RemoveHandler dialog.Shown, drive
        End Try

        Assert.False(modesUsedByStatic)
        Assert.True(stepUsedByTransient)
        Assert.Equal(ModelDataBase.AnalysisTypeType.Eigen3D3, Project.MDLmodel.AnalysisType)
        Assert.Equal(4, Project.MDLmodel.NumberOfModes)
        Assert.True(Project.SaveChanges)
    End Sub

    <Fact>
    Public Sub CantileverTipDeflectionAndStressesInTheTree()
        ' Four hex20 in bending: P L^3 / 3 E I + P L / (5/6 G A) = 4 + 0.024.
        Dim log = SolveFromTree(WriteFile("cantilever.liml", Bar(4, True, "S30", Steel, TipDown)))

        Assert.EndsWith("Solution complete" & vbCrLf, log)
        Assert.Equal(-4.024, Project.GPHModel.NodeFieldValue(FieldValueType.DisplacementZ, 45), 1)
        Assert.NotNull(FindNode("Displacement in Z", FindNode("Solution").Nodes))
        Assert.NotNull(FindNode("Stress XX", FindNode("Solution").Nodes))
    End Sub

    <Fact>
    Public Sub BarAxialStressIsForceOverArea()
        SolveFromTree(WriteFile("bar.liml", Bar(2, False, "S30", Steel, Fixed & "<force selection=""tip""><x>3</x></force>")))

        ' F / A = 3 / 1 everywhere, and the tip moves F L / E A = 0.03.
        Assert.Equal(3.0, Project.GPHModel.NodeFieldValue(FieldValueType.StressXX, 1), 6)
        Assert.Equal(3.0, Project.GPHModel.FieldValues.ElementValue(FieldValueType.StressXX, 2, 7), 6)
        Assert.Equal(0.03, Project.GPHModel.NodeFieldValue(FieldValueType.DisplacementX, 12), 6)
    End Sub

    <Fact>
    Public Sub RodFirstAxialFrequency()
        ' Lateral movement is held, so the modes are axial: f1 = sqrt(E / rho) / 4 L, f2 = 3 f1.
        Dim lateral = "<displacement selection=""sides"" axis=""2""><value>0</value></displacement><displacement selection=""sides"" axis=""3""><value>0</value></displacement>"
        SolveFromTree(WriteFile("rod.liml", Bar(4, True, "V30", Steel, Fixed & lateral)))

        Assert.Equal(2, Project.GPHModel.Modes.Count)
        Assert.Equal(Math.Sqrt(1000) / 40, Project.GPHModel.Modes.AngularFrequency(1) / 2 / Math.PI, 3)
        Assert.Equal(3 * Math.Sqrt(1000) / 40, Project.GPHModel.Modes.AngularFrequency(2) / 2 / Math.PI, 2)
        Assert.NotNull(FindNode("Mode 1", FindNode("Solution").Nodes))
    End Sub

    <Fact>
    Public Sub ColumnBucklingFactor()
        ' The static solve first gives the stress stiffness; Euler: pi^2 E I / 4 L^2 for a unit load.
        Dim compressed = Bar(4, True, "B30", Steel, Fixed & "<force selection=""tip""><x>-1</x></force>")
        SolveFromTree(WriteFile("column.liml", compressed.Replace("maxmode=""2""", "maxmode=""2"" shift=""0.001""")))

        Assert.Equal(Math.PI ^ 2 * 1000 / 12 / 400, Project.GPHModel.Modes.BucklingFactor(1), 1)
    End Sub

    <Fact>
    Public Sub SteadyThermalWallIsLinear()
        Dim ends = "<temperature2 selection=""root""><value>100</value></temperature2><temperature2 selection=""tip""><value>20</value></temperature2>"
        SolveFromTree(WriteFile("wall.liml", Bar(4, False, "T30", "<thermal type=""Isotropic"" thermalconductivity=""2"" />", ends)))

        For n = 1 To Project.GPHModel.NNGESGlobal
            Assert.Equal(100 - 8 * Project.GPHModel.XGlobal(n), Project.GPHModel.NodeFieldValue(FieldValueType.Temperature, n), 6)
        Next
        Assert.NotNull(FindNode("Temperature", FindNode("Solution").Nodes))
    End Sub

    <Fact>
    Public Sub AxisymmetricRingUnderAxialPressure()
        ' Quad4 from r = 100 to 110, height 1, held axially at the bottom, pressure 5 on top:
        ' stress YY = -5 and the top moves p h / E = 0.005 down.
        Dim s As New System.Text.StringBuilder("<liml8><analysis type=""SA0"" />")
        For i = 0 To 4
            s.Append("<node nid=""" & 2 * i + 1 & """ x=""" & 100 + 2.5 * i & """ y=""0"" /><node nid=""" & 2 * i + 2 & """ x=""" & 100 + 2.5 * i & """ y=""1"" />")
        Next
        s.Append("<mat mid=""1"" name=""m"">" & Steel & "</mat><elset name=""ring"" color=""0"" material=""m"">")
        Dim bottom, top As New System.Text.StringBuilder
        For e = 1 To 4
            s.Append("<elem eid=""" & e & """ shape=""quad4"" nodes=""" & 2 * e - 1 & " " & 2 * e + 1 & " " & 2 * e + 2 & " " & 2 * e & """ />")
            bottom.Append("<face eid=""" & e & """ faceid=""1"" />")
            top.Append("<face eid=""" & e & """ faceid=""3"" />")
        Next
        s.Append("</elset><faceselection name=""bottom"">" & bottom.ToString & "</faceselection><faceselection name=""top"">" & top.ToString & "</faceselection>")
        s.Append("<displacement selection=""bottom"" axis=""2""><value>0</value></displacement><surfacepressure selection=""top""><normal>5</normal></surfacepressure></liml8>")
        SolveFromTree(WriteFile("ring.liml", s.ToString))

        ' The pressure is shared equally between an edge's nodes, within 1 % of the weighting by radius.
        For n = 1 To 10
            Assert.InRange(Project.GPHModel.NodeFieldValue(FieldValueType.StressYY, n), -5.05, -4.95)
        Next
        Assert.Equal(-0.005, Project.GPHModel.NodeFieldValue(FieldValueType.DisplacementY, 6), 5)
    End Sub

    <Fact>
    Public Sub SolveStopsAtTheModelCheck()
        ' Nodes 4 and 8 given as 3 and 7 collapse the element; swapped ends invert it.
        Dim collapsed = Bar(1, False, "S30", Steel, TipDown).Replace("nodes=""1 2 3 4 5 6 7 8""", "nodes=""1 2 3 3 5 6 7 7""")
        Dim log = SolveFromTree(WriteFile("collapsed.liml", collapsed))
        Assert.Contains("Error: Element 1 is collapsed", log)
        Assert.EndsWith("Failed" & vbCrLf, log)
        Assert.False(SolverSucceeded)
        Assert.Equal(0, Project.GPHModel.NNGESGlobal)

        Dim inverted = Bar(1, False, "S30", Steel, TipDown).Replace("nodes=""1 2 3 4 5 6 7 8""", "nodes=""5 6 7 8 1 2 3 4""")
        Assert.Contains("Error: Topology of element 1 is incorrect", SolveFromTree(WriteFile("inverted.liml", inverted)))
    End Sub

    <Fact>
    Public Sub SingularStiffnessFailsTheSolve()
        ' Without its support the bar is free to move, and its stiffness matrix is singular.
        Dim log = SolveFromTree(WriteFile("free.liml", Bar(2, False, "S30", Steel, TipDown.Replace(Fixed, ""))))
        Assert.Contains("Error in matrix solver", log)
        Assert.EndsWith("Failed" & vbCrLf, log)
        Assert.False(SolverSucceeded)
    End Sub

    <Fact>
    Public Sub ComponentWithoutMaterialIsReportedInTheTree()
        Lisa8.My.MyProject.Forms.frmModel.OpenFile(WriteFile("bare.liml", Bar(1, False, "S30", Steel, TipDown).Replace(" material=""m""", "")))
        Assert.Equal(System.Drawing.Color.Red, FindNode("bar <1 elements>").ForeColor)
    End Sub

    ' Runs the program's exe as the README says, in the test's folder (the exe where it was built,
    ' not the test runner's shadow copy).
    Private Function RunBatch(ByVal command As String) As String
        Dim start As New System.Diagnostics.ProcessStartInfo("mono", """" & New Uri(GetType(ProjectClass).Assembly.CodeBase).LocalPath & """ ""*.liml"" " & command)
        start.WorkingDirectory = Folder
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        start.EnvironmentVariables("TEMP") = Path.GetTempPath()
        Using p = System.Diagnostics.Process.Start(start)
            Dim output = p.StandardOutput.ReadToEndAsync()
            If Not p.WaitForExit(60000) Then p.Kill()
            Assert.True(p.HasExited AndAlso output.Wait(1000), "batch " & command & " did not finish")
            Return output.Result
        End Using
    End Function

    ' Two models solved and saved from the program, so each holds its solution.
    Private Sub WriteSolvedModels()
        SolveFromTree(WriteFile("a.liml", Bar(2, False, "S30", Steel, TipDown)))
        Project.SaveToFile(Path.Combine(Folder, "a.liml"))
        SolveFromTree(WriteFile("b.liml", Bar(2, False, "V30", Steel, Fixed)))
        Project.SaveToFile(Path.Combine(Folder, "b.liml"))
    End Sub

    <Fact>
    Public Sub BatchSolveWritesTheSolutionFiles()
        WriteFile("a.liml", Bar(2, False, "S30", Steel, "<solutionfile filename=""a.out"" />" & TipDown))
        WriteFile("b.liml", Bar(2, False, "T30", "<thermal type=""Isotropic"" thermalconductivity=""1"" />", "<solutionfile filename=""b.out"" /><temperature2 selection=""root""><value>1</value></temperature2>"))

        Dim output = RunBatch("solve")

        Assert.Contains("a.liml ... done", output)
        Assert.Contains("b.liml ... done", output)
        Assert.Contains("Finished", output)
        Assert.Contains("Displ in Z", File.ReadAllText(Path.Combine(Folder, "a.out")))
        Assert.True(File.Exists(Path.Combine(Folder, "b.out")))
    End Sub

    <Fact>
    Public Sub BatchCompareFindsTheStoredSolutions()
        WriteSolvedModels()

        RunBatch("compare")

        Dim comparisons = File.ReadAllLines(Path.Combine(Folder, "Comparisons.txt"))
        Assert.Equal("Fails: 0/2", comparisons(0))
        Assert.Contains("a.liml  OK", comparisons)
        Assert.Contains("b.liml  OK", comparisons)
    End Sub

    <Fact>
    Public Sub BatchSummaryWritesOneLinePerModel()
        WriteFile("a.liml", Bar(2, False, "S30", Steel, TipDown))
        WriteFile("b.liml", Bar(3, True, "V30", Steel, Fixed))

        RunBatch("summary")

        Dim lines = File.ReadAllLines(Path.Combine(Folder, "Summary.csv"))
        Assert.Equal(ModelData.SummaryHeader(), lines(0))
        Assert.Contains("""a.liml"", ""Static 3D"", 12, 2, 1, 0, 2, 0", lines)
        Assert.Contains("""b.liml"", ""Modal Vibration 3D Solid and Truss"", 44, 3, 1, 0, 2, 0", lines)
    End Sub

    <Fact>
    Public Sub BatchSaveV7WritesReadableCopies()
        WriteSolvedModels()

        RunBatch("savev7")

        Dim copy As New ProjectClass(Path.Combine(Folder, "b v7.liml"))
        Assert.Equal(ModelDataBase.AnalysisTypeType.Eigen3D3, copy.MDLmodel.AnalysisType)
        Assert.Equal(12, copy.MDLmodel.NNGESGlobal)
        Assert.Equal(2, copy.GPHModel.Modes.Count)
        Assert.True(File.Exists(Path.Combine(Folder, "a v7.liml")))
    End Sub
End Class
