' Grades, for the current AnalysisType, how element properties, coupled degrees of freedom and
' node properties are treated, returning a VALID value that falls back to IGNORED when no rule
' matches. It also wraps the NamedSelections store so callers get new lists of selected nodes,
' faces and elements, and it lets the user rename or clear a selection. A new component can be
' built from the element selection; it gets a material only when every selected element shares
' one. Degrees of freedom per node come from a fixed table, except Static3D, whose count is cached
' in _DOFsPerNode. Face normals are built from node coordinates through CrossProductNodes and
' CrossProduct.
Partial Class ModelData
    Inherits ModelDataBase

#Region "EndTaskPane"

    ''' <summary>
    ''' Works as a nested lookup: analysis type first, then element shape, then one property test
    ''' per branch. A branch returns only when its property matches, so every unmatched case falls
    ''' through to IGNORED at the end. Example: Static2D with LINE2 and Truss gives USEFUL, but
    ''' Eigen3D6 with LINE2 and Truss gives NOTALLOWED.
    ''' </summary>
    Public Function ValidityElemProps(ByVal ElemShape As ShapeType, ByVal Prop As ElemPropID) As VALID
        ' Tested before the analysis type is read, so OrientationDefault is USEFUL for every
        ' analysis type and shape, including ones with no Case below.
        If Prop = ElemPropID.OrientationDefault Then Return VALID.USEFUL
        Select Case AnalysisType
            Case AnalysisTypeType.Static2D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        ' Static2D line elements take OtherOrientation, while the 3D analyses
                        ' below take an orientation vector instead.
                        If Prop = ElemPropID.Truss Or Prop = ElemPropID.OtherOrientation Then Return VALID.USEFUL
                End Select
            Case AnalysisTypeType.Static3D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Prop = ElemPropID.Truss Or Prop = ElemPropID.OrientationVectorV Then Return VALID.USEFUL
                    ' Surface shapes in Static3D take a U vector. The LINE3 case below has an
                    ' empty body, so any property on a LINE3 returns IGNORED.
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8
                        If Prop = ElemPropID.OrientationVectorU Then Return VALID.USEFUL
                    Case ShapeType.QUAD9
                        If Prop = ElemPropID.OrientationVectorU Then Return VALID.USEFUL
                    Case ShapeType.LINE3
                End Select
            Case AnalysisTypeType.Eigen3D6
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Prop = ElemPropID.OrientationVectorV Then Return VALID.USEFUL
                        ' The V vector test comes first, but the two tests cannot both match, so
                        ' their order does not change the result.
                        If Prop = ElemPropID.Truss Then Return VALID.NOTALLOWED
                    Case ShapeType.QUAD8
                        If Prop = ElemPropID.OrientationVectorU Then Return VALID.USEFUL
                    Case ShapeType.LINE3, ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4
                End Select
            Case AnalysisTypeType.Modal3D6
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Prop = ElemPropID.OrientationVectorV Then Return VALID.USEFUL
                        If Prop = ElemPropID.Truss Then Return VALID.NOTALLOWED
                End Select

            ' Both thermal analyses share one rule, so a change here affects steady and transient
            ' runs alike.
            Case AnalysisTypeType.ThermalSteady3D, AnalysisTypeType.ThermalTransient3D
                Select Case ElemShape
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8
                        If Prop = ElemPropID.OrientationVectorU Then Return VALID.USEFUL
                End Select
            ' For LINE2 the Truss flag splits the analyses. Modal2D, Modal3D3, Eigen2D, Eigen3D3,
            ' DynResp2D, DynResp3D and MaxCode make it REQD, while ModalBeam2D, EigenBeam2D,
            ' BucklingBeam2D, Eigen3D6 and Modal3D6 make it NOTALLOWED.
            Case AnalysisTypeType.Modal2D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Prop = ElemPropID.Truss Then Return VALID.REQD
                End Select
            Case AnalysisTypeType.ModalBeam2D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Prop = ElemPropID.Truss Then Return VALID.NOTALLOWED
                End Select

            Case AnalysisTypeType.Modal3D3
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Prop = ElemPropID.Truss Then Return VALID.REQD
                End Select

            Case AnalysisTypeType.Eigen2D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Prop = ElemPropID.Truss Then Return VALID.REQD
                End Select

            Case AnalysisTypeType.EigenBeam2D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Prop = ElemPropID.Truss Then Return VALID.NOTALLOWED
                End Select

            Case AnalysisTypeType.Eigen3D3
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Prop = ElemPropID.Truss Then Return VALID.REQD
                End Select

            Case AnalysisTypeType.DynResp2D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Prop = ElemPropID.Truss Then Return VALID.REQD
                End Select

            Case AnalysisTypeType.DynResp3D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Prop = ElemPropID.Truss Then Return VALID.REQD
                End Select

            Case AnalysisTypeType.BucklingBeam2D
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Prop = ElemPropID.Truss Then Return VALID.NOTALLOWED
                End Select

            Case AnalysisTypeType.MaxCode
                Select Case ElemShape
                    Case ShapeType.LINE2
                        If Prop = ElemPropID.Truss Then Return VALID.REQD
                End Select

            ' DCCurrent3D repeats the surface-shape rule used by the thermal analyses.
            Case AnalysisTypeType.DCCurrent3D
                Select Case ElemShape
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8
                        If Prop = ElemPropID.OrientationVectorU Then Return VALID.USEFUL
                End Select

        End Select
        ' Reached by any analysis type, shape or property that no branch above returned for.
        Return VALID.IGNORED
    End Function
    ''' <summary>
    ''' Marks a degree-of-freedom type USEFUL when the analysis carries it. Every other pairing
    ''' returns IGNORED, including analysis types with no Case, such as ThermalTransient3D. Example:
    ''' DisplZ under Static2D gives IGNORED.
    ''' </summary>
    Public Function ValidityCoupledDOF(ByVal DOFType As PointLoadType) As VALID
        Select Case AnalysisType
            Case AnalysisTypeType.Static2D
                If DOFType = PointLoadType.DisplX Or DOFType = PointLoadType.DisplY Or DOFType = PointLoadType.RotZ _
                Then Return VALID.USEFUL
            ' Static3D accepts all three translations and all three rotations.
            Case AnalysisTypeType.Static3D
                If DOFType = PointLoadType.DisplX Or DOFType = PointLoadType.DisplY Or DOFType = PointLoadType.DisplZ _
                    Or DOFType = PointLoadType.RotX Or DOFType = PointLoadType.RotY Or DOFType = PointLoadType.RotZ Then Return VALID.USEFUL
            Case AnalysisTypeType.ThermalSteady3D
                If DOFType = PointLoadType.Temperature Then Return VALID.USEFUL
            Case AnalysisTypeType.DCCurrent3D
                If DOFType = PointLoadType.Voltage Then Return VALID.USEFUL
            ' Both electrostatic variants couple on voltage, the same as DCCurrent3D.
            Case AnalysisTypeType.ElectroStatic2D, AnalysisTypeType.ElectroStatic3D
                If DOFType = PointLoadType.Voltage Then Return VALID.USEFUL
            Case AnalysisTypeType.MagnetoStatic2D
                If DOFType = PointLoadType.MagneticPotential Then Return VALID.USEFUL
        End Select
        Return VALID.IGNORED
    End Function

    ''' <summary>
    ''' Unlike the two methods above, an analysis type with no Case here reaches Case Else and
    ''' throws instead of returning IGNORED. Any new AnalysisTypeType value therefore needs its own
    ''' Case in this method, even an empty one.
    ''' </summary>
    Public Function ValidityNodeProp(ByVal PropType As PointLoadType) As VALID
        Select Case AnalysisType
            Case AnalysisTypeType.Static2D
                ' The translations are not listed, so DisplX under Static2D is IGNORED here even
                ' though ValidityCoupledDOF marks it USEFUL.
                If PropType = PointLoadType.RotZ Or PropType = PointLoadType.Temperature Or _
                PropType = PointLoadType.TransformRZ Or PropType = PointLoadType.PointMass Then Return VALID.USEFUL
            Case AnalysisTypeType.StaticAxi
                If PropType = PointLoadType.Temperature Or PropType = PointLoadType.TransformRZ Or _
                PropType = PointLoadType.PointMass Then Return VALID.USEFUL
            Case AnalysisTypeType.Static3D
                If PropType = PointLoadType.RotX Or PropType = PointLoadType.RotY Or PropType = PointLoadType.RotZ Or _
                    PropType = PointLoadType.Temperature Or PropType = PointLoadType.TransformRX Or _
                     PropType = PointLoadType.TransformRY Or PropType = PointLoadType.TransformRZ Or _
                PropType = PointLoadType.PointMass Then Return VALID.USEFUL

            Case AnalysisTypeType.EigenBeam2D
                If PropType = PointLoadType.RotZ Or PropType = PointLoadType.PointMass Or PropType = PointLoadType.RotationalInertiaZ Then Return VALID.USEFUL
            Case AnalysisTypeType.Eigen2D
                If PropType = PointLoadType.PointMass Then Return VALID.USEFUL
            ' The empty body is still needed: it keeps HelmholtzMembrane out of Case Else, so
            ' every property returns IGNORED instead of throwing.
            Case AnalysisTypeType.HelmholtzMembrane
            Case AnalysisTypeType.Eigen3D3
                If PropType = PointLoadType.TransformRX Or PropType = PointLoadType.TransformRY Or _
                PropType = PointLoadType.TransformRZ Or PropType = PointLoadType.Temperature Or _
                PropType = PointLoadType.PointMass Then Return VALID.USEFUL
            Case AnalysisTypeType.Eigen3D6
                If PropType = PointLoadType.RotX Or PropType = PointLoadType.RotY Or PropType = PointLoadType.RotZ Or _
                PropType = PointLoadType.PointMass Or PropType = PointLoadType.RotationalInertiaX Or _
                PropType = PointLoadType.RotationalInertiaY Or PropType = PointLoadType.RotationalInertiaZ Then Return VALID.USEFUL
            Case AnalysisTypeType.ModalBeam2D
                If PropType = PointLoadType.RotZ Or PropType = PointLoadType.PointMass Or PropType = PointLoadType.RotationalInertiaZ Then Return VALID.USEFUL
            Case AnalysisTypeType.Modal2D
                If PropType = PointLoadType.PointMass Then Return VALID.USEFUL
            Case AnalysisTypeType.Modal3D3
                If PropType = PointLoadType.PointMass Then Return VALID.USEFUL
            Case AnalysisTypeType.Modal3D6
                If PropType = PointLoadType.RotX Or PropType = PointLoadType.RotY Or PropType = PointLoadType.RotZ Or _
                PropType = PointLoadType.PointMass Or PropType = PointLoadType.RotationalInertiaX Or _
                PropType = PointLoadType.RotationalInertiaY Or PropType = PointLoadType.RotationalInertiaZ Then Return VALID.USEFUL
            Case AnalysisTypeType.DynResp2D, AnalysisTypeType.DynRespAxi
                If PropType = PointLoadType.PointMass Then Return VALID.USEFUL
            Case AnalysisTypeType.DynResp3D
                If PropType = PointLoadType.PointMass Then Return VALID.USEFUL

            Case AnalysisTypeType.ThermalSteady3D
                If PropType = PointLoadType.Temperature Then Return VALID.USEFUL
            Case AnalysisTypeType.ThermalTransient3D
                If PropType = PointLoadType.Temperature Then Return VALID.USEFUL
            Case AnalysisTypeType.PotentialFlow2D, AnalysisTypeType.PotentialFlow3D
                If PropType = PointLoadType.VelocityPotential Then Return VALID.USEFUL
            Case AnalysisTypeType.NonNewtonianVelocity
                If PropType = PointLoadType.VelZ Then Return VALID.USEFUL
            Case AnalysisTypeType.NavierStokes2D, AnalysisTypeType.NavierStokesAxi
                ' Start velocities count as node properties alongside the velocity and pressure
                ' values for both Navier-Stokes variants.
                If PropType = PointLoadType.VelX Or PropType = PointLoadType.VelY Or PropType = PointLoadType.Pressure _
                Or PropType = PointLoadType.StartVelX Or PropType = PointLoadType.StartVelY Then Return VALID.USEFUL
            ' DCCurrent3D, the electrostatic types and MagnetoStatic2D have empty bodies, so they
            ' yield IGNORED for every property rather than an exception.
            Case AnalysisTypeType.DCCurrent3D
            Case AnalysisTypeType.ElectroStatic2D, AnalysisTypeType.ElectroStatic3D
            Case AnalysisTypeType.MagnetoStatic2D
            Case AnalysisTypeType.HelmholtzAcoustic2D, AnalysisTypeType.HelmholtzAcoustic3D
                If PropType = PointLoadType.Pressure Then Return VALID.USEFUL
            Case AnalysisTypeType.BucklingBeam2D
                If PropType = PointLoadType.RotZ Or PropType = PointLoadType.PointMass Then Return VALID.USEFUL

            Case AnalysisTypeType.MaxCode
                If PropType = PointLoadType.Temperature Or _
                    PropType = PointLoadType.TransformRX Or PropType = PointLoadType.TransformRY Or _
                    PropType = PointLoadType.TransformRZ Or PropType = PointLoadType.PointMass Then Return VALID.USEFUL
            ' Any analysis type without its own Case above lands here.
            Case Else
                Throw New Exception("E235234")
        End Select
        Return VALID.IGNORED
    End Function
