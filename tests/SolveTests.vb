''' <summary>
''' Solving as the user reaches it: the analysis node's Edit dialog, the Solution node's Solve (frmSolver
''' and its worker) and the batch commands of the program's exe, checked against hand calculations.
''' </summary>
Public Class SolveTests
    Inherits TestBase

    Private Const Steel As String = "<mechanical type=""Isotropic"" youngsmodulus=""1000"" poissonratio=""0"" density=""1"" />"
    Private Const Fixed As String = "<fix selection=""root"" />"
    Private Const TipDown As String = Fixed & "<force selection=""tip""><z>-1</z></force>"
    ' Root at 0 V and a charge of 1 at the tip of a column of permittivity 1: Q L / e A = 10 V at the tip.
    Private Const Dielectric As String = "<em type=""Isotropic"" permittivity=""1"" />"
    Private Const Charge As String = "<physics e0=""1"" /><voltage selection=""root""><value>0</value></voltage><electriccharge selection=""tip""><value>1</value></electriccharge>"

    <Fact>
    Public Sub AnalysisDialogSetsTypeAndSettings()
        Window.OpenFile(WriteFile("bar.liml", Bar(1, False, "S30", Steel, "")))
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
            ManagerTree.Node("Analysis <Static 3D>").DoDefaultAction()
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
        Assert.NotNull(ManagerTree.Node("Displacement in Z", ManagerTree.Node("Solution")))
        Assert.NotNull(ManagerTree.Node("Stress XX", ManagerTree.Node("Solution")))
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
    Public Sub SolutionFileListsEveryLoadCase()
        ' Tip forces 3 and 6 in two load cases move the tip F L / E A = 0.03 and 0.06.
        Dim cases = "<solutionfile filename=""bar.out"" />" & Fixed & "<loadcase name=""A""><force selection=""tip""><x>3</x></force></loadcase><loadcase name=""B""><force selection=""tip""><x>6</x></force></loadcase>"
        SolveFromTree(WriteFile("bar.liml", Bar(2, False, "S30", Steel, cases)))

        ' The displacement table of the last case follows its last heading (the first is in the reactions).
        Dim lastCase = File.ReadAllText(Path.Combine(Folder, "bar.out")).Split({"Loadcase: 2"}, StringSplitOptions.None).Last
        Dim lines = lastCase.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim tip = lines.First(Function(line) line.StartsWith(" 12 "))
        Assert.Equal(0.06, Val(tip.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)(1)), 6)
        ' In uniaxial stress the first principal direction is the bar's axis.
        Dim direction = lines.First(Function(line) line.StartsWith("Vector components: NX1="))
        Assert.Equal(1.0, Math.Abs(Val(direction.Split("="c)(1))), 6)
    End Sub

    <Fact>
    Public Sub TableNodeListsEachValueInItsNodesRow()
        SolveFromTree(WriteFile("bar.liml", Bar(2, False, "S30", Steel, Fixed & "<force selection=""tip""><x>3</x></force>")))
        ' As the user fills the table in: the component and Displacement in X ticked, then Update.
        Dim rows As New Dictionary(Of String, String)
        ClickAndDrive(Of frmTable)(Sub() ManagerTree.Click(ManagerTree.Node("Table"), "Open"),
                                   Sub(table)
                                       table.lstComponentsAndSelections.Items(0).Checked = True
                                       table.lstFieldValues.Items.Cast(Of System.Windows.Forms.ListViewItem).First(Function(i) i.Text = "Displacement in X").Checked = True
                                       table.cmdUpdate.PerformClick()
                                       For Each item As System.Windows.Forms.ListViewItem In table.lstTable.Items
                                           rows(item.Text) = item.SubItems(1).Text
                                       Next
                                       table.Close()
                                   End Sub)
        Assert.Equal(12, rows.Count)
        Assert.Equal(0.0, Val(rows("4")), 6)
        Assert.Equal(0.015, Val(rows("8")), 6)
        Assert.Equal(0.03, Val(rows("12")), 6)
    End Sub

    <Fact>
    Public Sub RodFirstAxialFrequency()
        ' Lateral movement is held, so the modes are axial: f1 = sqrt(E / rho) / 4 L, f2 = 3 f1.
        Dim lateral = "<displacement selection=""sides"" axis=""2""><value>0</value></displacement><displacement selection=""sides"" axis=""3""><value>0</value></displacement>"
        SolveFromTree(WriteFile("rod.liml", Bar(4, True, "V30", Steel, Fixed & lateral)))

        Assert.Equal(2, Project.GPHModel.Modes.Count)
        Assert.Equal(Math.Sqrt(1000) / 40, Project.GPHModel.Modes.AngularFrequency(1) / 2 / Math.PI, 3)
        Assert.Equal(3 * Math.Sqrt(1000) / 40, Project.GPHModel.Modes.AngularFrequency(2) / 2 / Math.PI, 2)
        Assert.NotNull(ManagerTree.Node("Mode 1", ManagerTree.Node("Solution")))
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
        Assert.NotNull(ManagerTree.Node("Temperature", ManagerTree.Node("Solution")))
    End Sub

    <Fact>
    Public Sub PotentialFlowSolutionFileListsVelocities()
        ' Potential 0 at the root and 10 at the tip: phi = x, so the velocity -grad phi is -1 along x.
        Dim ends = String.Concat(Enumerable.Range(1, 4).Select(Function(n) "<velocitypotential nid=""" & n & """ value=""0"" /><velocitypotential nid=""" & n + 8 & """ value=""10"" />"))
        Dim log = SolveFromTree(WriteFile("duct.liml", Bar(2, False, "F30", Steel, "<solutionfile filename=""duct.out"" />" & ends)))

        Assert.DoesNotContain("Error", log)
        ' The velocity table's rows start at the line's start (the potential table's are indented).
        Dim tip = File.ReadAllLines(Path.Combine(Folder, "duct.out")).First(Function(line) line.StartsWith("12 "))
        Assert.Equal({"12", "-1", "0", "0", "0"}, tip.Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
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
        WriteFile("c.liml", Bar(2, False, "E33", Dielectric, "<solutionfile filename=""c.out"" />" & Charge))

        Dim output = RunBatch("solve")

        Assert.Contains("a.liml ... done", output)
        Assert.Contains("b.liml ... done", output)
        Assert.Contains("Finished", output)
        Assert.Contains("Displ in Z", File.ReadAllText(Path.Combine(Folder, "a.out")))
        Assert.True(File.Exists(Path.Combine(Folder, "b.out")))
        Assert.Equal({"12", "10"}, File.ReadAllLines(Path.Combine(Folder, "c.out")).First(Function(line) line.StartsWith(" 12 ")).Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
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

    <Fact>
    Public Sub BatchSaveV7KeepsConvectionAndCharge()
        ' Fin: root held at 100, convection h = 0.2 to 0 at the tip; k A / L = 0.2 in series with h A = 0.2
        ' puts the tip half way, at 50. The charged column's tip is at 10 V.
        Dim convection = "<temperature2 selection=""root""><value>100</value></temperature2><convectionbc selection=""tip""><ambienttemp>0</ambienttemp><coefficient>0.2</coefficient></convectionbc>"
        WriteFile("fin.liml", Bar(2, False, "T30", "<thermal type=""Isotropic"" thermalconductivity=""2"" />", convection))
        WriteFile("column.liml", Bar(2, False, "E33", Dielectric, Charge))

        RunBatch("savev7")

        SolveFromTree(Path.Combine(Folder, "fin v7.liml"))
        Assert.Equal(75.0, Project.GPHModel.NodeFieldValue(FieldValueType.Temperature, 8), 6)
        Assert.Equal(50.0, Project.GPHModel.NodeFieldValue(FieldValueType.Temperature, 12), 6)
        SolveFromTree(Path.Combine(Folder, "column v7.liml"))
        Assert.Equal(10.0, Project.GPHModel.NodeFieldValue(FieldValueType.ElectricVoltage, 12), 6)
    End Sub
End Class
