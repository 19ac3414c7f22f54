' Stand-in for ngmeshb.exe, the external mesher that AutoMesh.MeshFileWithNetgen starts from the
' program's folder as ngmeshb "<geometry file>" "<parameter file>" with the temp folder as working
' directory. It reads LISAmeshparameters.txt by line position, as MeshFileWithNetgen writes it, and
' hands the meshing on to Netgen from Debian's packages (netgen, libnglib-dev) in batch mode, which
' meshes .in2d, .stl, .step/.stp and .iges/.igs files. The mesh goes to ngmeshed.vol in the working
' directory; Netgen's failure comes back as a non-zero exit code.
Module Ngmeshb

    ' Netgen's fineness presets, very coarse to very fine: elements per curve, per edge, grading.
    Private ReadOnly CurvePresets As Double() = {1, 1.5, 2, 3, 5}
    Private ReadOnly EdgePresets As Double() = {0.3, 0.5, 1, 2, 3}
    Private ReadOnly GradingPresets As Double() = {0.7, 0.5, 0.3, 0.2, 0.1}

    Function Main(ByVal args As String()) As Integer
        ' The program's paths carry backslashes, which Netgen cannot open here.
        Dim geometry As String = args(0).Replace("\"c, System.IO.Path.DirectorySeparatorChar)
        ' Lines: 0 version, 1 maximum size, 2 minimum size, 3 fineness (0 to 1), 4 grading,
        ' 5 elements per edge, 6 elements per curve, 7 close edges on, 8 close edge factor,
        ' 9 second order, 10 quad-dominated, 11 (unused here), 12 volume mesh, 13 and 14 (unused
        ' here), 15 number of refinement points, then x, y, z and size of each point.
        ' They were written in the program's culture, which this process shares.
        Dim p As String() = System.IO.File.ReadAllLines(args(1).Replace("\"c, System.IO.Path.DirectorySeparatorChar))
        Dim level As Integer = CInt(CDbl(p(3)) * 4)

        ' Netgen reads ./ng.opt at start. Fineness 6 is its user-defined level, which keeps these
        ' values instead of replacing them with the presets; a 0 from the file takes the preset.
        Dim opt As New System.IO.StreamWriter("ng.opt")
        opt.WriteLine("meshoptions.fineness 6")
        opt.WriteLine("options.minmeshsize " & Inv(p(2)))
        opt.WriteLine("options.grading " & Inv(IIf(CDbl(p(4)) > 0, p(4), GradingPresets(level))))
        opt.WriteLine("options.segmentsperedge " & Inv(IIf(CDbl(p(5)) > 0, p(5), EdgePresets(level))))
        opt.WriteLine("options.curvaturesafety " & Inv(IIf(CDbl(p(6)) > 0, p(6), CurvePresets(level))))
        opt.WriteLine("stloptions.resthcloseedgeenable " & p(7))
        opt.WriteLine("stloptions.resthcloseedgefac " & Inv(p(8)))
        opt.WriteLine("options.secondorder " & p(9))
        opt.WriteLine("options.quad " & p(10))
        ' Without a volume mesh Netgen stops after optimizing the surface.
        opt.WriteLine("meshoptions.laststep " & IIf(p(12) = "1", "ov", "os"))
        opt.Close()

        Dim arguments As String = "-batchmode -geofile=""" & geometry & """ -meshfile=ngmeshed.vol -meshsize=" & Inv(p(1))
        Dim points As Integer = CInt(p(15))
        If points > 0 Then
            ' Netgen's mesh-size file: the point count, "x y z size" per point, then the line count.
            Dim sizes As New System.IO.StreamWriter("ngmeshsize.txt")
            sizes.WriteLine(points)
            For i As Integer = 0 To points - 1
                sizes.WriteLine(Inv(p(16 + 4 * i)) & " " & Inv(p(17 + 4 * i)) & " " & Inv(p(18 + 4 * i)) & " " & Inv(p(19 + 4 * i)))
            Next
            sizes.WriteLine(0)
            sizes.Close()
            arguments &= " -meshsizefile=ngmeshsize.txt"
        End If

        Dim netgen As New Process
        netgen.StartInfo.FileName = "netgen"
        netgen.StartInfo.Arguments = arguments
        netgen.StartInfo.UseShellExecute = False
        netgen.StartInfo.RedirectStandardOutput = True
        netgen.StartInfo.EnvironmentVariables("LD_LIBRARY_PATH") = (NetgenLibraryFolder() & ":" & Environment.GetEnvironmentVariable("LD_LIBRARY_PATH")).TrimEnd(":"c)
        netgen.Start()
        Dim output As String = netgen.StandardOutput.ReadToEnd()
        netgen.WaitForExit()
        Console.Write(output)
        If netgen.ExitCode <> 0 Then Return netgen.ExitCode
        ' Netgen still ends with 0 after a 2-D failure it only reports, and writes a mesh anyway.
        If output.Contains("meshing failed") OrElse Not System.IO.File.Exists("ngmeshed.vol") Then Return 1
        Return 0
    End Function

    ''' <summary>
    ''' The netgen folder of the multiarch library directory (x86_64-linux-gnu, aarch64-linux-gnu
    ''' ...), which holds the libraries Netgen loads by name.
    ''' </summary>
    Private Function NetgenLibraryFolder() As String
        For Each folder As String In System.IO.Directory.GetDirectories("/usr/lib")
            If System.IO.File.Exists(System.IO.Path.Combine(folder, "netgen", "libnglib.so")) Then Return System.IO.Path.Combine(folder, "netgen")
        Next
        Return ""
    End Function

    ''' <summary>
    ''' A number of the parameter file (program's culture) as Netgen reads it.
    ''' </summary>
    Private Function Inv(ByVal value As Double) As String
        Return value.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

End Module