#End Region


    ''' <summary>
    ''' Copies the NamedSelections result into a new list, so the caller can add or remove entries
    ''' without touching the source sequence. Both flags are passed through unchanged.
    ''' </summary>
    Public Function SelectedNodes(ByVal emptySelectionIsFull As Boolean, ByVal convertToNodes As Boolean) As List(Of Integer)
        Dim temp As New List(Of Integer)
        temp.AddRange(NamedSelections.NodesInCurrentSelection(Me, emptySelectionIsFull, convertToNodes))
        Return temp
    End Function

    ''' <summary>
    ''' Returns a new list that holds the faces of the current selection.
    ''' </summary>
    Public Function SelectedFaces() As List(Of AFace)
        Dim temp As New List(Of AFace)
        temp.AddRange(NamedSelections.FacesInCurrentSelection())
        Return temp
    End Function

    Public Function SelectedElements(ByVal emptySelectionIsFull As Boolean, ByVal convertToElements As Boolean) As List(Of Integer)
        Dim temp As New List(Of Integer)
        ' The fourth argument is passed as Nothing, and both flags are passed through as given.
        temp.AddRange(NamedSelections.ElementsInCurrentSelection(Me, emptySelectionIsFull, convertToElements, Nothing))
        Return temp
    End Function

    Public Sub RenameNamedSelectionUI(ByVal namedSelection As INamedSelection)
        ' InputBox returns an empty string when the dialog is cancelled, and the current name is
        ' offered as the default.
        Dim newName As String = InputBox("New Name", "Rename", namedSelection.Name)
        ' An empty result (cancel) or an unchanged name skips the rename. VB's And evaluates both
        ' comparisons, which is harmless for strings.
        If newName <> "" And newName <> namedSelection.Name Then
            NamedSelections.Rename(namedSelection, newName)

        End If

    End Sub

    Public Sub ClearSelection()
        NamedSelections.ClearCurrent()
    End Sub

    ''' <summary>
    ''' Node IDs run from 1 to NNGESGlobal inclusive, so a count of zero gives an empty list.
    ''' </summary>
    Public Function AllNodes() As List(Of Integer)

        Dim temp As New List(Of Integer)
        For i As Integer = 1 To NNGESGlobal
            temp.Add(i)
        Next i

        Return temp
    End Function

    ''' <summary>
    ''' Saves undo state before any change, so the new component and the element reassignments can
    ''' be undone together. The selection is read with emptySelectionIsFull False, so an empty
    ''' selection creates a component with no elements.
    ''' </summary>
    Public Sub AddSelectedElementsToNewComponent_Click(ByVal sender As Object, ByVal e As EventArgs)
        Project.SaveForUndo()
        Dim mat As MaterialProperties = Nothing
        Dim multipleMaterials As Boolean = False

        ' Components.Add returns the index c that each selected element is assigned to below.
        Dim c As Integer = Components.Add("")
        For Each ElemID As Integer In SelectedElements(False, True)
            ' Until a material is found and no conflict has been seen, elements whose Material
            ' IsNothing are skipped over. The first element with a material seeds mat.
            If mat Is Nothing AndAlso Not multipleMaterials Then
                If Not element(ElemID).Material.IsNothing Then
                    mat = element(ElemID).Material.ActualMaterial
                End If
            ElseIf mat IsNot element(ElemID).Material.ActualMaterial Then
                'multiple materials
                mat = Nothing
                ' This latch stops the first branch from seeding mat again, so one mismatch leaves
                ' the component without a material. Example: three elements with materials A, A
                ' and B give mat = Nothing.
                multipleMaterials = True
            End If
            ' Each selected element joins the component whatever its material.
            SetElementComponent(ElemID, c)
        Next

        ' mat survives only when every compared element returned the same ActualMaterial object;
        ' IsNot compares references, not contents.
        If mat IsNot Nothing Then
            Dim m As MaterialProperties
            ' The component receives the object returned by Materials.AddDuplicate(mat), not mat
            ' itself.
            m = Materials.AddDuplicate(mat)
            Components.Material(c) = m
        End If
        WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' True only when StressStiffening is set and the analysis is Eigen3D3. Both operands of And
    ''' are evaluated.
    ''' </summary>
    Public Function StressStiffnessApply() As Boolean
        Return StressStiffening And AnalysisType = AnalysisTypeType.Eigen3D3
    End Function

    ''' <summary>
    ''' Returns a fixed count per analysis type, except Static3D, which is derived from the
    ''' elements. Types without a Case throw, so a new AnalysisTypeType value needs an entry here.
    ''' </summary>
    Public Function GetDOFsPerNode() As Integer
        Select Case AnalysisType
            Case AnalysisTypeType.Static2D
                Return 3
            Case AnalysisTypeType.StaticAxi
                Return 3
            Case AnalysisTypeType.Static3D
                ' A negative _DOFsPerNode means not yet counted. Once set, the value is reused on
                ' later calls, so after the elements change it must be set below zero again to
                ' force a recount.
                If _DOFsPerNode < 0 Then
                    _DOFsPerNode = 3
                    ' Example: if elements 1 to NEGESGlobal are all volumes the count stays 3; one
                    ' non-volume element anywhere raises it to 6. The loop does not stop early,
                    ' but the result is the same.
                    For i As Integer = 1 To NEGESGlobal
                        If Not element(i).IsVolume Then _DOFsPerNode = 6
                    Next
                End If
                Return _DOFsPerNode
            Case AnalysisTypeType.EigenBeam2D
                Return 3
            Case AnalysisTypeType.Eigen2D
                Return 2
            Case AnalysisTypeType.Eigen3D3
                Return 3
            Case AnalysisTypeType.Eigen3D6
                Return 6 '3+3
            Case AnalysisTypeType.HelmholtzMembrane
                Return 1
            Case AnalysisTypeType.DynResp2D
                Return 2
            Case AnalysisTypeType.DynRespAxi
                Return 2
            Case AnalysisTypeType.DynResp3D
                Return 3

            Case AnalysisTypeType.ModalBeam2D
                Return 3
            Case AnalysisTypeType.Modal2D
                Return 2
            Case AnalysisTypeType.Modal3D3
                Return 3
            Case AnalysisTypeType.Modal3D6
                Return 6 '3+3

            Case AnalysisTypeType.ThermalSteady3D
                Return 1
            Case AnalysisTypeType.ThermalTransient3D
                Return 1
            Case AnalysisTypeType.PotentialFlow2D
                Return 1
            Case AnalysisTypeType.NonNewtonianVelocity
                Return 1
            Case AnalysisTypeType.NavierStokes2D
                ' Three per node, matching the VelX, VelY and Pressure entries that
                ' ValidityNodeProp treats as USEFUL for this type.
                Return 3
            Case AnalysisTypeType.NavierStokesAxi
                Return 3
            Case AnalysisTypeType.PotentialFlow3D
                Return 1

            Case AnalysisTypeType.DCCurrent3D
                Return 1
            Case AnalysisTypeType.ElectroStatic2D
                Return 1
            Case AnalysisTypeType.ElectroStatic3D
                Return 1
            Case AnalysisTypeType.MagnetoStatic2D
                Return 1
            Case AnalysisTypeType.HelmholtzAcoustic2D
                Return 1
            Case AnalysisTypeType.HelmholtzAcoustic3D
                Return 1

            Case AnalysisTypeType.BucklingBeam2D
                Return 3
            Case AnalysisTypeType.MaxCode
                Return 3

            ' Any analysis type without its own Case throws here.
            Case Else
                Throw New Exception("E123671")
        End Select
    End Function

    ''' <summary>
    ''' Get outward normal for a given element face
    ''' </summary>
    Public Sub FaceNormal(ByVal ElemID As Integer, ByVal FaceID As Integer, ByRef Nx As Double, ByRef Ny As Double, ByRef Nz As Double)
        ' Writes the result into the ByRef Nx, Ny, Nz. Throughout, the value read through Me(node)
        ' serves as the x partner of YGlobal and ZGlobal. A shape with no Case leaves the outputs
        ' as the caller passed them.
        Select Case element(ElemID).Shape
            Case ShapeType.LINE2
                ' Face 1 rotates the in-plane edge vector by a quarter turn (swap components,
                ' negate one) and sets Nz to 0. Example: an edge from (0,0) to (2,0) gives (0,-2),
                ' pointing to the right of the direction from node 1 to node 2.
                If FaceID = 1 Then
                    Ny = -(Me(element(ElemID)(2)) - Me(element(ElemID)(1)))
                    Nx = YGlobal(element(ElemID)(2)) - YGlobal(element(ElemID)(1))
                    Nz = 0
                ElseIf FaceID = 2 Then
                    Nx = Me(element(ElemID)(1)) - Me(element(ElemID)(2))
                    Ny = YGlobal(element(ElemID)(1)) - YGlobal(element(ElemID)(2))
                    Nz = ZGlobal(element(ElemID)(1)) - ZGlobal(element(ElemID)(2))
                ElseIf FaceID = 3 Then
                    Nx = Me(element(ElemID)(2)) - Me(element(ElemID)(1))
                    Ny = YGlobal(element(ElemID)(2)) - YGlobal(element(ElemID)(1))
                    Nz = ZGlobal(element(ElemID)(2)) - ZGlobal(element(ElemID)(1))
                End If

            ' LINE3 pairs node 1 with node 3 for face 1, and node 2 with node 3 for face 3. Face 2
            ' still uses nodes 1 and 2.
            Case ShapeType.LINE3
                If FaceID = 1 Then
                    Ny = -(Me(element(ElemID)(3)) - Me(element(ElemID)(1)))
                    Nx = YGlobal(element(ElemID)(3)) - YGlobal(element(ElemID)(1))
                    Nz = 0
                ElseIf FaceID = 2 Then
                    Nx = Me(element(ElemID)(1)) - Me(element(ElemID)(2))
                    Ny = YGlobal(element(ElemID)(1)) - YGlobal(element(ElemID)(2))
                    Nz = ZGlobal(element(ElemID)(1)) - ZGlobal(element(ElemID)(2))
                ElseIf FaceID = 3 Then
                    Nx = Me(element(ElemID)(3)) - Me(element(ElemID)(2))
                    Ny = YGlobal(element(ElemID)(3)) - YGlobal(element(ElemID)(2))
                    Nz = ZGlobal(element(ElemID)(3)) - ZGlobal(element(ElemID)(2))
                End If

            ' For the surface shapes FaceID is not used; the normal comes from two node pairs of
            ' the element itself. TRI3 passes the pairs (1,2) and (1,3).
            Case ShapeType.TRI3
                CrossProductNodes(element(ElemID)(1), element(ElemID)(2), element(ElemID)(1), element(ElemID)(3), Nx, Ny, Nz)

            Case ShapeType.TRI6
                ' TRI6 uses positions 1, 3 and 5 rather than 1, 2 and 3.
                CrossProductNodes(element(ElemID)(1), element(ElemID)(3), element(ElemID)(1), element(ElemID)(5), Nx, Ny, Nz)

            Case ShapeType.QUAD4
                ' QUAD4 passes the diagonals (1,3) and (2,4). QUAD8 and QUAD9 below pass (1,5) and
                ' (3,7).
                CrossProductNodes(element(ElemID)(1), element(ElemID)(3), element(ElemID)(2), element(ElemID)(4), Nx, Ny, Nz)

            Case ShapeType.QUAD8
                CrossProductNodes(element(ElemID)(1), element(ElemID)(5), element(ElemID)(3), element(ElemID)(7), Nx, Ny, Nz)

            Case ShapeType.QUAD9
                CrossProductNodes(element(ElemID)(1), element(ElemID)(5), element(ElemID)(3), element(ElemID)(7), Nx, Ny, Nz)

            Case ShapeType.TET4, ShapeType.TET10
                ' FaceCornerNode(k, FaceID) gives a position within the element, which
                ' element(ElemID)(...) turns into a node ID.
                CrossProductNodes(element(ElemID)(element(ElemID).FaceCornerNode(1, FaceID)), element(ElemID)(element(ElemID).FaceCornerNode(2, FaceID)), element(ElemID)(element(ElemID).FaceCornerNode(1, FaceID)), element(ElemID)(element(ElemID).FaceCornerNode(3, FaceID)), Nx, Ny, Nz)

            ' Pyramid faces 1 to 4 are treated as triangles: corner pairs (1,2) and (1,3). Any
            ' other face ID is treated as a quad and uses the diagonals (1,3) and (2,4).
            Case ShapeType.PYR5, ShapeType.PYR13
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Or FaceID = 4 Then
                    CrossProductNodes(element(ElemID)(element(ElemID).FaceCornerNode(1, FaceID)), element(ElemID)(element(ElemID).FaceCornerNode(2, FaceID)), element(ElemID)(element(ElemID).FaceCornerNode(1, FaceID)), element(ElemID)(element(ElemID).FaceCornerNode(3, FaceID)), Nx, Ny, Nz)
                Else
                    CrossProductNodes(element(ElemID)(element(ElemID).FaceCornerNode(1, FaceID)), element(ElemID)(element(ElemID).FaceCornerNode(3, FaceID)), element(ElemID)(element(ElemID).FaceCornerNode(2, FaceID)), element(ElemID)(element(ElemID).FaceCornerNode(4, FaceID)), Nx, Ny, Nz)
                End If

            Case ShapeType.WEDGE6, ShapeType.WEDGE15

                ' Wedge faces 1 and 2 use the three-corner triangle form; every other face uses
                ' the quad diagonal form.
                If FaceID = 1 Or FaceID = 2 Then
                    CrossProductNodes(element(ElemID)(element(ElemID).FaceCornerNode(1, FaceID)), element(ElemID)(element(ElemID).FaceCornerNode(2, FaceID)), element(ElemID)(element(ElemID).FaceCornerNode(1, FaceID)), element(ElemID)(element(ElemID).FaceCornerNode(3, FaceID)), Nx, Ny, Nz)
                Else
                    CrossProductNodes(element(ElemID)(element(ElemID).FaceCornerNode(1, FaceID)), element(ElemID)(element(ElemID).FaceCornerNode(3, FaceID)), element(ElemID)(element(ElemID).FaceCornerNode(2, FaceID)), element(ElemID)(element(ElemID).FaceCornerNode(4, FaceID)), Nx, Ny, Nz)
                End If

            Case ShapeType.HEX8, ShapeType.HEX20
                ' Every hex face is treated as a quad, using the diagonals from corner 1 to 3 and
                ' from 2 to 4.
                CrossProductNodes(element(ElemID)(element(ElemID).FaceCornerNode(1, FaceID)), element(ElemID)(element(ElemID).FaceCornerNode(3, FaceID)), element(ElemID)(element(ElemID).FaceCornerNode(2, FaceID)), element(ElemID)(element(ElemID).FaceCornerNode(4, FaceID)), Nx, Ny, Nz)

        End Select

        ' Runs after the shape cases because it reads the Nx, Ny, Nz computed above. Faces 1 to 4
        ' pass the corner-1-to-corner-2 edge and that earlier result to CrossProduct, writing back
        ' into the same variables. Face 6 is negated, and other face IDs keep the earlier result.
        If element(ElemID).IsFlat Then
            Select Case FaceID
                Case 1, 2, 3, 4
                    CrossProduct(Me(element(ElemID)(element(ElemID).FaceCornerNode(2, FaceID))) - Me(element(ElemID)(element(ElemID).FaceCornerNode(1, FaceID))), YGlobal(element(ElemID)(element(ElemID).FaceCornerNode(2, FaceID))) - YGlobal(element(ElemID)(element(ElemID).FaceCornerNode(1, FaceID))), ZGlobal(element(ElemID)(element(ElemID).FaceCornerNode(2, FaceID))) - ZGlobal(element(ElemID)(element(ElemID).FaceCornerNode(1, FaceID))), Nx, Ny, Nz, Nx, Ny, Nz)
                Case 6
                    Nx = -Nx
                    Ny = -Ny
                    Nz = -Nz
            End Select
        End If

    End Sub


End Class
