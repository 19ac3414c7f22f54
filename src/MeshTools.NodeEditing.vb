' Shared helpers that edit a model's mesh in place through ModelData: copying, deleting, merging
' and inserting nodes, appending another model's mesh, and projecting single nodes onto spheres,
' cylinders or cones. New nodes and elements are always appended, so code here reads the newest
' item as NNGESGlobal or NEGESGlobal right after adding it. Removals run from the highest node
' number down. Named selections, node properties and load cases are carried over wherever nodes
' are copied or merged.
Partial Friend Class MeshTools

	''' <summary>
	''' Copy all selected nodes
	''' </summary>
	''' <param name="model">model to copy to</param>
	''' <param name="nodes">nodes to be copied</param>
	''' <returns>nodes that have been copied to</returns>
	Public Shared Function CopyMesh(model As ModelData, ByRef nodes As List(Of Integer)) As List(Of Integer)

		' Indexed by original node number (sized before any copy is appended); holds the number of
		' that node's copy, or 0 if the node was not copied.
		Dim NewNodToOld(model.NNGESGlobal) As Integer
		Dim Dummy() As Integer
		Dim valid As Boolean
		Dim newFaces As New List(Of AFace)

		'Erst mal alle Knoten kopieren
        nodes.Sort()
		' The list is sorted first (the caller's list is changed), so copies are appended in
		' ascending order of their originals. A node listed twice is copied twice, and only the
		' later copy is mapped and returned.
		For Each Node As Integer In nodes
			MeshTools.CopyNode(model, Node, True)
			' CopyNode has just appended the copy, so NNGESGlobal is its number.
			NewNodToOld(Node) = model.NNGESGlobal
			'Kopieren des NT zum Zielknoten:
			model.NamedSelections.IfHasNodeThenAddNode(Node, NewNodToOld(Node))
			model.NamedSelections.IfHasNodeThenAddNodeCurrent(Node, NewNodToOld(Node), True)
		Next
		'Jetzt die Elemente

		For ElNum As Integer = 1 To model.NEGESGlobal
			'So schaumer, of's olle Klopper dabei sen:
			valid = True
			' Slots 1 to EType are used, so elements are assumed to have at most 20 nodes.
			ReDim Dummy(20)
			For Num As Integer = 1 To model.Element(ElNum).EType
                ' An element is duplicated only if every one of its nodes was copied; one unmapped
                ' node rejects the whole element.
                If NewNodToOld(model.Element(ElNum)(Num)) = 0 Then
                    valid = False
                End If
                Dummy(Num) = NewNodToOld(model.Element(ElNum)(Num))
			Next
			'Ja, also kopieren:
			If valid Then
				' The duplicate is appended as element NEGESGlobal; its nodes are then moved to
				' the copies. The For bound was fixed on entry, so duplicates added here are not
				' visited again.
				model.AddDuplicateElement(ElNum)

				For Num As Integer = 1 To model.Element(ElNum).EType
					model.ElementNode(model.NEGESGlobal, Num) = Dummy(Num)
				Next
				For Each FaceId As Integer In model.Element(ElNum).FaceIDs
					newFaces.Clear()
					newFaces.Add(New AFace(model.NEGESGlobal, FaceId))
				Next
				'Now remove element Selection for new element
				model.NamedSelections.RemoveElementCurrent(ElNum)

				'Add Surfaces
				For Each FaceID As Integer In model.Element(ElNum).FaceIDs
					' Each face of the original that is in a named selection puts the same face of
					' the duplicate into that selection.
					model.NamedSelections.IfHasFaceThenAddFace(New AFace(ElNum, FaceID), New AFace(model.NEGESGlobal, FaceID))
					model.NamedSelections.IfHasFaceThenAddFaceCurrent(New AFace(ElNum, FaceID), New AFace(model.NEGESGlobal, FaceID), True)
				Next
			End If
		Next ElNum

		Dim NoKlist As New List(Of Integer)

		' Walks the original node numbers in ascending order, so the returned copy numbers are
		' ascending as well.
		For i As Integer = 1 To UBound(NewNodToOld)
			If NewNodToOld(i) <> 0 Then
				NoKlist.Add(NewNodToOld(i))
			End If
		Next
		Return NoKlist
	End Function
	''' <summary>
	''' Deletes from the largest number down, so a renumbering of higher nodes by DeleteNode cannot
	''' touch a number still waiting in the list.
	''' </summary>
	Public Shared Sub DeleteNodes(model As ModelData, nodes As List(Of Integer))

        nodes.Sort()

		For i As Integer = nodes.Count - 1 To 0 Step -1
			model.DeleteNode(nodes(i))
		Next
	End Sub

  
    ''' <summary>
    ''' Appends one node at the position of nod. With CopyProperties set, it also gets every node
    ''' property and every load-case value that nod has.
    ''' </summary>
    Public Shared Sub CopyNode(ByRef Model As ModelData, ByRef nod As Integer, CopyProperties As Boolean)

        ' Must run first: the new node becomes NNGESGlobal, which every later line writes to.
        Model.AddNode(0, 0, 0)

        Model.XGlobal(Model.NNGESGlobal) = Model.XGlobal(nod)
		Model.YGlobal(Model.NNGESGlobal) = Model.YGlobal(nod)
		Model.ZGlobal(Model.NNGESGlobal) = Model.ZGlobal(nod)

		If CopyProperties Then
			'Kopieren der Ressifffedern etc
			Dim PointLoad As NodePropertyCollection.APointLoad = Model.GetFirstNodeProperty
			' GetFirstNodeProperty and GetNextNodeProperty step through all property entries until
			' one of type Invalid comes back; only the entries of nod are copied.
			While PointLoad.Type <> PointLoadType.Invalid
				If PointLoad.Node = nod Then
					Model.NodePropertyValue(Model.NNGESGlobal, PointLoad.Type) = PointLoad.Value
				End If
				PointLoad = Model.GetNextNodeProperty()
			End While

			' Each load case is scanned the same way, with its own iterator.
			For Each Lc As String In Model.LoadCases.Names
				PointLoad = Model.LoadCases.GetFirstNodeProperty(Lc)
				While PointLoad.Type <> PointLoadType.Invalid
					If PointLoad.Node = nod Then
						Model.LoadCases(Lc, Model.NNGESGlobal, PointLoad.Type) = PointLoad.Value
					End If
					PointLoad = Model.LoadCases.GetNextNodeProperty()
				End While
			Next
		End If
    End Sub
		''' <summary>
		''' Uses a uniform grid so each node is compared only with nodes in its own cell and the 26
		''' cells around it. Every node within TOL of a survivor is redirected to that survivor and
		''' then deleted.
		''' </summary>
		Public Shared Sub MergeNearbyNodes(Model As ModelData, ByRef TOL As Double, _
				ByVal nodes As IEnumerable(Of Integer), mergeIntoSelection As Boolean)
			'Knoten, die näher zusammenliegen als TOL, werden auf einen Knoten
			'zusammengelegt.

			Dim NewNodeToNode(Model.NNGESGlobal) As Integer

			Dim xmin, xmax, ymin, ymax, zmin, zmax As Double
        Model.BoundingBox(xmin, ymin, zmin, xmax, ymax, zmax, True)

			' A zero extent counts as 1, so a flat mesh still gets a grid in its plane; the counts
			' are held to the cap of 100 below before they are made Integer.
			Dim Vol As Double = If(xmax > xmin, xmax - xmin, 1.0) * If(ymax > ymin, ymax - ymin, 1.0) * If(zmax > zmin, zmax - zmin, 1.0)
			' Aims at about 20 cells per node per unit of extent, capped at 100. Example: 1000
			' nodes in a 10×10×10 box give min(100, 20·1000·10/1000) = 100.
			Dim NumsX As Integer = CInt(Math.Min(100.0, 20.0 * Model.NNGESGlobal * (xmax - xmin) / Vol))
			Dim NumsY As Integer = CInt(Math.Min(100.0, 20.0 * Model.NNGESGlobal * (ymax - ymin) / Vol))
			Dim NumsZ As Integer = CInt(Math.Min(100.0, 20.0 * Model.NNGESGlobal * (zmax - zmin) / Vol))
			' A cell may be no narrower than TOL. Example: an extent of 10 with TOL 0.5 cuts 100
			' cells to 20. A zero extent gives 0 here, which becomes 1 below.
			If (NumsX > (xmax - xmin) / TOL) Then
				NumsX = CInt(Fix((xmax - xmin) / TOL))
			End If
			If (NumsY > (ymax - ymin) / TOL) Then
				NumsY = CInt(Fix((ymax - ymin) / TOL))
			End If
			If (NumsZ > (zmax - zmin) / TOL) Then
				NumsZ = CInt(Fix((zmax - zmin) / TOL))
			End If
			If (NumsX > 100) Then NumsX = 100
			If (NumsY > 100) Then NumsY = 100
			If (NumsZ > 100) Then NumsZ = 100

			NumsX = Math.Max(NumsX, 1)
			NumsY = Math.Max(NumsY, 1)
			NumsZ = Math.Max(NumsZ, 1)

			' An index is round((Nums−1)·(x−min)/extent), so cells are extent/(Nums−1) wide. That
			' width exceeds TOL, so two nodes closer than TOL are never more than one cell apart.
			Dim ToNodes(NumsX - 1, NumsY - 1, NumsZ - 1) As ArrayList
			Dim FromNodes(NumsX - 1, NumsY - 1, NumsZ - 1) As ArrayList

			Dim Num As Integer
			Dim i, j, k As Integer

			'Set up array of arrays for from and to nodes
			For i = 0 To NumsX - 1
				For j = 0 To NumsY - 1
					For k = 0 To NumsZ - 1
						ToNodes(i, j, k) = New ArrayList()
						FromNodes(i, j, k) = New ArrayList()
					Next
				Next
			Next

            For Each node As Integer In nodes
                If NumsX = 1 Then
                    i = 0
                Else
                    ' With a single cell, the extent may be zero, so the index is set to 0 and no
                    ' division takes place.
                    i = CInt(Math.Round(CDbl(NumsX - 1) * (Model.XGlobal(node) - xmin) / (xmax - xmin)))
                End If

                If NumsY = 1 Then
                    j = 0
                Else
                    j = CInt(Math.Round(CDbl(NumsY - 1) * (Model.YGlobal(node) - ymin) / (ymax - ymin)))
                End If

                If NumsZ = 1 Then
                    k = 0
                Else
                    k = CInt(Math.Round(CDbl(NumsZ - 1) * (Model.ZGlobal(node) - zmin) / (zmax - zmin)))
                End If

                ToNodes(i, j, k).Add(node)
            Next

			' In this mode the given nodes are the only survivors, and only unselected nodes can
			' be merged into them. Otherwise the given nodes merge among themselves.
			If mergeIntoSelection Then

				Dim IsSelected(Model.NNGESGlobal) As Boolean

				For Each node As Integer In nodes
					IsSelected(node) = True
				Next

				For Num = 1 To Model.NNGESGlobal
					If Not IsSelected(Num) Then
						If NumsX = 1 Then
							i = 0
						Else
							i = CInt(Math.Round(CDbl(NumsX - 1) * (Model.XGlobal(Num) - xmin) / (xmax - xmin)))
						End If
						If NumsY = 1 Then
							j = 0
						Else
							j = CInt(Math.Round(CDbl(NumsY - 1) * (Model.YGlobal(Num) - ymin) / (ymax - ymin)))
						End If
						If NumsZ = 1 Then
							k = 0
						Else
							k = CInt(Math.Round(CDbl(NumsZ - 1) * (Model.ZGlobal(Num) - zmin) / (zmax - zmin)))
						End If
						FromNodes(i, j, k).Add(Num)
					End If
				Next Num
			Else
				' Both names then refer to the same grid.
				FromNodes = ToNodes
			End If

			For i = 0 To NumsX - 1
				For j = 0 To NumsY - 1
					For k = 0 To NumsZ - 1
						For Each Num1 As Integer In ToNodes(i, j, k)
							' A node that has already been merged into another is skipped as a
							' survivor. The survivor is whichever node the cell walk reaches
							' first.
							If NewNodeToNode(Num1) = 0 Then
								'Suche alle Nachbarknoten zu Num-1
								For kk = k - 1 To k + 1
									If kk >= 0 And kk < NumsZ Then
										For jj = j - 1 To j + 1
											If jj >= 0 And jj < NumsY Then
												For ii = i - 1 To i + 1
													If ii >= 0 And ii < NumsX Then
														For Each Num2 As Integer In FromNodes(ii, jj, kk)
															' NewNodeToNode(Num2) = 0 keeps a node from being
															' given to two survivors.
															If (NewNodeToNode(Num2) = 0 And Num2 <> Num1) Then
																Dim Dist As Double = (Model.XGlobal(Num2) - Model.XGlobal(Num1)) ^ 2 + _
																(Model.YGlobal(Num2) - Model.YGlobal(Num1)) ^ 2 + _
																(Model.ZGlobal(Num2) - Model.ZGlobal(Num1)) ^ 2
																' Squared distances are compared, so no square root
																' is needed.
																If Dist < TOL ^ 2 Then
																	NewNodeToNode(Num2) = Num1
																End If
															End If
														Next 'Num2
													End If
												Next 'ii
											End If
										Next 'jj
									End If
								Next 'kk

							End If
						Next 'Num1
					Next 'k
				Next 'j
			Next 'i

			If Not mergeIntoSelection Then
				' Survivors move to the mean of themselves and everything merged into them.
				' Example: a survivor at x = 0 that absorbed a node at x = 0.2 moves to x = 0.1.
				' In selection mode survivors stay where they are.
				Dim xnew(Model.NNGESGlobal), ynew(Model.NNGESGlobal), znew(Model.NNGESGlobal) As Double
				Dim NumFaces(Model.NNGESGlobal) As Integer
				For Num = 1 To Model.NNGESGlobal
					Dim SaveNum As Integer = NewNodeToNode(Num)
					If (SaveNum > 0) Then
						xnew(SaveNum) += Model.XGlobal(Num)
						ynew(SaveNum) += Model.YGlobal(Num)
						znew(SaveNum) += Model.ZGlobal(Num)
						NumFaces(SaveNum) = NumFaces(SaveNum) + 1
					End If
				Next Num
				For Num = 1 To Model.NNGESGlobal
					If (NumFaces(Num) > 0) Then
						Model.XGlobal(Num) = (xnew(Num) + Model.XGlobal(Num)) / (NumFaces(Num) + 1)
						Model.YGlobal(Num) = (ynew(Num) + Model.YGlobal(Num)) / (NumFaces(Num) + 1)
						Model.ZGlobal(Num) = (znew(Num) + Model.ZGlobal(Num)) / (NumFaces(Num) + 1)
					End If
				Next
			End If

			For Num = 1 To Model.NEGESGlobal
				' Element nodes that pointed to a merged node now point to its survivor; this must
				' happen before the merged nodes are deleted.
				For J = 1 To Model.Element(Num).EType
					If NewNodeToNode(Model.Element(Num)(J)) > 0 Then
						Model.ElementNode(Num, J) = NewNodeToNode(Model.Element(Num)(J))
					End If
				Next
			Next

			'Create list of nodes moved
			For Num = 1 To Model.NNGESGlobal
				If NewNodeToNode(Num) > 0 Then
					Model.NamedSelections.IfHasNodeThenAddNode(Num, NewNodeToNode(Num))
					Model.NamedSelections.IfHasNodeThenAddNodeCurrent(Num, NewNodeToNode(Num), False)
				End If
			Next

			If mergeIntoSelection Then
				For Num = 1 To Model.NNGESGlobal
					If NewNodeToNode(Num) > 0 Then
						' For each merged node, the properties of its survivor are cleared and the
						' merged node is dropped from the coupled DOFs.
						Model.DeleteNodeProperties(NewNodeToNode(Num))
                        Model.CoupledDOFs.RemoveNode(Num)
					End If
				Next
			End If

			'Erase Node vom Ende her

			'Models can be very large and DeleteNodes causes to recreate the selection lists every time.
			'This leads to a quadratic increase in computing time as the model size increases
			For NUM = Model.NNGESGlobal To 1 Step -1
				' Deleting from the top down keeps the lower numbers, which the mapping still
				' uses, in place.
				If (NewNodeToNode(NUM) > 0) Then Model.DeleteNode(NUM)
			Next
		End Sub
    ''' <summary>
    ''' Appends all nodes and elements of incomingModel after those of existingModel. Nodes bring
    ''' only their coordinates.
    ''' </summary>
    Public Shared Sub MergeMesh(existingModel As ModelData, incomingModel As ModelData, Optional componentIdMap As Dictionary(Of Integer, Integer) = Nothing)
        Dim i As Integer
        Dim j As Integer
        Dim elStart As Integer
        Dim nodStart As Integer

        With incomingModel

            'Nodes kopieren
            nodStart = existingModel.NNGESGlobal
            ' nodStart is the offset between incoming and appended node numbers.
            For i = 1 To .NNGESGlobal
                existingModel.AddNode(.XGlobal(i), .YGlobal(i), .ZGlobal(i))
            Next i

            'Elemente kopieren
            elStart = existingModel.NEGESGlobal
            For i = 1 To .NEGESGlobal
				existingModel.AddElement()
				' The copied element still uses the node numbers of incomingModel; they are moved
				' in the loop below.
				existingModel.OverwriteElement(existingModel.NEGESGlobal, .Element(i))
            Next i


            'Fixen
            For i = elStart + 1 To existingModel.NEGESGlobal
                For j = 1 To existingModel.Element(i).EType
                    ' Example: with 100 existing nodes, incoming node 3 becomes node 103.
                    existingModel.ElementNode(i, j) = existingModel.Element(i)(j) + nodStart
                Next j
            Next i

			If Not componentIdMap Is Nothing Then
				For i = elStart + 1 To existingModel.NEGESGlobal
					' The Dictionary indexer throws if a copied element has a ComponentId that is
					' not a key, so the map must cover every id in incomingModel.
					existingModel.Element(i).ComponentId = componentIdMap(existingModel.Element(i).ComponentId)
				Next
			End If

        End With
    End Sub

    ''' <summary>
    ''' Erase the given nodes that are not used by elements
    ''' </summary>
    ''' <param name="model">model to perform the action</param>
    ''' <param name="nodes">nodes to check</param>
    Public Shared Sub EraseUnusedNodes(model As ModelData, nodes As List(Of Integer))

        nodes.Sort()

        ' Same descending order as DeleteNodes; nodes still used by an element are kept.
        For i As Integer = nodes.Count - 1 To 0 Step -1
            If Not model.NodeInUse(nodes(i)) Then
                model.DeleteNode(nodes(i))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets only the Z of one node, from its distance to the center. A zero Radus, or an Aktion
    ''' other than 1, 5, 6 or 7, leaves the node unchanged.
    ''' </summary>
    Public Shared Sub Hollow_F(ByVal model As ModelData, ByRef NodeID As Integer, ByRef Radus As Double, ByRef Aktion As Integer, centerX As Double, centerY As Double, centerZ As Double)
        If Radus = 0 Then Exit Sub
        Dim Z1 As Double
        Select Case Aktion
            Case 1
                ' Case 1 is the upper half of a sphere: for R = 5 and a squared XY distance of 9,
                ' Z becomes centerZ + 4. Nodes outside the radius are left.
                Dim z As Double = (model.XGlobal(NodeID) - centerX) ^ 2 + (model.YGlobal(NodeID) - centerY) ^ 2
                If z <= Radus ^ 2 Then
                    model.ZGlobal(NodeID) = centerZ + Math.Sqrt(Radus ^ 2 - z)
                End If
            Case 5
                ' Case 5 is a cylinder whose height depends on X only; case 6 uses Y the same way.
                Z1 = (model.XGlobal(NodeID) - centerX) ^ 2
                If Z1 <= Radus ^ 2 Then
                    model.ZGlobal(NodeID) = centerZ + Math.Sqrt(Math.Abs(Radus ^ 2 - Z1))
                End If
            Case 6
                Z1 = (model.YGlobal(NodeID) - centerY) ^ 2
                If Z1 <= Radus ^ 2 Then
                    model.ZGlobal(NodeID) = centerZ + Math.Sqrt(Math.Abs(Radus ^ 2 - Z1))
                End If
            Case 7
                Z1 = (model.XGlobal(NodeID) - centerX) ^ 2 + (model.YGlobal(NodeID) - centerY) ^ 2
                ' Case 7 is a cone in which Radus is the half-angle in degrees. Example: at 45°
                ' and a distance of 2, Z becomes centerZ + 2.
                model.ZGlobal(NodeID) = centerZ + Math.Sqrt(Z1) / Math.Tan(Radus * Math.PI / 180)
        End Select
    End Sub

    ''' <summary>
    ''' Creates a node in the geometric center of the selected nodes (does not create an element)
    ''' </summary>
	Public Shared Sub InsertNodeBetween(ByVal model As ModelData, ByVal nodes As IEnumerable(Of Integer))
		Dim X0 As Double = 0
		Dim Y0 As Double = 0
		Dim Z0 As Double = 0
		Dim count As Integer = 0
		For Each Num As Integer In nodes
			X0 += model.XGlobal(Num)
			Y0 += model.YGlobal(Num)
			Z0 += model.ZGlobal(Num)
			count += 1
		Next
		' With no nodes given, nothing is added and the division by zero is avoided.
		If count > 0 Then
			X0 /= count
			Y0 /= count
			Z0 /= count
			model.AddNode(X0, Y0, Z0)
		End If
	End Sub

	''' <summary>
	''' Projects one node radially onto a cylinder of radius Radus. Axis 1, 2 or 3 selects X, Y or Z
	''' as the cylinder axis; only the two other coordinates change.
	''' </summary>
	Public Shared Sub CylindricalFit_F(ByVal model As ModelData, ByRef NodeID As Integer, ByRef Radus As Double, ByRef Axis As Integer, OriginX As Double, OriginY As Double, OriginZ As Double)

        'map the node to a cylinder with radius Radus around the chosen axis through originX originY originZ
        Dim z As Double

        If Radus = 0 Then Exit Sub

        If Axis = 1 Then
            z = Math.Sqrt((model.YGlobal(NodeID) - OriginY) ^ 2 + (model.ZGlobal(NodeID) - OriginZ) ^ 2)
            If z > 0 Then
                ' The offset from the axis is scaled to length Radus. Example: for Axis 3, origin
                ' 0 and node (3, 4), the distance is 5, so R = 10 gives (6, 8). A node on the axis
                ' (distance 0) is left unchanged.
                model.YGlobal(NodeID) = (model.YGlobal(NodeID) - OriginY) * Radus / z + OriginY
                model.ZGlobal(NodeID) = (model.ZGlobal(NodeID) - OriginZ) * Radus / z + OriginZ
            End If
        End If

        If Axis = 2 Then
            z = Math.Sqrt((model.XGlobal(NodeID) - OriginX) ^ 2 + (model.ZGlobal(NodeID) - OriginZ) ^ 2)
            If z > 0 Then
                model.XGlobal(NodeID) = (model.XGlobal(NodeID) - OriginX) * Radus / z + OriginX
                model.ZGlobal(NodeID) = (model.ZGlobal(NodeID) - OriginZ) * Radus / z + OriginZ
            End If
        End If

        If Axis = 3 Then
            z = Math.Sqrt((model.XGlobal(NodeID) - OriginX) ^ 2 + (model.YGlobal(NodeID) - OriginY) ^ 2)
            If z > 0 Then
                model.XGlobal(NodeID) = (model.XGlobal(NodeID) - OriginX) * Radus / z + OriginX
                model.YGlobal(NodeID) = (model.YGlobal(NodeID) - OriginY) * Radus / z + OriginY
            End If
        End If

    End Sub

    Public Shared Sub SphereFitRadial(ByVal model As ModelData, ByRef nodeID As Integer, ByRef radius As Double, originX As Double, originY As Double, originZ As Double)

        Dim distance As Double
        Dim theta As Double
        Dim phi As Double

        If radius = 0 Then Exit Sub

        distance = Math.Sqrt((model.XGlobal(nodeID) - originX) ^ 2 + (model.YGlobal(nodeID) - originY) ^ 2 + (model.ZGlobal(nodeID) - originZ) ^ 2)
        If CommonCode.NonZero(distance) Then

            ' Theta is measured from the +Z axis and phi in the XY plane. Together they give the
            ' direction of the node from the origin.
            theta = Math.Acos((model.ZGlobal(nodeID) - originZ) / distance)

            'Atan2, as do most languages that implement atan2, takes the y coordinate as the first argument and the x as the second, 
            'and correctly handles all four quadrants and horizontal vertical arguments!
            'See comments also at http://de.wikipedia.org/wiki/Kugelkoordinatentransformation
            phi = Math.Atan2(model.YGlobal(nodeID) - originY, model.XGlobal(nodeID) - originX)   'y, x

            ' Places the node at distance radius along that direction. Example: node (0, 0, 2)
            ' with radius 5 goes to (0, 0, 5). A node that CommonCode.NonZero rejects as being at
            ' the origin is not moved.
            model.XGlobal(nodeID) = originX + radius * Math.Sin(theta) * Math.Cos(phi)
            model.YGlobal(nodeID) = originY + radius * Math.Sin(theta) * Math.Sin(phi)
            model.ZGlobal(nodeID) = originZ + radius * Math.Cos(theta)
        End If

    End Sub
End Class
