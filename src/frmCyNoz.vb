''' <summary>
''' Define control objects and procedures for cylindrical shell with big nozzle panel
''' </summary>
Friend Class frmCyNoz
    Private Sub Command2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command2.Click
        On Error GoTo LocalErr
        ' Blank or bad text in a size field raises an error here and reaches LocalErr before any
        ' part is built. The pressure box starts blank, and blank there means no pressure.
        Dim Dshell, D_external, Dnozzle, thicknessNozzle, heightNozzle, PadNozzle, FlangeD, PadThickness, ShellThic, Flange_Thickness, pressure As Double
        ' reading a flange parameters
        Dshell = Double.Parse(Text2.Text) ' Mean shell diameter
        D_external = 2 * Dshell
        Dnozzle = Double.Parse(Text7.Text)  ' Mean nozzle diameter
        thicknessNozzle = Double.Parse(Text17.Text) ' thichness of Nozzle
        heightNozzle = Double.Parse(Text3.Text) ' height of Nozzle
        PadNozzle = Double.Parse(Text9.Text) ' width of reinforcing pad
        ' Defaults give 2*1 + 6 + 0.1 = 8.1; this is also the hole diameter for the shell, even
        ' with the pad unchecked.
        PadNozzle = PadNozzle * 2 + Dnozzle + thicknessNozzle ' pad external diameter
        PadThickness = Double.Parse(Text16.Text) ' reinforcing pas thickness
        FlangeD = Double.Parse(Text8.Text) ' flange diameter
        Flange_Thickness = Double.Parse(Text1.Text) ' flange thichness
        ShellThic = Double.Parse(Text6.Text) ' thickness of shell

        Double.TryParse(Text18.Text, pressure) 'surface pressure

        Dim Group As Integer
        Dim nst As INamedSelection
        ' Read before any part is built and later passed to MergeByElements.
        Group = Project.MDLmodel.NEGESGlobal
        nst = Project.MDLmodel.NamedSelections.AddFaceSelection("Inside surface", 0)
        ' The pressure load is added even when no part is checked.
        Project.MDLmodel.SelectionProperties.Add(New spPressure(pressure, nst))

        ' buiding mesh nozzle
        If Check2.CheckState = CheckState.Checked Then MeshTools.Nozzle(Project.MDLmodel, Dnozzle, Dshell, -1, heightNozzle, thicknessNozzle, nst)

        ' buiding flange part
        If Check3.CheckState = CheckState.Checked Then MeshTools.Flange(Project.MDLmodel, Dnozzle, FlangeD, Dshell / 2 + heightNozzle, Flange_Thickness)


        'buiding Pad
        If Check4.CheckState = CheckState.Checked Then MeshTools.Pad(Project.MDLmodel, PadNozzle, Dnozzle, Dshell, -1, PadThickness + ShellThic, nst)

        ' buiding cylindrical shell with hole
        If Check5.CheckState = CheckState.Checked Then MeshTools.CylinderWithHole(Project.MDLmodel, PadNozzle, Dshell, D_external, D_external / 2, ShellThic, nst)

        ' merging the mesh
        MeshTools.MergeByElements(Project.MDLmodel, New List(Of Integer), Group)

        Project.MDLmodel.FindFittedSize()


        WindowView.RefreshAll()

        ' Reached only on success; after an error the dialog stays open with its input.
        Close()
        Exit Sub
LocalErr:
        MsgBox("Error occured during model generation. Check all input data", MsgBoxStyle.Exclamation)
    End Sub
End Class
