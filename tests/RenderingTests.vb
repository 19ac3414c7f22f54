''' <summary>
''' The vertices the 3-D view is drawn from, and a model of mixed elements drawn through
''' the main window with the view toggles, on the XNA stand-in.
''' </summary>
Public Class RenderingTests
    Inherits TestBase

    ' A unit hexahedron (1), a tetrahedron on its top (2), a flat quadrilateral shell beside it (3)
    ' and a beam on from the shell along x (4), each in its own component and material.
    Friend Const MixedLiml As String =
        "<liml8><analysis type=""S30"" />" &
        "<mat mid=""1"" name=""Steel""><mechanical type=""Isotropic"" youngsmodulus=""2e11"" poissonratio=""0.3"" /></mat>" &
        "<mat mid=""2"" name=""Sheet""><geometric type=""Plate"" thickness=""0.1"" /><mechanical type=""Isotropic"" youngsmodulus=""2e11"" poissonratio=""0.3"" /></mat>" &
        "<mat mid=""3"" name=""Bar""><geometric type=""RectBar"" recta=""0.2"" rectb=""0.1"" /><mechanical type=""Isotropic"" youngsmodulus=""2e11"" poissonratio=""0.3"" /></mat>" &
        "<node nid=""1"" x=""0"" y=""0"" z=""0"" /><node nid=""2"" x=""1"" y=""0"" z=""0"" />" &
        "<node nid=""3"" x=""1"" y=""1"" z=""0"" /><node nid=""4"" x=""0"" y=""1"" z=""0"" />" &
        "<node nid=""5"" x=""0"" y=""0"" z=""1"" /><node nid=""6"" x=""1"" y=""0"" z=""1"" />" &
        "<node nid=""7"" x=""1"" y=""1"" z=""1"" /><node nid=""8"" x=""0"" y=""1"" z=""1"" />" &
        "<node nid=""9"" x=""0"" y=""0"" z=""2"" /><node nid=""10"" x=""2"" y=""0"" z=""0"" />" &
        "<node nid=""11"" x=""2"" y=""1"" z=""0"" /><node nid=""12"" x=""3"" y=""0"" z=""0"" />" &
        "<elset name=""Solid"" material=""Steel""><elem eid=""1"" shape=""hex8"" nodes=""1 2 3 4 5 6 7 8"" />" &
        "<elem eid=""2"" shape=""tet4"" nodes=""5 6 8 9"" /></elset>" &
        "<elset name=""Shell"" material=""Sheet""><elem eid=""3"" shape=""quad4"" nodes=""2 10 11 3"" /></elset>" &
        "<elset name=""Beam"" material=""Bar""><elem eid=""4"" shape=""line2"" nodes=""10 12"" /></elset></liml8>"

    Private Model As ModelData
    Private Vertices() As Direct3D.VertexPositionNormalColorTexture
    Private Count As Integer

    Public Sub New()
        CommonCode.Project = New ProjectClass(WriteFile("mixed.liml", MixedLiml))
        Model = CommonCode.Project.MDLmodel
    End Sub

    Private Function Face(ByVal elemID As Integer, ByVal faceID As Integer) As Boolean
        Count = 0
        Vertices = Nothing
        Return ElementFacesForRendering.MakeAnElementFace(Model, elemID, Count, 0, Nothing, Nothing, -1, faceID, Vertices, False)
    End Function

    Private Shared Function Vector(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Microsoft.Xna.Framework.Vector3
        Return New Microsoft.Xna.Framework.Vector3(x, y, z)
    End Function

    <Fact>
    Public Sub HexahedronFace()
        ' Face 2 is the top (nodes 5, 6, 7, 8): two triangles, facing out.
        Assert.True(Face(1, 2))
        Assert.Equal(6, Count)
        Dim expected = {Vector(0, 0, 1), Vector(1, 0, 1), Vector(1, 1, 1), Vector(0, 0, 1), Vector(1, 1, 1), Vector(0, 1, 1)}
        For i As Integer = 0 To 5
            Assert.Equal(expected(i), Vertices(i).position)
            Assert.Equal(Vector(0, 0, 1), Vertices(i).normal)
            Assert.Equal(UInteger.MaxValue, Vertices(i).color.PackedValue)
        Next
    End Sub

    <Fact>
    Public Sub BeamFaces()
        ' The 0.2 x 0.1 bar from x = 2 to 3: four sides of two triangles, their corners 0.1 and
        ' 0.05 off the axis, and one cap at each end facing away from the beam.
        Assert.True(Face(4, 1))
        Assert.Equal(24, Count)
        For i As Integer = 0 To 23
            Dim p = Vertices(i).position
            Assert.True(p.X = 2 Or p.X = 3)
            Assert.Equal(0.1118, Math.Sqrt(p.Y * p.Y + p.Z * p.Z), 4)
            Assert.Equal(0, Microsoft.Xna.Framework.Vector3.Dot(Vertices(i).normal, Vector(1, 0, 0)), 5)
            Assert.True(Microsoft.Xna.Framework.Vector3.Dot(Vertices(i).normal, Vector(0, p.Y, p.Z)) > 0)
        Next
        For Each cap In {2, 3}
            Assert.True(Face(4, cap))
            Assert.Equal(6, Count)
            For i As Integer = 0 To 5
                Assert.Equal(If(cap = 2, 2.0F, 3.0F), Vertices(i).position.X)
                Assert.Equal(Vector(If(cap = 2, -1, 1), 0, 0), Vertices(i).normal)
            Next
        Next
    End Sub

    <Fact>
    Public Sub ArraySizesMatchWhatIsWritten()
        ' Sized as CreateVertexBufferElements sizes them, with thick shells shown and four facets
        ' to a texture, then filled.
        Model.DisplayInfo.HiddenLine = True
        Model.DisplayInfo.ContourRes = 128
        Dim faceSize = ElementFacesForRendering.TexSideRes(Model.DisplayInfo.ContourRes, Model)
        Dim faces = {New AFace(1, 1), New AFace(1, 2), New AFace(1, 3), New AFace(1, 4), New AFace(1, 5), New AFace(1, 6),
                     New AFace(2, 1), New AFace(2, 2), New AFace(2, 3), New AFace(2, 4),
                     New AFace(3, 1), New AFace(3, 2), New AFace(3, 3), New AFace(3, 4), New AFace(3, 5), New AFace(3, 6),
                     New AFace(4, 1), New AFace(4, 2), New AFace(4, 3)}
        Dim facets = 0
        For Each f In faces
            facets += ElementFacesForRendering.NumberOfFacetsOnFace(Model.Element(f.ElemID), f.FaceID, Model.Element(f.ElemID).Material)
        Next
        Assert.Equal(6 + 4 + 6 + 6, facets)
        Dim textures = (facets - 1) \ CInt((256 \ faceSize) ^ 2) + 1
        Dim firstVertexInTexture(textures) As Integer
        Dim written = 0
        For Each f In faces
            Assert.True(ElementFacesForRendering.MakeAnElementFace(Model, f.ElemID, Count, faceSize, firstVertexInTexture, written, 0, f.FaceID, Vertices, False))
        Next
        Assert.Equal(facets, written)
        For k As Integer = 1 To textures - 1
            Assert.True(firstVertexInTexture(k) > firstVertexInTexture(k - 1))
        Next
        For i As Integer = 0 To Count - 1
            Assert.InRange(Vertices(i).tu, 0, 1)
            Assert.InRange(Vertices(i).tv, 0, 1)
        Next
    End Sub

    <Fact>
    Public Sub RendersWithEveryViewToggle()
        ' Loading the window hands its render panel to the device, as at the program's start.
        Window.Show()
        Window.NewProject()
        Assert.NotNull(CommonCode.XnaDevice)
        Assert.Equal("", CommonCode.UIState.GraphicsError())
        Dim surfaceVertices As New List(Of Integer)
        ' Hidden lines with thick shells, thin shells (toggled only under hidden line), element
        ' numbers, no wire frame, then the other view items; each toggles its own setting.
        For Each item As System.Windows.Forms.ToolStripItem In {Window.BtnHiddenLine, Window.btnThickShells, Window.BtnShowElementNumbers, Window.BtnWireFrame,
                Window.btnElementAxes, Window.btnShowLoads, Window.btnDefUnDef, Window.btnVectorArrows}
            Dim wasChecked As Boolean = CallByName(item, "Checked", CallType.Get)
            item.PerformClick()
            Assert.NotEqual(wasChecked, CallByName(item, "Checked", CallType.Get))
            Assert.Equal("", CommonCode.UIState.GraphicsError())
            surfaceVertices.Add(Direct3D.VB_Surfaces.SizeInBytes \ Direct3D.VertexPositionNormalColorTexture.SizeInBytes)
        Next
        ' Thin shells lose the four sides of the thick one.
        Assert.Equal(surfaceVertices(0) - 4 * 6, surfaceVertices(1))
        Assert.False(Model.DisplayInfo.WireFrame)
    End Sub
End Class
