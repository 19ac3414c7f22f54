''' <summary>
''' Define control objects and procedures for cylindrical shell with big nozzle panel
''' </summary>
Friend Class frmCyNoz
    Private Sub Command2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command2.Click
        On Error GoTo LocalErr
        ' Each TryParse below sets its value to 0 on blank or bad text and raises no error, so
        ' such input builds zero-size parts rather than reaching LocalErr.
        Dim Dshell, D_external, Dnozzle, thicknessNozzle, heightNozzle, PadNozzle, FlangeD, PadThickness, ShellThic, Flange_Thickness, pressure As Double
        ' reading a flange parameters
        Double.TryParse(Text2.Text, Dshell) ' Mean shell diameter
        D_external = 2 * Dshell
        Double.TryParse(Text7.Text, Dnozzle)  ' Mean nozzle diameter
        Double.TryParse(Text17.Text, thicknessNozzle) ' thichness of Nozzle
        Double.TryParse(Text3.Text, heightNozzle) ' height of Nozzle
        Double.TryParse(Text9.Text, PadNozzle) ' width of reinforcing pad
        ' Defaults give 2*1 + 6 + 0.1 = 8.1; this is also the hole diameter for the shell, even
        ' with the pad unchecked.
        PadNozzle = PadNozzle * 2 + Dnozzle + thicknessNozzle ' pad external diameter
        Double.TryParse(Text16.Text, PadThickness) ' reinforcing pas thickness
        Double.TryParse(Text8.Text, FlangeD) ' flange diameter
        Double.TryParse(Text1.Text, Flange_Thickness) ' flange thichness
        Double.TryParse(Text6.Text, ShellThic) ' thickness of shell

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
