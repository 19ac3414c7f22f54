''' <summary>
''' The model's materials, reached as the user reaches them, through the manager tree's
''' Materials folder and material nodes, the component's material list, the .liml file, and the
''' rules the tree's error checks and the material dialog rest on.
''' </summary>
Public Class MaterialTests
    Inherits TestBase

    ' A hexahedron in component Solid and a flat quadrilateral in component Shell; materials are
    ' added by each test.
    Private Const SolidAndShell As String =
        "<liml8><analysis type=""S30"" />" & CubeNodes &
        "<node nid=""9"" x=""2"" y=""0"" z=""0"" /><node nid=""10"" x=""2"" y=""1"" z=""0"" />" &
        "<elset name=""Solid"">" & Hexahedron & "</elset>" &
        "<elset name=""Shell""><elem eid=""2"" shape=""quad4"" nodes=""2 9 10 3"" /></elset></liml8>"

    Private Model As ModelData

    Public Sub New()
        CommonCode.Project = New ProjectClass(WriteFile("model.liml", SolidAndShell))
        Model = CommonCode.Project.MDLmodel
    End Sub

    ''' <summary>
    ''' The Materials folder's "New material" as often as asked, then the material nodes' names.
    ''' </summary>
    Private Function NewMaterials(ByVal count As Integer) As List(Of String)
        For i As Integer = 1 To count
            ManagerTree.Click(ManagerTree.Node("Materials"), "New material")
        Next
        Dim names As New List(Of String)
        For Each materialNode As System.Windows.Forms.TreeNode In ManagerTree.Node("Materials").Nodes
            names.Add(materialNode.Text)
        Next
        Return names
    End Function

    <Fact>
    Public Sub EditsMaterialInItsDialog()
        NewMaterials(1)
        Dim material = Model.Materials.GetByName("Material")
        material.MechanicalType = MechanicalPropertiesType.Isotropic
        Model.Components.Material(0) = material
        Dim dialog As New frmMaterial With {.Material = material, .MaterialName = material.Name}
        dialog.Show()
        ' The dialog opens on the material's type and offers only what a hexahedron can use.
        Assert.True(dialog.rdoIsotropic.Checked)
        Assert.False(dialog.rdoRectBar.Enabled)
        dialog.txtYoungsModulus.Text = "7e10"
        dialog.cmdClose.PerformClick()
        Assert.Equal(70000000000.0, material(MaterialProp.FirstMechanical))
    End Sub

    <Fact>
    Public Sub NewMaterialFromTheMaterialsFolderAssignedToComponent()
        Assert.Equal({"Material", "Material(2)"}, NewMaterials(2))
        Assert.True(CommonCode.Project.SaveChanges)
        ' What ChangeMaterialUI does around its dialog: the list opens on the component's current
        ' material and the user's pick becomes the component's material.
        Model.Components.Material(0) = Model.Materials.GetByName("Material")
        Dim list As New System.Windows.Forms.ListBox
        Model.Materials.PopulateListBox(list, Model.Element(1).Material.ActualMaterial)
        Assert.Equal(0, list.SelectedIndex)
        list.SelectedIndex = 1
        Model.Components.Material(0) = CType(list.SelectedItem, MaterialWrapper).ActualMaterial
        Assert.Equal("Material(2)", Model.Element(1).Material.ActualMaterial.Name)
        Assert.Equal("Material(2)", ManagerTree.Node("Solid <1 elements>").Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub RenamesDuplicatesAndDeletes()
        NewMaterials(1)
        Model.Components.Material(0) = Model.Materials.GetByName("Material")
        ' Rename_Click asks for the name in an InputBox and passes it on.
        Model.Materials.GetByName("Material").Rename("Steel", Model.Materials)
        ' Selecting the component's node selects its elements; a new component made of them gets
        ' a copy of their material.
        ManagerTree.Node("Solid <1 elements>").AfterSelect()
        ManagerTree.Click(ManagerTree.Node("Components & Materials"), "Add selected elements to new component")
        Assert.Equal({"Steel", "Steel(2)"}, NewMaterials(0))
        Dim copy = Model.Element(1).Material.ActualMaterial
        Assert.Equal("Steel(2)", copy.Name)
        Assert.NotSame(Model.Materials.GetByName("Steel"), copy)
        Assert.Equal(MechanicalPropertiesType.NoType, copy.MechanicalType)

        ManagerTree.Click(ManagerTree.Node("Steel(2)", ManagerTree.Node("Materials")), "Delete")
        Assert.Equal({"Steel"}, NewMaterials(0))
        Assert.True(Model.Element(1).Material.IsNothing)
    End Sub

    <Fact>
    Public Sub NewComponentOfMixedMaterialsGetsNone()
        ' Elements 1 and 3 are of Steel, element 2 between them of Copper: no one material is
        ' theirs, so the new component made of all three gets none.
        CommonCode.Project = New ProjectClass(WriteFile("mixed.liml", "<liml8><analysis type=""S30"" />" & CubeNodes &
            "<node nid=""9"" x=""2"" y=""0"" z=""0"" /><node nid=""10"" x=""2"" y=""1"" z=""0"" />" &
            "<mat mid=""1"" name=""Steel"" /><mat mid=""2"" name=""Copper"" />" &
            "<elset name=""A"" material=""Steel"">" & Hexahedron & "</elset>" &
            "<elset name=""B"" material=""Copper""><elem eid=""2"" shape=""quad4"" nodes=""2 9 10 3"" /></elset>" &
            "<elset name=""C"" material=""Steel""><elem eid=""3"" shape=""tri3"" nodes=""2 9 10"" /></elset></liml8>"))
        Model = CommonCode.Project.MDLmodel
        Model.NamedSelections.CurrentType(Model) = SelectionType.Elements
        For elemId = 1 To 3 : Model.NamedSelections.AddElement(Nothing, elemId) : Next
        ManagerTree.Click(ManagerTree.Node("Components & Materials"), "Add selected elements to new component")
        Assert.Equal({"Steel", "Copper"}, NewMaterials(0))
        Assert.True(Model.Element(3).Material.IsNothing)
    End Sub

    <Fact>
    Public Sub SavesAndReopensMaterials()
        NewMaterials(2)
        Dim steel = Model.Materials.GetByName("Material")
        steel.Rename("Steel", Model.Materials)
        steel.MechanicalType = MechanicalPropertiesType.Isotropic
        steel(MaterialProp.FirstMechanical) = 200000000000.0
        steel(MaterialProp.PoissonRatio) = 0.3
        Dim sheet = Model.Materials.GetByName("Material(2)")
        sheet.GeometricType = GeometricPropertiesType.Plate
        sheet(MaterialProp.FirstGeometric) = 0.05
        Model.Components.Material(0) = steel
        Model.Components.Material(1) = sheet
        Dim fileName = Path.Combine(Folder, "saved.liml")
        CommonCode.Project.SaveToFile(fileName)

        Dim reopened = New ProjectClass(fileName).MDLmodel
        Dim solid = reopened.Element(1).Material
        Assert.Equal("Steel", solid.ActualMaterial.Name)
        Assert.Equal(MechanicalPropertiesType.Isotropic, solid.MechanicalType)
        Assert.Equal(200000000000.0, solid(MaterialProp.FirstMechanical))
        Assert.Equal(0.3, solid(MaterialProp.PoissonRatio))
        Dim shell = reopened.Element(2).Material
        Assert.Equal(GeometricPropertiesType.Plate, shell.GeometricType)
        Assert.Equal(0.05, shell(MaterialProp.FirstGeometric))
    End Sub

    <Fact>
    Public Sub SavesOrthotropicPlaneMaterialInVersion7()
        ' A plane stress model whose orthotropic material has its VW Poisson ratio set, written in
        ' the older format as the savev7 batch does, and read back.
        Dim file = WriteFile("plane.liml", "<liml8><analysis type=""S20"" />" &
            "<node nid=""1"" x=""0"" y=""0"" z=""0"" /><node nid=""2"" x=""1"" y=""0"" z=""0"" />" &
            "<node nid=""3"" x=""1"" y=""1"" z=""0"" /><node nid=""4"" x=""0"" y=""1"" z=""0"" />" &
            "<mat mid=""1"" name=""ortho""><geometric type=""plate"" thickness=""0.1"" />" &
            "<mechanical type=""Orthotropic"" youngsmodulusu=""200"" youngsmodulusv=""100"" poissonratiouv=""0.3"" poissonratiovw=""0.25"" shearmodulusuv=""50"" /></mat>" &
            "<elset name=""plate"" material=""ortho""><elem eid=""1"" shape=""quad4"" nodes=""1 2 3 4"" /></elset></liml8>")
        CommonCode.Project = New ProjectClass(file)
        Dim v7 = Path.Combine(Folder, "plane v7.liml")
        CommonCode.Project.SaveLimlFile(v7, LimlFormatVersion.v7)
        Dim material = New ProjectClass(v7).MDLmodel.Element(1).Material
        Assert.Equal(MechanicalPropertiesType.Orthotropic, material.MechanicalType)
        Assert.Equal(100.0, material(MaterialProp.YoungsModulusV))
        Assert.Equal(0.3, material(MaterialProp.PoissonRatioUV))
    End Sub

    <Fact>
    Public Sub LaminateStacksEachLayerWithItsOwnStiffness()
        ' Layer 1 is 1 thick with E 100, G23 10 and G31 20; layer 2 is 3 thick with E 400, G23 40
        ' and G31 80. With no Poisson ratio and angle 0 each layer's Q is its E and G.
        Dim layers = "<layer thickness=""1"" angle=""0"" youngsmodulus1=""100"" youngsmodulus2=""100"" poissonratio12=""0"" shearmodulus12=""30"" shearmodulus23=""10"" shearmodulus31=""20"" />" &
                     "<layer thickness=""3"" angle=""0"" youngsmodulus1=""400"" youngsmodulus2=""400"" poissonratio12=""0"" shearmodulus12=""120"" shearmodulus23=""40"" shearmodulus31=""80"" />"
        CommonCode.Project = New ProjectClass(WriteFile("laminate.liml", SolidAndShell.Replace("<elset name=""Shell"">",
            "<mat mid=""1"" name=""lam""><mechanical type=""Laminate"">" & layers & "</mechanical></mat><elset name=""Shell"" material=""lam"">")))
        ' The stiffness the solver takes for the shell element.
        Dim stiffness = CommonCode.Project.MDLmodel.Element(2).Material.ShellStiffness()
        ' The stack is 4 thick about the mid-plane, one layer from z = -2 to 1 and the other from
        ' 1 to 2 (or mirrored): D11 = 400 (1 + 8) / 3 + 100 (8 - 1) / 3.
        Assert.Equal(4300 / 3, stiffness.Bending(1, 1), 6)
        ' Transverse shear is each layer's G times its thickness.
        Assert.Equal(10 * 1 + 40 * 3, stiffness.Shear(4, 4), 6)
        Assert.Equal(20 * 1 + 80 * 3, stiffness.Shear(5, 5), 6)
    End Sub

    <Fact>
    Public Sub ErrorNodesForMissingMaterialAndTypeNotAllowed()
        ' A component of elements without a material is an error.
        Assert.Equal(System.Drawing.Color.Red, ManagerTree.Node("Solid <1 elements>").ForeColor)
        NewMaterials(2)
        Dim plate = Model.Materials.GetByName("Material")
        plate.GeometricType = GeometricPropertiesType.Plate
        plate(MaterialProp.FirstGeometric) = 0.1
        Model.Materials.GetByName("Material(2)").GeometricType = GeometricPropertiesType.Plate
        Model.Components.Material(0) = plate
        Model.Components.Material(1) = Model.Materials.GetByName("Material(2)")
        ' A plate on the hexahedron is an error; the same type on the shell is not.
        Dim materials = ManagerTree.Node("Materials")
        Assert.Equal(System.Drawing.Color.Red, ManagerTree.Node("Material", materials).ForeColor)
        Assert.NotEqual(System.Drawing.Color.Red, ManagerTree.Node("Material(2)", materials).ForeColor)
    End Sub

    <Fact>
    Public Sub ValidityRules()
        Dim static3D = ModelDataBase.AnalysisTypeType.Static3D
        Assert.Equal(VALID.NOTALLOWED, MaterialCollection.ValidityGeometricType(static3D, ShapeType.HEX8, GeometricPropertiesType.RectangularBar))
        Assert.Equal(VALID.USEFUL, MaterialCollection.ValidityGeometricType(static3D, ShapeType.HEX8, GeometricPropertiesType.NoType))
        Assert.Equal(VALID.USEFUL, MaterialCollection.ValidityGeometricType(static3D, ShapeType.LINE2, GeometricPropertiesType.ISection))
        Assert.Equal(VALID.NOTALLOWED, MaterialCollection.ValidityGeometricType(static3D, ShapeType.LINE2, GeometricPropertiesType.Plate))
        Assert.Equal(VALID.USEFUL, MaterialCollection.ValidityGeometricType(static3D, ShapeType.QUAD8, GeometricPropertiesType.Plate))
        Assert.Equal(VALID.USEFUL, MaterialCollection.ValidityMechType(static3D, ShapeType.TET10, MechanicalPropertiesType.Isotropic))
        Assert.Equal(VALID.NOTALLOWED, MaterialCollection.ValidityMechType(static3D, ShapeType.HEX8, MechanicalPropertiesType.Laminate))
        Assert.Equal(VALID.IGNORED, MaterialCollection.ValidityThermalType(static3D, ShapeType.HEX8, ThermalPropertiesType.Isotropic))
        Assert.Equal(VALID.NOTALLOWED, MaterialCollection.ValidityThermalType(ModelDataBase.AnalysisTypeType.ThermalSteady3D, ShapeType.LINE2, ThermalPropertiesType.OrthotropicLocal))
    End Sub
End Class
