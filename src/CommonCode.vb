' Shared process-wide state and helpers, with Main as the entry point that starts either the
' windowed editor or a console batch run. In batch mode each project file matching a pattern is
' loaded into the global Project and then solved through the solver dialog, compared against its
' stored solution, summarised to CSV or re-saved. Init must run first: it sets the thread culture
' to invariant, sets TempFolder and the version string, and creates the global Project, WindowView
' and UIState objects that the rest of the program reads. The other members are helpers for
' field-value names, compact number lists, small dense matrices, geometry, unique names, settings
' and the recent-files list. Two builders turn a named selection into XNA vertex buffers of sphere
' or circle markers.
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Xna.Framework.Graphics
Imports ZedGraph
Imports Microsoft.Xna.Framework

Module CommonCode
    ''' <summary>
    ''' Custom .NET date/time format: a literal T separates date and time, and FF writes hundredths
    ''' of a second with trailing zeros dropped, so 5.50 seconds prints as 05.5.
    ''' </summary>
    Public Const TIMEFORMAT As String = "yyyy-MM-ddTHH:mm:ss.FF"
    Public Const X_AXIS As Integer = 1
    Public Const Y_AXIS As Integer = 2
    Public Const Z_AXIS As Integer = 3
    ''' <summary>
    ''' Error reporting used by Main: ExceptionHandler is attached to Application.ThreadException in
    ''' windowed mode, and Main's catch blocks also call ShowErrorDialog directly.
    ''' </summary>
    Private Class CustomExceptionHandler
        Public Sub ExceptionHandler(ByVal sender As Object, ByVal t As System.Threading.ThreadExceptionEventArgs)
            ShowErrorDialog(t.Exception)
        End Sub
        Public Sub ShowErrorDialog(ByVal e As Exception)
            ' The message is followed by the stack trace cut just after its first ')', which keeps
            ' only the first frame's method and parameter list; if no ')' is present InStr gives 0
            ' and Left returns an empty string.
            MsgBox("An error has occured in LISA:" & vbCrLf & e.Message & vbCrLf & vbCrLf & Left(e.StackTrace, InStr(e.StackTrace, ")")))
        End Sub
    End Class
    ''' <summary>
    ''' Forwards to the Win32 AttachConsole through LSolverB.Kernel32; Main passes -1, the Win32
    ''' value that attaches to the parent process's console, so batch output reaches the calling
    ''' command window.
    ''' </summary>
    Public Function AttachConsole(ByVal dwProcessId As Int32) As Boolean
        Return LSolverB.Kernel32.AttachConsole(dwProcessId)
    End Function

    ''' <summary>
    ''' With two or more arguments the program runs in batch mode: argument 0 is a file pattern
    ''' searched in the current directory and argument 1, trimmed and case-insensitive, picks solve,
    ''' compare, summary or savev7. An unknown word processes nothing and only prints Finished. With
    ''' fewer arguments it runs the windowed editor, opening argument 0 when it is the only one.
    ''' STAThread is required for the Windows Forms windows and dialogs used in both modes.
    ''' </summary>
    <STAThread()> _
    Public Sub Main()
        ' Collects the compare-mode report, one line per file, which is written after the fail
        ' count.
        Dim AllNames As New Text.StringBuilder
        Dim I As Integer
        ' Receives the equality result from CompareSolution for each compared file.
        Dim IsEqual As Boolean

        Dim ehandler As New CustomExceptionHandler

        Try
            ' Runs before either mode, so the culture, temp folder and global objects exist before
            ' any project file is read.
            Init()

            If My.Application.CommandLineArgs.Count >= 2 Then
                AttachConsole(-1)
                Console.Out.WriteLine("")

                Dim di As New IO.DirectoryInfo(".")
                ' GetFiles treats argument 0 as a wildcard pattern relative to the working
                ' directory, so '*.liml' selects every such file there; no match gives an empty
                ' array and the chosen command then loops over nothing.
                Dim aryFi As IO.FileInfo() = di.GetFiles(Trim(My.Application.CommandLineArgs.Item(0)))

                If Trim(My.Application.CommandLineArgs.Item(1)).ToLower = "solve" Then
                    For Each fi As IO.FileInfo In aryFi
                        ' Set before each file; the same flag stops FileReadError from showing
                        ' message boxes while files load in batch mode.
                        AutoCloseSolver = True
                        Dim name = fi.FullName
                        Console.Out.Write(System.IO.Path.GetFileName(name) & " ...")
                        ' Each file replaces the global Project before frmSolver is shown modally,
                        ' and the loop moves on only once that dialog has closed.
                        Project = New ProjectClass(name)
                        frmSolver.ShowDialog()
                        Console.Out.WriteLine(" done")
                    Next
                ElseIf Trim(My.Application.CommandLineArgs.Item(1)).ToLower = "compare" Then
                    Dim countPassed = 0
                    Dim countComparisons = 0
                    ' One generator for the whole run, seeded from the clock, so the set of
                    ' inverted elements differs from run to run.
                    Dim rando = New Random
                    For Each fi As IO.FileInfo In aryFi
                        AutoCloseSolver = True
                        Dim name = fi.FullName
                        Console.Out.Write(System.IO.Path.GetFileName(name) & " ...")
                        Project = New ProjectClass(name)
                        AllNames.Append(System.IO.Path.GetFileName(name))
                        ' The deep copy keeps the solution as loaded from the file, taken before
                        ' any inversion or solving, so it can be compared with Project.GPHModel
                        ' after the solve.
                        Dim GPH = Project.GPHModel.DeepCopy
                        ' The optional third argument 'invert' applies only to 2D or axisymmetric
                        ' models; AndAlso stops early when the argument is absent, while Or
                        ' evaluates both model flags.
                        If My.Application.CommandLineArgs.Count >= 3 AndAlso Trim(My.Application.CommandLineArgs.Item(2)).ToLower = "invert" AndAlso (Project.MDLmodel.Is2D Or Project.MDLmodel.IsAxisymmetric) Then
                            Dim countInverted = 0
                            For I = 1 To Project.MDLmodel.NEGESGlobal
                                ' rando.Next(1, 100) returns 1 to 99, so only 51 to 99 pass: each
                                ' flat element is inverted with probability 49/99, about one half.
                                ' Elements are indexed from 1 to NEGESGlobal.
                                If rando.Next(1, 100) > 50 AndAlso Project.MDLmodel.element(I).IsFlat Then
                                    MeshTools.Invert(Project.MDLmodel, I)
                                    countInverted += 1
                                End If
                            Next
                            ' The element field values in the reference copy are deleted whenever
                            ' the invert option is active, even when countInverted is 0, before
                            ' the comparison runs.
                            GPH.DeleteAllElementFieldValues()
                            AllNames.Append(" Inverted " & countInverted & " elements")
                        End If
                        frmSolver.ShowDialog()
                        ' CompareSolution returns text that is appended to the report and closed
                        ' with vbCrLf; the line already starts with the file name and, for
                        ' inverted runs, the count of inverted elements.
                        AllNames.Append(GPH.CompareSolution(Project.GPHModel, IsEqual) & vbCrLf)
                        countComparisons += 1
                        ' The counter rises when IsEqual comes back False, and it is the number
                        ' printed as Fails.
                        If IsEqual = False Then countPassed += 1
                        Console.Out.WriteLine(" done")
                    Next

                    ' Comparisons.txt is created or overwritten in the current directory; its
                    ' first line is that counter over the number compared, for example 'Fails:
                    ' 2/10', followed by a blank line and the report.
                    Dim FN = FreeFile()
                    FileOpen(FN, "Comparisons.txt", OpenMode.Output)
                    PrintLine(FN, "Fails: " & countPassed & "/" & countComparisons)
                    PrintLine(FN, "")
                    Print(FN, AllNames.ToString)
                    FileClose(FN)
                ElseIf Trim(My.Application.CommandLineArgs.Item(1)).ToLower = "summary" Then
                    Dim FN As Integer = FreeFile()
                    ' Summary.csv in the current directory: a header line from
                    ' ModelData.SummaryHeader, then one row per readable file with the quoted file
                    ' name followed by the model's Summary text.
                    FileOpen(FN, "Summary.csv", OpenMode.Output)

                    PrintLine(FN, ModelData.SummaryHeader())

                    For Each fi As IO.FileInfo In aryFi
                        AutoCloseSolver = True
                        Dim name = fi.FullName
                        Console.Out.Write(System.IO.Path.GetFileName(name) & " ...")
                        ' Errors are caught per file, so an unreadable project shows a message box
                        ' and the run continues with the next file.
                        Try
                            Project = New ProjectClass(name)
                            Print(FN, """" & System.IO.Path.GetFileName(name) & """")
                            PrintLine(FN, ", " & Project.MDLmodel.Summary)
                        Catch ex As Exception
                            MsgBox(name & "  " & ex.Message)
                        End Try
                        Console.Out.WriteLine(" done")
                    Next

                    FileClose(FN)
                ElseIf Trim(My.Application.CommandLineArgs.Item(1)).ToLower = "savev7" Then
                    For Each fi As IO.FileInfo In aryFi
                        AutoCloseSolver = True
                        Dim name = fi.FullName
                        Console.Out.Write(System.IO.Path.GetFileName(name) & " ...")
                        Try
                            Project = New ProjectClass(name)
                            ' The new file sits beside the source with ' v7.liml' added to the
                            ' base name, so 'C:\m\beam.liml' becomes 'C:\m\beam v7.liml'.
                            Dim newName = System.IO.Path.GetDirectoryName(name) & System.IO.Path.DirectorySeparatorChar & System.IO.Path.GetFileNameWithoutExtension(name) & " v7.liml"
                            Project.SaveLimlFile(newName, LimlFormatVersion.v7)
                        Catch ex As Exception
                            MsgBox(name & "  " & ex.Message)
                        End Try
                        Console.Out.WriteLine(" done")
                    Next
                End If

                Console.Out.WriteLine("Finished")
            Else

                ' The thread-exception handler is added only in windowed mode, so exceptions
                ' raised on the UI thread during Application.Run reach ExceptionHandler rather
                ' than the catch blocks below.
                AddHandler Application.ThreadException, AddressOf ehandler.ExceptionHandler

                ' A single argument is taken as a project path to open, and that path is moved to
                ' the top of the recent-files list.
                If My.Application.CommandLineArgs.Count = 1 Then
                    Project = New ProjectClass(Trim(My.Application.CommandLineArgs.Item(0)))
                    UpdateFileMenu(Trim(My.Application.CommandLineArgs.Item(0)))
                Else
                    Project = New ProjectClass()
                End If
                ' NewProject is called on the default frmModel instance in both cases, before its
                ' message loop starts.
                frmModel.NewProject()
                Application.Run(frmModel)
            End If
        Catch er As IO.FileNotFoundException
            If Not er.FileName Is Nothing AndAlso er.FileName.Contains("Microsoft.Xna.Framework") Then
                MsgBox("XNA 3.1 not found. Install 'Microsoft XNA Framework Redistributable 3.1' then restart LISA. This can be installed alongside other versions.", MsgBoxStyle.Critical)
            Else
                ehandler.ShowErrorDialog(er)
            End If
        Catch ex As Exception
            ehandler.ShowErrorDialog(ex)
        End Try
    End Sub
    Public Sub Init()
        Application.EnableVisualStyles()

        ' Invariant culture makes number and date conversions on this thread use '.' decimals and
        ' no locale formatting, which valdbl, valint, ResultToText and the text and CSV files
        ' written by Main rely on.
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture

        TempFolder = Environment.GetEnvironmentVariable("TEMP")

        ' TempFolder always ends in a backslash so callers can append a file name directly.
        If Not TempFolder.EndsWith("\") Then TempFolder &= "\"

        LISA_Version_String = Version_Major & "." & Version_Minor & "." & Version_Update

        ' Creates fresh globals; Main may replace Project straight afterwards with one loaded from
        ' a file.
        Project = New ProjectClass
        WindowView = New ViewPort
        UIState = New UIStateClass
    End Sub
    ''' <summary>
    ''' Application and section names under which GetSetting and SaveSetting keep the recent-files
    ''' entries handled by UpdateFileMenu.
    ''' </summary>
    Public Const THISAPP As String = "LISA_FET\LISA"
    Public Const ThisKey As String = "RecentFiles"

    Public SolverSucceeded As Boolean
    ''' <summary>
    ''' When True, FileReadError neither shows message boxes nor counts errors; Main sets it for
    ''' every batch file.
    ''' </summary>
    Public AutoCloseSolver As Boolean

    Public Const ProgressThreshold As Integer = 500

    Public TempFolder As String

    Public Const NoValue As Single = 1.0633824E+37 'Indicates no value, or not applicable

    Public Const Version_Major As Integer = 8
    Public Const Version_Minor As Integer = 0
    Public Const Version_Update As Integer = 0
    Public LISA_Version_String As String
    Public Const ReleaseMonth As Integer = 5
    Public Const ReleaseYear As Integer = 2013

    Public Const CelsiusOffset As Double = 273.15

    Public Const CurrentSelectionColor As UInteger = &HFF0000FFUI
    Public Const NamedSelectionColor As UInteger = &HFFFFFF00UI
    Public Const BackOfCurrentSelectionColor As UInteger = &HFF333366UI
    Public Const BackOfNamedSelectionColor As UInteger = &HFF666633UI

    Public Const ManagerCommentStart As String = "<"
    Public Const ManagerCommentEnd As String = ">"

    ''' <summary>
    ''' Global objects shared by the whole program; Init creates all three, and Main replaces
    ''' Project for each file it opens.
    ''' </summary>
    Public Project As ProjectClass
    Public WindowView As ViewPort
    Public UIState As UIStateClass

    ''' <summary>
    ''' Returns the display title of a field value type. Any type without a Case here, None
    ''' included, throws exception E735473 instead of returning a default.
    ''' </summary>
    Public Function FieldValueName(ByVal FieldValueID As FieldValueType) As String
        Select Case FieldValueID
            Case FieldValueType.StressXX : Return "Stress XX"
            Case FieldValueType.StressYY : Return "Stress YY"
            Case FieldValueType.StressZZ : Return "Stress ZZ"
            Case FieldValueType.StressXY : Return "Stress XY"
            Case FieldValueType.StressYZ : Return "Stress YZ"
            Case FieldValueType.StressZX : Return "Stress ZX"
            Case FieldValueType.StressRR : Return "Stress RR"
            Case FieldValueType.StressRZ : Return "Stress RZ"
            Case FieldValueType.StressNormal : Return "Normal Stress"
            Case FieldValueType.StressVonMises : Return "von Mises Stress"
            Case FieldValueType.StressVonMisesUpper : Return "von Mises Stress, Upper Surface"
            Case FieldValueType.StressVonMisesBottom : Return "von Mises Stress, Bottom Surface"
            Case FieldValueType.StressVonMisesMembrane : Return "von Mises Stress, Midplane"
            Case FieldValueType.StressVonMisesMax : Return "von Mises Stress, Max"
            Case FieldValueType.StressTresca : Return "Tresca Stress"
            Case FieldValueType.StressPrincipal1 : Return "Principal Stress 1"
            Case FieldValueType.StressPrincipal2 : Return "Principal Stress 2"
            Case FieldValueType.StressPrincipal3 : Return "Principal Stress 3"
            Case FieldValueType.StressPrincipal1US : Return "Principal Stress 1, Upper Surface"
            Case FieldValueType.StressPrincipal2US : Return "Principal Stress 2, Upper Surface"
            Case FieldValueType.StressPrincipal1BS : Return "Principal Stress 1, Bottom Surface"
            Case FieldValueType.StressPrincipal2BS : Return "Principal Stress 2, Bottom Surface"
            Case FieldValueType.StressPrincipal1Membrane : Return "Principal Stress 1, Midplane"
            Case FieldValueType.StressPrincipal2Membrane : Return "Principal Stress 2, Midplane"
            Case FieldValueType.MomentX : Return "Moment X"
            Case FieldValueType.MomentY : Return "Moment Y"
            Case FieldValueType.MomentXY : Return "Moment XY"
            Case FieldValueType.MomentMaxPrincipal : Return "Max Principal Moment"
            Case FieldValueType.MomentMinPrincipal : Return "Min Principal Moment"
            Case FieldValueType.ShearXZ : Return "Shear XZ"
            Case FieldValueType.ShearYZ : Return "Shear YZ"
            Case FieldValueType.Angle : Return "Angle"
            Case FieldValueType.DisplacementMag : Return "Displacement Magnitude"
            Case FieldValueType.DisplacementX : Return "Displacement in X"
            Case FieldValueType.DisplacementY : Return "Displacement in Y"
            Case FieldValueType.DisplacementZ : Return "Displacement in Z"
            Case FieldValueType.RotationX : Return "Rotation about X"
            Case FieldValueType.RotationY : Return "Rotation about Y"
            Case FieldValueType.RotationZ : Return "Rotation about Z"
            Case FieldValueType.Temperature : Return "Temperature"
            Case FieldValueType.ForceTensile : Return "Tensile Force"
            Case FieldValueType.ForceShearLocalY : Return "Shear Force V"
            Case FieldValueType.ForceShearLocalZ : Return "Shear Force W"
            Case FieldValueType.Torsion : Return "Torsion Moment"
            Case FieldValueType.BendingMomentLocalY : Return "Bending Moment about V"
            Case FieldValueType.BendingMomentLocalZ : Return "Bending Moment about W"
            Case FieldValueType.StressLongitudinalPoint1 : Return "Longitudinal Stress Point 1"
            Case FieldValueType.StressLongitudinalPoint2 : Return "Longitudinal Stress Point 2"
            Case FieldValueType.StressLongitudinalPoint3 : Return "Longitudinal Stress Point 3"
            Case FieldValueType.StressLongitudinalPoint4 : Return "Longitudinal Stress Point 4"
            Case FieldValueType.StressLongitudinalUserDefined : Return "Longitudinal Stress User Defined Point"
            Case FieldValueType.AccelerationMag : Return "Acceleration Magnitude"
            Case FieldValueType.AccelerationX : Return "Acceleration X"
            Case FieldValueType.AccelerationY : Return "Acceleration Y"
            Case FieldValueType.AccelerationZ : Return "Acceleration Z"
            Case FieldValueType.VelocityMag : Return "Velocity Magnitude"
            Case FieldValueType.VelocityX : Return "Velocity X"
            Case FieldValueType.VelocityY : Return "Velocity Y"
            Case FieldValueType.VelocityZ : Return "Velocity Z"
            Case FieldValueType.Pressure : Return "Pressure"
            Case FieldValueType.VelocityPotential : Return "Velocity Potential"
            Case FieldValueType.StreamFunction : Return "Stream Function"
            Case FieldValueType.Vorticity : Return "Vorticity"
            Case FieldValueType.ElectricVoltage : Return "Electric Potential"
            Case FieldValueType.ElectricCurrent : Return "Current"
            Case FieldValueType.AverageVelocity : Return "Average Velocity"
            Case FieldValueType.Velocity : Return "Velocity"
            Case FieldValueType.FlowRate : Return "Flowrate"
            Case FieldValueType.dPdX : Return "dPdX"
            Case FieldValueType.dPdY : Return "dPdY"
            Case FieldValueType.dZdX : Return "dZdX"
            Case FieldValueType.dZdY : Return "dZdY"
            Case FieldValueType.dBdX : Return "dBdX"
            Case FieldValueType.dBdY : Return "dBdY"
            Case FieldValueType.MagneticFieldStrength : Return "B"
            Case FieldValueType.HeatFluxMag : Return "Heat Flux Magnitude"
            Case FieldValueType.HeatFluxX : Return "Heat Flux X"
            Case FieldValueType.HeatFluxY : Return "Heat Flux Y"
            Case FieldValueType.HeatFluxZ : Return "Heat Flux Z"
            Case FieldValueType.CurrentDensityMag : Return "Current Density Magnitude"
            Case FieldValueType.CurrentDensityX : Return "Current Density X"
            Case FieldValueType.CurrentDensityY : Return "Current Density Y"
            Case FieldValueType.CurrentDensityZ : Return "Current Density Z"
            Case FieldValueType.ElectricFieldMag : Return "Electric Field Magnitude"
            Case FieldValueType.ElectricFieldX : Return "Electric Field X"
            Case FieldValueType.ElectricFieldY : Return "Electric Field Y"
            Case FieldValueType.ElectricFieldZ : Return "Electric Field Z"
            Case FieldValueType.ElectricFluxDensityMag : Return "Flux Density Magnitude"
            Case FieldValueType.ElectricFluxDensityX : Return "Flux Density X"
            Case FieldValueType.ElectricFluxDensityY : Return "Flux Density Y"
            Case FieldValueType.ElectricFluxDensityZ : Return "Flux Density Z"
            Case FieldValueType.MagneticFluxDensityMag : Return "|B|"
            Case FieldValueType.MagneticFluxDensityX : Return "BX"
            Case FieldValueType.MagneticFluxDensityY : Return "BY"
            Case FieldValueType.MagneticFieldIntensityMag : Return "|H|"
            Case FieldValueType.MagneticFieldIntensityX : Return "HX"
            Case FieldValueType.MagneticFieldIntensityY : Return "HY"
            Case FieldValueType.MagneticFluxLines : Return "Magnetic Flux Lines"
            Case FieldValueType.PowerDensity : Return "Power Density"
            Case FieldValueType.EnergyDensity : Return "Energy Density"
            Case FieldValueType.TwistAngle : Return "Twist Angle"
            Case FieldValueType.Custom1 : Return "Custom1"
            Case FieldValueType.VorticityMag : Return "Vorticity Magnitude"
            Case FieldValueType.VorticityX : Return "Vorticity X"
            Case FieldValueType.VorticityY : Return "Vorticity Y"
            Case FieldValueType.VorticityZ : Return "Vorticity Z"
            Case FieldValueType.StressUU : Return "Stress UU, Midplane"
            Case FieldValueType.StressVV : Return "Stress VV, Midplane"
            Case FieldValueType.StressUV : Return "Stress UV, Midplane"
            Case FieldValueType.MomentU : Return "Moment U"
            Case FieldValueType.MomentV : Return "Moment V"
            Case FieldValueType.MomentUV : Return "Moment UV"
            Case FieldValueType.ShearUW : Return "Shear UW"
            Case FieldValueType.ShearVW : Return "Shear VW"
            ' DynamicPressure is named "Dynamic Pressure" here and "dynamicpressure" in the
            ' short-name table. The two tables must be changed together.
            Case FieldValueType.DynamicPressure : Return "Dynamic Pressure"
            Case Else : Throw New Exception("E735473")
        End Select
    End Function
    ''' <summary>
    ''' Filled once on the first FieldValueShortName call and reused after that;
    ''' FieldValueFromShortName also reads it to build its reverse table.
    ''' </summary>
    Private FieldValueShortNames As Dictionary(Of FieldValueType, String)
    ''' <summary>
    ''' Short lowercase identifiers for field values. The table is built on first use, and asking
    ''' for a type with no entry raises the Dictionary's KeyNotFoundException rather than returning
    ''' a default. Add throws on a duplicate key, so each type may appear only once.
    ''' </summary>
    Public Function FieldValueShortName(ByVal FieldValueID As FieldValueType) As String
        If FieldValueShortNames Is Nothing Then
            FieldValueShortNames = New Dictionary(Of FieldValueType, String)
            FieldValueShortNames.Add(FieldValueType.StressXX, "stressxx")
            FieldValueShortNames.Add(FieldValueType.StressYY, "stressyy")
            FieldValueShortNames.Add(FieldValueType.StressZZ, "stresszz")
            FieldValueShortNames.Add(FieldValueType.StressXY, "stressxy")
            FieldValueShortNames.Add(FieldValueType.StressYZ, "stressyz")
            FieldValueShortNames.Add(FieldValueType.StressZX, "stresszx")
            FieldValueShortNames.Add(FieldValueType.StressRR, "stressrr")
            FieldValueShortNames.Add(FieldValueType.StressRZ, "stressrz")
            FieldValueShortNames.Add(FieldValueType.StressNormal, "normalstress")
            FieldValueShortNames.Add(FieldValueType.StressVonMises, "vonmises")
            FieldValueShortNames.Add(FieldValueType.StressVonMisesUpper, "vonmisesu")
            FieldValueShortNames.Add(FieldValueType.StressVonMisesBottom, "vonmisesb")
            FieldValueShortNames.Add(FieldValueType.StressVonMisesMembrane, "vonmisesm")
            FieldValueShortNames.Add(FieldValueType.StressVonMisesMax, "vonmisesmax")
            FieldValueShortNames.Add(FieldValueType.StressTresca, "tresca")
            FieldValueShortNames.Add(FieldValueType.StressPrincipal1, "principal1")
            FieldValueShortNames.Add(FieldValueType.StressPrincipal2, "principal2")
            FieldValueShortNames.Add(FieldValueType.StressPrincipal3, "principal3")
            FieldValueShortNames.Add(FieldValueType.StressPrincipal1US, "principal1u")
            FieldValueShortNames.Add(FieldValueType.StressPrincipal2US, "principal2u")
            FieldValueShortNames.Add(FieldValueType.StressPrincipal1BS, "principal1b")
            FieldValueShortNames.Add(FieldValueType.StressPrincipal2BS, "principal2b")
            FieldValueShortNames.Add(FieldValueType.StressPrincipal1Membrane, "principal1m")
            FieldValueShortNames.Add(FieldValueType.StressPrincipal2Membrane, "principal2m")
            FieldValueShortNames.Add(FieldValueType.MomentX, "momx")
            FieldValueShortNames.Add(FieldValueType.MomentY, "momy")
            FieldValueShortNames.Add(FieldValueType.MomentXY, "momxy")
            FieldValueShortNames.Add(FieldValueType.MomentMaxPrincipal, "momprincmax")
            FieldValueShortNames.Add(FieldValueType.MomentMinPrincipal, "momprincmin")
            FieldValueShortNames.Add(FieldValueType.ShearXZ, "shearxz")
            FieldValueShortNames.Add(FieldValueType.ShearYZ, "shearyz")
            FieldValueShortNames.Add(FieldValueType.Angle, "angle")
            FieldValueShortNames.Add(FieldValueType.DisplacementMag, "displmag")
            FieldValueShortNames.Add(FieldValueType.DisplacementX, "displx")
            FieldValueShortNames.Add(FieldValueType.DisplacementY, "disply")
            FieldValueShortNames.Add(FieldValueType.DisplacementZ, "displz")
            FieldValueShortNames.Add(FieldValueType.RotationX, "rotx")
            FieldValueShortNames.Add(FieldValueType.RotationY, "roty")
            FieldValueShortNames.Add(FieldValueType.RotationZ, "rotz")
            FieldValueShortNames.Add(FieldValueType.Temperature, "temperature")
            FieldValueShortNames.Add(FieldValueType.ForceTensile, "tensileforce")
            FieldValueShortNames.Add(FieldValueType.ForceShearLocalY, "sheary")
            FieldValueShortNames.Add(FieldValueType.ForceShearLocalZ, "shearz")
            FieldValueShortNames.Add(FieldValueType.Torsion, "torsion")
            FieldValueShortNames.Add(FieldValueType.BendingMomentLocalY, "bendingmomy")
            FieldValueShortNames.Add(FieldValueType.BendingMomentLocalZ, "bendingmomz")
            FieldValueShortNames.Add(FieldValueType.StressLongitudinalPoint1, "stresspt1")
            FieldValueShortNames.Add(FieldValueType.StressLongitudinalPoint2, "stresspt2")
            FieldValueShortNames.Add(FieldValueType.StressLongitudinalPoint3, "stresspt3")
            FieldValueShortNames.Add(FieldValueType.StressLongitudinalPoint4, "stresspt4")
            FieldValueShortNames.Add(FieldValueType.StressLongitudinalUserDefined, "stressptu")
            FieldValueShortNames.Add(FieldValueType.AccelerationMag, "accmag")
            FieldValueShortNames.Add(FieldValueType.AccelerationX, "accx")
            FieldValueShortNames.Add(FieldValueType.AccelerationY, "accy")
            FieldValueShortNames.Add(FieldValueType.AccelerationZ, "accz")
            FieldValueShortNames.Add(FieldValueType.VelocityMag, "velmag")
            FieldValueShortNames.Add(FieldValueType.VelocityX, "velx")
            FieldValueShortNames.Add(FieldValueType.VelocityY, "vely")
            FieldValueShortNames.Add(FieldValueType.VelocityZ, "velz")
            FieldValueShortNames.Add(FieldValueType.Pressure, "pressure")
            FieldValueShortNames.Add(FieldValueType.VelocityPotential, "velocitypotential")
            FieldValueShortNames.Add(FieldValueType.StreamFunction, "streamfunction")
            FieldValueShortNames.Add(FieldValueType.Vorticity, "vorticity")
            FieldValueShortNames.Add(FieldValueType.ElectricVoltage, "electricpotential")
            FieldValueShortNames.Add(FieldValueType.ElectricCurrent, "current")
            FieldValueShortNames.Add(FieldValueType.AverageVelocity, "averagevelocity")
            FieldValueShortNames.Add(FieldValueType.Velocity, "velocity")
            FieldValueShortNames.Add(FieldValueType.FlowRate, "flowrate")
            FieldValueShortNames.Add(FieldValueType.dPdX, "dpdx")
            FieldValueShortNames.Add(FieldValueType.dPdY, "dpdy")
            FieldValueShortNames.Add(FieldValueType.dZdX, "dzdx")
            FieldValueShortNames.Add(FieldValueType.dZdY, "dzdy")
            FieldValueShortNames.Add(FieldValueType.dBdX, "dbdx")
            FieldValueShortNames.Add(FieldValueType.dBdY, "dbdy")
            FieldValueShortNames.Add(FieldValueType.MagneticFieldStrength, "b")
            FieldValueShortNames.Add(FieldValueType.HeatFluxMag, "heatfluxmag")
            FieldValueShortNames.Add(FieldValueType.HeatFluxX, "heatfluxx")
            FieldValueShortNames.Add(FieldValueType.HeatFluxY, "heatfluxy")
            FieldValueShortNames.Add(FieldValueType.HeatFluxZ, "heatfluxz")
            FieldValueShortNames.Add(FieldValueType.CurrentDensityMag, "currentdensitymag")
            FieldValueShortNames.Add(FieldValueType.CurrentDensityX, "currentdensityx")
            FieldValueShortNames.Add(FieldValueType.CurrentDensityY, "currentdensityy")
            FieldValueShortNames.Add(FieldValueType.CurrentDensityZ, "currentdensityz")
            FieldValueShortNames.Add(FieldValueType.ElectricFieldMag, "electricfieldmag")
            FieldValueShortNames.Add(FieldValueType.ElectricFieldX, "electricfieldx")
            FieldValueShortNames.Add(FieldValueType.ElectricFieldY, "electricfieldy")
            FieldValueShortNames.Add(FieldValueType.ElectricFieldZ, "electricfieldz")
            FieldValueShortNames.Add(FieldValueType.ElectricFluxDensityMag, "electricfluxdensitymag")
            FieldValueShortNames.Add(FieldValueType.ElectricFluxDensityX, "electricfluxdensityx")
            FieldValueShortNames.Add(FieldValueType.ElectricFluxDensityY, "electricfluxdensityy")
            FieldValueShortNames.Add(FieldValueType.ElectricFluxDensityZ, "electricfluxdensityz")
            FieldValueShortNames.Add(FieldValueType.MagneticFluxDensityMag, "bmag")
            FieldValueShortNames.Add(FieldValueType.MagneticFluxDensityX, "bx")
            FieldValueShortNames.Add(FieldValueType.MagneticFluxDensityY, "by")
            FieldValueShortNames.Add(FieldValueType.MagneticFieldIntensityMag, "hmag")
            FieldValueShortNames.Add(FieldValueType.MagneticFieldIntensityX, "hx")
            FieldValueShortNames.Add(FieldValueType.MagneticFieldIntensityY, "hy")
            FieldValueShortNames.Add(FieldValueType.MagneticFluxLines, "magneticfluxlines")
            FieldValueShortNames.Add(FieldValueType.PowerDensity, "powerdensity")
            FieldValueShortNames.Add(FieldValueType.EnergyDensity, "energydensity")
            FieldValueShortNames.Add(FieldValueType.TwistAngle, "twistangle")
            FieldValueShortNames.Add(FieldValueType.Custom1, "custom1")
            FieldValueShortNames.Add(FieldValueType.VorticityMag, "vorticitymag")
            FieldValueShortNames.Add(FieldValueType.VorticityX, "vorticityx")
            FieldValueShortNames.Add(FieldValueType.VorticityY, "vorticityy")
            FieldValueShortNames.Add(FieldValueType.VorticityZ, "vorticityz")
            FieldValueShortNames.Add(FieldValueType.StressUU, "stressuu")
            FieldValueShortNames.Add(FieldValueType.StressVV, "stressvv")
            FieldValueShortNames.Add(FieldValueType.StressUV, "stressuv")
            FieldValueShortNames.Add(FieldValueType.MomentU, "momentu")
            FieldValueShortNames.Add(FieldValueType.MomentV, "momentv")
            FieldValueShortNames.Add(FieldValueType.MomentUV, "momentuv")
            FieldValueShortNames.Add(FieldValueType.ShearUW, "shearuw")
            FieldValueShortNames.Add(FieldValueType.ShearVW, "shearvw")
            FieldValueShortNames.Add(FieldValueType.DynamicPressure, "dynamicpressure")
        End If
        Return FieldValueShortNames(FieldValueID)
    End Function
    ''' <summary>
    ''' Reverse table, built from FieldValueShortNames the first time a short name is looked up.
    ''' </summary>
    Private FieldValuesFromShortNames As Dictionary(Of String, FieldValueType)
    ''' <summary>
    ''' Reverse lookup of the short names. Matching is exact and case-sensitive, and an unknown name
    ''' returns None instead of failing. Short names must be unique, or a later type replaces an
    ''' earlier one in this table.
    ''' </summary>
    Public Function FieldValueFromShortName(ByVal FieldValueName As String) As FieldValueType
        Dim RetVal As FieldValueType
        If FieldValuesFromShortNames Is Nothing Then
            FieldValuesFromShortNames = New Dictionary(Of String, FieldValueType)
            FieldValueShortName(FieldValueType.DisplacementX) 'Make sure that the FieldValueShortNames is populated.
            ' Copies every forward entry once, so for example 'displx' maps back to DisplacementX;
            ' later calls only read the cached table.
            For Each FieldValueID In FieldValueShortNames.Keys
                FieldValuesFromShortNames(FieldValueShortNames(FieldValueID)) = FieldValueID
            Next
        End If
        If Not FieldValuesFromShortNames.TryGetValue(FieldValueName, RetVal) Then RetVal = FieldValueType.None
        Return RetVal
    End Function

    ''' <summary>
    ''' Parses with the current culture, which Init sets to invariant, so '2.5' gives 2.5; text that
    ''' does not parse, such as '' or 'abc', leaves 0 because TryParse writes 0 on failure.
    ''' </summary>
    Public Function valdbl(ByVal Input As String) As Double
        valdbl = 0.0
        Double.TryParse(Input, valdbl)
    End Function
    ''' <summary>
    ''' Same for integers: ' 42 ' gives 42 because surrounding white space is allowed, while '4.2'
    ''' or '' gives 0.
    ''' </summary>
    Public Function valint(ByVal Input As String) As Integer
        valint = 0
        Int32.TryParse(Input, valint)
    End Function
    '''<summary>Takes a list of numbers and replaces runs of sequential numbers (eg. 4-10) with just the beginning and end</summary>
    Public Function GenerateCompactList(ByVal allNumbers As IEnumerable(Of Integer)) As String
        Dim allNumbers2 As New ArrayList
        For Each num In allNumbers
            allNumbers2.Add(num)
        Next
        Return GenerateCompactList(allNumbers2)
    End Function
    ''' <summary>
    ''' Sorts AllNumbers in place, so the caller's list is reordered. Runs of three or more
    ''' consecutive numbers become 'first-last', two consecutive numbers stay comma separated,
    ''' duplicates are repeated, and an empty list gives ''. Example: 1,2,3,5,7,8 gives '1-3, 5, 7,
    ''' 8'.
    ''' </summary>
    Public Function GenerateCompactList(ByVal AllNumbers As ArrayList) As String 'PSUEDO: AllNumbers is a list of integers. This function sorts it and translates it to a readable string
        AllNumbers.Sort()
        Dim tem As String = ""
        ' CurNumber is the last number seen and PrevNumber the first number of the current group;
        ' starting at -2 makes a first element of 0 or more open a new group.
        Dim CurNumber As Integer = -2
        Dim PrevNumber As Integer
        Dim Sequence As Boolean = False
        Dim element As Integer
        For Each element In AllNumbers
            ' A gap closes any open run: the run ends with '-last' when it is at least three long,
            ' otherwise its second number is simply listed.
            If element <> CurNumber + 1 Then
                If Sequence Then
                    If CurNumber = PrevNumber + 1 Then
                        tem += ", " & CurNumber
                    Else
                        tem += "-" & CurNumber
                    End If
                    Sequence = False
                End If
                If tem = "" Then
                    ' First item: the number is assigned to tem and converted to text implicitly.
                    tem = element
                Else
                    tem += ", " & element
                End If
                PrevNumber = element
            ElseIf Not Sequence Then
                Sequence = True
            End If
            CurNumber = element
        Next
        ' Closes a run still open at the end; in the example above, 7,8 ends here with CurNumber 8
        ' = PrevNumber 7 + 1, adding ', 8'.
        If Sequence Then
            If CurNumber = PrevNumber + 1 Then
                tem += ", " & CurNumber
            Else
                tem += "-" & CurNumber
            End If
        End If
        Return tem
    End Function
    '''<summary>Takes a string and returns a list of integers</summary>
    Public Function ParseCompactList(ByVal List As String) As ArrayList 'PSUEDO: List is a readable string. This function translates it into a list of integers
        ParseCompactList = New ArrayList 'LIST OF INTEGERS
        Dim Temp() As String
        Dim Begin As Integer
        Dim Close As Integer
        Dim BeginLoop As Integer
        Dim CloseLoop As Integer
        Dim Count As Integer
        Dim Count2() As String
        ' The FROM form expects FROM as the first four characters followed by one separator. For
        ' 'FROM 2 to 10 by 2', the text after the first cut is '2 to 10 by 2'. The start is '2 ' =
        ' 2 and the text after the O is ' 10 by 2'. The end is ' 10 ' = 10, and the text after the
        ' Y gives step 2, so the list is 2, 4, 6, 8, 10.
        If InStr(UCase(List), "FROM") > 0 Then 'For a list such as 'FROM 2 to 10 by 2'
            List = List.Substring(5, List.Length - 5)
            BeginLoop = valint(List.Substring(0, InStr(UCase(List), "TO") - 1))
            List = List.Substring(InStr(UCase(List), "O"))

            CloseLoop = valint(List.Substring(0, InStr(UCase(List), "BY") - 1))
            List = List.Substring(InStr(UCase(List), "Y"))

            Close = valint(List)
            For Count = BeginLoop To CloseLoop Step Close
                ParseCompactList.Add(Count)
            Next
        ElseIf LTrim(List) <> "" Then
            Temp = Split(List, ",")
            For Count = 0 To UBound(Temp)
                If InStr(Temp(Count), "-") <> 0 Then
                    Count2 = Split(Temp(Count), "-") 'Count2(0)=1     Count2(1)=5
                    Begin = valint(Count2(0))
                    Close = valint(Count2(1))
                    For Count3 = Begin To Close
                        ParseCompactList.Add(Count3)
                    Next
                Else
                    ParseCompactList.Add(valint(Temp(Count)))
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Piecewise-linear lookup in a SortedList with numeric keys in ascending order, clamped to the
    ''' first or last value outside the key range. With 0→10 and 100→20, Temp 25 gives slope 0.1 and
    ''' 0.1·25 + 10 = 12.5. Temp -5 gives 10 and Temp 150 gives 20. Data must hold at least one
    ''' entry.
    ''' </summary>
    Public Function Interpolate(ByVal Temp As Double, ByVal Data As SortedList) As Double
        Dim Slope As Double
        Dim Index As Integer
        Dim X1, X2, Y1 As Double
        ' A Temp equal to the first key also lands here and returns the first value; Slope 0 with
        ' X1 0 makes the final formula return Y1 unchanged.
        If Temp <= Data.GetKey(0) Then
            Slope = 0
            X1 = 0
            Y1 = Data.GetByIndex(0)
        ElseIf Temp > Data.GetKey(Data.Count - 1) Then
            Slope = 0
            X1 = 0
            Y1 = Data.GetByIndex(Data.Count - 1)
        Else
            Index = 0
            Dim Y2 As Double
            Dim Count As Integer
            For Count = 0 To Data.Count - 2
                ' Finds the interval (key i, key i+1] that contains Temp; the clamping branches
                ' above ensure Temp lies inside the key range, so one interval matches.
                If Temp > Data.GetKey(Count) And Temp <= Data.GetKey(Count + 1) Then
                    Index = Count
                    Exit For
                End If
            Next
            Y1 = Data.GetByIndex(Index)
            Y2 = Data.GetByIndex(Index + 1)
            X1 = Data.GetKey(Index)
            X2 = Data.GetKey(Index + 1)
            ' SortedList keys are unique, so X2 - X1 is not zero for two neighbouring keys.
            Slope = (Y2 - Y1) / (X2 - X1)
        End If
        Return Slope * (Temp - X1) + Y1
    End Function

    ''' <summary>
    ''' Small dense matrix stored column by column in one zero-based array, with 1-based row and
    ''' column indexes. The column count is not stored; it follows from the array length divided by
    ''' NumRows. Assigning the structure copies NumRows, but both copies refer to the same array.
    ''' </summary>
    Public Structure LittleMatrix
        Public Matrix1D() As Double
        Public NumRows As Integer

        Public Sub New(ByVal newRows As Integer, ByVal newCols As Integer)
            ' Example: 3 rows × 2 columns allocates 6 elements, indexes 0 to 5.
            ReDim Matrix1D(0 To newRows * newCols - 1)
            NumRows = newRows
        End Sub
        Default Public Property Value(ByVal row As Integer, ByVal col As Integer) As Double
            '       1 to rows, 1 to columns
            Get
                ' Entry (row, col) sits at (col-1)·NumRows + row-1; in the 3×2 case, entry (2,2)
                ' is element 4.
                Return Matrix1D((col - 1) * NumRows + row - 1)
            End Get
            Set(ByVal newValue As Double)
                Matrix1D((col - 1) * NumRows + row - 1) = newValue
            End Set
        End Property

        ''' <summary>
        ''' Thin wrapper over the native routine; the In and Out attributes control how the arrays
        ''' are marshalled, with c both read and written back.
        ''' </summary>
        Public Shared Sub matrixmatrix(ByRef transa As Integer, ByRef transb As Integer, ByRef m As Integer, ByRef n As Integer, ByRef k As Integer, ByRef alpha As Double, <[In]()> a As Double(), <[In]()> b As Double(), <[In](), Out()> c As Double())
            LSolverB.NativeSolver.matrixmatrix(transa, transb, m, n, k, alpha, a, b, c)
        End Sub
        'a is mxk, or kxm, b is kxn or nxk.  transa is no if a is mxk. transb is no if b is kxn
        'c = c + alpha*op(a)*op(b), 
        'op(a) means that either a or the transpose of a is used.
        'arguments: (transa, transb, #rows a, #cols b, #cols a, alpha, a, b, c)


        Public Sub MatrixMatrixMultiply(ByVal left As LittleMatrix, ByVal right As LittleMatrix, ByVal factor As Double, ByVal transLeft As Boolean, ByVal transRight As Boolean)
            ' Me must already have the size of the result. m and n come from Me's rows and
            ' columns, and k comes from right's rows, or its columns when it is transposed. The
            ' product is added to Me's contents.
            Dim mr, mc, ic As Integer
            ' Example: Me with 12 elements and NumRows 3 gives m = 3 and n = 4.
            mc = (UBound(Matrix1D) + 1) \ NumRows
            mr = NumRows
            ic = right.NumRows
            ' For a transposed right operand k is its column count, so a 4×3 right gives k = 3.
            If transRight Then ic = (UBound(right.Matrix1D) + 1) \ right.NumRows
            Dim trl, trr As Integer
            ' The native call takes integer flags, with 1 meaning transposed.
            trl = 0 : If transLeft Then trl = 1
            trr = 0 : If transRight Then trr = 1
            ' Call Clear first when Me should end up holding only the product.
            matrixmatrix(trl, trr, mr, mc, ic, factor, left.Matrix1D, right.Matrix1D, Me.Matrix1D)
        End Sub

        Public Shared Sub SolveGeneralLinear(ByRef n As Integer, <[In]()> a As Double(), <[In]()> rhs As Double(), <Out()> solution As Double(), ByRef error1 As Integer)
            LSolverB.NativeSolver.SolveGeneralLinear(n, a, rhs, solution, error1)
        End Sub

        ''' <summary>
        ''' Solves Me·x = RHS for a square Me. The matrix is copied out with rows laid end to end,
        ''' the transpose of its internal column order. The native solver's error code lands in aRow
        ''' and is not passed back to the caller.
        ''' </summary>
        Public Sub Solve(ByVal RHS() As Double, ByRef solution() As Double)
            Dim aRow As Integer
            Dim aArray(0 To NumRows * NumRows - 1) As Double
            For c1 = 0 To NumRows - 1
                For c2 = 0 To NumRows - 1
                    aArray(c1 * NumRows + c2) = Value(c1 + 1, c2 + 1)
                Next
            Next
            SolveGeneralLinear(NumRows, aArray, RHS, solution, aRow)
        End Sub

        ''' <summary>
        ''' Replaces the three ByRef values with Me times that vector. Temporaries hold the results
        ''' because each input is needed by all three rows. Only NumRows is checked, so Me is
        ''' assumed to be 3×3.
        ''' </summary>
        Public Sub MatrixVectorMultiply(ByRef vecX As Double, ByRef vecY As Double, ByRef vecZ As Double)
            If NumRows <> 3 Then Throw New Exception("E819833")
            Dim c1, c2, c3 As Double
            c1 = Me.Value(1, 1) * vecX + Me.Value(1, 2) * vecY + Me.Value(1, 3) * vecZ
            c2 = Me.Value(2, 1) * vecX + Me.Value(2, 2) * vecY + Me.Value(2, 3) * vecZ
            c3 = Me.Value(3, 1) * vecX + Me.Value(3, 2) * vecY + Me.Value(3, 3) * vecZ
            vecX = c1 : vecY = c2 : vecZ = c3
        End Sub
        ''' <summary>
        ''' Same, but multiplies by the transpose of Me, reading down columns; for a rotation matrix
        ''' this undoes MatrixVectorMultiply.
        ''' </summary>
        Public Sub TransposeMatrixVectorMultiply(ByRef vecX As Double, ByRef vecY As Double, ByRef vecZ As Double)
            If NumRows <> 3 Then Throw New Exception("E819834")
            Dim c1, c2, c3 As Double
            c1 = Me.Value(1, 1) * vecX + Me.Value(2, 1) * vecY + Me.Value(3, 1) * vecZ
            c2 = Me.Value(1, 2) * vecX + Me.Value(2, 2) * vecY + Me.Value(3, 2) * vecZ
            c3 = Me.Value(1, 3) * vecX + Me.Value(2, 3) * vecY + Me.Value(3, 3) * vecZ
            vecX = c1 : vecY = c2 : vecZ = c3
        End Sub
        ''' <summary>
        ''' Zeros every entry in place and keeps the size.
        ''' </summary>
        Public Sub Clear()
            Array.Clear(Matrix1D, 0, Matrix1D.Length)
        End Sub
    End Structure

    ''' <summary>
    ''' Cofactor inverse of a 3×3 matrix indexed from 1 to 3, so callers must size both arrays to at
    ''' least (3,3). B refers to the caller's array and is filled in place, but only when the
    ''' determinant passes NonZero. Otherwise B keeps its old contents, so callers must test the
    ''' returned determinant.
    ''' </summary>
    Public Function InvertAndDet3x3(ByVal A(,) As Double, ByVal B(,) As Double) As Double  'Creates inverse of A and puts result in B. Returns determinant of A
        Dim det As Double
        det = A(1, 1) * (A(2, 2) * A(3, 3) - A(3, 2) * A(2, 3)) - A(1, 2) * (A(2, 1) * A(3, 3) - A(3, 1) * A(2, 3)) + A(1, 3) * (A(2, 1) * A(3, 2) - A(3, 1) * A(2, 2))
        If NonZero(det) Then
            B(1, 1) = (A(2, 2) * A(3, 3) - A(3, 2) * A(2, 3)) / det
            B(1, 2) = (A(1, 3) * A(3, 2) - A(3, 3) * A(1, 2)) / det
            B(1, 3) = (A(1, 2) * A(2, 3) - A(2, 2) * A(1, 3)) / det
            B(2, 1) = (A(2, 3) * A(3, 1) - A(3, 3) * A(2, 1)) / det
            B(2, 2) = (A(1, 1) * A(3, 3) - A(3, 1) * A(1, 3)) / det
            B(2, 3) = (A(1, 3) * A(2, 1) - A(2, 3) * A(1, 1)) / det
            B(3, 1) = (A(2, 1) * A(3, 2) - A(3, 1) * A(2, 2)) / det
            B(3, 2) = (A(1, 2) * A(3, 1) - A(3, 2) * A(1, 1)) / det
            B(3, 3) = (A(1, 1) * A(2, 2) - A(2, 1) * A(1, 2)) / det
        End If
        InvertAndDet3x3 = det
    End Function
    ''' <summary>
    ''' Example: A = [[2,1],[1,1]] has det 1 and gives B = [[1,-1],[-1,2]]. As in the 3×3 version, B
    ''' is left untouched when det fails NonZero.
    ''' </summary>
    Public Function InvertAndDet2x2(ByVal A(,) As Double, ByVal B(,) As Double) As Double  'Creates inverse of A and puts result in B. Returns determinant of A
        Dim det As Double
        det = A(1, 1) * A(2, 2) - A(1, 2) * A(2, 1)
        InvertAndDet2x2 = det
        If NonZero(det) Then
            B(1, 1) = A(2, 2) / det
            B(1, 2) = -A(1, 2) / det
            B(2, 1) = -A(2, 1) / det
            B(2, 2) = A(1, 1) / det
        End If
    End Function

    ''' <summary>
    ''' Writes 1 into the whole first column of A before expanding, and A is ByRef, so the caller's
    ''' array is changed and the result is the determinant of that modified matrix. Expansion runs
    ''' along row 1, with det1 to det4 the minors that drop row 1 and columns 1 to 4 in turn.
    ''' </summary>
    Public Function Determinant4x4(ByRef A(,) As Double) As Double
        A(1, 1) = 1
        A(2, 1) = 1
        A(3, 1) = 1
        A(4, 1) = 1
        Dim det1, det2, det3, det4 As Double
        det1 = A(2, 2) * (A(3, 3) * A(4, 4) - A(4, 3) * A(3, 4)) - A(2, 3) * (A(3, 2) * A(4, 4) - A(4, 2) * A(3, 4)) + A(2, 4) * (A(3, 2) * A(4, 3) - A(4, 2) * A(3, 3))
        det2 = A(2, 1) * (A(3, 3) * A(4, 4) - A(4, 3) * A(3, 4)) - A(2, 3) * (A(3, 1) * A(4, 4) - A(4, 1) * A(3, 4)) + A(2, 4) * (A(3, 1) * A(4, 3) - A(4, 1) * A(3, 3))
        det3 = A(2, 1) * (A(3, 2) * A(4, 4) - A(4, 2) * A(3, 4)) - A(2, 2) * (A(3, 1) * A(4, 4) - A(4, 1) * A(3, 4)) + A(2, 4) * (A(3, 1) * A(4, 2) - A(4, 1) * A(3, 2))
        det4 = A(2, 1) * (A(3, 2) * A(4, 3) - A(4, 2) * A(3, 3)) - A(2, 2) * (A(3, 1) * A(4, 3) - A(4, 1) * A(3, 3)) + A(2, 3) * (A(3, 1) * A(4, 2) - A(4, 1) * A(3, 2))
        Determinant4x4 = A(1, 1) * det1 - A(1, 2) * det2 + A(1, 3) * det3 - A(1, 4) * det4
    End Function
    ''' <summary>
    ''' Raising a negative Double to 1/3 gives NaN, so the sign is taken out first: -8 gives
    ''' -(8^(1/3)) = -2.
    ''' </summary>
    Public Function CubeRoot(ByVal x As Double) As Double
        If x >= 0 Then Return x ^ (1 / 3)
        Return -((-x) ^ (1 / 3))
    End Function
    ''' <summary>
    ''' Writes v1 × v2 to the ByRef outputs; for example (1,0,0) × (0,1,0) gives (0,0,1).
    ''' </summary>
    Public Sub CrossProduct(ByVal v1x As Double, ByVal v1y As Double, ByVal v1z As Double, ByVal v2x As Double, ByVal v2y As Double, ByVal v2z As Double, ByRef ResultX As Double, ByRef ResultY As Double, ByRef ResultZ As Double)
        ResultX = v1y * v2z - v1z * v2y
        ResultY = v1z * v2x - v1x * v2z
        ResultZ = v1x * v2y - v1y * v2x
    End Sub
    ''' <summary>
    ''' Zero test against a fixed absolute threshold, not one relative to the data; the result
    ''' defaults to False, so 0, 1E-301 and NaN all give False.
    ''' </summary>
    Public Function NonZero(ByVal TestVal As Double) As Boolean
        If Math.Abs(TestVal) > 1.0E-300 Then NonZero = True
    End Function
    ''' <summary>
    ''' Single overload with its own threshold of 1E-40; it also defaults to False.
    ''' </summary>
    Public Function NonZero(ByVal TestVal As Single) As Boolean
        If Math.Abs(TestVal) > 1.0E-40 Then NonZero = True
    End Function
    ''' <summary>
    ''' Uses elements 1 to 3 only and ignores element 0, so the array's upper bound must be at least
    ''' 3; (3, 4, 0) in slots 1 to 3 gives 5.
    ''' </summary>
    Public Function VectorMagnitude(ByRef VECTOR() As Double) As Double
        Dim I As Integer
        Dim SUM As Double
        SUM = 0
        For I = 1 To 3
            SUM = SUM + VECTOR(I) ^ 2
        Next
        VectorMagnitude = Math.Sqrt(SUM)
    End Function
    ''' <summary>
    ''' asin(x) = atan(x / sqrt(1 - x²)); the ±1 cases are handled first because sqrt(0) would make
    ''' the division divide by zero. Example: 0.5 gives atan(0.5 / 0.866) = 0.5236, which is π/6.
    ''' Values beyond ±1 take the square root of a negative number and give NaN.
    ''' </summary>
    Public Function ArcSin(ByRef X As Double) As Double
        If X = 1 Then
            ArcSin = 1.5707963267948966
        ElseIf X = -1 Then
            ArcSin = -1.5707963267948966
        Else
            ArcSin = Math.Atan(X / Math.Sqrt(-X * X + 1))
        End If
    End Function
    ''' <summary>
    ''' acos(x) = π/2 - asin(x), written as atan(-x / sqrt(1 - x²)) plus 2·atan(1), which is π/2.
    ''' Example: 0 gives π/2, and 0.5 gives -π/6 + π/2 = π/3.
    ''' </summary>
    Public Function ArcCos(ByRef X As Double) As Double
        If X = 1 Then
            ArcCos = 0
        ElseIf X = -1 Then
            ArcCos = 3.141592653589793
        Else
            ArcCos = Math.Atan(-X / Math.Sqrt(-X * X + 1)) + 2 * Math.Atan(1)
        End If
    End Function
    ''' <summary>
    ''' Rounds to one significant figure: for 347 the order of magnitude is 10^2 = 100, and 3.47
    ''' rounds to 3, giving 300. Math.Round rounds halves to even, so 250 gives 200 and 350 gives
    ''' 400. Zero or negative input gives NaN.
    ''' </summary>
    Public Function OneSignificantFigure(ByVal value As Double) As Double
        Dim oom As Double = 10 ^ Math.Floor(Math.Log10(value))
        Return Math.Round(value / oom) * oom
    End Function
    ''' <summary>
    ''' Scans the KnownColor enumeration from ActiveBorder to WhiteSmoke and skips system colors. It
    ''' keeps the first color with the smallest sum of absolute R, G and B differences, ignoring
    ''' alpha. A tie keeps the earlier color because the test is strictly less than.
    ''' </summary>
    Public Function NearestKnownColor(ByVal c As Drawing.Color) As Drawing.Color
        Dim ReturnColor As Drawing.Color
        Dim best As Integer
        best = 100000000
        For Index = Drawing.KnownColor.ActiveBorder To Drawing.KnownColor.WhiteSmoke
            Dim kc As Drawing.Color = Drawing.Color.FromKnownColor(Index)
            If Not kc.IsSystemColor Then
                Dim diff = Math.Abs(c.R - kc.R) + Math.Abs(c.G - kc.G) + Math.Abs(c.B - kc.B)
                If (diff < best) Then
                    ReturnColor = kc
                    best = diff
                End If
            End If
        Next
        Return ReturnColor
    End Function

    ''' <summary>
    ''' Möller–Trumbore ray/triangle test. On True, u and v are the barycentric weights of vertex1
    ''' and vertex2 at the hit, and distance is the ray parameter measured in lengths of
    ''' rayDirection. It returns False as soon as u &lt; 0, v &lt; 0 or u + v &gt; 1, meaning the
    ''' ray meets the plane outside the triangle; u and v may already have been written by then.
    ''' </summary>
    Public Function RayTriangleIntersect(ByVal rayOrigin As Vector3, ByVal rayDirection As Vector3, ByVal vertex0 As Vector3, ByVal vertex1 As Vector3, ByVal vertex2 As Vector3, ByRef u As Single, ByRef v As Single, ByRef distance As Single) As Boolean
        Dim edge1 As Vector3 = vertex1 - vertex0
        Dim edge2 As Vector3 = vertex2 - vertex0
        Dim pvec As Vector3 = Vector3.Cross(rayDirection, edge2)
        ' det is the scalar triple product of the ray direction and the two edges; it is zero when
        ' the ray is parallel to the triangle's plane.
        Dim det As Single = Vector3.Dot(edge1, pvec)

        Dim inverseDet As Single = 1 / det
        Dim tvec As Vector3 = rayOrigin - vertex0
        u = inverseDet * Vector3.Dot(tvec, pvec)
        If u < 0 Then Return False
        Dim qvec As Vector3 = Vector3.Cross(tvec, edge1)
        v = inverseDet * Vector3.Dot(rayDirection, qvec)
        If v < 0 Then Return False
        If u + v > 1 Then Return False
        distance = inverseDet * Vector3.Dot(edge2, qvec)
        Return True
    End Function
    ''' <summary>
    ''' Creates an ALicense, calls Load and passes this build's version and release constants to OK.
    ''' The node limit is 2000000 when OK returns True and 1300 otherwise, and the check is redone
    ''' on every call.
    ''' </summary>
    Public Function NodeLimit() As Integer
        Dim L As New ALicense("")
        L.Load()
        If L.OK(Version_Major, Version_Minor, ReleaseYear, ReleaseMonth) Then
            NodeLimit = 2000000
        Else
            NodeLimit = 1300
        End If
    End Function

    ''' <summary>
    ''' Cleans a requested name, then appends or increments a '(n)' suffix until it matches none of
    ''' ExistingNames exactly. Blank input becomes 'Unnamed'. '&lt;' and '&gt;' become parentheses,
    ''' while quotes, spaces and commas become underscores, so 'My load' becomes 'My_load'.
    ''' </summary>
    Public Function UniqueName(ByVal RequestedName As String, ByVal ExistingNames As IEnumerable(Of String)) As String
        Dim tem As Boolean
        Dim thisname As String = RequestedName.Trim
        If thisname = "" Then thisname = "Unnamed"
        thisname = thisname.Replace("<", "(")
        thisname = thisname.Replace(">", ")")
        thisname = thisname.Replace("""", "_")
        thisname = thisname.Replace(" ", "_")
        thisname = thisname.Replace(",", "_")
        Dim Count As Integer
        Dim Count2 As Integer
        Dim tem2 As String
        ' Example with existing 'Load' and 'Load(2)': 'Load' clashes and becomes 'Load(2)', which
        ' also clashes. The last '(' is at position 5 and Val('2)') reads 2, so the name becomes
        ' 'Load(3)' and the loop ends.
        Do
            tem = False
            For Each tem2 In ExistingNames
                If tem2 = thisname Then tem = True
            Next
            If tem Then
                If Right(thisname, 1) = ")" Then
                    Count2 = 0
                    For Count = 1 To thisname.Length
                        If Mid(thisname, Count, 1) = "(" Then Count2 = Count
                    Next
                    ' A name ending in ')' with no '(' gets '(2)' appended, so 'x)' becomes
                    ' 'x)(2)'.
                    If Count2 = 0 Then
                        thisname += "(2)"
                    Else
                        Count = Val(Mid(thisname, Count2 + 1, Len(thisname) - 1))
                        thisname = Left(thisname, Count2) & (Count + 1) & ")"
                    End If
                Else
                    thisname += "(2)"
                End If
            End If
        Loop While tem = True
        Return thisname
    End Function
    ''' <summary>
    ''' Shows the default frmCustomInputBox modally with the given title, picture and alternating
    ''' field names and defaults; returns its UserInputs on OK and Nothing for Cancel or any other
    ''' result.
    ''' </summary>
    Public Function CustomInputBox(ByVal title As String, ByVal newPicture As Drawing.Image, ByVal ParamArray FieldNamesAndDefaults() As String) As String()
        frmCustomInputBox.Text = title
        frmCustomInputBox.SetFields(newPicture, FieldNamesAndDefaults)
        Select Case frmCustomInputBox.ShowDialog
            Case DialogResult.OK
                Return frmCustomInputBox.UserInputs
            Case DialogResult.Cancel
                Return Nothing
        End Select
        Return Nothing
    End Function
    Public Sub SolverJacobianError()
        Throw New Exception("Incorrect element topology")
    End Sub
    ''' <summary>
    ''' Returns the relative difference between a known and a test value, or 0 when they count as
    ''' equal. Equal means both NaN, exactly equal, both smaller than maxAbsVal/1E10, or no more
    ''' than 0.2% apart. The larger magnitude is divided by the smaller: 100 vs 100.5 returns 0.005,
    ''' while 100 vs 100.1 gives 0.001 and returns 0. A zero or NaN on one side gives an infinite or
    ''' NaN ratio, returned as PositiveInfinity.
    ''' </summary>
    Public Function CompValues(ByVal knownval As Double, ByVal testval As Double, ByVal maxAbsVal As Double) As Double
        CompValues = 0
        If Double.IsNaN(testval) And Double.IsNaN(knownval) Then Return 0
        If testval = knownval Then Return 0
        If Math.Abs(knownval) < maxAbsVal / 1.0E+10 And Math.Abs(testval) < maxAbsVal / 1.0E+10 Then Return 0
        Dim tem As Double
        If Math.Abs(testval) > Math.Abs(knownval) Then
            tem = Math.Abs(testval / knownval - 1)
        Else
            tem = Math.Abs(knownval / testval - 1)
        End If
        If tem > 0.002 Then CompValues = tem
        If Double.IsNaN(tem) Or Double.IsInfinity(tem) Then CompValues = Double.PositiveInfinity
    End Function
    ''' <summary>
    ''' The NoValue marker, matched exactly, becomes 'NoValue'; any other value is converted
    ''' implicitly, using the invariant culture that Init sets.
    ''' </summary>
    Public Function ResultToText(ByVal Value As Double) As String
        If Value = NoValue Then Return "NoValue"
        Return Value
    End Function
    ''' <summary>
    ''' Number of file-read messages counted since the last FileReadErrorReset; only FileReadError
    ''' increments it.
    ''' </summary>
    Public HadAFileReadError As Integer
    Public Const MaxFileReadErrors As Integer = 5
    Public Sub FileReadErrorReset()
        HadAFileReadError = 0
    End Sub
    ''' <summary>
    ''' With the counter at 0 to 5 the message is shown; at 6 a single 'suppressed' notice appears,
    ''' and later calls stay silent. That gives at most six messages plus the notice until
    ''' FileReadErrorReset. In batch mode, when AutoCloseSolver is set, nothing is shown or counted.
    ''' </summary>
    Public Sub FileReadError(ByVal ErrorMessage As String)
        If Not AutoCloseSolver Then
            If HadAFileReadError <= MaxFileReadErrors Then
                MsgBox(ErrorMessage, MsgBoxStyle.Exclamation)
            ElseIf HadAFileReadError = MaxFileReadErrors + 1 Then
                MsgBox("Further errors/warnings suppressed", MsgBoxStyle.Information)
            End If
            HadAFileReadError += 1
        End If
    End Sub
    Public Function BoolToWord(ByVal bool As Boolean) As String
        If bool Then Return "true"
        Return "false"
    End Function
    ''' <summary>
    ''' Only 'true', ignoring case and surrounding spaces, gives True; any other word, including '1'
    ''' or 'yes', gives False. A Nothing word throws when Trim is called on it.
    ''' </summary>
    Public Function WordToBool(ByVal word As String) As Boolean
        Return word.Trim.ToLower = BoolToWord(True)
    End Function
    ''' <summary>
    ''' Makes a file path relative to referenceDirectory when the file lies under it. For example,
    ''' 'C:\models\sub\a.liml' with 'C:\models' gives 'sub\a.liml', and a file outside that
    ''' directory comes back with its full path. If referenceDirectory is empty or the path is not
    ''' rooted, nothing is assigned and Nothing is returned.
    ''' </summary>
    Public Function RelativizePath(ByVal absolutePathFileName As String, ByVal referenceDirectory As String) As String
        Dim newFileName As String
        If Not String.IsNullOrEmpty(referenceDirectory) And Path.IsPathRooted(absolutePathFileName) Then
            ' The trailing separator stops 'C:\models' from matching 'C:\models2\...' as a prefix.
            If Not referenceDirectory.EndsWith(Path.DirectorySeparatorChar) And Not referenceDirectory.EndsWith(Path.AltDirectorySeparatorChar) Then referenceDirectory &= Path.DirectorySeparatorChar
            newFileName = IO.Path.GetDirectoryName(absolutePathFileName) & IO.Path.DirectorySeparatorChar
            ' The prefix test is case-sensitive, so a directory spelled with different case is
            ' left absolute.
            If newFileName.StartsWith(referenceDirectory) Then newFileName = newFileName.Remove(0, referenceDirectory.Length)
            RelativizePath = Path.Combine(newFileName, IO.Path.GetFileName(absolutePathFileName))
        End If
    End Function
    ''' <summary>
    ''' Moves fileName to the top of a four-entry recent-files list stored with SaveSetting; slot 0
    ''' of the array is unused. Opening C with [A, B, C, D] finds it in slot 3, shifts slots 2 and 1
    ''' down and gives [C, A, B, D]. A new file E shifts every slot and gives [E, A, B, C], dropping
    ''' D.
    ''' </summary>
    Public Sub UpdateFileMenu(ByVal fileName As String)
        Dim RecentFiles(4) As String
        Dim Count As Integer
        RecentFiles(1) = GetSetting(THISAPP, ThisKey, "RecentFile1", "")
        RecentFiles(2) = GetSetting(THISAPP, ThisKey, "RecentFile2", "")
        RecentFiles(3) = GetSetting(THISAPP, ThisKey, "RecentFile3", "")
        RecentFiles(4) = GetSetting(THISAPP, ThisKey, "RecentFile4", "")
        Dim LastFile As Integer = 4
        ' Later checks override earlier ones, so a name stored in two slots is taken from the
        ' higher slot.
        If RecentFiles(1) = fileName Then LastFile = 1
        If RecentFiles(2) = fileName Then LastFile = 2
        If RecentFiles(3) = fileName Then LastFile = 3
        If RecentFiles(4) = fileName Then LastFile = 4
        For Count = LastFile To 2 Step -1
            RecentFiles(Count) = RecentFiles(Count - 1)
        Next
        RecentFiles(1) = fileName

        SaveSetting(THISAPP, ThisKey, "RecentFile1", RecentFiles(1))
        SaveSetting(THISAPP, ThisKey, "RecentFile2", RecentFiles(2))
        SaveSetting(THISAPP, ThisKey, "RecentFile3", RecentFiles(3))
        SaveSetting(THISAPP, ThisKey, "RecentFile4", RecentFiles(4))
    End Sub
    ''' <summary>
    ''' Maps a degree-of-freedom keyword, trimmed and case-insensitive, to its point-load type. Two
    ''' spellings give Temperature, and unknown words give Invalid rather than throwing.
    ''' </summary>
    Public Function DOFType(ByVal DOFName As String) As PointLoadType
        Select Case LTrim(RTrim(UCase(DOFName)))
            Case "TEMPERATURE", "NODETEMPERATURE" : Return PointLoadType.Temperature
            Case "DISPLX" : Return PointLoadType.DisplX
            Case "DISPLY" : Return PointLoadType.DisplY
            Case "DISPLZ" : Return PointLoadType.DisplZ
            Case "ROTX" : Return PointLoadType.RotX
            Case "ROTY" : Return PointLoadType.RotY
            Case "ROTZ" : Return PointLoadType.RotZ
            Case "ELECTRICPOTENTIAL" : Return PointLoadType.Voltage
            Case "MAGNETICPOTENTIAL" : Return PointLoadType.MagneticPotential
            Case Else : Return PointLoadType.Invalid
        End Select
    End Function

    ''' <summary>
    ''' Reports fatal errors on the outline node for a load or constraint in three cases. A named
    ''' selection whose contents do not match allowedTypes is one. A missing selection when a type
    ''' is required is another, and an analysis type that does not allow it is the third. The checks
    ''' run independently, so one call can report more than one error.
    ''' </summary>
    Public Sub SelectionPropertyTypeErrorCheck(ByVal outlineNode As ManagerCustomTreeNode, ByVal allowedTypes As SelectionType, ByVal namedSelection As INamedSelection, ByVal analysisTypeValid As Boolean)
        If Not namedSelection Is Nothing Then
            If Not namedSelection.MatchesType(allowedTypes) Then
                Dim errStr As String = "This load or constraint can only be applied to named selections containing "
                ' Only the three single types and the three two-type combinations add a
                ' description; any other allowedTypes value leaves that part of the message empty.
                Select Case allowedTypes
                    Case SelectionType.Faces : errStr &= "faces"
                    Case SelectionType.Nodes : errStr &= "nodes"
                    Case SelectionType.Elements : errStr &= "elements"
                    Case SelectionType.Faces Or SelectionType.Nodes : errStr &= "nodes or faces"
                    Case SelectionType.Elements Or SelectionType.Nodes : errStr &= "nodes or elements"
                    Case SelectionType.Elements Or SelectionType.Faces : errStr &= "faces or elements"
                End Select
                errStr &= " but its named selection contains "
                If namedSelection.MatchesType(SelectionType.Nodes) Then
                    errStr &= "nodes"
                End If
                If namedSelection.MatchesType(SelectionType.Faces) Then
                    errStr &= "faces"
                End If
                If namedSelection.MatchesType(SelectionType.Elements) Then
                    errStr &= "elements"
                End If
                errStr = errStr & "."
                outlineNode.ReportError(errStr, ErrorType.Fatal)
            End If
        ElseIf allowedTypes <> SelectionType.None Then
            outlineNode.ReportError("A named selection is not specified.", ErrorType.Fatal)
        End If
        If Not analysisTypeValid Then outlineNode.ReportError("This load or constraint can not be used in this analysis type.", ErrorType.Fatal)
    End Sub

    Public GraphicsWindow As IntPtr
    Public GraphicsWidth As Integer
    Public GraphicsHeight As Integer
    Public XnaDevice As GraphicsDevice

    ''' <summary>
    ''' Builds one vertex buffer of small spheres marking each visible node, face and element of the
    ''' named selection. Returns Nothing when there is no selection, the zoom factor is zero or
    ''' nothing is visible.
    ''' </summary>
    Public Function VertexBufferSpheres(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal device As GraphicsDevice, ByVal namedSelection As INamedSelection) As VertexBuffer
        If namedSelection Is Nothing Or Display.ZoomFactor = 0 Then Return Nothing
        Dim thisCount As Integer
        Dim SpherePoints(100) As Direct3D.VertexPositionNormalColor

        Dim VB As VertexBuffer

        Dim TotalPoints As Integer = 0
        ' MakeSphere fills the template and returns its vertex count ns, which is used as the loop
        ' bound; the template array has room for 101 vertices.
        Dim ns = Direct3D.MakeSphere(SpherePoints, TotalPoints)
        Dim ap As Integer
        For ap = 0 To ns - 1
            ' Scaling by 8 / ZoomFactor makes the marker size inversely proportional to the zoom
            ' factor; the ZoomFactor = 0 check above keeps this division from being by zero.
            SpherePoints(ap).position.X = SpherePoints(ap).position.X / CSng(Display.ZoomFactor) * 8
            SpherePoints(ap).position.Y = SpherePoints(ap).position.Y / CSng(Display.ZoomFactor) * 8
            SpherePoints(ap).position.Z = SpherePoints(ap).position.Z / CSng(Display.ZoomFactor) * 8
        Next

        ' The first pass counts visible items so the vertex array can be sized exactly. The second
        ' pass must apply the same visibility tests in the same node, face, element order, or
        ' writes would run past the array or leave a gap.
        Dim ItemCount As Integer 'Find number of items

        Dim N As Integer
        For Each N In Model.NamedSelections.NodesInSelection(Model, False, False, namedSelection)
            If Model.NodeVisible(N) Then ItemCount += 1
        Next
        Dim F As AFace
        For Each F In namedSelection.Faces
            If Model.element(F.ElemID).Visible Then
                ItemCount += 1
            End If
        Next
        Dim E As Integer
        For Each E In Model.NamedSelections.ElementsInSelection(Model, False, False, namedSelection)
            If Model.element(E).Visible Then
                ItemCount += 1
            End If
        Next

        TotalPoints = 0
        ' Each item takes a full copy of the sphere, so 5 visible items give 5·ns vertices;
        ' TotalPoints is reset to serve as the write cursor.
        thisCount = ItemCount * ns

        Dim verticesToRender(thisCount - 1) As Direct3D.VertexPositionNormalColor

        For Each N In Model.NamedSelections.NodesInSelection(Model, False, False, namedSelection) 'Create Nodes
            If Model.NodeVisible(N) Then 'Add in only nodes that are visible
                Dim index As Integer
                For index = 0 To ns - 1
                    verticesToRender(TotalPoints) = SpherePoints(index)
                    ' Translates this copy of the sphere from the origin to the node's global
                    ' coordinates.
                    verticesToRender(TotalPoints).position.X += CSng(Model.xglobal(N, False))
                    verticesToRender(TotalPoints).position.Y += CSng(Model.YGlobal(N, False))
                    verticesToRender(TotalPoints).position.Z += CSng(Model.ZGlobal(N, False))
                    TotalPoints += 1
                Next
            End If
        Next
        For Each F In namedSelection.Faces
            Dim Orig As Vector3
            If Model.element(F.ElemID).Visible Then
                ' Faces are marked at the center given by ElementFaceCenter, and elements below at
                ' their Midpoint.
                Model.element(F.ElemID).ElementFaceCenter(F.FaceID, Orig.X, Orig.Y, Orig.Z)
                Dim index As Integer
                For index = 0 To ns - 1
                    verticesToRender(TotalPoints) = SpherePoints(index)
                    verticesToRender(TotalPoints).position += Orig
                    TotalPoints += 1
                Next
            End If
        Next
        For Each thisElem In Model.NamedSelections.ElementsInSelection(Model, False, False, namedSelection)  'Create elements
            If Model.element(thisElem).Visible Then 'Add in only if visible
                Dim Orig As Vector3
                Orig = Model.element(thisElem).Midpoint
                Dim index As Integer
                For index = 0 To ns - 1
                    verticesToRender(TotalPoints) = SpherePoints(index)
                    verticesToRender(TotalPoints).position += Orig
                    TotalPoints += 1
                Next
            End If
        Next
        ' With no visible items thisCount is 0, so no buffer is created and Nothing is returned.
        If thisCount > 0 Then
            VB = New VertexBuffer(device, GetType(Direct3D.VertexPositionNormalColor), thisCount, BufferUsage.None)
            VB.SetData(Of Direct3D.VertexPositionNormalColor)(verticesToRender)
        Else
            VB = Nothing
        End If
        Return VB
    End Function

    ''' <summary>
    ''' Works like VertexBufferSpheres, but each marker is a flat ring of black vertices lying in
    ''' the screen plane, built once around the projected world origin and then translated to each
    ''' item.
    ''' </summary>
    Public Function VertexBufferCircles(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal device As GraphicsDevice, ByVal namedSelection As INamedSelection) As VertexBuffer
        If namedSelection Is Nothing Or Display.ZoomFactor = 0 Then Return Nothing
        Dim ItemCount As Integer 'Find number of items

        Dim N As Integer
        For Each N In Model.NamedSelections.NodesInSelection(Model, False, False, namedSelection)
            If Model.NodeVisible(N) Then ItemCount += 1
        Next
        Dim F As AFace
        For Each F In namedSelection.Faces
            If Model.element(F.ElemID).Visible() Then
                ItemCount += 1
            End If
        Next
        Dim E As Integer
        For Each E In Model.NamedSelections.ElementsInSelection(Model, False, False, namedSelection)
            If Model.element(E).Visible() Then
                ItemCount += 1
            End If
        Next
        Dim CirclePoints(100) As VertexPositionColor
        ' MakeCircle runs here only for its returned vertex count. ReDim without Preserve then
        ' discards what it wrote and sizes CirclePoints to ItemCount times that count, so zero
        ' items give an empty array.
        ReDim CirclePoints(ItemCount * Direct3D.MakeCircle(CirclePoints, 0, 0 + 6) - 1)

        Dim CircleCenter As Vector3 'Make Reference Points
        ' CircleCenter starts as the zero vector, so this projects the world origin into screen
        ' space.
        Display.ProjectPoint(CircleCenter, CircleCenter)
        Dim ItemPoints(100) As VertexPositionColor
        Dim TotalPoints = 0
        ' The template ring is built around the projected origin. X and Y get the circle offsets
        ' while depth is kept, and UnProject maps each point back to world space, so the ring lies
        ' in a plane parallel to the screen.
        Dim Perimeter As Integer = Direct3D.MakeCircle(ItemPoints, TotalPoints, 0 + 6)
        Dim Count2 As Integer
        For Count2 = 0 To Perimeter - 1
            ItemPoints(Count2).Position.X = ItemPoints(Count2).Position.X + CircleCenter.X
            ItemPoints(Count2).Position.Y = ItemPoints(Count2).Position.Y + CircleCenter.Y
            ItemPoints(Count2).Position.Z = CircleCenter.Z
            Display.UnProject(ItemPoints(Count2).Position, ItemPoints(Count2).Position)
            ItemPoints(Count2).Color = Microsoft.Xna.Framework.Graphics.Color.Black
        Next

        ' The second pass uses the same order and visibility tests as the count above, so
        ' TotalPoints ends at exactly the array length.
        TotalPoints = 0 'Create Nodes
        For Each N In Model.NamedSelections.NodesInSelection(Model, False, False, namedSelection) 'Add in only nodes that are visible
            If Model.NodeVisible(N) Then
                For Count2 = 0 To Perimeter - 1
                    CirclePoints(TotalPoints) = ItemPoints(Count2)
                    CirclePoints(TotalPoints).Position.X += CSng(Model.xglobal(N, False))
                    CirclePoints(TotalPoints).Position.Y += CSng(Model.YGlobal(N, False))
                    CirclePoints(TotalPoints).Position.Z += CSng(Model.ZGlobal(N, False))
                    TotalPoints += 1
                Next
            End If
        Next
        For Each F In namedSelection.Faces
            If Model.element(F.ElemID).Visible Then
                Dim Orig As Vector3
                Model.element(F.ElemID).ElementFaceCenter(F.FaceID, Orig.X, Orig.Y, Orig.Z)
                Dim index As Integer
                For index = 0 To Perimeter - 1
                    CirclePoints(TotalPoints) = ItemPoints(index)
                    CirclePoints(TotalPoints).Position += Orig
                    TotalPoints += 1
                Next
            End If
        Next
        For Each thisElem In Model.NamedSelections.ElementsInSelection(Model, False, False, namedSelection)  'Create elements
            If Model.element(thisElem).Visible Then  'Add in only if visible
                Dim Orig As Vector3
                Orig = Model.element(thisElem).Midpoint
                Dim index As Integer
                For index = 0 To Perimeter - 1
                    CirclePoints(TotalPoints) = ItemPoints(index)
                    CirclePoints(TotalPoints).Position += Orig
                    TotalPoints += 1
                Next
            End If
        Next

        ' UBound is -1 when no item was visible, and in that case no buffer is returned.
        If UBound(CirclePoints) >= 0 Then
            VertexBufferCircles = New VertexBuffer(device, GetType(VertexPositionColor), UBound(CirclePoints) + 1, BufferUsage.None)
            VertexBufferCircles.SetData(Of VertexPositionColor)(CirclePoints)
        Else
            VertexBufferCircles = Nothing
        End If
    End Function


End Module
