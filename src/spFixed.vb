''' <summary>
''' Represents a fully fixed support: every node on the faces of a named selection has all three
''' displacements and all three rotations constrained to zero. It is built either from a selection
''' or from a stored XML element holding only the selection name, which WriteLimlFile writes back.
''' ApplyConstraints, and the time-based version that delegates to it, pass these constraints to the
''' equation system. EditUI, ManagerTreeNode and Render handle editing, the manager tree and the
''' support symbols. ViewChanges.Manager is raised on load and after a successful edit, and cleared
''' when ManagerTreeNode rebuilds the tree node.
''' </summary>
Friend Class spFixed
	Implements ISelectionProperty

	Private ViewChanges As ViewNotificationType
	Private NamedSelection As INamedSelection
	Private ManagerNodeExpanded As Boolean

	Public Sub New(ByVal namedSelection As INamedSelection)
		Me.NamedSelection = namedSelection
	End Sub

	Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
		Dim nses As String = xpiter.Current.GetAttribute("selection", "")
		NamedSelection = namedSelections.GetByName(nses)
		' Flags the manager for a refresh so that a property read from file appears in the tree.
		ViewChanges.Manager = True
	End Sub

	Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
		' Copies the flag, the expansion state and a duplicated selection into a fresh instance.
		Dim vNew As New spFixed(Nothing)
		vNew.ViewChanges = Me.ViewChanges
		If Me.NamedSelection IsNot Nothing Then
			vNew.NamedSelection = Me.NamedSelection.CopyOfMe
		End If
        vNew.ManagerNodeExpanded = ManagerNodeExpanded
        Return vNew
	End Function

	Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
		Return (ViewChanges.Manager)
	End Function

	Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, _
	 ByVal model As ModelData) As TreeNode Implements ISelectionProperty.ManagerTreeNode
		Dim vNode As ManagerCustomTreeNode = New ManagerCustomTreeNode(DefaultName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))
		If NamedSelection IsNot Nothing Then vNode.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections))
        ' Flags the node when the selection is not a face selection or the analysis type is
        ' unsupported.
        CommonCode.SelectionPropertyTypeErrorCheck(vNode, AllowedSelectionTypes(), NamedSelection, ValidityAnalysisType(model.AnalysisType))
		If ManagerNodeExpanded Then vNode.Expand()
		' Clearing the flag here ends the refresh request until the next load or edit.
		ViewChanges.Manager = False
		Return (vNode)
	End Function

	ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
		Get
			Return (DefaultNameShared)
		End Get
	End Property

	Public Shared ReadOnly Property DefaultNameShared() As String
		Get
			Return "fixed support"
		End Get
	End Property

	Shared ReadOnly Property TypeName() As String
		Get
			Return "fix"
		End Get
	End Property

	Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI
		Using dlg As New frmSelectionPropertyEditor
		dlg.Text = DefaultName
        namedSelections.PopulateComboBox(dlg.cboNS, NamedSelection, AllowedSelectionTypes())
		' No value controls are shown, since the selection is the only thing a fixed support has
		' to edit.
		dlg.SetLoadComponents(Nothing, allowTimeDependence)
		If dlg.ShowDialog = DialogResult.OK Then
			ViewChanges.Manager = True
			' On OK only the selection changes; cancelling returns False with nothing altered.
			Me.NamedSelection = CType(dlg.cboNS.SelectedItem, NamedSelectionProvider).GetIt
			Return (True)
		End If
		End Using
		Return (False)
	End Function

	Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
		' Only format v8 writes the element, and the element carries only the selection name.
		If fileFormatVersion = LimlFormatVersion.v8 Then
			Writer.WriteStartElement(TypeName)
			Writer.WriteAttributeString("selection", "", Me.NsName)
			Writer.WriteEndElement()
		End If
	End Sub

	ReadOnly Property NsName() As String
		Get
			If NamedSelection Is Nothing Then Return ("")
			Return (NamedSelection.Name)
		End Get
	End Property

    Public Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable) Implements ISelectionProperty.ApplyConstraints
        ' Used as a set keyed by global node number, so a node shared by several faces is
        ' collected only once.
        Dim faceDone As New Dictionary(Of Integer, Integer)
        For Each pObj As AFace In model.NamedSelections.FacesInSelection(NamedSelection)
            Dim element As ElementWrapper = model.element(pObj.ElemID)
            For i As Integer = 1 To element.NumFaceNodes(pObj.FaceID)
                ' The element's indexer turns the face's local node index into a global node
                ' number; for example, two faces sharing an edge contribute that edge's nodes only
                ' once.
                faceDone(element(element.FaceAnyNode(i, pObj.FaceID))) = 0
            Next
        Next

        ' Sets all six degrees of freedom of each collected node to zero, including the rotations.
        For Each cNode As Integer In faceDone.Keys
            equations.ApplyConstraint(cNode, PointLoadType.DisplX, 0)
            equations.ApplyConstraint(cNode, PointLoadType.DisplY, 0)
            equations.ApplyConstraint(cNode, PointLoadType.DisplZ, 0)
            equations.ApplyConstraint(cNode, PointLoadType.RotX, 0)
            equations.ApplyConstraint(cNode, PointLoadType.RotY, 0)
            equations.ApplyConstraint(cNode, PointLoadType.RotZ, 0)
        Next
    End Sub

	Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoadsAtTime
	End Sub

	Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoads
	End Sub

	Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double) Implements ISelectionProperty.ApplyConstraintsAtTime
		' The constraints do not vary with time, so the time is ignored and the static constraints
		' are applied.
		ApplyConstraints(model, equations)
	End Sub

	Sub ShowGraph() Implements ISelectionProperty.ShowGraph
	End Sub

	Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
		Return (False)
	End Function

	Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
		' Uses reference comparison, so only the exact selection object held here is cleared.
		If NamedSelection Is deletedNamedSelection Then
			NamedSelection = Nothing
		End If
	End Sub

	Function HasNamedSelection(ByVal namedSelection As INamedSelection) As Boolean Implements ISelectionProperty.HasNamedSelection
		Return namedSelection Is Me.NamedSelection
	End Function

	Shared Function AllowedSelectionTypes() As SelectionType
		' Accepts only face selections, matching ApplyConstraints, which reads faces.
		Return (SelectionType.Faces)
	End Function

	Structure ViewNotificationType
		Dim Manager As Boolean
	End Structure

    Public Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
        Return (True)
    End Function

    Public Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal time As Double, ByVal isActive As Boolean) Implements ISelectionProperty.Render
        ' Drawing is skipped when no selection is set, when loads are hidden, or when the
        ' selection is not a face selection.
        If NamedSelection IsNot Nothing AndAlso Display.ShowLoads AndAlso NamedSelection.MatchesType(Me.AllowedSelectionTypes) Then
            Direct3D.RenderAVertexBuffer(xnaDevice, effect, VertexBufferTriangles(Display, model, xnaDevice), Microsoft.Xna.Framework.Graphics.PrimitiveType.TriangleList, False)
        End If
    End Sub

    ''' <summary>
    ''' Builds one support symbol at the origin, then copies it to every visible node of the
    ''' selection, shifted to that node's global position.
    ''' </summary>
    Private Function VertexBufferTriangles( _
    ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice) _
    As Microsoft.Xna.Framework.Graphics.VertexBuffer

        Dim ang, radius As Double, rot As Microsoft.Xna.Framework.Matrix
        Dim nCyl As Integer
        Dim triCyl As Integer
        ' Template buffer for a single symbol, filled by the three passes below; triCyl counts how
        ' many of its vertices are used.
        Dim vertices(1000) As Direct3D.VertexPositionNormalColor
        Dim arrows As Integer
        Dim axis As Microsoft.Xna.Framework.Vector3

        If NamedSelection Is Nothing Or Display.ZoomFactor = 0 Then Return (Nothing)

        Dim dim3 As Integer = 1
        ' Each pass appends one part of the symbol and rotates only the vertices added in that
        ' pass, which gives three differently oriented parts in total.
        Do While dim3 <= 3 'for 3D od 3 orthogonal views for 2D
            ' 3D models get an arrowhead and a disk in every pass. Helmholtz membranes get only
            ' the arrowhead from the third pass. All other models get arrowheads in the first two
            ' passes and a disk in the third.
            If Model.Is3D Then
                'make standard arrowhead
                arrows = Direct3D.MakeArrowHead(vertices, triCyl)
                'make disk of cylinders
                arrows = arrows + Direct3D.MakeDisk(vertices, triCyl)
            ElseIf Model.AnalysisType = ModelDataBase.AnalysisTypeType.HelmholtzMembrane Then
                If dim3 = 3 Then
                    arrows = Direct3D.MakeArrowHead(vertices, triCyl)
                Else
                    arrows = 0
                End If
            Else
                If dim3 <= 2 Then
                    arrows = Direct3D.MakeArrowHead(vertices, triCyl)
                Else
                    arrows = Direct3D.MakeDisk(vertices, triCyl)
                End If
            End If

            Dim j As Integer
            'shrink
            For j = triCyl - arrows To triCyl - 1
                ' The net scale is 1.5 divided by the zoom factor, so a zoom factor of 3 halves
                ' the part.
                vertices(j).position.X = vertices(j).position.X / 2.0F / Display.ZoomFactor * 3.0F
                vertices(j).position.Y = vertices(j).position.Y / 2.0F / Display.ZoomFactor * 3.0F
                vertices(j).position.Z = vertices(j).position.Z / 2.0F / Display.ZoomFactor * 3.0F
            Next

            'rotate
            Select Case dim3
                Case 1
                    axis = New Microsoft.xna.framework.Vector3(0, 1, 0)
                    ang = Math.PI
                Case 2
                    axis = New Microsoft.xna.framework.Vector3(0, 0, 1)
                    ang = -Math.PI / 2.0
                Case 3
                    axis = New Microsoft.xna.framework.Vector3(0, 1, 0)
                    ang = Math.PI / 2.0
            End Select
            rot = Microsoft.Xna.Framework.Matrix.CreateFromAxisAngle(axis, ang)
            For j = triCyl - arrows To triCyl - 1
                vertices(j).position = Microsoft.Xna.Framework.Vector3.Transform(vertices(j).position, rot)
                vertices(j).normal = Microsoft.Xna.Framework.Vector3.Transform(vertices(j).normal, rot)
            Next

            dim3 = dim3 + 1
        Loop
        'translate to node positions
        Dim nNode As Integer
        ' Counts the visible nodes first so the output array can be sized exactly; the copy loop
        ' below uses the same visibility test so it stays within that size.
        For Each nNode In NamedSelection.ToNodeSelection(Model)
            If Model.NodeVisible(nNode) Then nCyl = nCyl + 1 'nCyl = number of nodes in named selection
        Next

        Dim nTarget As Integer = 0
        ' For example, a 60-vertex template and 5 visible nodes give 300 vertices; with no visible
        ' nodes the count is zero and no buffer is made.
        Dim triQ As Integer = triCyl * nCyl
        Dim vsVertices(triQ - 1) As Direct3D.VertexPositionNormalColor
        nTarget = 0
        Dim node As Integer, i As Integer
        For Each node In NamedSelection.ToNodeSelection(Model)
            If Model.NodeVisible(node) Then
                For i = 0 To triCyl - 1
                    ' Each copy starts from the untranslated template, so offsets do not build up
                    ' from one node to the next.
                    vsVertices(nTarget) = vertices(i)
                    vsVertices(nTarget).position.X = vsVertices(nTarget).position.X + Model.XGlobal(node)
                    vsVertices(nTarget).position.Y = vsVertices(nTarget).position.Y + Model.YGlobal(node)
                    vsVertices(nTarget).position.Z = vsVertices(nTarget).position.Z + Model.ZGlobal(node)
                    nTarget += 1
                Next
            End If
        Next

        'make vertex buffer
        Dim vs As Microsoft.Xna.Framework.Graphics.VertexBuffer
        If triQ > 0 Then
            vs = New Microsoft.Xna.Framework.Graphics.VertexBuffer(xnaDevice, GetType(Direct3D.VertexPositionNormalColor), triQ, Microsoft.Xna.Framework.Graphics.BufferUsage.None)
            vs.SetData(vsVertices)
        Else
            vs = Nothing
        End If
        Return (vs)
    End Function

	ReadOnly Property CanWriteLimlLoads() As Boolean Implements ISelectionProperty.CanWriteLimlLoads
		Get
			Return True
		End Get
	End Property

	Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
		' Accepts the same analysis types as spDisplacement.ValidityAnalysisType. ManagerTreeNode
		' passes the result to the type check that flags unsupported analyses.
		Return (analysisType = ModelDataBase.AnalysisTypeType.Static2D _
		 Or analysisType = ModelDataBase.AnalysisTypeType.Static3D _
		 Or analysisType = ModelDataBase.AnalysisTypeType.StaticAxi _
		 Or analysisType = ModelDataBase.AnalysisTypeType.Modal2D _
		 Or analysisType = ModelDataBase.AnalysisTypeType.ModalBeam2D _
		 Or analysisType = ModelDataBase.AnalysisTypeType.Modal3D3 _
		 Or analysisType = ModelDataBase.AnalysisTypeType.Modal3D6 _
		 Or analysisType = ModelDataBase.AnalysisTypeType.Eigen2D _
		 Or analysisType = ModelDataBase.AnalysisTypeType.EigenBeam2D _
		 Or analysisType = ModelDataBase.AnalysisTypeType.Eigen3D3 _
		 Or analysisType = ModelDataBase.AnalysisTypeType.Eigen3D6 _
		 Or analysisType = ModelDataBase.AnalysisTypeType.DynResp2D _
		 Or analysisType = ModelDataBase.AnalysisTypeType.DynResp3D _
		 Or analysisType = ModelDataBase.AnalysisTypeType.DynRespAxi _
		 Or analysisType = ModelDataBase.AnalysisTypeType.MaxCode _
		 Or analysisType = ModelDataBase.AnalysisTypeType.BucklingBeam2D _
		 Or analysisType = ModelDataBase.AnalysisTypeType.HelmholtzMembrane)
	End Function

	Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements ISelectionProperty.StoreExpandedState
		ManagerNodeExpanded = isExpanded
	End Sub
End Class
