' Holds one CAD geometry: the absolute path of its file, its mesher parameters and its ID. It also
' handles the manager tree node, the Netgen mesh and edit actions, and writing itself to the
' project XML. Both public constructors chain through the private one, which sets the ID. The
' first applies defaults for a freshly chosen file, and the second restores values from an XML
' geometry element. ViewChanges.Manager is set by every edit and refinement change and cleared
' when ManagerTreeNode rebuilds the node. DoesItNeedToRefreshManager combines that flag with the
' parameters' own refresh flag.
Imports System.Xml, System.Xml.XPath

Friend Class CadGeometryClass
    Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure

    Private ViewChanges As ViewNotificationType
    Private AbsolutePathFileName As String
    Private Parameters As New MesherParameters
    Private GeomId As Integer
    Private ManagerNodeExpanded As Boolean

    ''' <summary>
    ''' Used for a newly imported file. It applies fixed meshing defaults and picks a surface or
    ''' volume mesh from the file extension.
    ''' </summary>
    Public Sub New(ByVal geomId As Integer, ByVal cadFileName As String, ByVal referencePath As String)
        Me.New(geomId)
        Me.AbsolutePathFileName = cadFileName
        Me.Parameters.ElementsPerCurve = 1.0
        Me.Parameters.ElementsPerEdge = 2.0
        Me.Parameters.Grading = 0.3
        Me.Parameters.QuadDominated = True
        Me.Parameters.secondOrder = True
        ' The extension is lowercased first, so ".IGS" and ".iges" also switch to a surface-only
        ' mesh, and every other extension gets a volume mesh.
        If AbsolutePathFileName.ToLower.EndsWith(".iges") Or AbsolutePathFileName.ToLower.EndsWith(".igs") Then
            Me.Parameters.VolumeMesh = False
        Else
            Me.Parameters.VolumeMesh = True
        End If
        Me.ManagerNodeExpanded = True
    End Sub
    Public Sub New(ByVal geomId As Integer, ByVal xpiter As XPathNodeIterator, ByVal referencePath As String)
        Me.New(geomId)
        ' The filename attribute is stored relative to the project directory, so it is joined to
        ' referencePath here. WriteLimlFile turns it back into a relative path with
        ' RelativizePath.
        Me.AbsolutePathFileName = System.IO.Path.Combine(referencePath, xpiter.Current.GetAttribute("filename", ""))
        Me.Parameters.ReadLimlFile(xpiter)
        Me.ManagerNodeExpanded = True
    End Sub
    Private Sub New(ByVal geomId As Integer)
        Me.GeomId = geomId
        Me.ManagerNodeExpanded = True
    End Sub
    ''' <summary>
    ''' A newGeomId of -1 keeps the current ID. Parameters are copied through their own DeepCopy
    ''' rather than sharing the reference, and ViewChanges is a structure, so the assignment copies
    ''' it.
    ''' </summary>
    Public Function DeepCopy(Optional ByVal newGeomId As Integer = -1) As CadGeometryClass
        Dim aGeometry As CadGeometryClass
        If newGeomId = -1 Then
            aGeometry = New CadGeometryClass(Me.GeomId)
        Else
            aGeometry = New CadGeometryClass(newGeomId)
        End If
        aGeometry.AbsolutePathFileName = Me.AbsolutePathFileName
        aGeometry.Parameters = Me.Parameters.DeepCopy
        aGeometry.ManagerNodeExpanded = Me.ManagerNodeExpanded
        aGeometry.ViewChanges = Me.ViewChanges
        Return aGeometry
    End Function
    ''' <summary>
    ''' The node is labelled with the file name only, and the parameter nodes become its children.
    ''' The Manager flag is cleared because the returned node now reflects the current state.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal geometries As GeometryCollection) As TreeNode
        Dim geomNode As New ManagerCustomTreeNode(System.IO.Path.GetFileName(AbsolutePathFileName), New CadGeometryOperations(Me, geometries, GeomId))
        geomNode.Nodes.AddRange(Parameters.ManagerTreeNodes(Nothing).ToArray)
        If ManagerNodeExpanded Then geomNode.Expand()
        ViewChanges.Manager = False
        Return geomNode

    End Function
    Public Function DoesItNeedToRefreshManager() As Boolean
        Return ViewChanges.Manager Or Parameters.DoesItNeedToRefreshManager
    End Function
    ''' <summary>
    ''' The flag is raised so the next manager refresh rebuilds this geometry's node with the
    ''' refinement removed.
    ''' </summary>
    Public Sub DeleteRefinement(ByVal refinement As SphereRefine)
        ViewChanges.Manager = True
        Parameters.DeleteRefinement(refinement)
    End Sub
    Public Sub AddRefinement(ByVal refinement As SphereRefine)
        ViewChanges.Manager = True
        Parameters.AddRefinement(refinement)
    End Sub
    Public Sub Mesh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myModel As ModelData
        Dim testResult As Boolean
        ' myModel is declared without a value and handed to the mesher. Only when the mesher
        ' returns True is the result imported under this geometry's ID.
        testResult = AutoMesh.MeshFileWithNetgen(myModel, AbsolutePathFileName, Nothing, True, Parameters)
        If testResult Then
            ' The undo point is saved before ImportCad, so an undo returns to the model as it was
            ' before the mesh was added.
            CommonCode.Project.SaveForUndo()
            Project.MDLmodel.ImportCad(myModel, Me.GeomId)
            Dim xMin As Double, xMax As Double, yMin As Double, yMax As Double, zMin As Double, zMax As Double
            Project.MDLmodel.BoundingBox(xMin, yMin, zMin, xMax, yMax, zMax, True)
            ' The extents are shown because CAD units may not match the model's units, and the
            ' user may need to scale the mesh.
            frmModel.Status.Text = "Bounding box size:    X:" & Math.Abs(xMax - xMin) & "    Y:" & Math.Abs(yMax - yMin) & "    Z:" & Math.Abs(zMax - zMin) & "    May need resizing to convert units."
            frmModel.Fit_Click(Nothing, Nothing)
        Else
            MsgBox("Meshing failed" & vbCrLf & vbCrLf & _
            "Suggestions:" & vbCrLf & _
            " - Use different meshing options" & vbCrLf & _
            " - Modify the geometry to remove fine detail, intersecting surfaces, etc. or" & vbCrLf & _
            " - Download the Netgen application which contains geometry healing tools. This is not covered by the LISA technical support.")
        End If

    End Sub
    Public Sub EditUI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Using newForm As New frmCADmesher
        newForm.FileName = AbsolutePathFileName
        newForm.SetValues(AbsolutePathFileName, Me.Parameters)
        ' Parameters are replaced only when the dialog closes with OK, and the undo point is taken
        ' before they change. A cancelled dialog leaves everything untouched.
        If newForm.ShowDialog = DialogResult.OK Then
            CommonCode.Project.SaveForUndo()
            Parameters = newForm.GetValues
            ViewChanges.Manager = True          ' need to return manager, because of possible changed formatting.
            WindowView.RefreshAll()                   ' need to return model, because parameters that change mesh refresh.

        End If
        End Using
    End Sub

    ''' <summary>
    ''' The ID is written from the geomId argument rather than the stored GeomId. The parameters are
    ''' written as children inside the geometry element.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As XmlWriter, ByVal geomId As Integer, ByVal referenceDirectory As String)
        Writer.WriteStartElement("geometry")
        Writer.WriteAttributeString("id", "", geomId)
        Writer.WriteAttributeString("filename", "", RelativizePath(AbsolutePathFileName, referenceDirectory))
        Parameters.WriteLimlFile(Writer)
        Writer.WriteEndElement()
    End Sub
    ''' <summary>
    ''' The stored state is used by the next ManagerTreeNode call to decide whether to expand the
    ''' rebuilt node.
    ''' </summary>
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean)
        ManagerNodeExpanded = isExpanded
    End Sub
End Class
