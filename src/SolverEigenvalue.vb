''' <summary>
''' Computes eigenvalue problems for a finite element model: natural frequencies, buckling factors,
''' and acoustic or membrane modes, each with its mode shapes. It also computes modal time-history
''' responses. SolveModalVibration builds an EquationsEigenvalue and wraps it in a
''' SolvableEigenValue. It then runs once per nodal diameter: reorder DOFs, assemble element,
''' stress-stiffness and point-inertia terms, rotate transformed nodes, solve, and expand each
''' eigenvector over the output segments through GenerateDisplacementForOtherSegment.
''' SolveModalResponse solves the unreduced problem and passes the eigenvectors to MODAL, which
''' integrates every mode through time and superposes the nodal histories. Both public subs store
''' their worker in the module-level Thread field, which Message and MODAL's progress reports rely
''' on.
''' </summary>
Module SolverEigenvalue

    'Solves Eigenvalue problems
    Private Thread As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Results go into Model.Modes, either as AngularFrequency or BucklingFactor values plus nodal
    ''' fields. Mode slots are numbered NodalDiameterIndex * NumberOfEigenvectors + ModeNumber, so
    ''' each nodal diameter fills its own consecutive block. The stiffness, mass and reorder file
    ''' names are only passed on to Equations.Solve.
    ''' </summary>
    Public Sub SolveModalVibration(ByVal Model As ModelData, ByVal BackGroundThread As System.ComponentModel.BackgroundWorker, stiffnessFile As String, massFile As String, DOFreorderFile As String) 'Eigen2D, EigenBeam2D, Eigen3D3, etc.
        ' Must be set before any Message or ReportProgress call below, since both go through the
        ' shared module field.
        Thread = BackGroundThread
        Dim NumberOfRealNodes As Integer
        Dim NumberOfSegments As Integer
        Dim NumberOfElements As Integer
        Dim Equations As New EquationsEigenvalue
        Dim NumberOfNodalDiameters As Integer
        Dim NodalDiameterIndex As Integer
        Dim DeltaOmega As Double
        Dim CyclicSymmetry As Boolean 'Is cyclic symmetry applied
        Dim originalIndex As Integer
        Dim NodeIndex As Integer
        Dim ElementNumber As Integer
        Dim ModeNumber As Integer
        Dim Segment As Integer
        Dim cnode As Integer
        Dim Equation As Integer
        Dim rowcount, colCount As Integer
        ' Cyclic symmetry is only honoured for Eigen3D3 models that report it. Every other
        ' analysis type runs a single non-cyclic pass.
        Select Case Model.AnalysisType
            Case ModelDataBase.AnalysisTypeType.Eigen3D3
                If Model.HasCyclicSymmetry() Then
                    CyclicSymmetry = True
                Else
                    CyclicSymmetry = False
                End If
            Case Else
                CyclicSymmetry = False
        End Select
        If CyclicSymmetry Then
            ' Called once, ahead of the nodal-diameter loop and every cyclic segment, axis and
            ' master query used below.
            Model.CyclicSymmetryInitialiseForSolver(Nothing, Nothing)
        End If
        If CyclicSymmetry Then
            'Eigenvalues must be computed for each number of nodal diameters from 0 to N/2 (N even) or (N-1)/2 (N odd)
            If (Model.NumberOfCyclicSegmentsFast() \ 2) * 2 = Model.NumberOfCyclicSegmentsFast Then
                NumberOfNodalDiameters = CInt(Model.NumberOfCyclicSegmentsFast / 2)
            Else
                NumberOfNodalDiameters = CInt((Model.NumberOfCyclicSegmentsFast - 1) / 2)
            End If
        Else
            NumberOfNodalDiameters = 0
        End If
        ' One EquationsEigenvalue instance is reused for every nodal diameter. Each pass restarts
        ' its DOF ordering and matrix allocation rather than creating a new object.
        Equations.Initialize(Model.NNGESGlobal, Model.GetDOFsPerNode, Model.NumberOfModes, CyclicSymmetry, Model.DecideEigenSolver)
        Dim Solvable As SolvableEigenValue
        ' The DOF kinds are listed in the order matching the per-node offsets used further down: X
        ' at +1, Y at +2, Z or RotZ at +3, and for Eigen3D6 the rotations at +4 to +6.
        Select Case Model.AnalysisType
            Case ModelDataBase.AnalysisTypeType.Eigen2D
                Solvable = New SolvableEigenValue(Equations, Model.GetDOFsPerNode, {PointLoadType.DisplX, PointLoadType.DisplY})
            Case ModelDataBase.AnalysisTypeType.EigenBeam2D, ModelDataBase.AnalysisTypeType.BucklingBeam2D
                Solvable = New SolvableEigenValue(Equations, Model.GetDOFsPerNode, {PointLoadType.DisplX, PointLoadType.DisplY, PointLoadType.RotZ})
            Case ModelDataBase.AnalysisTypeType.Eigen3D3, ModelDataBase.AnalysisTypeType.MaxCode
                Solvable = New SolvableEigenValue(Equations, Model.GetDOFsPerNode, {PointLoadType.DisplX, PointLoadType.DisplY, PointLoadType.DisplZ})
            Case ModelDataBase.AnalysisTypeType.Eigen3D6
                Solvable = New SolvableEigenValue(Equations, Model.GetDOFsPerNode, {PointLoadType.DisplX, PointLoadType.DisplY, PointLoadType.DisplZ, PointLoadType.RotX, PointLoadType.RotY, PointLoadType.RotZ})
            Case ModelDataBase.AnalysisTypeType.HelmholtzAcoustic2D, ModelDataBase.AnalysisTypeType.HelmholtzAcoustic3D
                Solvable = New SolvableEigenValue(Equations, Model.GetDOFsPerNode, {PointLoadType.Pressure})
            Case ModelDataBase.AnalysisTypeType.HelmholtzMembrane
                Solvable = New SolvableEigenValue(Equations, Model.GetDOFsPerNode, {PointLoadType.DisplZ})
        End Select
        ' Output nodes are numbered (Segment - 1) * NumberOfRealNodes + NodeIndex. Each output
        ' segment therefore occupies its own block of NumberOfRealNodes node slots in Model.Modes.
        NumberOfSegments = Model.CyclicNumOutputSegments
        NumberOfRealNodes = Model.NNGESGlobal
        NumberOfElements = Model.NEGESGlobal
        ' Runs once before the loop, whether or not cyclic symmetry is active, using the output
        ' segment count read just above.
        Model.BuildUnconnectedStructureFromCyclicSymmetry(NumberOfSegments)
        ' Each pass is a complete solve. DOF reordering, master/slave links, allocation, assembly,
        ' coupling and extraction are all redone because the moved DOFs and the phase coupling
        ' depend on the nodal diameter.
        For NodalDiameterIndex = 0 To NumberOfNodalDiameters
            ' Every MoveDOFToEnd call, whether for coupled slaves, constraints or axis nodes, must
            ' sit between StartMovingDOFs and FinishMovingDOFs.
            Equations.StartMovingDOFs()
            If Model.AnalysisType = ModelDataBase.AnalysisTypeType.Eigen3D3 Then
                Dim ApplyCondition As Boolean
                Dim CoupledNode As Integer
                For CoupledNode = 1 To Model.CoupledCount
                    ApplyCondition = False
                    ' Only couplings where both the master and the slave DOF are translations are
                    ' moved here. Couplings involving any other DOF kind skip this step.
                    If (Model.CoupledMasterDOFByIndex(CoupledNode) = PointLoadType.DisplX Or Model.CoupledMasterDOFByIndex(CoupledNode) = PointLoadType.DisplY Or Model.CoupledMasterDOFByIndex(CoupledNode) = PointLoadType.DisplZ) And (Model.CoupledSlaveDOFByIndex(CoupledNode) = PointLoadType.DisplX Or Model.CoupledSlaveDOFByIndex(CoupledNode) = PointLoadType.DisplY Or Model.CoupledSlaveDOFByIndex(CoupledNode) = PointLoadType.DisplZ) Then
                        ApplyCondition = True
                    End If
                    ' Moves the slave DOF to the end of the ordering with the constrained DOFs.
                    ' Its link to the master is added later in this pass by AddMasterSlave.
                    If ApplyCondition Then Solvable.MoveDOFToEnd(Model.CoupledSlaveNodeByIndex(CoupledNode), Model.CoupledSlaveDOFByIndex(CoupledNode))
                Next
            End If
            Model.ApplyConstraints(Solvable)
            For NodeIndex = 1 To NumberOfRealNodes
                If Model.NodeOnAxis(NodeIndex) Then
                    ' Axis nodes lose different DOFs per diameter. For node 5, 3 DOFs and axis 3:
                    ' diameter 0 moves DOFs 13 and 14 (X, Y) and keeps Z. Diameter 1 moves only 15
                    ' (the axial DOF). Diameter 2 and above moves all three.
                    If NodalDiameterIndex = 0 Then
                        Select Case Model.CyclicAxisFast
                            Case 1 : Equations.MoveDOFToEnd((NodeIndex - 1) * Model.GetDOFsPerNode + 2)
                                     Equations.MoveDOFToEnd((NodeIndex - 1) * Model.GetDOFsPerNode + 3)
                            Case 2 : Equations.MoveDOFToEnd((NodeIndex - 1) * Model.GetDOFsPerNode + 1)
                                     Equations.MoveDOFToEnd((NodeIndex - 1) * Model.GetDOFsPerNode + 3)
                            Case 3 : Equations.MoveDOFToEnd((NodeIndex - 1) * Model.GetDOFsPerNode + 1)
                                     Equations.MoveDOFToEnd((NodeIndex - 1) * Model.GetDOFsPerNode + 2)
                        End Select

                    ElseIf NodalDiameterIndex = 1 Then
                        ' The axial DOF offset equals the axis number, so axis 1 moves offset +1.
                        ' This runs only when nodes carry at least three DOFs.
                        If Model.GetDOFsPerNode >= 3 Then Equations.MoveDOFToEnd((NodeIndex - 1) * Model.GetDOFsPerNode + Model.CyclicAxisFast)
                    Else
                        ' For two or more nodal diameters, every translational DOF of an axis node
                        ' is moved.
                        Equations.MoveDOFToEnd((NodeIndex - 1) * Model.GetDOFsPerNode + 1)
                        Equations.MoveDOFToEnd((NodeIndex - 1) * Model.GetDOFsPerNode + 2)
                        If Model.GetDOFsPerNode >= 3 Then Equations.MoveDOFToEnd((NodeIndex - 1) * Model.GetDOFsPerNode + 3)
                    End If
                End If
            Next
            ' Closes the reordering. Master/slave links and element structure may only be added
            ' after this.
            Equations.FinishMovingDOFs()
            ' Opens master/slave registration, which must be done before AllocateMatrix.
            Equations.StartAddingMasterSlave()
            If Model.AnalysisType = ModelDataBase.AnalysisTypeType.Eigen3D3 Then
                For ElementNumber = 1 To Model.CoupledCount
                    ' Each coupling is passed as master node, master DOF kind, slave node and
                    ' slave DOF kind. Solvable resolves these to equations.
                    Solvable.AddMasterSlave(Model.CoupledMasterNodeByIndex(ElementNumber), Model.CoupledMasterDOFByIndex(ElementNumber), Model.CoupledSlaveNodeByIndex(ElementNumber), Model.CoupledSlaveDOFByIndex(ElementNumber))
                Next
            End If
            If CyclicSymmetry Then
                ' Registers every element's connectivity with Equations before allocation. The
                ' iterative cyclic path below allocates from this structure instead of from an
                ' element list.
                For ElementNumber = 1 To NumberOfElements
                    Equations.AddElementToStructure(Model.element(ElementNumber).Links, Model.element(ElementNumber).EType)
                Next
            End If
            If CyclicSymmetry Then Message(NodalDiameterIndex & " nodal diameters")
            ' The iterative solver with cyclic symmetry allocates from the structure built above.
            ' Every other combination passes the model's element list.
            If CyclicSymmetry And Model.DecideEigenSolver = EigenMatrixSolverType.ITERATIVE Then
                Equations.AllocateMatrix()
            Else
                Equations.AllocateMatrix(Model.ElementListForSolver())
            End If
            Message("Assembling matrices")
            ' A pending cancellation returns immediately, leaving CommonCode.SolverSucceeded
            ' unset. Progress is integer percent, so element 37 of 200 reports 3700 \ 200 = 18.
            For ElementNumber = 1 To NumberOfElements
                If Thread.CancellationPending Then Return
                Thread.ReportProgress(100 * ElementNumber \ NumberOfElements, "")
                Call ElementMatrices.ApplyElementEigenvalue(Model.AnalysisType, Model.element(ElementNumber), Model.element(ElementNumber).Material, Equations, ElementNumber, Solvable)
            Next
            'Stress stiffness
            If Model.StressStiffnessApply And Model.AnalysisType = ModelDataBase.AnalysisTypeType.Eigen3D3 Then 'Apply stress stiffness from previous solve
                ' Adds an extra stiffness contribution per element from data stored in
                ' CommonCode.Project. If the stored element count differs from this model's count,
                ' the matrix stays empty before it is applied.
                For ElementNumber = 1 To NumberOfElements
                    Dim Element As ElementWrapper = Model.element(ElementNumber)
                    ' A fresh matrix is sized from the element type, DOFs per node and links, then
                    ' filled only for volume and LINE2 elements.
                    Dim ElementMatrix As ElementMatrix = New ElementMatrix(Element.EType, Model.GetDOFsPerNode, Element.Links, True)
                    If CommonCode.Project.NumberOfStressStiffnessElements = NumberOfElements Then
                        If Model.element(ElementNumber).IsVolume Then
                            For rowcount = 1 To Model.element(ElementNumber).EType
                                For colCount = 1 To Model.element(ElementNumber).EType
                                    ' One scalar per node pair is copied onto the X, Y and Z
                                    ' diagonal of that 3 by 3 block. For row node 2 and column
                                    ' node 3 the entries set are (4,7), (5,8) and (6,9). This
                                    ' layout assumes three DOFs per node.
                                    ElementMatrix(3 * (rowcount - 1) + 1, 3 * (colCount - 1) + 1) = CommonCode.Project(ElementNumber, rowcount, colCount)
                                    ElementMatrix(3 * (rowcount - 1) + 2, 3 * (colCount - 1) + 2) = CommonCode.Project(ElementNumber, rowcount, colCount)
                                    ElementMatrix(3 * (rowcount - 1) + 3, 3 * (colCount - 1) + 3) = CommonCode.Project(ElementNumber, rowcount, colCount)
                                Next
                            Next
                        ElseIf Model.element(ElementNumber).Shape = ShapeType.LINE2 Then
                            ' LINE2 elements use a 6 by 6 truss matrix: two nodes times three
                            ' translations, with index 0 unused. It is copied entry by entry into
                            ' rows and columns 1 to 6.
                            Dim Stiffness(6, 6) As Double
                            Call ElementMatrices.StressStiffnessTruss3D(Stiffness, ElementNumber, Model.element(ElementNumber))
                            For rowcount = 1 To 6
                                For colCount = 1 To 6
                                    ElementMatrix(rowcount, colCount) = Stiffness(rowcount, colCount)
                                Next
                            Next
                        End If
                    End If
                    ' Also reached for element shapes not handled above, in which case the
                    ' untouched matrix is applied.
                    Solvable.ApplyStiffnessMatrix(ElementMatrix)
                Next
            End If
            ' Node properties are walked with a cursor held in Model, ending at a property of type
            ' Invalid. Each scan restarts with GetFirstNodeProperty, so two scans must not be
            ' interleaved.
            Dim pointLoad As NodePropertyCollection.APointLoad = Model.GetFirstNodeProperty()
            Do Until pointLoad.Type = PointLoadType.Invalid
                ' A point mass is added to every translational DOF of its node. For node 4 in
                ' Eigen3D6 (6 DOFs) those are DOFs 19, 20 and 21. Acoustic, membrane and buckling
                ' types add nothing here.
                If pointLoad.Type = PointLoadType.PointMass Then
                    Select Case Model.AnalysisType
                        Case ModelDataBase.AnalysisTypeType.EigenBeam2D, ModelDataBase.AnalysisTypeType.Eigen2D
                            Equations.AddInertia((pointLoad.Node - 1) * Model.GetDOFsPerNode + 1, pointLoad.Value)
                            Equations.AddInertia((pointLoad.Node - 1) * Model.GetDOFsPerNode + 2, pointLoad.Value)
                        Case ModelDataBase.AnalysisTypeType.Eigen3D3, ModelDataBase.AnalysisTypeType.Eigen3D6
                            Equations.AddInertia((pointLoad.Node - 1) * Model.GetDOFsPerNode + 1, pointLoad.Value)
                            Equations.AddInertia((pointLoad.Node - 1) * Model.GetDOFsPerNode + 2, pointLoad.Value)
                            Equations.AddInertia((pointLoad.Node - 1) * Model.GetDOFsPerNode + 3, pointLoad.Value)
                    End Select
                End If
                pointLoad = Model.GetNextNodeProperty()
            Loop
            pointLoad = Model.GetFirstNodeProperty()
            Do Until pointLoad.Type = PointLoadType.Invalid
                ' Rotational inertias go to the matching rotation offsets: X at +4 and Y at +5 for
                ' Eigen3D6, Z at +3 for EigenBeam2D and at +6 for Eigen3D6.
                If pointLoad.Type = PointLoadType.RotationalInertiaX Then
                    Select Case Model.AnalysisType
                        Case ModelDataBase.AnalysisTypeType.Eigen3D6 : Equations.AddInertia((pointLoad.Node - 1) * Model.GetDOFsPerNode + 4, pointLoad.Value)
                    End Select
                End If
                If pointLoad.Type = PointLoadType.RotationalInertiaY Then
                    Select Case Model.AnalysisType
                        Case ModelDataBase.AnalysisTypeType.Eigen3D6 : Equations.AddInertia((pointLoad.Node - 1) * Model.GetDOFsPerNode + 5, pointLoad.Value)
                    End Select
                End If
                If pointLoad.Type = PointLoadType.RotationalInertiaZ Then
                    Select Case Model.AnalysisType
                        Case ModelDataBase.AnalysisTypeType.EigenBeam2D : Equations.AddInertia((pointLoad.Node - 1) * Model.GetDOFsPerNode + 3, pointLoad.Value)
                        Case ModelDataBase.AnalysisTypeType.Eigen3D6 : Equations.AddInertia((pointLoad.Node - 1) * Model.GetDOFsPerNode + 6, pointLoad.Value)
                    End Select
                End If
                pointLoad = Model.GetNextNodeProperty()
            Loop
            'Transforms nodal DOFS
            If Model.AnalysisType = ModelDataBase.AnalysisTypeType.Eigen3D3 Or Model.AnalysisType = ModelDataBase.AnalysisTypeType.MaxCode Then
                pointLoad = Model.GetFirstNodeProperty()
                Do Until pointLoad.Type = PointLoadType.Invalid
                    If pointLoad.Type = PointLoadType.TransformRX Then
                        Call Equations.TransformNode(pointLoad.Node, 1, pointLoad.Value)
                    End If
                    pointLoad = Model.GetNextNodeProperty()
                Loop
                pointLoad = Model.GetFirstNodeProperty()
                Do Until pointLoad.Type = PointLoadType.Invalid
                    If pointLoad.Type = PointLoadType.TransformRY Then
                        Call Equations.TransformNode(pointLoad.Node, 2, pointLoad.Value)
                    End If
                    pointLoad = Model.GetNextNodeProperty()
                Loop
                pointLoad = Model.GetFirstNodeProperty()
                Do Until pointLoad.Type = PointLoadType.Invalid
                    If pointLoad.Type = PointLoadType.TransformRZ Then
                        Call Equations.TransformNode(pointLoad.Node, 3, pointLoad.Value)
                    End If
                    pointLoad = Model.GetNextNodeProperty()
                Loop
            End If
            If CyclicSymmetry Then
                ' Example: 12 segments at 3 nodal diameters give 2π·3/12 = π/2 per segment.
                ' Diameter 0 gives zero phase.
                DeltaOmega = 2 * Math.PI * NodalDiameterIndex / Model.NumberOfCyclicSegmentsFast 'The phase difference, psi, between one segment and the next: 2 pi times the number of nodal diameters divided by the number of cyclic segments
                Message("Coupling interface nodes")
                ' The count passed is masters times DOFs per node, so 40 cyclic masters with 3
                ' DOFs give 120 coupled DOFs.
                Call Equations.CoupleDOF(DeltaOmega, (Model.NumberOfCyclicMasters * Model.GetDOFsPerNode), Thread)
            Else
                DeltaOmega = 0
            End If
            Dim Buckling As Boolean
            Dim FreqShift As Double
            ' BucklingBeam2D and MaxCode solve as buckling with the model's shift point. All other
            ' types use shift 0 and no buckling flag.
            If Model.AnalysisType = ModelDataBase.AnalysisTypeType.BucklingBeam2D Or Model.AnalysisType = ModelDataBase.AnalysisTypeType.MaxCode Then
                Buckling = True
                FreqShift = Model.EigenShiftPoint
            Else
                Buckling = False
                FreqShift = 0
            End If
            ' On failure the sub exits. Results already stored for earlier nodal diameters stay in
            ' Model.Modes, and SolverSucceeded is not set.
            If Not Equations.Solve(FreqShift, Thread, stiffnessFile, massFile, DOFreorderFile, Model.Out_SquareMatrixStiffness, Model.Out_SquareMatrixMass, Buckling) Then
                Message("Error in matrix solver")
                Exit Sub
            End If
            ' Runs before the eigenvalues and vectors are read below, so stored frequencies and
            ' shapes come from the normalised state.
            Call Equations.NormalizeEigenVectors()
            ' Acoustic values are scaled by the speed of sound of element 1's material. Acoustic
            ' and membrane results use ModeNumber alone as the slot. These types never enable
            ' cyclic symmetry, so NodalDiameterIndex is 0 and this matches the offset form.
            For ModeNumber = 1 To Equations.NumberOfEigenvectors
                Select Case Model.AnalysisType
                    Case ModelDataBase.AnalysisTypeType.HelmholtzAcoustic2D, ModelDataBase.AnalysisTypeType.HelmholtzAcoustic3D
                        Model.Modes.AngularFrequency(ModeNumber) = (Equations.EigenValues(ModeNumber)) * Model.element(1).Material(MaterialProp.SpeedOfSound)
                    Case ModelDataBase.AnalysisTypeType.HelmholtzMembrane
                        If NonZero(Model.TensionPerLength2) Then
                            ' Mass per area is density times the first geometric property. Density
                            ' 1000 and 0.001 give 1; with tension 100, ω = λ / sqrt(0.01) = 10λ. A
                            ' tension that NonZero rejects gives frequency 0.
                            Dim MassPerUnitArea1 As Double = Model.element(1).Material(MaterialProp.Density) * Model.element(1).Material(MaterialProp.FirstGeometric)
                            Model.Modes.AngularFrequency(ModeNumber) = Equations.EigenValues(ModeNumber) / Math.Sqrt(MassPerUnitArea1 / Model.TensionPerLength2)
                        Else
                            Model.Modes.AngularFrequency(ModeNumber) = 0
                        End If
                    Case ModelDataBase.AnalysisTypeType.BucklingBeam2D, ModelDataBase.AnalysisTypeType.MaxCode
                        ' Example: 10 eigenvectors per diameter at diameter 2, mode 3, go to slot
                        ' 2·10 + 3 = 23.
                        Model.Modes.BucklingFactor(NodalDiameterIndex * Equations.NumberOfEigenvectors + ModeNumber) = Equations.EigenValues(ModeNumber)
                    Case Else
                        Model.Modes.AngularFrequency(NodalDiameterIndex * Equations.NumberOfEigenvectors + ModeNumber) = Equations.EigenValues(ModeNumber)
                End Select
            Next

            'Backtransform nodal DOFS
            If Model.AnalysisType = ModelDataBase.AnalysisTypeType.Eigen3D3 Or Model.AnalysisType = ModelDataBase.AnalysisTypeType.MaxCode Then
                ' Untransforms in Z, Y, X order, the reverse of the transforms applied before
                ' solving.
                pointLoad = Model.GetFirstNodeProperty()
                Do Until pointLoad.Type = PointLoadType.Invalid
                    If pointLoad.Type = PointLoadType.TransformRZ Then
                        Call Equations.UnTransformNode(pointLoad.Node, 3, pointLoad.Value)
                    End If
                    pointLoad = Model.GetNextNodeProperty()
                Loop
                pointLoad = Model.GetFirstNodeProperty()
                Do Until pointLoad.Type = PointLoadType.Invalid
                    If pointLoad.Type = PointLoadType.TransformRY Then
                        Call Equations.UnTransformNode(pointLoad.Node, 2, pointLoad.Value)
                    End If
                    pointLoad = Model.GetNextNodeProperty()
                Loop
                pointLoad = Model.GetFirstNodeProperty()
                Do Until pointLoad.Type = PointLoadType.Invalid
                    If pointLoad.Type = PointLoadType.TransformRX Then
                        Call Equations.UnTransformNode(pointLoad.Node, 1, pointLoad.Value)
                    End If
                    pointLoad = Model.GetNextNodeProperty()
                Loop
            End If
            'Regenerate mode shapes plus slave mode shapes
            Dim TotalEquations As Double()
            ' Indexed from 1 by global DOF, with slot 0 unused. It is reused for every mode and
            ' segment and overwritten per segment before being read.
            ReDim TotalEquations(Equations.TotalDOFs)
            For ModeNumber = 1 To Equations.NumberOfEigenvectors
                ' ModeSegmentIndex equals ModeIndex and is the slot used for every segment of this
                ' mode.
                Dim ModeIndex As Integer = NodalDiameterIndex * Equations.NumberOfEigenvectors + ModeNumber
                Dim ModeSegmentIndex As Integer = ModeIndex
                Dim SegmentNumber As Integer
                ' Output segments are written one after another into Model.Modes. Each one gets
                ' rotated copies of the same eigenvector when cyclic symmetry is on.
                For Segment = 1 To NumberOfSegments
                    Dim xC, yC, zC As Integer
                    If CyclicSymmetry Then
                        For NodeIndex = 1 To NumberOfRealNodes
                            ' X, Y and Z offsets of the node. The cyclic path assumes at least
                            ' three DOFs per node, which holds for Eigen3D3.
                            xC = (NodeIndex - 1) * Model.GetDOFsPerNode + 1
                            yC = (NodeIndex - 1) * Model.GetDOFsPerNode + 2
                            zC = (NodeIndex - 1) * Model.GetDOFsPerNode + 3
                            ' Writes the phase-shifted, rotated displacement for this segment
                            ' straight into TotalEquations through the ByRef arguments.
                            GenerateDisplacementForOtherSegment(Segment, DeltaOmega, Model.AreCyclicSymmetrySlavesClockwise, Model.CyclicAxisFast, Model.NumberOfCyclicSegments, Equations.EigenVectorReal(xC, ModeNumber), Equations.EigenVectorImag(xC, ModeNumber), Equations.EigenVectorReal(yC, ModeNumber), Equations.EigenVectorImag(yC, ModeNumber), Equations.EigenVectorReal(zC, ModeNumber), Equations.EigenVectorImag(zC, ModeNumber), TotalEquations(xC), TotalEquations(yC), TotalEquations(zC))
                        Next
                        ' When fewer segments are output than exist, the interface slave nodes are
                        ' filled from the master eigenvector at the neighbouring segment's phase
                        ' and angle. Pairs where both indices name the same node are skipped.
                        If Model.NumberOfCyclicSegmentsFast > NumberOfSegments Then 'Copy master/slave node values, too
                            If Model.AreCyclicSymmetrySlavesClockwise Then 'C_2 = R_1, etc
                                ' For clockwise slaves this is done only on segment 1, using the
                                ' phase of the last segment (NumberOfCyclicSegments).
                                If Segment = 1 Then
                                    For cnode = 1 To Model.NumberOfCyclicMasters
                                        If Model(0, cnode) <> Model(1, cnode) Then
                                            xC = (Model(0, cnode) - 1) * Model.GetDOFsPerNode + 1
                                            yC = (Model(0, cnode) - 1) * Model.GetDOFsPerNode + 2
                                            zC = (Model(0, cnode) - 1) * Model.GetDOFsPerNode + 3
                                            Call GenerateDisplacementForOtherSegment(Model.NumberOfCyclicSegments, DeltaOmega, Model.AreCyclicSymmetrySlavesClockwise, Model.CyclicAxisFast, Model.NumberOfCyclicSegments, Equations.EigenVectorReal(xC, ModeNumber), Equations.EigenVectorImag(xC, ModeNumber), Equations.EigenVectorReal(yC, ModeNumber), Equations.EigenVectorImag(yC, ModeNumber), Equations.EigenVectorReal(zC, ModeNumber), Equations.EigenVectorImag(zC, ModeNumber), TotalEquations((Model(1, cnode) - 1) * Model.GetDOFsPerNode + 1), TotalEquations((Model(1, cnode) - 1) * Model.GetDOFsPerNode + 2), TotalEquations((Model(1, cnode) - 1) * Model.GetDOFsPerNode + 3))
                                        End If
                                    Next
                                End If
                            Else
                                ' For the other direction this is done only on the last output
                                ' segment, using the phase of segment NumberOfSegments + 1.
                                If Segment = NumberOfSegments Then 'C_1 = R_2
                                    For cnode = 1 To Model.NumberOfCyclicMasters
                                        If Model(0, cnode) <> Model(1, cnode) Then
                                            xC = (Model(0, cnode) - 1) * Model.GetDOFsPerNode + 1
                                            yC = (Model(0, cnode) - 1) * Model.GetDOFsPerNode + 2
                                            zC = (Model(0, cnode) - 1) * Model.GetDOFsPerNode + 3
                                            Call GenerateDisplacementForOtherSegment(NumberOfSegments + 1, DeltaOmega, Model.AreCyclicSymmetrySlavesClockwise, Model.CyclicAxisFast, Model.NumberOfCyclicSegments, Equations.EigenVectorReal(xC, ModeNumber), Equations.EigenVectorImag(xC, ModeNumber), Equations.EigenVectorReal(yC, ModeNumber), Equations.EigenVectorImag(yC, ModeNumber), Equations.EigenVectorReal(zC, ModeNumber), Equations.EigenVectorImag(zC, ModeNumber), TotalEquations((Model(1, cnode) - 1) * Model.GetDOFsPerNode + 1), TotalEquations((Model(1, cnode) - 1) * Model.GetDOFsPerNode + 2), TotalEquations((Model(1, cnode) - 1) * Model.GetDOFsPerNode + 3))
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Else
                        ' Without cyclic symmetry the real part of the eigenvector is copied
                        ' unchanged, with no rotation or phase.
                        For Equation = 1 To NumberOfRealNodes * Model.GetDOFsPerNode
                            TotalEquations(Equation) = Equations.EigenVectorReal(Equation, ModeNumber)
                        Next
                    End If
                    For NodeIndex = 1 To NumberOfRealNodes
                        ' Despite the name, this is an output node number. With 500 real nodes,
                        ' segment 3 and node 7, it is 2·500 + 7 = 1007.
                        SegmentNumber = (Segment - 1) * NumberOfRealNodes + NodeIndex
                        'Record displacements 3D
                        Select Case Model.AnalysisType
                            ' Only Eigen3D3 and MaxCode read the rotated TotalEquations. Every
                            ' other type reads the unrotated eigenvector, so each segment block
                            ' receives the same values.
                            Case ModelDataBase.AnalysisTypeType.Eigen2D
                                Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementX, SegmentNumber) = Equations.EigenVectorReal((NodeIndex - 1) * Model.GetDOFsPerNode + 1, ModeNumber)
                                Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementY, SegmentNumber) = Equations.EigenVectorReal((NodeIndex - 1) * Model.GetDOFsPerNode + 2, ModeNumber)
                            Case ModelDataBase.AnalysisTypeType.EigenBeam2D
                                Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementX, SegmentNumber) = Equations.EigenVectorReal((NodeIndex - 1) * Model.GetDOFsPerNode + 1, ModeNumber)
                                Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementY, SegmentNumber) = Equations.EigenVectorReal((NodeIndex - 1) * Model.GetDOFsPerNode + 2, ModeNumber)
                                Model.Modes(ModeSegmentIndex, FieldValueType.RotationZ, SegmentNumber) = Equations.EigenVectorReal((NodeIndex - 1) * Model.GetDOFsPerNode + 3, ModeNumber)
                            Case ModelDataBase.AnalysisTypeType.Eigen3D3
                                Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementX, SegmentNumber) = TotalEquations((NodeIndex - 1) * Model.GetDOFsPerNode + 1)
                                Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementY, SegmentNumber) = TotalEquations((NodeIndex - 1) * Model.GetDOFsPerNode + 2)
                                Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementZ, SegmentNumber) = TotalEquations((NodeIndex - 1) * Model.GetDOFsPerNode + 3)
                            Case ModelDataBase.AnalysisTypeType.Eigen3D6
                                Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementX, SegmentNumber) = Equations.EigenVectorReal((NodeIndex - 1) * Model.GetDOFsPerNode + 1, ModeNumber)
                                Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementY, SegmentNumber) = Equations.EigenVectorReal((NodeIndex - 1) * Model.GetDOFsPerNode + 2, ModeNumber)
                                Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementZ, SegmentNumber) = Equations.EigenVectorReal((NodeIndex - 1) * Model.GetDOFsPerNode + 3, ModeNumber)
                                Model.Modes(ModeSegmentIndex, FieldValueType.RotationX, SegmentNumber) = Equations.EigenVectorReal((NodeIndex - 1) * Model.GetDOFsPerNode + 4, ModeNumber)
                                Model.Modes(ModeSegmentIndex, FieldValueType.RotationY, SegmentNumber) = Equations.EigenVectorReal((NodeIndex - 1) * Model.GetDOFsPerNode + 5, ModeNumber)
                                Model.Modes(ModeSegmentIndex, FieldValueType.RotationZ, SegmentNumber) = Equations.EigenVectorReal((NodeIndex - 1) * Model.GetDOFsPerNode + 6, ModeNumber)
                            Case ModelDataBase.AnalysisTypeType.HelmholtzAcoustic2D, ModelDataBase.AnalysisTypeType.HelmholtzAcoustic3D
                                Model.Modes(ModeSegmentIndex, FieldValueType.Pressure, SegmentNumber) = Equations.EigenVectorReal((NodeIndex - 1) * Model.GetDOFsPerNode + 1, ModeNumber)
                            Case ModelDataBase.AnalysisTypeType.HelmholtzMembrane
                                Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementZ, SegmentNumber) = Equations.EigenVectorReal((NodeIndex - 1) * Model.GetDOFsPerNode + 1, ModeNumber)
                            Case ModelDataBase.AnalysisTypeType.BucklingBeam2D
                                Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementX, SegmentNumber) = Equations.EigenVectorReal((NodeIndex - 1) * Model.GetDOFsPerNode + 1, ModeNumber)
                                Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementY, SegmentNumber) = Equations.EigenVectorReal((NodeIndex - 1) * Model.GetDOFsPerNode + 2, ModeNumber)
                                Model.Modes(ModeSegmentIndex, FieldValueType.RotationZ, SegmentNumber) = Equations.EigenVectorReal((NodeIndex - 1) * Model.GetDOFsPerNode + 3, ModeNumber)
                            Case ModelDataBase.AnalysisTypeType.MaxCode
                                Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementX, SegmentNumber) = TotalEquations((NodeIndex - 1) * Model.GetDOFsPerNode + 1)
                                Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementY, SegmentNumber) = TotalEquations((NodeIndex - 1) * Model.GetDOFsPerNode + 2)
                                Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementZ, SegmentNumber) = TotalEquations((NodeIndex - 1) * Model.GetDOFsPerNode + 3)
                        End Select
                    Next
                Next
                ' After all segments are written, interface slave nodes in each segment are
                ' overwritten with the displacement of the matching master node in the adjacent
                ' segment.
                If CyclicSymmetry Then
                    For cnode = 1 To Model.NumberOfCyclicMasters 'if master nodes are not on an axis, copy their values across the master nodes, too
                        If Model(0, cnode) <> Model(1, cnode) Then
                            If Model.AreCyclicSymmetrySlavesClockwise Then 'C_2 = R_1, etc
                                If NumberOfSegments = Model.NumberOfCyclicSegmentsFast Then
                                    ' Only when every segment is output: segment 1's slave takes
                                    ' the master from the last segment. With 500 nodes, 12
                                    ' segments and master node 20, the source is node 500·11 + 20
                                    ' = 5520.
                                    originalIndex = (NumberOfRealNodes) * (Model.NumberOfCyclicSegmentsFast - 1) + Model(0, cnode)
                                    ' Source entries equal to this constant are not copied,
                                    ' leaving the target unchanged. The same test guards every
                                    ' copy below.
                                    If Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementX, originalIndex) <> 1.0633823966279327E+37 Then
                                        Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementX, Model(1, cnode)) = Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementX, originalIndex)
                                    End If
                                    If Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementY, originalIndex) <> 1.0633823966279327E+37 Then
                                        Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementY, Model(1, cnode)) = Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementY, originalIndex)
                                    End If
                                    If Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementZ, originalIndex) <> 1.0633823966279327E+37 Then
                                        Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementZ, Model(1, cnode)) = Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementZ, originalIndex)
                                    End If
                                End If
                                ' Here NodeIndex counts segments. Segment k (2 to
                                ' NumberOfSegments) takes its slave value from the master of
                                ' segment k - 1: the source is 500·(k-2) + master and the target
                                ' is 500·(k-1) + slave.
                                For NodeIndex = 2 To NumberOfSegments
                                    originalIndex = (NumberOfRealNodes) * (NodeIndex - 2) + Model(0, cnode)
                                    If Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementX, originalIndex) <> 1.0633823966279327E+37 Then
                                        Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementX, (NumberOfRealNodes) * (NodeIndex - 1) + Model(1, cnode)) = Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementX, originalIndex)
                                    End If
                                    If Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementY, originalIndex) <> 1.0633823966279327E+37 Then
                                        Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementY, (NumberOfRealNodes) * (NodeIndex - 1) + Model(1, cnode)) = Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementY, originalIndex)
                                    End If
                                    If Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementZ, originalIndex) <> 1.0633823966279327E+37 Then
                                        Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementZ, (NumberOfRealNodes) * (NodeIndex - 1) + Model(1, cnode)) = Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementZ, originalIndex)
                                    End If
                                Next
                            Else 'C_1 = R_2
                                ' For the other direction, segment k (1 to NumberOfSegments - 1)
                                ' takes its slave value from the master of segment k + 1, at
                                ' source 500·k + master.
                                For NodeIndex = 1 To NumberOfSegments - 1
                                    originalIndex = (NumberOfRealNodes) * NodeIndex + Model(0, cnode)
                                    If Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementX, originalIndex) <> 1.0633823966279327E+37 Then
                                        Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementX, (NumberOfRealNodes) * (NodeIndex - 1) + Model(1, cnode)) = Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementX, originalIndex)
                                    End If
                                    If Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementY, originalIndex) <> 1.0633823966279327E+37 Then
                                        Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementY, (NumberOfRealNodes) * (NodeIndex - 1) + Model(1, cnode)) = Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementY, originalIndex)
                                    End If
                                    If Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementZ, originalIndex) <> 1.0633823966279327E+37 Then
                                        Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementZ, (NumberOfRealNodes) * (NodeIndex - 1) + Model(1, cnode)) = Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementZ, originalIndex)
                                    End If
                                Next
                                ' Full ring only: the last segment's slave takes segment 1's
                                ' master, whose output node number is the plain master node
                                ' number.
                                If NumberOfSegments = Model.NumberOfCyclicSegmentsFast Then
                                    originalIndex = Model(0, cnode)
                                    If Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementX, originalIndex) <> 1.0633823966279327E+37 Then
                                        Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementX, (NumberOfRealNodes) * (Model.NumberOfCyclicSegmentsFast - 1) + Model(1, cnode)) = Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementX, originalIndex)
                                    End If
                                    If Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementY, originalIndex) <> 1.0633823966279327E+37 Then
                                        Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementY, (NumberOfRealNodes) * (Model.NumberOfCyclicSegmentsFast - 1) + Model(1, cnode)) = Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementY, originalIndex)
                                    End If
                                    If Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementZ, originalIndex) <> 1.0633823966279327E+37 Then
                                        Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementZ, (NumberOfRealNodes) * (Model.NumberOfCyclicSegmentsFast - 1) + Model(1, cnode)) = Model.Modes(ModeSegmentIndex, FieldValueType.DisplacementZ, originalIndex)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        Next
        ' Set only after every nodal diameter completes. The cancellation return and solver-error
        ' exit both skip it.
        CommonCode.SolverSucceeded = True
    End Sub
    ''' <summary>
    ''' Turns a complex cyclic eigenvector component into the real displacement of a given segment.
    ''' It first applies the phase (Segment - 1)·Psi, then rotates the vector by the segment's
    ''' physical angle about the cyclic axis. Segment 1 has zero phase and zero angle, so it returns
    ''' Rex, Rey and Rez. For an Axis outside 1 to 3, the ByRef outputs are left unchanged.
    ''' </summary>
    Private Sub GenerateDisplacementForOtherSegment(ByVal Segment As Integer, ByVal Psi As Double, ByVal AreCyclicSymmetrySlavesClockwise As Boolean, ByVal Axis As Integer, ByVal NumSegments As Integer, ByVal Rex As Double, ByVal Imx As Double, ByVal Rey As Double, ByVal Imy As Double, ByVal Rez As Double, ByVal Imz As Double, ByRef x As Double, ByRef y As Double, ByRef z As Double)
        Dim theta As Double
        Dim dx, dy, dz As Double

        If AreCyclicSymmetrySlavesClockwise Then
            ' cos·Re + sin·Im is the real part of (Re + i·Im)·e^(−iφ). The other branch uses
            ' e^(+iφ), so the slave direction sets the sign of the phase advance.
            dx = Math.Cos((Segment - 1) * Psi) * Rex + Math.Sin((Segment - 1) * Psi) * Imx
            dy = Math.Cos((Segment - 1) * Psi) * Rey + Math.Sin((Segment - 1) * Psi) * Imy
            dz = Math.Cos((Segment - 1) * Psi) * Rez + Math.Sin((Segment - 1) * Psi) * Imz
        Else
            dx = Math.Cos((Segment - 1) * Psi) * Rex - Math.Sin((Segment - 1) * Psi) * Imx
            dy = Math.Cos((Segment - 1) * Psi) * Rey - Math.Sin((Segment - 1) * Psi) * Imy
            dz = Math.Cos((Segment - 1) * Psi) * Rez - Math.Sin((Segment - 1) * Psi) * Imz
        End If
        'Rotation matrix about the cyclic axis
        theta = (Segment - 1) / CDbl(NumSegments) * 2.0 * Math.PI 'Physical angular position of the segment
        ' Example: 12 segments, segment 4, gives theta = 3/12·2π = π/2. About axis 3 this gives x
        ' = −dy, y = dx, and z unchanged.
        If Axis = 1 Then
            y = dy * Math.Cos(theta) - dz * Math.Sin(theta)
            z = dy * Math.Sin(theta) + dz * Math.Cos(theta)
            x = dx
        End If
        If Axis = 2 Then
            ' The axis 2 rotation acts in the Z to X plane, keeping the right-handed order Z, X.
            z = dz * Math.Cos(theta) - dx * Math.Sin(theta)
            x = dz * Math.Sin(theta) + dx * Math.Cos(theta)
            y = dy
        End If
        If Axis = 3 Then
            x = dx * Math.Cos(theta) - dy * Math.Sin(theta)
            y = dx * Math.Sin(theta) + dy * Math.Cos(theta)
            z = dz
        End If
    End Sub
    ''' <summary>
    ''' Reports progress 0 with the text. It needs Thread to have been set by one of the public
    ''' entry points.
    ''' </summary>
    Private Sub Message(ByVal MsgText As String)
        Thread.ReportProgress(0, MsgText)
    End Sub
    ''' <summary>
    ''' Performs a modal time-history analysis without cyclic symmetry, master/slave links or axis
    ''' handling. It solves with shift 0 and no buckling flag, then hands the equations to MODAL. As
    ''' in SolveModalVibration, cancellation or solver failure leaves SolverSucceeded unset.
    ''' </summary>
    Public Sub SolveModalResponse(ByVal Model As ModelData, ByVal BackGroundThread As System.ComponentModel.BackgroundWorker, stiffnessFile As String, massFile As String, DOFreorderFile As String)

        Dim NumberOfEquations As Integer
        Dim NumberOfModes As Integer
        Dim Equations As SolvableEigenValue
        Dim V(0 To 60, 0 To 60) As Double
        Dim VT(0 To 60, 0 To 60) As Double
        Thread = BackGroundThread
        Dim EigenValue As New EquationsEigenvalue
        ' Requests as many modes as there are DOFs, so 100 nodes with 3 DOFs ask for 300.
        EigenValue.Initialize(Model.NNGESGlobal, Model.GetDOFsPerNode, Model.NNGESGlobal * Model.GetDOFsPerNode, False, Model.DecideEigenSolver)
        Select Case Model.AnalysisType
            Case ModelDataBase.AnalysisTypeType.Modal2D
                Equations = New SolvableEigenValue(EigenValue, Model.GetDOFsPerNode, {PointLoadType.DisplX, PointLoadType.DisplY})
            Case ModelDataBase.AnalysisTypeType.ModalBeam2D
                Equations = New SolvableEigenValue(EigenValue, Model.GetDOFsPerNode, {PointLoadType.DisplX, PointLoadType.DisplY, PointLoadType.RotZ})
            Case ModelDataBase.AnalysisTypeType.Modal3D3
                Equations = New SolvableEigenValue(EigenValue, Model.GetDOFsPerNode, {PointLoadType.DisplX, PointLoadType.DisplY, PointLoadType.DisplZ})
            Case ModelDataBase.AnalysisTypeType.Modal3D6
                Equations = New SolvableEigenValue(EigenValue, Model.GetDOFsPerNode, {PointLoadType.DisplX, PointLoadType.DisplY, PointLoadType.DisplZ, PointLoadType.RotX, PointLoadType.RotY, PointLoadType.RotZ})
        End Select
        ' Only constraints are moved between Start and Finish here.
        EigenValue.StartMovingDOFs()
        Model.ApplyConstraints(Equations)
        EigenValue.FinishMovingDOFs()
        EigenValue.StartAddingMasterSlave()
        ' Allocation always uses the model's element list on this path.
        EigenValue.AllocateMatrix(Model.ElementListForSolver())
        Message("Assembling matrices")
        Dim pointLoad As NodePropertyCollection.APointLoad
        Dim ElementIndex As Integer
        For ElementIndex = 1 To Model.NEGESGlobal
            If Thread.CancellationPending Then Return
            Thread.ReportProgress(100 * ElementIndex \ Model.NEGESGlobal, "")
            Call ElementMatrices.ApplyElementEigenvalue(Model.AnalysisType, Model.element(ElementIndex), Model.element(ElementIndex).Material, EigenValue, ElementIndex, Equations)
        Next
        pointLoad = Model.GetFirstNodeProperty()
        Do Until pointLoad.Type = PointLoadType.Invalid
            If pointLoad.Type = PointLoadType.PointMass Then
                Select Case Model.AnalysisType
                    Case ModelDataBase.AnalysisTypeType.ModalBeam2D, ModelDataBase.AnalysisTypeType.Modal2D
                        EigenValue.AddInertia((pointLoad.Node - 1) * Model.GetDOFsPerNode + 1, pointLoad.Value)
                        EigenValue.AddInertia((pointLoad.Node - 1) * Model.GetDOFsPerNode + 2, pointLoad.Value)
                    Case ModelDataBase.AnalysisTypeType.Modal3D3, ModelDataBase.AnalysisTypeType.Modal3D6
                        EigenValue.AddInertia((pointLoad.Node - 1) * Model.GetDOFsPerNode + 1, pointLoad.Value)
                        EigenValue.AddInertia((pointLoad.Node - 1) * Model.GetDOFsPerNode + 2, pointLoad.Value)
                        EigenValue.AddInertia((pointLoad.Node - 1) * Model.GetDOFsPerNode + 3, pointLoad.Value)
                End Select
            End If
            pointLoad = Model.GetNextNodeProperty()
        Loop
        pointLoad = Model.GetFirstNodeProperty()
        Do Until pointLoad.Type = PointLoadType.Invalid
            If pointLoad.Type = PointLoadType.RotationalInertiaX Then
                Select Case Model.AnalysisType
                    Case ModelDataBase.AnalysisTypeType.Modal3D6 : EigenValue.AddInertia((pointLoad.Node - 1) * Model.GetDOFsPerNode + 4, pointLoad.Value)
                End Select
            End If
            If pointLoad.Type = PointLoadType.RotationalInertiaY Then
                Select Case Model.AnalysisType
                    Case ModelDataBase.AnalysisTypeType.Modal3D6 : EigenValue.AddInertia((pointLoad.Node - 1) * Model.GetDOFsPerNode + 5, pointLoad.Value)
                End Select
            End If
            If pointLoad.Type = PointLoadType.RotationalInertiaZ Then
                Select Case Model.AnalysisType
                    Case ModelDataBase.AnalysisTypeType.ModalBeam2D : EigenValue.AddInertia((pointLoad.Node - 1) * Model.GetDOFsPerNode + 3, pointLoad.Value)
                    Case ModelDataBase.AnalysisTypeType.Modal3D6 : EigenValue.AddInertia((pointLoad.Node - 1) * Model.GetDOFsPerNode + 6, pointLoad.Value)
                End Select
            End If
            pointLoad = Model.GetNextNodeProperty()
        Loop
        ' Shift 0 with the buckling flag off.
        If Not EigenValue.Solve(0, Thread, stiffnessFile, massFile, DOFreorderFile, Model.Out_SquareMatrixStiffness, Model.Out_SquareMatrixMass, False) Then
            Message("Error in matrix solver")
            Exit Sub
        End If
        ' The condensed equation count and the number of eigenvectors actually found size every
        ' array in MODAL.
        NumberOfEquations = EigenValue.ShrunkTotalDOFS
        NumberOfModes = EigenValue.ActualNumberOfEigenVectors
        Message(".")
        ' Thread is already set above, which MODAL's progress reports depend on.
        Call MODAL(Model, EigenValue, NumberOfEquations, NumberOfModes)
        CommonCode.SolverSucceeded = True
    End Sub
    ''' <summary>
    ''' Integrates each mode as an independent damped single-degree-of-freedom equation. It uses the
    ''' exact step solution for a load held constant over each step, starting from rest. The nodal
    ''' response at recorded steps is then the sum over modes of mode shape times modal
    ''' displacement. Eigenvalues are used directly as angular frequencies, and ModalDampingRatio
    ''' supplies each mode's damping.
    ''' </summary>
    Public Sub MODAL(ByVal Model As ModelData, ByVal Equations As EquationsEigenvalue, ByVal N As Integer, ByVal numberOfModes As Integer)

        Dim OMEGA() As Double
        Dim I, J, Modewise As Integer
        Dim ModalLoads As SolvableModalResponse
        Dim NN, AN As Double
        Dim C(0 To numberOfModes, 0 To numberOfModes) As Double
        Dim Z(0 To numberOfModes, 0 To numberOfModes) As Double
        Dim B(,) As Double
        Dim U(,) As Double
        Dim H(,) As Double
        ' Handed to SolvableModalResponse together with VR. Integration later reads it as F(mode,
        ' step).
        Dim F(0 To N, 0 To Model.NumberOfTimeSteps) As Double
        Dim TEMP As Double
        Dim DOFIndex As Integer
        Dim NodeIndex As Integer
        Dim NodePointer As Integer
        Dim TimeIndex As Integer
        ReDim H(0 To numberOfModes, 0 To Model.NumberOfTimeSteps)
        ' Despite the name, every entry holds the constant time step size, used as Δt in the step
        ' formulas.
        ReDim OMEGA(0 To Model.NumberOfTimeSteps)
        ReDim B(0 To numberOfModes, 0 To N)
        ReDim U(0 To numberOfModes, 0 To Model.NumberOfTimeSteps)
        ' Condensed eigenvector matrix, with rows by shrunk DOF and columns by mode. Index 0 in
        ' both dimensions is unused.
        Dim VR(0 To N, 0 To numberOfModes) As Double
        '** DERIVE THE MODE SHAPES AT THE NODES OF INTEREST
        For I = 1 To N
            For J = 1 To numberOfModes
                ' Rows are condensed DOFs. Original DOFs are mapped to them later through
                ' ConvertOrigDOFToShrunkDOF.
                VR(I, J) = Equations.EigenVectorRealCondensed(I, J)
            Next J
        Next I
        '** FORM VT(J,I), THE TRANSPOSED VECTORS
        For I = 1 To numberOfModes
            For J = 1 To numberOfModes
                B(I, J) = VR(J, I)
            Next J
        Next I
        '
        ' CALCULATE MODAL RESPONSE DUE TO EXCITATION ACCEL PRODUCED
        ' BY TIME HISTORY LOAD
        'CALCULATE THE NUMBER OF TIME STEPS AND GET THE VALUES OF TIME
        For I = 1 To Model.NumberOfTimeSteps
            ' Index 0 is never read, because integration starts at step 1.
            OMEGA(I) = Model.TimeStepSize
        Next I
        Select Case Model.AnalysisType
            ' The load kinds are listed in the same per-node order as the DOFs chosen in
            ' SolveModalResponse.
            Case ModelDataBase.AnalysisTypeType.Modal2D : ModalLoads = New SolvableModalResponse(Equations, F, VR, numberOfModes, {PointLoadType.ForceX, PointLoadType.ForceY})
            Case ModelDataBase.AnalysisTypeType.ModalBeam2D : ModalLoads = New SolvableModalResponse(Equations, F, VR, numberOfModes, {PointLoadType.ForceX, PointLoadType.ForceY, PointLoadType.MomZ})
            Case ModelDataBase.AnalysisTypeType.Modal3D3 : ModalLoads = New SolvableModalResponse(Equations, F, VR, numberOfModes, {PointLoadType.ForceX, PointLoadType.ForceY, PointLoadType.ForceZ})
            Case ModelDataBase.AnalysisTypeType.Modal3D6 : ModalLoads = New SolvableModalResponse(Equations, F, VR, numberOfModes, {PointLoadType.ForceX, PointLoadType.ForceY, PointLoadType.ForceZ, PointLoadType.MomX, PointLoadType.MomY, PointLoadType.MomZ})
        End Select
        For TimeIndex = 1 To Model.NumberOfTimeSteps
            ' The step is selected before the loads are applied, so they land in that step's
            ' column. The time passed is step·Δt; for example, step 5 with Δt 0.01 is 0.05.
            ModalLoads.SetTimeStep(TimeIndex)
            Model.ApplyLoadsAtTime(ModalLoads, TimeIndex * Model.TimeStepSize, Nothing)
        Next TimeIndex

        ' UI and DW are the modal displacement and velocity at the start of the step. They are
        ' zero for step 1 of every mode, so motion starts from rest.
        For I = 1 To numberOfModes
            Dim UI, DW, E, C1, D, S, C2, F1, S1 As Double
            UI = 0.0#
            DW = 0.0#
            E = Model.ModalDampingRatio(I)
            NN = Equations.EigenValues(I)
            ' Damped frequency ωd = ω·sqrt(1 − ζ²). For ω = 10 and ζ = 0.05 it is about 9.987. A
            ' ratio of 1 or more gives zero or NaN, and a zero eigenvalue breaks the divisions
            ' below.
            AN = NN * Math.Sqrt(1.0# - E ^ 2)
            For J = 1 To Model.NumberOfTimeSteps
                If J <> 1 Then
                    UI = U(I, J - 1)
                    DW = H(I, J - 1)
                End If
                'Solve the modal differential equation
                C1 = Math.Exp(-E * NN * OMEGA(J))
                D = Math.Cos(AN * OMEGA(J))
                S = Math.Sin(AN * OMEGA(J))
                ' Combined with the exp(−ζωΔt) decay and cos/sin(ωdΔt) terms, this is the
                ' free-vibration coefficient (v0 + ζω·u0) / ωd.
                C2 = (DW + NN * E * UI) / AN
                F1 = NN * E / AN
                ' Static displacement F/ω² for this mode and step.
                S1 = F(I, J) / NN ^ 2
                ' New modal displacement: decaying free motion from u0 and v0, plus the step
                ' response to a constant load. A load F with zero start gives S1·(1 − C1·(cos +
                ' ζω/ωd·sin)).
                U(I, J) = C1 * (UI * D + C2 * S) + S1 * (1.0# - C1 * (D + F1 * S))
                ' New modal velocity, the time derivative of the displacement expression above. It
                ' seeds DW for the next step.
                H(I, J) = AN * C1 * (-UI * S + C2 * D - F1 * (UI * D + C2 * S)) + S1 * AN * C1 * (1.0# + F1 * F1) * S
            Next J
        Next I
        ' The decimator decides which time steps are recorded, from the total time and the
        ' requested output step count. Step 0 is registered first at time 0.
        Dim decimator As New Decimator(Model.NumberOfTimeSteps * Model.TimeStepSize, Model.Out_NumberOfTimeSteps)
        decimator.UseIt(0, 0.0#)
        Model.TimeSteps.TimeValue(0) = 0.0#
        ' Stores step 0 with zero displacements and rotations for every node, matching the at-rest
        ' start.
        For I = 1 To Model.NNGESGlobal
            Select Case Model.AnalysisType
                Case ModelDataBase.AnalysisTypeType.Modal2D
                    Model.TimeSteps(0, FieldValueType.DisplacementX, I) = 0.0#
                    Model.TimeSteps(0, FieldValueType.DisplacementY, I) = 0.0#
                Case ModelDataBase.AnalysisTypeType.ModalBeam2D
                    Model.TimeSteps(0, FieldValueType.DisplacementX, I) = 0.0#
                    Model.TimeSteps(0, FieldValueType.DisplacementY, I) = 0.0#
                    Model.TimeSteps(0, FieldValueType.RotationZ, I) = 0.0#
                Case ModelDataBase.AnalysisTypeType.Modal3D3
                    Model.TimeSteps(0, FieldValueType.DisplacementX, I) = 0.0#
                    Model.TimeSteps(0, FieldValueType.DisplacementY, I) = 0.0#
                    Model.TimeSteps(0, FieldValueType.DisplacementZ, I) = 0.0#
                Case ModelDataBase.AnalysisTypeType.Modal3D6
                    Model.TimeSteps(0, FieldValueType.DisplacementX, I) = 0.0#
                    Model.TimeSteps(0, FieldValueType.DisplacementY, I) = 0.0#
                    Model.TimeSteps(0, FieldValueType.DisplacementZ, I) = 0.0#
                    Model.TimeSteps(0, FieldValueType.RotationX, I) = 0.0#
                    Model.TimeSteps(0, FieldValueType.RotationY, I) = 0.0#
                    Model.TimeSteps(0, FieldValueType.RotationZ, I) = 0.0#
            End Select
        Next I
        For J = 1 To Model.NumberOfTimeSteps
            ' Steps the decimator rejects are integrated but not stored or reported.
            If decimator.UseIt(J, J * Model.TimeStepSize) Then
                Thread.ReportProgress(CInt(J / Model.NumberOfTimeSteps * 100))
                Model.TimeSteps.TimeValue(J) = J * Model.TimeStepSize
                For NodeIndex = 1 To Model.NNGESGlobal
                    For NodePointer = 1 To Model.GetDOFsPerNode
                        ' Global DOF number. For node 3 in Modal3D6, NodePointer 2 gives 2·6 + 2 =
                        ' 14.
                        DOFIndex = (NodeIndex - 1) * Model.GetDOFsPerNode + NodePointer
                        TEMP = 0
                        For Modewise = 1 To numberOfModes
                            ' Modal superposition: for example, shape values 0.2 and −0.1 with
                            ' modal displacements 3 and 4 give 0.6 − 0.4 = 0.2.
                            TEMP = TEMP + VR(Equations.ConvertOrigDOFToShrunkDOF(DOFIndex), Modewise) * U(Modewise, J)
                        Next Modewise
                        Select Case Model.AnalysisType
                            ' NodePointer is the offset within the node and picks the field in the
                            ' same order as the DOF list: X, Y, then Z or RotZ, then the
                            ' rotations.
                            Case ModelDataBase.AnalysisTypeType.Modal2D
                                If NodePointer = 1 Then
                                    Model.TimeSteps(J, FieldValueType.DisplacementX, NodeIndex) = TEMP
                                End If
                                If NodePointer = 2 Then
                                    Model.TimeSteps(J, FieldValueType.DisplacementY, NodeIndex) = TEMP
                                End If
                            Case ModelDataBase.AnalysisTypeType.ModalBeam2D
                                If NodePointer = 1 Then
                                    Model.TimeSteps(J, FieldValueType.DisplacementX, NodeIndex) = TEMP
                                End If
                                If NodePointer = 2 Then
                                    Model.TimeSteps(J, FieldValueType.DisplacementY, NodeIndex) = TEMP
                                End If
                                If NodePointer = 3 Then
                                    Model.TimeSteps(J, FieldValueType.RotationZ, NodeIndex) = TEMP
                                End If
                            Case ModelDataBase.AnalysisTypeType.Modal3D3
                                If NodePointer = 1 Then
                                    Model.TimeSteps(J, FieldValueType.DisplacementX, NodeIndex) = TEMP
                                End If
                                If NodePointer = 2 Then
                                    Model.TimeSteps(J, FieldValueType.DisplacementY, NodeIndex) = TEMP
                                End If
                                If NodePointer = 3 Then
                                    Model.TimeSteps(J, FieldValueType.DisplacementZ, NodeIndex) = TEMP
                                End If
                            Case ModelDataBase.AnalysisTypeType.Modal3D6
                                If NodePointer = 1 Then
                                    Model.TimeSteps(J, FieldValueType.DisplacementX, NodeIndex) = TEMP
                                End If
                                If NodePointer = 2 Then
                                    Model.TimeSteps(J, FieldValueType.DisplacementY, NodeIndex) = TEMP
                                End If
                                If NodePointer = 3 Then
                                    Model.TimeSteps(J, FieldValueType.DisplacementZ, NodeIndex) = TEMP
                                End If
                                If NodePointer = 4 Then
                                    Model.TimeSteps(J, FieldValueType.RotationX, NodeIndex) = TEMP
                                End If
                                If NodePointer = 5 Then
                                    Model.TimeSteps(J, FieldValueType.RotationY, NodeIndex) = TEMP
                                End If
                                If NodePointer = 6 Then
                                    Model.TimeSteps(J, FieldValueType.RotationZ, NodeIndex) = TEMP
                                End If
                        End Select
                    Next NodePointer
                Next NodeIndex
            End If
        Next J
    End Sub
End Module
