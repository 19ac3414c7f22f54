' Runs a linear static analysis. It picks the DOF and load types for the kind of analysis,
' assembles element stiffness, and adds every load for every load step: point masses, spring
' preloads, gravity, centrifugal, thermal and model loads. It then applies node transformations,
' coupled and cyclic DOFs and constraints, and solves. Order matters: all loads, thermal ones
' included, go in before constraints, and after the solve the transformations are undone in
' reverse order before results are read. The solution is read from Equations.PLOAD by node, DOF
' and load case and written to the model's node field values, optionally followed by reaction
' forces.
Option Strict On
Module SolverStatic
    Private Thread As System.ComponentModel.BackgroundWorker
#Region "static"
    Public Sub SolveStatic(ByRef Model As ModelData, ByVal BackGroundThread As System.ComponentModel.BackgroundWorker, ByVal loadVectorFile As String, ByVal stiffnessFile As String)
        Thread = BackGroundThread

        Dim Equations As New EquationsKuEqualsF
        Dim numberOfDOFs As Integer = Model.GetDOFsPerNode
        ' Keeps one column of loads and results per load step; each node takes numberOfDOFs
        ' consecutive entries.
        Equations.Initialize(Model.NNGESGlobal, numberOfDOFs, Model.NSTEPGlobal)
        Dim Solvable As SolvableKuEqualsF = Nothing
        ' Each case lists the displacement types and then the matching force types, one per DOF;
        ' axisymmetric passes True and uses Invalid in place of rotation and moment.
        Select Case Model.AnalysisType
            Case ModelData.AnalysisTypeType.Static2D
                Solvable = New SolvableKuEqualsF(Equations, Model.GetDOFsPerNode, False, _
                                                 PointLoadType.DisplX, _
                                                 PointLoadType.DisplY, _
                                                 PointLoadType.RotZ, _
                                                 PointLoadType.ForceX, _
                                                 PointLoadType.ForceY, _
                                                 PointLoadType.MomZ)
            Case ModelData.AnalysisTypeType.StaticAxi
                Solvable = New SolvableKuEqualsF(Equations, Model.GetDOFsPerNode, True, _
                                                 PointLoadType.DisplX, _
                                                 PointLoadType.DisplY, _
                                                 PointLoadType.Invalid, _
                                                 PointLoadType.ForceX, _
                                                 PointLoadType.ForceY, _
                                                 PointLoadType.Invalid)
            Case ModelData.AnalysisTypeType.Static3D
                ' Three DOFs per node means translations only; any other count takes the six-DOF
                ' list with rotations and moments.
                If Model.GetDOFsPerNode = 3 Then
                    Solvable = New SolvableKuEqualsF(Equations, Model.GetDOFsPerNode, False, _
                                                     PointLoadType.DisplX, _
                                                     PointLoadType.DisplY, _
                                                     PointLoadType.DisplZ, _
                                                     PointLoadType.ForceX, _
                                                     PointLoadType.ForceY, _
                                                     PointLoadType.ForceZ)
                Else
                    Solvable = New SolvableKuEqualsF(Equations, Model.GetDOFsPerNode, False, _
                                                     PointLoadType.DisplX, _
                                                     PointLoadType.DisplY, _
                                                     PointLoadType.DisplZ, _
                                                     PointLoadType.RotX, _
                                                     PointLoadType.RotY, _
                                                     PointLoadType.RotZ, _
                                                     PointLoadType.ForceX, _
                                                     PointLoadType.ForceY, _
                                                     PointLoadType.ForceZ, _
                                                     PointLoadType.MomX, _
                                                     PointLoadType.MomY, _
                                                     PointLoadType.MomZ)
                End If
        End Select

        'Add node mases to loads
        Dim coupledDofsDC As CoupledDofCollection = Model.CoupledDeepCopy

        ' Point masses become gravity and centrifugal nodal loads here, before any constraint is
        ' applied.
        ApplyNodeMasses(Model, Solvable)

        'initialise the cyclic symmetry part of the solver
        Dim cyclalDOFs As New NodePropertyCollection
        ' Adds cyclic symmetry pairs to the copy of coupled DOFs and collects the node
        ' transformations they need in cyclalDOFs; each pair is then registered as master and
        ' slave.
        Model.CyclicSymmetryInitialiseForSolver(coupledDofsDC, cyclalDOFs)
        For lc As Integer = 1 To coupledDofsDC.Count
            Solvable.AddMasterSlave(coupledDofsDC(lc), coupledDofsDC.MasterDOF(lc), coupledDofsDC.SlaveNode(lc), coupledDofsDC.SlaveDOF(lc))
        Next

        Message("Assembling matrix")
        'Assemble matrix
        Equations.AllocateMatrix(Model.ElementListForSolver)
        For element As Integer = 1 To Model.NEGESGlobal
            If Thread.CancellationPending Then Exit Sub
            ' Reports integer percent of elements done; for example, element 37 of 200 reports
            ' 3700 \ 200 = 18.
            Thread.ReportProgress(element * 100 \ Model.NEGESGlobal, "")
            ElementMatrices.ApplyElementStatic(Model.Element(element), Model.AnalysisType, Model.Element(element).Material, Solvable)
        Next
        ' Spring preloads only add loads, so they run in a separate loop after all stiffness is
        ' assembled.
        For element As Integer = 1 To Model.NEGESGlobal
            SpringPreload(Model, element, Model.Element(element).Material, Solvable)
        Next

        ElementMatrices.GravityLoadVectors(Model, Solvable)
        ElementMatrices.CentrifugalLoadVectors(Model, Solvable)

        'We have now assembled the stiffness matrix 
        'and all loads are in the load vector
        'Set initial thermal strains in load vector 
        'This must be done before constraints are applied
        Dim TempStrains As New ThermalStrain(Model.NNGESGlobal, Model.NSTEPGlobal)
        ' Thermal loads are first gathered into TempStrains and then turned into nodal loads on
        ' Solvable.
        Model.ApplyLoads(TempStrains, Nothing)
        TempStrains.Apply(Model, Solvable)

        Model.ApplyLoads(Solvable, Nothing)

        If Model.Out_reaction Then
            ' This runs while no constraint has been applied yet, because it comes before the
            ' constraint steps below.
            Solvable.PrepareForReactionForces()
        End If

        'add constraints
        Message("Applying constraints")
        ' Applies node-property rotations first, then those from cyclic symmetry; coupling and
        ' constraints come only after both.
        TransformNodes(Model, Equations, Model.NodePropertiesDeepCopy)
        TransformNodes(Model, Equations, cyclalDOFs)
        Equations.CoupleDOF()
        ApplyCyclicConstraints(Model, Solvable)
        Model.ApplyConstraints(Solvable)
        Equations.FillZeros()

        ' An empty file name skips the write; write errors are reported and the analysis carries
        ' on.
        If stiffnessFile <> "" Then
            Message("Writing matrix to file " & stiffnessFile)
            Try
                If Model.Out_SquareMatrixStiffness Then
                    Equations.WriteMatrixToFileDense(stiffnessFile)
                Else
                    Equations.WriteMatrixToFileSparse(stiffnessFile)
                End If
            Catch ex As Exception
                Message("Error writing to file")
            End Try
        End If
        If loadVectorFile <> "" Then
            Message("Writing load vector to file " & loadVectorFile)
            Try
                Equations.WriteVectorToFile(loadVectorFile)
            Catch ex As Exception
                Message("Error writing to file")
            End Try
        End If

        If Thread.CancellationPending Then Exit Sub
        Message("Solving matrix")
        If Equations.Solve(Thread) = False Then
            ' A cancelled run exits quietly and any other solver failure is reported; in both
            ' cases SolverSucceeded is not set.
            If Thread.CancellationPending = False Then
                Message("Error in matrix solver")
            End If
            Exit Sub
        End If

        'matrix successfully solved

        Equations.UnCoupleDOF()
        ' This is the reverse of the transform sequence: cyclic first, then node properties, after
        ' uncoupling.
        UnTransformNodes(Model, Equations, cyclalDOFs)
        UnTransformNodes(Model, Equations, Model.NodePropertiesDeepCopy)

        Dim fieldValue As FieldValueType
        ' Solved values are read from PLOAD at (node - 1) * numberOfDOFs + dof; with 3 DOFs, node
        ' 4 and DOF 2 this gives 11. With no named load cases, only column 1 is kept.
        If Model.LoadCases.Count = 0 Then
            For dof As Integer = 1 To numberOfDOFs
                fieldValue = Model.ConvertDOFToFieldValue(dof)
                For node As Integer = 1 To Model.NNGESGlobal
                    Model.NodeFieldValue(fieldValue, node) = Equations.PLOAD((node - 1) * numberOfDOFs + dof, 1)
                Next
            Next dof
        Else
            ' Each load case number maps to its name and to its own PLOAD column.
            For lc As Integer = 1 To Model.LoadCases.Count
                For dof As Integer = 1 To numberOfDOFs
                    fieldValue = Model.ConvertDOFToFieldValue(dof)
                    For node As Integer = 1 To Model.NNGESGlobal
                        Model.LoadCases.NodeFieldValue(Model.LoadCases.NameFromNumber(lc), fieldValue, node) = Equations.PLOAD((node - 1) * numberOfDOFs + dof, lc)
                    Next
                Next
            Next
        End If

        If Model.Out_reaction Then
            'this is not appropriate for cyclic symmetry
            Message("Finding reaction forces")
            Solvable.ReactionForces(Model, -1)
        End If
        SolverSucceeded = True
    End Sub

    ''' <summary>
    ''' Scatters an element load matrix into the global loads. Local row (loc - 1) * n + dof maps to
    ''' global row (LOK(loc) - 1) * n + dof, where n is DOFs per node; for example, n = 3, loc 2,
    ''' LOK(2) = 7 and dof 1 send row 4 to row 19, for every load case.
    ''' </summary>
    Private Sub AddElementLoadVector(ByVal equations As EquationsKuEqualsF, ByVal EType As Integer, ByVal LOK() As Integer, ByVal ppl1(,) As Double)
        Dim Row As Integer
        Dim Glob As Integer
        For loc As Integer = 1 To EType
            For dof As Integer = 1 To equations.DOFsPerNode
                Glob = LOK(loc) * equations.DOFsPerNode - equations.DOFsPerNode + dof
                Row = loc * equations.DOFsPerNode - equations.DOFsPerNode + dof
                For lc As Integer = 1 To equations.NumberOfLoadCases
                    equations.AddLoad(Glob, ppl1(Row, lc), lc)
                Next
            Next dof
        Next
    End Sub

    ''' <summary>
    ''' Adds equal and opposite axial preload forces at the two nodes of a LINE2 spring element and
    ''' skips other elements. Only 2D and 3D static analyses compute forces; any other type applies
    ''' zeros. PL holds node 1 X, Y, Z at indices 1 to 3 and node 2 at 4 to 6, and the same forces
    ''' go into every load step.
    ''' </summary>
    Private Sub SpringPreload(ByRef Model As ModelData, ByRef elemID As Integer, ByVal material As MaterialWrapper, ByVal equations As ISolvable)
        Dim PL(6) As Double
        Dim MyElement As ElementWrapper = Model.Element(elemID)
        If MyElement.Shape = ShapeType.LINE2 And material.MechanicalType = MechanicalPropertiesType.Spring Then
            If Model.AnalysisType = ModelData.AnalysisTypeType.Static2D Then
                Spring2dPreload(MyElement, PL, material)
            ElseIf Model.AnalysisType = ModelData.AnalysisTypeType.Static3D Then
                Spring3dPreLoad(MyElement, PL, material)
            End If
            For lc As Integer = 1 To Model.NSTEPGlobal
                For i As Integer = 1 To 2
                    equations.ApplyLoad(MyElement(i), PointLoadType.ForceX, PL((i - 1) * 3 + 1), lc)
                    equations.ApplyLoad(MyElement(i), PointLoadType.ForceY, PL((i - 1) * 3 + 2), lc)
                    equations.ApplyLoad(MyElement(i), PointLoadType.ForceZ, PL((i - 1) * 3 + 3), lc)
                Next
            Next
        End If
    End Sub

    Private Sub Message(ByVal MsgText As String)
        Thread.ReportProgress(0, MsgText)
    End Sub

    ''' <summary>
    ''' The force magnitude is k * L * (L0 - L) / L, which equals k * (L0 - L), where L is the
    ''' element length and L0 is the value stored under MaterialProp.LastMechanical; without that
    ''' value PL stays zero. For example, k 100, L 2 and L0 2.5 along X give PreLoad 50, PL(1) = -50
    ''' and PL(4) = 50.
    ''' </summary>
    Private Sub Spring2dPreload(ByVal ThisElement As ElementWrapper, ByRef PL() As Double, ByVal material As MaterialWrapper)
        Dim x As Double
        Dim y As Double
        Dim dx As Double
        Dim dy As Double
        Dim initialLength As Double
        Dim PreLoad As Double
        Dim SpringConstant As Double
        Array.Clear(PL, 0, PL.Length)
        If material.HasProp(MaterialProp.LastMechanical) Then
            SpringConstant = material(MaterialProp.SpringConstant)
            dx = ThisElement.GetX(2) - ThisElement.GetX(1)
            dy = ThisElement.GetY(2) - ThisElement.GetY(1)
            initialLength = ThisElement.Length2D
            x = dx / initialLength
            y = dy / initialLength
            ' initialLength is reused here: the direction above was taken from the element length,
            ' and from now on the variable holds the stored material value.
            initialLength = material(MaterialProp.LastMechanical)
            PreLoad = SpringConstant * ThisElement.Length2D * (initialLength - ThisElement.Length2D) / ThisElement.Length2D
            'PL is the force vector returned from this subroutine
            'PreLoad is for convenience calculating PL
            PL(1) = -x * PreLoad
            ' Z entries 3 and 6 stay zero in 2D.
            PL(2) = -y * PreLoad
            PL(4) = x * PreLoad
            PL(5) = y * PreLoad
        End If
    End Sub

    ''' <summary>
    ''' Works like the 2D case with a Z component: deltaL is (L0 - L) / L, so preload equals k * (L0
    ''' - L). Each node force is the unit vector (dx, dy, dz) / L times preload, negative at node 1
    ''' and positive at node 2; without a LastMechanical value PL stays zero.
    ''' </summary>
    Private Sub Spring3dPreLoad(ByVal ThisElement As ElementWrapper, ByRef PL() As Double, ByVal material As MaterialWrapper)
        Dim dx As Double
        Dim dy As Double
        Dim dz As Double
        Dim L As Double
        Dim SpringConstant As Double
        Array.Clear(PL, 0, PL.Length)
        If material.HasProp(MaterialProp.LastMechanical) Then
            SpringConstant = material(MaterialProp.SpringConstant)
            dx = ThisElement.GetX(2) - ThisElement.GetX(1)
            dy = ThisElement.GetY(2) - ThisElement.GetY(1)
            dz = ThisElement.GetZ(2) - ThisElement.GetZ(1)
            L = ThisElement.Length3D
            Dim deltaL As Double = (material(MaterialProp.LastMechanical) - L) / L
            Dim preload As Double = SpringConstant * L * deltaL
            'PL is the force vector returned from this subroutine
            'preload is for convenience of calculating PL
            PL(1) = -dx / L * preload
            PL(2) = -dy / L * preload
            PL(3) = -dz / L * preload
            PL(4) = dx / L * preload
            PL(5) = dy / L * preload
            PL(6) = dz / L * preload
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Turns each PointMass node property into nodal loads for every load step. Each load is the
    ''' mass times the gravity components, plus mass * omega^2 * coordinate in the directions normal
    ''' to the chosen CentrifugalAxis; axis values not handled add no centrifugal load. For example,
    ''' mass 2, omega 3 and radial position 0.5 give 2 * 9 * 0.5 = 9.
    ''' </summary>
    Private Sub ApplyNodeMasses(ByVal Model As ModelData, ByVal Equations As ISolvable)
        Dim PointMass As NodePropertyCollection.APointLoad
        Dim node As Integer
        Dim radialPosition As Double
        PointMass = Model.GetFirstNodeProperty()
        Do While PointMass.Type <> PointLoadType.Invalid
            If PointMass.Type = PointLoadType.PointMass Then
                For lc As Integer = 1 To Model.NSTEPGlobal
                    node = PointMass.Node
                    Select Case Model.AnalysisType
                        ' Axisymmetric uses only Y gravity and, for axis 2, the radial X term.
                        Case ModelData.AnalysisTypeType.StaticAxi
                            Equations.ApplyLoad(node, PointLoadType.ForceY, PointMass.Value * Model.GPS_gravY, lc)
                            Select Case Model.CentrifugalAxis
                                Case 2
                                    ' The model's default indexer value serves as the radial
                                    ' position.
                                    radialPosition = Model(node, False)
                                    Equations.ApplyLoad(node, PointLoadType.ForceX, PointMass.Value * Model.AngularVelocity ^ 2 * radialPosition, lc)
                            End Select
                        Case ModelData.AnalysisTypeType.Static2D
                            Equations.ApplyLoad(node, PointLoadType.ForceX, PointMass.Value * Model.GPS_gravX, lc)
                            Equations.ApplyLoad(node, PointLoadType.ForceY, PointMass.Value * Model.GPS_gravY, lc)
                            Select Case Model.CentrifugalAxis
                                Case 1
                                    Equations.ApplyLoad(node, PointLoadType.ForceY, PointMass.Value * Model.AngularVelocity ^ 2 * Model.YGlobal(node, False), lc)
                                Case 2
                                    radialPosition = Model(node, False)
                                    Equations.ApplyLoad(node, PointLoadType.ForceX, PointMass.Value * Model.AngularVelocity ^ 2 * radialPosition, lc)
                                Case 3
                                    radialPosition = Model(node, False)
                                    Equations.ApplyLoad(node, PointLoadType.ForceX, PointMass.Value * Model.AngularVelocity ^ 2 * radialPosition, lc)
                                    Equations.ApplyLoad(node, PointLoadType.ForceY, PointMass.Value * Model.AngularVelocity ^ 2 * Model.YGlobal(node, False), lc)
                            End Select
                        Case ModelData.AnalysisTypeType.Static3D
                            Equations.ApplyLoad(node, PointLoadType.ForceX, PointMass.Value * Model.GPS_gravX, lc)
                            Equations.ApplyLoad(node, PointLoadType.ForceY, PointMass.Value * Model.GPS_gravY, lc)
                            Equations.ApplyLoad(node, PointLoadType.ForceZ, PointMass.Value * Model.GPS_gravZ, lc)
                            ' In 3D, axis 1 loads Y and Z, axis 2 loads X and Z, and axis 3 loads
                            ' X and Y.
                            Select Case Model.CentrifugalAxis
                                Case 1
                                    Equations.ApplyLoad(node, PointLoadType.ForceY, PointMass.Value * Model.AngularVelocity ^ 2 * Model.YGlobal(node, False), lc)
                                    Equations.ApplyLoad(node, PointLoadType.ForceZ, PointMass.Value * Model.AngularVelocity ^ 2 * Model.ZGlobal(node, False), lc)
                                Case 2
                                    radialPosition = Model(node, False)
                                    Equations.ApplyLoad(node, PointLoadType.ForceZ, PointMass.Value * Model.AngularVelocity ^ 2 * Model.ZGlobal(node, False), lc)
                                    Equations.ApplyLoad(node, PointLoadType.ForceX, PointMass.Value * Model.AngularVelocity ^ 2 * radialPosition, lc)
                                Case 3
                                    radialPosition = Model(node, False)
                                    Equations.ApplyLoad(node, PointLoadType.ForceX, PointMass.Value * Model.AngularVelocity ^ 2 * radialPosition, lc)
                                    Equations.ApplyLoad(node, PointLoadType.ForceY, PointMass.Value * Model.AngularVelocity ^ 2 * Model.YGlobal(node, False), lc)
                            End Select
                    End Select
                Next
            End If
            PointMass = Model.GetNextNodeProperty()
        Loop
    End Sub

    ''' <summary>
    ''' Applies node rotations from a property collection: in 3D all RX rotations, then all RY, then
    ''' for every analysis type all RZ. Each axis gets a full pass, so no Y rotation comes before an
    ''' X one. The axis number 1, 2 or 3 is passed along with the property value.
    ''' </summary>
    Private Sub TransformNodes(ByVal Model As ModelData, ByVal Equations As EquationsKuEqualsF, ByVal AllNodeProps As NodePropertyCollection)
        Dim MyNodeProp As NodePropertyCollection.APointLoad
        If Model.AnalysisType = ModelData.AnalysisTypeType.Static3D Then
            MyNodeProp = AllNodeProps.GetFirst()
            Do While MyNodeProp.Type <> PointLoadType.Invalid
                If MyNodeProp.Type = PointLoadType.TransformRX Then
                    Equations.TransformNode(MyNodeProp.Node, 1, MyNodeProp.Value)
                End If
                MyNodeProp = AllNodeProps.GetNext
            Loop
            MyNodeProp = AllNodeProps.GetFirst()
            Do While MyNodeProp.Type <> PointLoadType.Invalid
                If MyNodeProp.Type = PointLoadType.TransformRY Then
                    Equations.TransformNode(MyNodeProp.Node, 2, MyNodeProp.Value)
                End If
                MyNodeProp = AllNodeProps.GetNext
            Loop
        End If
        MyNodeProp = AllNodeProps.GetFirst()
        Do While MyNodeProp.Type <> PointLoadType.Invalid
            If MyNodeProp.Type = PointLoadType.TransformRZ Then
                Equations.TransformNode(MyNodeProp.Node, 3, MyNodeProp.Value)
            End If
            MyNodeProp = AllNodeProps.GetNext
        Loop
    End Sub

    ''' <summary>
    ''' With cyclic symmetry, each node on the symmetry axis is held in the two directions
    ''' perpendicular to the axis and left free along it.
    ''' </summary>
    Private Sub ApplyCyclicConstraints(ByVal Model As ModelData, ByVal equations As ISolvable)
        If Model.HasCyclicSymmetry Then
            For Lock As Integer = 1 To Model.NNGESGlobal
                If Model.NodeOnAxis(Lock) Then
                    Select Case Model.CyclicAxisFast()
                        Case 1 'x
                            equations.ApplyConstraint(Lock, PointLoadType.DisplY, 0) 'no normal constraint
                            equations.ApplyConstraint(Lock, PointLoadType.DisplZ, 0) 'no normal constraint
                        Case 2 'y
                            equations.ApplyConstraint(Lock, PointLoadType.DisplZ, 0) 'no normal constraint
                            equations.ApplyConstraint(Lock, PointLoadType.DisplX, 0) 'no normal constraint
                        Case 3 'z
                            equations.ApplyConstraint(Lock, PointLoadType.DisplX, 0) 'no normal constraint
                            equations.ApplyConstraint(Lock, PointLoadType.DisplY, 0) 'no normal constraint
                    End Select
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Undoes TransformNodes in reverse order, Z then Y then X, because rotations about different
    ''' axes only cancel when the last one applied is undone first.
    ''' </summary>
    Private Sub UnTransformNodes(ByVal Model As ModelData, ByVal Equations As EquationsKuEqualsF, ByVal AllNodeProps As NodePropertyCollection)
        Dim MyNodeProp As NodePropertyCollection.APointLoad
        MyNodeProp = AllNodeProps.GetFirst()
        Do While MyNodeProp.Type <> PointLoadType.Invalid
            If MyNodeProp.Type = PointLoadType.TransformRZ Then
                Equations.UnTransformNode(MyNodeProp.Node, 3, MyNodeProp.Value)
            End If
            MyNodeProp = AllNodeProps.GetNext
        Loop
        If Model.AnalysisType = ModelData.AnalysisTypeType.Static3D Then
            MyNodeProp = AllNodeProps.GetFirst()
            Do While MyNodeProp.Type <> PointLoadType.Invalid
                If MyNodeProp.Type = PointLoadType.TransformRY Then
                    Equations.UnTransformNode(MyNodeProp.Node, 2, MyNodeProp.Value)
                End If
                MyNodeProp = AllNodeProps.GetNext
            Loop
            MyNodeProp = AllNodeProps.GetFirst()
            Do While MyNodeProp.Type <> PointLoadType.Invalid
                If MyNodeProp.Type = PointLoadType.TransformRX Then
                    Equations.UnTransformNode(MyNodeProp.Node, 1, MyNodeProp.Value)
                End If
                MyNodeProp = AllNodeProps.GetNext
            Loop
        End If
    End Sub

End Module
