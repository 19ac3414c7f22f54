''' <summary>
''' The automatic meshing jobs: AutoMesh writes the geometry and LISAmeshparameters.txt, runs
''' ngmeshb.exe from beside Lisa8.exe (Netgen underneath) and reads ngmeshed.vol back.
''' </summary>
Public Class AutoMeshTests
    Inherits TestBase

    ''' <summary>The unit cube's faces as outward triangles; corner n sits at the bits of n - 1.</summary>
    Private Shared ReadOnly CubeTriangles As Integer() = {1, 3, 2, 2, 3, 4, 5, 6, 7, 6, 8, 7, 1, 2, 5, 2, 6, 5,
                                                         3, 7, 4, 4, 7, 8, 1, 5, 3, 3, 5, 7, 2, 4, 6, 4, 8, 6}

    ''' <summary>A tetrahedron of edge 10 at the origin, as a STEP solid.</summary>
    Private Const TetrahedronStep As String = "ISO-10303-21;
HEADER;FILE_DESCRIPTION((''),'2;1');FILE_NAME('tet.step','',(''),(''),'','','');FILE_SCHEMA(('AUTOMOTIVE_DESIGN'));ENDSEC;
DATA;
#1=CARTESIAN_POINT('',(0.,0.,0.));#2=CARTESIAN_POINT('',(10.,0.,0.));#3=CARTESIAN_POINT('',(0.,10.,0.));#4=CARTESIAN_POINT('',(0.,0.,10.));
#5=VERTEX_POINT('',#1);#6=VERTEX_POINT('',#2);#7=VERTEX_POINT('',#3);#8=VERTEX_POINT('',#4);
#9=DIRECTION('',(1.,0.,0.));#10=DIRECTION('',(0.,1.,0.));#11=DIRECTION('',(0.,0.,1.));
#12=DIRECTION('',(-1.,1.,0.));#13=DIRECTION('',(-1.,0.,1.));#14=DIRECTION('',(0.,-1.,1.));
#15=VECTOR('',#9,1.);#16=VECTOR('',#10,1.);#17=VECTOR('',#11,1.);#18=VECTOR('',#12,1.);#19=VECTOR('',#13,1.);#20=VECTOR('',#14,1.);
#21=LINE('',#1,#15);#22=LINE('',#1,#16);#23=LINE('',#1,#17);#24=LINE('',#2,#18);#25=LINE('',#2,#19);#26=LINE('',#3,#20);
#27=EDGE_CURVE('',#5,#6,#21,.T.);#28=EDGE_CURVE('',#5,#7,#22,.T.);#29=EDGE_CURVE('',#5,#8,#23,.T.);
#30=EDGE_CURVE('',#6,#7,#24,.T.);#31=EDGE_CURVE('',#6,#8,#25,.T.);#32=EDGE_CURVE('',#7,#8,#26,.T.);
#33=ORIENTED_EDGE('',*,*,#27,.T.);#34=ORIENTED_EDGE('',*,*,#27,.F.);#35=ORIENTED_EDGE('',*,*,#28,.T.);#36=ORIENTED_EDGE('',*,*,#28,.F.);
#37=ORIENTED_EDGE('',*,*,#29,.T.);#38=ORIENTED_EDGE('',*,*,#29,.F.);#39=ORIENTED_EDGE('',*,*,#30,.T.);#40=ORIENTED_EDGE('',*,*,#30,.F.);
#41=ORIENTED_EDGE('',*,*,#31,.T.);#42=ORIENTED_EDGE('',*,*,#31,.F.);#43=ORIENTED_EDGE('',*,*,#32,.T.);#44=ORIENTED_EDGE('',*,*,#32,.F.);
#45=EDGE_LOOP('',(#35,#40,#34));#46=EDGE_LOOP('',(#33,#41,#38));#47=EDGE_LOOP('',(#37,#44,#36));#48=EDGE_LOOP('',(#39,#43,#42));
#49=FACE_OUTER_BOUND('',#45,.T.);#50=FACE_OUTER_BOUND('',#46,.T.);#51=FACE_OUTER_BOUND('',#47,.T.);#52=FACE_OUTER_BOUND('',#48,.T.);
#53=DIRECTION('',(0.,0.,-1.));#54=DIRECTION('',(0.,-1.,0.));#55=DIRECTION('',(-1.,0.,0.));#56=DIRECTION('',(1.,1.,1.));#57=DIRECTION('',(1.,-1.,0.));
#58=AXIS2_PLACEMENT_3D('',#1,#53,#9);#59=AXIS2_PLACEMENT_3D('',#1,#54,#9);#60=AXIS2_PLACEMENT_3D('',#1,#55,#10);#61=AXIS2_PLACEMENT_3D('',#2,#56,#57);
#62=PLANE('',#58);#63=PLANE('',#59);#64=PLANE('',#60);#65=PLANE('',#61);
#66=ADVANCED_FACE('',(#49),#62,.T.);#67=ADVANCED_FACE('',(#50),#63,.T.);#68=ADVANCED_FACE('',(#51),#64,.T.);#69=ADVANCED_FACE('',(#52),#65,.T.);
#70=CLOSED_SHELL('',(#66,#67,#68,#69));#71=MANIFOLD_SOLID_BREP('',#70);#72=AXIS2_PLACEMENT_3D('',#1,#11,#9);
#73=(LENGTH_UNIT()NAMED_UNIT(*)SI_UNIT(.MILLI.,.METRE.));#74=(NAMED_UNIT(*)PLANE_ANGLE_UNIT()SI_UNIT($,.RADIAN.));
#75=(NAMED_UNIT(*)SI_UNIT($,.STERADIAN.)SOLID_ANGLE_UNIT());#76=UNCERTAINTY_MEASURE_WITH_UNIT(LENGTH_MEASURE(1.E-07),#73,'distance_accuracy_value','');
#77=(GEOMETRIC_REPRESENTATION_CONTEXT(3)GLOBAL_UNCERTAINTY_ASSIGNED_CONTEXT((#76))GLOBAL_UNIT_ASSIGNED_CONTEXT((#73,#74,#75))REPRESENTATION_CONTEXT('',''));
#78=ADVANCED_BREP_SHAPE_REPRESENTATION('',(#72,#71),#77);#79=APPLICATION_CONTEXT('automotive design');#80=PRODUCT_CONTEXT('',#79,'mechanical');
#81=PRODUCT('tet','tet','',(#80));#82=PRODUCT_DEFINITION_FORMATION('','',#81);#83=PRODUCT_DEFINITION_CONTEXT('part definition',#79,'design');
#84=PRODUCT_DEFINITION('design','',#82,#83);#85=PRODUCT_DEFINITION_SHAPE('','',#84);#86=SHAPE_DEFINITION_REPRESENTATION(#85,#78);
ENDSEC;
END-ISO-10303-21;
"

    ''' <summary>
    ''' The runner loads a shadow copy of Lisa8.exe, away from the ngmeshb.exe built beside it.
    ''' </summary>
    Public Sub New()
        ' The mesher is looked for in the folder of the assembly that defines AutoMesh, which the
        ' runner may load from a shadow-copy folder rather than the build output.
        Dim mesher As String = Path.Combine(Path.GetDirectoryName(GetType(AutoMesh).Assembly.Location), "ngmeshb.exe")
        ' The copy is made only when the file is missing, because File.Copy without overwrite
        ' throws if the target exists and this constructor runs again for every test.
        If Not File.Exists(mesher) Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ngmeshb.exe"), mesher)
    End Sub

    ''' <summary>The unit cube's surface from its first triangleCount triangles.</summary>
    Private Shared Function CubeSurface(ByVal triangleCount As Integer) As ModelData
        Dim model As New ModelData(False)
        For n = 0 To 7
            ' Node n + 1 gets the low three bits of n as x, y and z, so the 1-based numbers in
            ' CubeTriangles match; for example n = 5 (binary 101) gives node 6 at (1, 0, 1).
            model.AddNode(n And 1, (n >> 1) And 1, (n >> 2) And 1)
        Next
        ' Passing 12 closes the cube. Passing 10 drops the last two triangles, which are the x = 1
        ' face (nodes 2, 4, 6 and 8), and leaves the surface open.
        For t = 0 To triangleCount - 1
            ' Triangle t reads entries 3t to 3t + 2; t = 0 gives nodes 1, 3, 2.
            model.AddElement(ShapeType.TRI3, CubeTriangles(3 * t), CubeTriangles(3 * t + 1), CubeTriangles(3 * t + 2))
        Next
        Return model
    End Function

    <Fact>
    Public Sub Remesh2DFillsSquareOfLinesWithQuads()
        Dim model As New ModelData(False)
        ' These are the corners of a 10 by 10 square, numbered 1 to 4 in order around it.
        model.AddNode(0, 0, 0) : model.AddNode(10, 0, 0) : model.AddNode(10, 10, 0) : model.AddNode(0, 10, 0)
        For i = 1 To 4
            ' i Mod 4 + 1 closes the loop: the fourth line runs from node 4 back to node 1.
            model.AddElement(ShapeType.LINE2, i, i Mod 4 + 1)
        Next
        Dim parameters As New MesherParameters
        parameters.QuadDominated = True

        ' The four line elements are passed as the boundary to fill.
        AutoMesh.Remesh2D(model, {1, 2, 3, 4}, parameters)

        ' Three elements per edge of the square.
        Assert.Equal(9, model.NEGESGlobal)
        ' Every element is checked to be a quad, so the boundary lines must have been replaced,
        ' not kept alongside the new quads.
        For e = 1 To model.NEGESGlobal
            Assert.Equal(ShapeType.QUAD4, model.element(e).Shape)
        Next
    End Sub

    <Fact>
    Public Sub Remesh3DFillsClosedBoxSurfaceWithTetrahedra()
        Dim model As ModelData = CubeSurface(12)

        ' The selection is all twelve triangles, so the surface is closed, and a True result means
        ' the mesher succeeded.
        Assert.True(AutoMesh.Remesh3D(model, System.Linq.Enumerable.Range(1, 12), New MesherParameters))

        ' A cube cannot be split into fewer than five tetrahedra, so any valid volume mesh has at
        ' least that many.
        Assert.True(model.NEGESGlobal >= 5)
        ' Only TET4 may remain, so the surface triangles must have been replaced by the volume
        ' mesh.
        For e = 1 To model.NEGESGlobal
            Assert.Equal(ShapeType.TET4, model.element(e).Shape)
        Next
    End Sub

    <Fact>
    Public Sub CadGeometryMenuMeshesStepFileIntoTetrahedra()
        Dim stepFile As String = WriteFile("tet.step", TetrahedronStep)
        ' A fresh project is set first so that clicking the menu item writes its mesh into this
        ' project's MDLmodel.
        CommonCode.Project = New ProjectClass
        Dim geometry As New CadGeometryClass(1, stepFile, Folder)

        ' "Mesh" on the geometry's menu in the manager tree.
        Call New CadGeometryOperations(geometry, Nothing, 1).GetMenu.Items(0).PerformClick()

        Dim model As ModelData = CommonCode.Project.MDLmodel
        ' A set is used because the test only needs TET10 to be present; other shapes may sit
        ' beside it.
        Dim shapes As New HashSet(Of ShapeType)
        For e = 1 To model.NEGESGlobal
            shapes.Add(model.element(e).Shape)
        Next
        ' Second-order tetrahedra by the geometry's default options.
        Assert.Contains(ShapeType.TET10, shapes)
    End Sub

    ''' <summary>
    ''' Remesh3D reports the failure with a message box, so the mesher's answer is taken here where
    ''' Remesh3D takes it.
    ''' </summary>
    <Fact>
    Public Sub MesherFailureOnOpenSurfaceLeavesModelUnchanged()
        ' Ten triangles leave the x = 1 face out, so Netgen is given a surface with a hole.
        Dim model As ModelData = CubeSurface(10)
        Dim stlFile As String = Path.Combine(Folder, "open.stl")
        ' The open surface is written as ASCII STL, the file the mesher call reads.
        model.WriteSTLasciiFile(stlFile)

        ' False is the mesher's failure answer, the one Remesh3D would show in a message box.
        Assert.False(AutoMesh.MeshFileWithNetgen(model, stlFile, Nothing, False, New MesherParameters))

        ' On failure the model keeps its ten surface triangles and their shape, so nothing was
        ' replaced.
        Assert.Equal(10, model.NEGESGlobal)
        Assert.Equal(ShapeType.TRI3, model.element(1).Shape)
    End Sub
End Class
