''' <summary>
''' Represents a prescribed displacement along one global axis (1 = X, 2 = Y, 3 = Z), applied to
''' every node of a named selection. It is built from the selection alone, from a stored XML
''' element, or from an explicit value and axis. WriteLimlFile writes back the same selection, axis
''' and value data that the XML constructor reads. ApplyConstraints gives the equation system one
''' constraint per node, while EditUI, ManagerTreeNode and Render handle editing, the manager tree
''' and arrow drawing. A successful edit raises the ViewChanges flag, and ManagerTreeNode clears it
''' when it rebuilds the node; DoesItNeedToRefreshManager reports that flag.
''' </summary>
Friend Class spDisplacement
	Implements ISelectionProperty

	''' <summary>
	''' A successful EditUI sets this to True, and each call to ManagerTreeNode resets it to False.
	''' </summary>
	Private ViewChanges As ViewNotificationType
	Private ScalarValue As LoadScalar
	''' <summary>
	''' Global axis number, where 1, 2 and 3 mean X, Y and Z; it stays X when only a selection is
	''' given.
	''' </summary>
	Private Axis As Integer = 1
	Private NamedSelection As INamedSelection
	''' <summary>
	''' Tree expansion state, saved by StoreExpandedState and reapplied when ManagerTreeNode builds
	''' the node.
	''' </summary>
	Private ManagerNodeExpanded As Boolean

	Public Sub New(ByVal namedSelection As INamedSelection)
		ScalarValue = New LoadScalar
		Me.NamedSelection = namedSelection
	End Sub

	''' <summary>
	''' Restores the property from the element under the iterator. The selection is looked up by its
	''' stored name, LoadScalar reads the value under the name value, and the axis attribute is
	''' parsed as an integer.
	''' </summary>
	Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
		Dim nses As String = xpiter.Current.GetAttribute("selection", "")
		NamedSelection = namedSelections.GetByName(nses)
		ScalarValue = New LoadScalar(xpiter, "value")
		Axis = CommonCode.valint(xpiter.Current.GetAttribute("axis", ""))
	End Sub

	Public Sub New(ByVal value As Double, ByVal axis As Integer, ByVal namedSelection As INamedSelection)
		Me.NamedSelection = namedSelection
		ScalarValue = New LoadScalar(value)
		Me.Axis = axis
	End Sub

	Public Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable) Implements ISelectionProperty.ApplyConstraints
		Dim xyz As PointLoadType
		' Any axis other than 1, 2 or 3 maps to PointLoadType.Invalid instead of raising an error.
		Select Case Axis
			Case 1
				xyz = PointLoadType.DisplX
			Case 2
				xyz = PointLoadType.DisplY
			Case 3
				xyz = PointLoadType.DisplZ
			Case Else
				xyz = PointLoadType.Invalid
		End Select
		' Every node in the selection gets the same time-independent value, so a selection of 20
		' nodes leads to 20 ApplyConstraint calls in one direction.
		For Each nd As Integer In model.NamedSelections.NodesInSelection(model, False, True, NamedSelection)
			equations.ApplyConstraint(nd, xyz, ScalarValue.getValueTimeless)
		Next
	End Sub

	Public Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double) Implements ISelectionProperty.ApplyConstraintsAtTime
	End Sub

	Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoads
	End Sub

	Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoadsAtTime
	End Sub

	Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
		' Starts from an empty instance and copies each field in turn; the scalar value and the
		' selection are duplicated through their own copy methods rather than shared.
		Dim vNew As New spDisplacement(Nothing)
		vNew.ViewChanges = Me.ViewChanges
		vNew.ScalarValue = Me.ScalarValue.DeepCopy
		If Me.NamedSelection IsNot Nothing Then
			vNew.NamedSelection = Me.NamedSelection.CopyOfMe
		End If
		vNew.Axis = Me.Axis
        vNew.ManagerNodeExpanded = ManagerNodeExpanded
        Return vNew
	End Function

	ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
		Get
			Return DefaultNameShared
		End Get
	End Property

	Public Shared ReadOnly Property DefaultNameShared() As String
		Get
			Return "displacement"
		End Get
	End Property

	Shared ReadOnly Property TypeName() As String
		Get
			Return "displacement"
		End Get
	End Property

	Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
		Return (ViewChanges.Manager)
	End Function

	Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI
		' The argument is overwritten here, so the dialog and the scalar controls are always set
		' up without time dependence, whatever the caller passes.
		allowTimeDependence = False
		Using dlg As New frmSelectionPropertyEditor
		dlg.Text = DefaultName
        namedSelections.PopulateComboBox(dlg.cboNS, NamedSelection, AllowedSelectionTypes())
		dlg.rdoSubType1.Text = "X"
		dlg.rdoSubType2.Text = "Y"
		dlg.rdoSubType3.Text = "Z"
		dlg.rdoSubType1.Visible = True
		dlg.rdoSubType2.Visible = True
		dlg.rdoSubType3.Visible = True
		'select input axis radio button
		Select Case Axis
			Case 1
				dlg.rdoSubType1.Checked = True
			Case 2
				dlg.rdoSubType2.Checked = True
			Case 3
				dlg.rdoSubType3.Checked = True
		End Select
		dlg.SetLoadComponents(ScalarValue.UiEditControls(allowTimeDependence, False, ""), allowTimeDependence)
		' The selection, value and axis are replaced, and the manager flagged for refresh, only
		' when the user clicks OK; cancelling leaves the property unchanged and returns False.
		If dlg.ShowDialog = DialogResult.OK Then
			ViewChanges.Manager = True
			Me.NamedSelection = CType(dlg.cboNS.SelectedItem, NamedSelectionProvider).GetIt
			ScalarValue = New LoadScalar(dlg.LoadControls)
			' If no radio button is checked, the previous axis is kept.
			If dlg.rdoSubType1.Checked Then Axis = 1
			If dlg.rdoSubType2.Checked Then Axis = 2
			If dlg.rdoSubType3.Checked Then Axis = 3
			Return (True)
		End If
		End Using
		Return (False)
	End Function

	Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
		Return (False)
	End Function

	Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, _
	 ByVal model As ModelData) As TreeNode Implements ISelectionProperty.ManagerTreeNode
		Dim vNode As ManagerCustomTreeNode = New ManagerCustomTreeNode(DefaultName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))
		If NamedSelection IsNot Nothing Then vNode.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections))
        ' Flags the tree node when the selection is not nodes, faces or elements, or when the
        ' model's analysis type is not one this property supports.
        CommonCode.SelectionPropertyTypeErrorCheck(vNode, Me.AllowedSelectionTypes, Me.NamedSelection, Me.ValidityAnalysisType(model.AnalysisType))
		If ManagerNodeExpanded Then vNode.Expand()
		' Clearing the flag here means DoesItNeedToRefreshManager reports False until the next
		' successful edit.
		ViewChanges.Manager = False
		Return (vNode)
	End Function

	Public ReadOnly Property NsName() As String
		Get
			' An unset selection gives an empty name, which WriteLimlFile then stores as the
			' selection attribute.
			If NamedSelection Is Nothing Then Return ("")
			Return (NamedSelection.Name)
		End Get
	End Property

	Sub ShowGraph() Implements ISelectionProperty.ShowGraph
	End Sub

	Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
		' Only format v8 is written; any other version produces no element for this property.
		If fileFormatVersion = LimlFormatVersion.v8 Then
			Writer.WriteStartElement(TypeName)
			Writer.WriteAttributeString("selection", "", Me.NsName)
			' The axis integer is written as an attribute string, and the XML constructor parses
			' it back.
			Writer.WriteAttributeString("axis", Axis)
			ScalarValue.WriteLimlFile(Writer, "value")
			Writer.WriteEndElement()
		End If
	End Sub

	Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
		' Uses reference comparison, so only the exact selection object held here is cleared.
		If NamedSelection Is deletedNamedSelection Then
			NamedSelection = Nothing
		End If
	End Sub

	Public Function HasNamedSelection(ByVal namedSelection As INamedSelection) As Boolean Implements ISelectionProperty.HasNamedSelection
		Return (namedSelection Is Me.NamedSelection)
	End Function

	Public Shared Function AllowedSelectionTypes() As SelectionType
		Return (SelectionType.Nodes Or SelectionType.Faces Or SelectionType.Elements)
	End Function

    Public Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure

    Public Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
        Return (True)
    End Function

    Public Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal time As Double, ByVal isActive As Boolean) Implements ISelectionProperty.Render
        ' Drawing is skipped when no selection is set, when loads are hidden, or when the
        ' selection type is not allowed.
        If NamedSelection IsNot Nothing AndAlso Display.ShowLoads AndAlso NamedSelection.MatchesType(Me.AllowedSelectionTypes) Then
            Direct3D.RenderAVertexBuffer(xnaDevice, effect, VertexBufferTriangles(Display, model, xnaDevice), Microsoft.Xna.Framework.Graphics.PrimitiveType.TriangleList, False)
        End If
    End Sub

    ''' <summary>
    ''' Builds one arrow per selected node. Each arrow points along the negative prescribed axis, is
    ''' scaled by the zoom factor, is turned by any nodal transformation rotations and is placed at
    ''' the node's global coordinates.
    ''' </summary>
    Private Function VertexBufferTriangles( _
    ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice) _
    As Microsoft.Xna.Framework.Graphics.VertexBuffer

        Dim triQ As Integer = 0
        Dim arrows As Integer

        Dim vertices() As Direct3D.VertexPositionNormalColor
        Dim ang As Double, rot As Microsoft.Xna.Framework.Matrix
        Dim rotAxis As Microsoft.Xna.Framework.Vector3
        Dim xhat As New Microsoft.Xna.Framework.Vector3(1, 0, 0)
        Dim i As Integer, j As Integer

        'user must specify a zoom factor before rendering
        If Display.ZoomFactor = 0 Then Return (Nothing)

        Dim vs As Microsoft.Xna.Framework.Graphics.VertexBuffer
        Dim vsCur As Integer = 0
        ' Per-node rotation angles about X, Y and Z, indexed by global node number, with columns 1
        ' to 3.
        Dim vNodeVis(Model.NNGESGlobal, 3) As Double
        Dim pl As NodePropertyCollection.APointLoad
        'Do this for all point loads previously input.
        pl = Model.GetFirstNodeProperty()
        ' Walks every stored node property up to the Invalid terminator and converts transform
        ' rotations from degrees to radians; for example, 90 becomes about 1.5708.
        Do While pl.Type <> PointLoadType.Invalid
            If pl.Type = PointLoadType.TransformRX Then
                vNodeVis(pl.Node, 1) = pl.Value * Math.PI / 180.0#
            ElseIf pl.Type = PointLoadType.TransformRY Then
                vNodeVis(pl.Node, 2) = pl.Value * Math.PI / 180.0#
            ElseIf pl.Type = PointLoadType.TransformRZ Then
                vNodeVis(pl.Node, 3) = pl.Value * Math.PI / 180.0#
            End If
            pl = Model.GetNextNodeProperty()
        Loop
        ' Lets the model adjust the angle array for cyclic transforms before the arrows are
        ' turned.
        Model.CyclicTransformAngles(vNodeVis)


        Dim vNodeVisVertices(Model.NNGESGlobal) As Microsoft.Xna.Framework.Vector3

        ' For each selected node, sets a direction of -1 on the prescribed axis and reserves 12
        ' vertices for that node.
        For Each nN As Integer In NamedSelection.ToNodeSelection(Model)
            If Axis = 1 Then
                vNodeVisVertices(nN).X = -1
            ElseIf Axis = 2 Then
                vNodeVisVertices(nN).Y = -1
            ElseIf Axis = 3 Then
                vNodeVisVertices(nN).Z = -1
            End If
            'point load
            triQ = triQ + 12
        Next
        ' The array is sized to 12 vertices per selected node before any arrow is generated.
        ReDim Preserve vertices(triQ - 1)
        For Each i In NamedSelection.ToNodeSelection(Model)
            ' The range vsCur - arrows to vsCur - 1 covers the vertices this call has just added,
            ' which assumes the call advances vsCur by the count it returns.
            arrows = Direct3D.MakeArrowHead(vertices, vsCur)
            For j = vsCur - arrows To vsCur - 1
                ' Scales the arrow inversely with zoom; a zoom factor of 4 halves it, since 2 / 4
                ' = 0.5.
                vertices(j).position.X = vertices(j).position.X / Display.ZoomFactor * 2.0
                vertices(j).position.Y = vertices(j).position.Y / Display.ZoomFactor * 2.0
                vertices(j).position.Z = vertices(j).position.Z / Display.ZoomFactor * 2.0
            Next
            'rotate the arrow to match x, y, and z rotations from analysis
            rot = Microsoft.Xna.Framework.Matrix.CreateRotationX(vNodeVis(i, 1))
            ' The rotations compose as X first, then Y, then Z.
            rot = Microsoft.Xna.Framework.Matrix.CreateRotationY(vNodeVis(i, 2)) * rot
            rot = Microsoft.Xna.Framework.Matrix.CreateRotationZ(vNodeVis(i, 3)) * rot
            vNodeVisVertices(i) = Microsoft.Xna.Framework.Vector3.Transform(vNodeVisVertices(i), rot)
            'Line up x vector with load vector
            rotAxis = Microsoft.Xna.Framework.Vector3.Cross(xhat, vNodeVisVertices(i))
            ' The cross product is zero when the direction is parallel to X, as for axis 1, whose
            ' direction is (-1, 0, 0). Y is then used as the turning axis, and the arc cosine of
            ' -1 gives pi, so the arrow flips to point along -X.
            If rotAxis.Length = 0 Then rotAxis.Y = 1
            rotAxis.Normalize()
            ang = CommonCode.ArcCos(Microsoft.Xna.Framework.Vector3.Dot(xhat, vNodeVisVertices(i)) / vNodeVisVertices(i).Length)
            rot = Microsoft.Xna.Framework.Matrix.CreateFromAxisAngle(rotAxis, ang)
            'rotate body and head of load into position
            For j = vsCur - arrows To vsCur - 1
                vertices(j).position = Microsoft.Xna.Framework.Vector3.Transform(vertices(j).position, rot)
                vertices(j).normal = Microsoft.Xna.Framework.Vector3.Transform(vertices(j).normal, rot)
            Next
            'translate body into position
            For j = vsCur - arrows To vsCur - 1
                ' Moves the arrow from the origin to the node's global position.
                vertices(j).position.X = vertices(j).position.X + Model.XGlobal(i)
                vertices(j).position.Y = vertices(j).position.Y + Model.YGlobal(i)
                vertices(j).position.Z = vertices(j).position.Z + Model.ZGlobal(i)
            Next
        Next i

        'assign vertex buffer
        If triQ > 0 Then
            ' A buffer is created only when at least one node was selected; otherwise Render
            ' receives Nothing.
            vs = New Microsoft.Xna.Framework.Graphics.VertexBuffer(xnaDevice, GetType(Direct3D.VertexPositionNormalColor), triQ, Microsoft.Xna.Framework.Graphics.BufferUsage.None)
            vs.SetData(vertices)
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
		' Returns True for the static, eigen, modal, dynamic response, buckling beam and Helmholtz
		' membrane types listed. ManagerTreeNode passes the result to the type check that flags
		' unsupported analyses.
		Return (analysisType = ModelDataBase.AnalysisTypeType.Eigen2D _
		 Or analysisType = ModelDataBase.AnalysisTypeType.EigenBeam2D _
		 Or analysisType = ModelDataBase.AnalysisTypeType.Eigen3D3 _
		 Or analysisType = ModelDataBase.AnalysisTypeType.Eigen3D6 _
		 Or analysisType = ModelDataBase.AnalysisTypeType.Static2D _
		 Or analysisType = ModelDataBase.AnalysisTypeType.Static3D _
		 Or analysisType = ModelDataBase.AnalysisTypeType.StaticAxi _
		 Or analysisType = ModelDataBase.AnalysisTypeType.DynResp2D _
		 Or analysisType = ModelDataBase.AnalysisTypeType.BucklingBeam2D _
		 Or analysisType = ModelDataBase.AnalysisTypeType.HelmholtzMembrane _
		 Or analysisType = ModelDataBase.AnalysisTypeType.Modal2D _
		 Or analysisType = ModelDataBase.AnalysisTypeType.ModalBeam2D _
		 Or analysisType = ModelDataBase.AnalysisTypeType.Modal3D3 _
		 Or analysisType = ModelDataBase.AnalysisTypeType.Modal3D6 _
		 Or analysisType = ModelDataBase.AnalysisTypeType.DynResp3D _
		 Or analysisType = ModelDataBase.AnalysisTypeType.DynRespAxi _
		 Or analysisType = ModelDataBase.AnalysisTypeType.MaxCode)
	End Function

	Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements ISelectionProperty.StoreExpandedState
		ManagerNodeExpanded = isExpanded
	End Sub
End Class
