''' <summary>
''' Adapts node-and-dof-type requests from the ISolvable interface to several back ends: a symmetric
''' K·u=F system, a diagonal system, an eigenvalue system, an unsymmetric system, a modal-response
''' accumulator and a plain load collection. Most classes number equations as (nodeId − 1) ×
''' DofsPerNode + local position, where the local position is the place of the dof type among the
''' meanings given to the constructor, and they return −1 for an unknown type so that callers skip
''' it. Constraints and loads go into the back end, and element matrices are scattered into it where
''' it holds a matrix. The K·u=F and diagonal classes also record constrained dofs. After
''' PrepareForReactionForces has been called, ReactionForces uses those records to compute the
''' residual force at each constrained dof and store it on the model.
''' </summary>
Friend Class SolvableKuEqualsF

    Implements ISolvable

    ''' <summary>
    ''' The K·u=F system that receives constraints, loads and upper-triangle stiffness terms;
    ''' ReactionForces also reads its PLOAD and a arrays and calls DiveBomb.
    ''' </summary>
    Private Equations As EquationsKuEqualsF
    ''' <summary>
    ''' Node id → constrained dof types, used as a set: the Integer value is always 0, and
    ''' constraining the same dof again records it once. ReactionForces walks this to know where
    ''' reactions exist.
    ''' </summary>
    Private ConstrainedDofs As New Dictionary(Of Integer, Dictionary(Of PointLoadType, Integer))
    ''' <summary>
    ''' Snapshot of Equations.PLOAD indexed (global dof, load case), taken by
    ''' PrepareForReactionForces and subtracted in ReactionForces.
    ''' </summary>
    Private PLOADreaction(,) As Double
    ''' <summary>
    ''' Snapshot of Equations.a from PrepareForReactionForces, copied back into Equations.a at the
    ''' start of ReactionForces.
    ''' </summary>
    Private KaReaction() As Double
    Private DofsPerNode As Integer
    ''' <summary>
    ''' Constraint dof types for local positions 1 to 6 on a node; positions beyond DofsPerNode are
    ''' never assigned and keep the enum's default value.
    ''' </summary>
    Private Dof1, Dof2, Dof3, Dof4, Dof5, Dof6 As PointLoadType
    ''' <summary>
    ''' Load dof types for the same local positions, so a load type and a constraint type given at
    ''' the same position share one equation number.
    ''' </summary>
    Private LoadDof1, LoadDof2, LoadDof3, LoadDof4, LoadDof5, LoadDof6 As PointLoadType
    Private Axisymmetric As Boolean

    ''' <summary>
    ''' dofMeanings must hold at least 2 × dofsPerNode entries: first the constraint types by
    ''' position, then the load types in the same order. With dofsPerNode = 2 and (DisplX, DisplY,
    ''' ForceX, ForceY), Dof1 = DisplX, Dof2 = DisplY, LoadDof1 = ForceX and LoadDof2 = ForceY.
    ''' Fewer entries throw an index-out-of-range error, and only the first six positions are used.
    ''' </summary>
    Public Sub New(ByVal equations As EquationsKuEqualsF, ByVal dofsPerNode As Integer, ByVal axisymmetric As Boolean, ByVal ParamArray dofMeanings() As PointLoadType)
        Me.Equations = equations
        Me.DofsPerNode = dofsPerNode
        Me.Axisymmetric = axisymmetric
        If dofsPerNode >= 1 Then Dof1 = dofMeanings(0)
        If dofsPerNode >= 2 Then Dof2 = dofMeanings(1)
        If dofsPerNode >= 3 Then Dof3 = dofMeanings(2)
        If dofsPerNode >= 4 Then Dof4 = dofMeanings(3)
        If dofsPerNode >= 5 Then Dof5 = dofMeanings(4)
        If dofsPerNode >= 6 Then Dof6 = dofMeanings(5)
        If dofsPerNode >= 1 Then LoadDof1 = dofMeanings(dofsPerNode + 0)
        If dofsPerNode >= 2 Then LoadDof2 = dofMeanings(dofsPerNode + 1)
        If dofsPerNode >= 3 Then LoadDof3 = dofMeanings(dofsPerNode + 2)
        If dofsPerNode >= 4 Then LoadDof4 = dofMeanings(dofsPerNode + 3)
        If dofsPerNode >= 5 Then LoadDof5 = dofMeanings(dofsPerNode + 4)
        If dofsPerNode >= 6 Then LoadDof6 = dofMeanings(dofsPerNode + 5)
    End Sub

    ''' <summary>
    ''' Select Case takes the first matching position. For example, with DofsPerNode = 3, node 4 and
    ''' a type at position 2, the result is 4×3 − 3 + 2 = 11; equations are 1-based.
    ''' </summary>
    Private Function GetGlobalDof(ByVal nodeId As Integer, ByVal dof As PointLoadType) As Integer
        Dim localDof As Integer
        Select Case dof
            Case Dof1
                localDof = 1
            Case Dof2
                localDof = 2
            Case Dof3
                localDof = 3
            Case Dof4
                localDof = 4
            Case Dof5
                localDof = 5
            Case Dof6
                localDof = 6
            Case Else
                localDof = 0
        End Select
        If localDof = 0 Then
            Return -1
        Else
            Return (nodeId * DofsPerNode) - DofsPerNode + localDof
        End If
    End Function

    ''' <summary>
    ''' Same numbering as GetGlobalDof but matched against the load types, so ForceX at position 1
    ''' lands on the same equation as DisplX at position 1.
    ''' </summary>
    Private Function GetGlobalLoadDof(ByVal nodeId As Integer, ByVal dof As PointLoadType) As Integer
        Dim localDof As Integer
        Select Case dof
            Case LoadDof1
                localDof = 1
            Case LoadDof2
                localDof = 2
            Case LoadDof3
                localDof = 3
            Case LoadDof4
                localDof = 4
            Case LoadDof5
                localDof = 5
            Case LoadDof6
                localDof = 6
            Case Else
                localDof = 0
        End Select
        If localDof = 0 Then
            Return -1
        Else
            Return (nodeId * DofsPerNode) - DofsPerNode + localDof
        End If
    End Function

    ''' <summary>
    ''' Unknown dof types are ignored silently; accepted ones are passed to the system and
    ''' remembered for ReactionForces.
    ''' </summary>
    Public Sub ApplyConstraint(ByVal nodeId As Integer, ByVal dof As PointLoadType, ByVal value As Double) Implements ISolvable.ApplyConstraint
        Dim globalDof As Integer = GetGlobalDof(nodeId, dof)
        If globalDof >= 0 Then ' not an unused dof
            Equations.AddConstraint(globalDof, value)
            ' note the constrained dof for reaction forces if needed
            If Not ConstrainedDofs.ContainsKey(nodeId) Then
                ConstrainedDofs(nodeId) = New Dictionary(Of PointLoadType, Integer)
            End If
            ConstrainedDofs(nodeId)(dof) = 0
        End If
    End Sub

    ''' <summary>
    ''' loadCaseId selects the column of the system's load matrix that the value goes into; unknown
    ''' load types are dropped.
    ''' </summary>
    Public Sub ApplyLoad(ByVal nodeId As Integer, ByVal dof As PointLoadType, ByVal value As Double, ByVal loadCaseId As Integer) Implements ISolvable.ApplyLoad
        Dim globalDof As Integer = GetGlobalLoadDof(nodeId, dof)
        If globalDof >= 0 Then ' not an unused dof
            ' For axisymmetric models the load is divided by 2π, so 10 becomes about 1.5915;
            ' ReactionForces multiplies by 2π to return to full-circle values.
            If Axisymmetric Then
                ' convert 1 for Fourier harmonic
                Equations.AddLoad(globalDof, value / (2 * Math.PI), loadCaseId)
            Else
                Equations.AddLoad(globalDof, value, loadCaseId)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scatters an element matrix into the global matrix. Element rows use the element's own
    ''' DofsPerNode, while global rows use this solvable's. An element with fewer dofs per node
    ''' therefore fills the first positions of each node. Example: element 2 dofs/node, system 3,
    ''' element node 2 → global node 5, J1 = 2 gives Jrow = 4 and IROW = 14.
    ''' </summary>
    Public Sub ApplyStiffnessMatrix(ByVal matrix As ElementMatrix) Implements ISolvable.ApplyStiffnessMatrix
        Dim Jcol, ICOL As Integer     'stores column numbers
        Dim Jrow, IROW As Integer     'stores row number
        For JNOD1 As Integer = 1 To matrix.NumberOfNodes
            For JNOD2 As Integer = 1 To matrix.NumberOfNodes
                For J1 As Integer = 1 To matrix.DofsPerNode
                    Jrow = (JNOD1 - 1) * matrix.DofsPerNode + J1
                    IROW = (matrix.GlobalNode(JNOD1) - 1) * DofsPerNode + J1
                    For J2 As Integer = 1 To matrix.DofsPerNode
                        Jcol = (JNOD2 - 1) * matrix.DofsPerNode + J2
                        ICOL = (matrix.GlobalNode(JNOD2) - 1) * DofsPerNode + J2
                        ' Terms below the diagonal are skipped; the iteration with JNOD1/JNOD2 and
                        ' J1/J2 swapped supplies matrix(Jcol, Jrow) to the mirrored upper entry
                        ' instead.
                        If ICOL >= IROW Then 'symmetric -> only save above diag
                            Equations(IROW, ICOL) += matrix(Jrow, Jcol)
                        End If
                    Next J2
                Next J1
            Next JNOD2
        Next JNOD1
    End Sub

    ''' <summary>
    ''' Clones the load matrix and solution vector so later solver steps cannot change the copies;
    ''' this must be called before ReactionForces, whose first line otherwise hits a null reference.
    ''' </summary>
    Public Sub PrepareForReactionForces()
        Me.PLOADreaction = CType(Equations.PLOAD.Clone(), Double(,))
        Me.KaReaction = CType(Equations.a.Clone(), Double())
    End Sub

    Public Sub ReactionForces(ByVal Model As Lisa8.ModelData, Optional ByVal timeStep As Integer = -1)
        ' Reinstates the captured a vector before DiveBomb is read, so the result depends on the
        ' state at PrepareForReactionForces and not on what happened after it.
        Array.Copy(Me.KaReaction, Equations.a, Me.KaReaction.Length) ' Restore solution vector with sum(KA(prestressed))=PLOAD2

        ' compute reaction forces for any model
        Dim GDOF As Integer
        Dim FF As Double
        ' Load cases are numbered 1 to NSTEPGlobal. When a timeStep is given or there are no named
        ' load cases, every case writes the same slot, so the value from the last case remains.
        For [IS] As Integer = 1 To Model.NSTEPGlobal ' Loop for all load cases

            ' Loop over all unloaded nodes, sum(KA)-PLOAD for each dof.
            For Each INODS As Integer In ConstrainedDofs.Keys
                For Each typeOfDof As PointLoadType In ConstrainedDofs(INODS).Keys

                    GDOF = GetGlobalDof(INODS, typeOfDof)
                    ' Reaction = value from DiveBomb minus the load that was applied at that dof;
                    ' for example 120 − 20 = 100 at this support for this case.
                    FF = Equations.DiveBomb(GDOF, [IS]) - Me.PLOADreaction(GDOF, [IS])

                    ' Uses the model's flag rather than the constructor's Axisymmetric, so the two
                    ' must agree for this to undo the 2π division in ApplyLoad; 1.5915 becomes
                    ' about 10.
                    If Model.IsAxisymmetric Then
                        FF *= 2 * Math.PI ' convert Fourier harmonic from 1 to 2pi
                    End If

                    Dim FL_IGNOR2 As PointLoadType
                    ' The reaction is stored under the force or moment type that matches the
                    ' constrained displacement or rotation; any other constrained type throws
                    ' E698334.
                    Select Case typeOfDof
                        Case PointLoadType.DisplX
                            FL_IGNOR2 = PointLoadType.ForceX
                        Case PointLoadType.DisplY
                            FL_IGNOR2 = PointLoadType.ForceY
                        Case PointLoadType.DisplZ
                            FL_IGNOR2 = PointLoadType.ForceZ
                        Case PointLoadType.RotX
                            FL_IGNOR2 = PointLoadType.MomX
                        Case PointLoadType.RotY
                            FL_IGNOR2 = PointLoadType.MomY
                        Case PointLoadType.RotZ
                            FL_IGNOR2 = PointLoadType.MomZ
                        Case Else
                            Throw New Exception("E698334")
                    End Select
                    ' Destination priority: an explicit time step (≥ 0), then the named load case
                    ' found by its number, then the model-level reaction table.
                    If timeStep > -1 Then
                        Model.TimeSteps.ReactionForce(timeStep, INODS, FL_IGNOR2) = FF
                    ElseIf Model.LoadCases.Count > 0 Then
                        Model.LoadCases.ReactionForce(Model.LoadCases.NameFromNumber([IS]), INODS, FL_IGNOR2) = FF
                    Else
                        Model.ReactionForces(INODS, FL_IGNOR2) = FF
                    End If

                Next typeOfDof
            Next INODS

        Next [IS]
    End Sub

    ''' <summary>
    ''' Ties the slave equation to the master equation in the system; the pair is skipped if either
    ''' dof type has no position on this solvable.
    ''' </summary>
    Public Sub AddMasterSlave(ByVal masterNode As Integer, ByVal masterDof As PointLoadType, ByVal slaveNode As Integer, ByVal slaveDof As PointLoadType)
        Dim globalMasterDof As Integer = GetGlobalDof(masterNode, masterDof)
        Dim globalSlaveDof As Integer = GetGlobalDof(slaveNode, slaveDof)
        If (globalMasterDof > -1) And (globalSlaveDof > -1) Then
            Equations.AddMasterSlave(globalMasterDof, globalSlaveDof)
        End If
    End Sub

End Class

''' <summary>
''' Applies constraints and loads to a diagonal system held in two caller-supplied arrays, with up
''' to three dofs per node and no element matrices. Arrays are reference types, so every write here
''' changes the caller's arrays directly.
''' </summary>
Friend Class SolvableDiagonal

    Implements ISolvable

    ''' <summary>
    ''' Diagonal matrix entries indexed by global dof.
    ''' </summary>
    Private Matrix() As Double
    Private LoadVector() As Double
    Private ConstrainedDofs As New Dictionary(Of Integer, Dictionary(Of PointLoadType, Integer))
    Private MatrixReaction() As Double
    Private LoadVectorReaction() As Double
    Private DofsPerNode As Integer
    Private Dof1, Dof2, Dof3 As PointLoadType
    Private LoadDof1, LoadDof2, LoadDof3 As PointLoadType
    Private Axisymmetric As Boolean

    ''' <summary>
    ''' dofMeanings uses the same layout as in SolvableKuEqualsF: dofsPerNode constraint types, then
    ''' the same number of load types in matching order.
    ''' </summary>
    Public Sub New(ByVal matrix() As Double, ByVal loadVector() As Double, ByVal dofsPerNode As Integer, ByVal isAxiSymmetric As Boolean, ByVal ParamArray dofMeanings() As PointLoadType)
        Me.Matrix = matrix
        Me.LoadVector = loadVector
        Me.DofsPerNode = dofsPerNode
        Me.Axisymmetric = isAxiSymmetric
        If dofsPerNode >= 1 Then Dof1 = dofMeanings(0)
        If dofsPerNode >= 2 Then Dof2 = dofMeanings(1)
        If dofsPerNode >= 3 Then Dof3 = dofMeanings(2)
        If dofsPerNode >= 1 Then LoadDof1 = dofMeanings(dofsPerNode + 0)
        If dofsPerNode >= 2 Then LoadDof2 = dofMeanings(dofsPerNode + 1)
        If dofsPerNode >= 3 Then LoadDof3 = dofMeanings(dofsPerNode + 2)
    End Sub

    Private Function GetGlobalDof(ByVal nodeId As Integer, ByVal dof As PointLoadType) As Integer
        Dim localDof As Integer
        Select Case dof
            Case Dof1
                localDof = 1
            Case Dof2
                localDof = 2
            Case Dof3
                localDof = 3
            Case Else
                localDof = 0
        End Select
        If localDof = 0 Then
            Return -1
        Else
            Return (nodeId * DofsPerNode) - DofsPerNode + localDof
        End If
    End Function

    Private Function GetGlobalLoadDof(ByVal nodeId As Integer, ByVal dof As PointLoadType) As Integer
        Dim localDof As Integer
        Select Case dof
            Case LoadDof1
                localDof = 1
            Case LoadDof2
                localDof = 2
            Case LoadDof3
                localDof = 3
            Case Else
                localDof = 0
        End Select
        If localDof = 0 Then
            Return -1
        Else
            Return (nodeId * DofsPerNode) - DofsPerNode + localDof
        End If
    End Function

    Public Sub ApplyConstraint(ByVal nodeId As Integer, ByVal dof As PointLoadType, ByVal value As Double) Implements ISolvable.ApplyConstraint
        Dim globalDof As Integer = GetGlobalDof(nodeId, dof)
        If globalDof >= 0 Then ' not an unused dof

            ' With diagonal 1 and right-hand side equal to value, the solved entry equals value.
            ' This overwrites any load already added at that dof, while loads applied later add on
            ' top of value.
            Me.Matrix(globalDof) = 1 ' make diagonal for constrained dof 1
            Me.LoadVector(globalDof) = value ' load vector is constraint value

            ' note the constrained dof for reaction forces if needed
            If Not ConstrainedDofs.ContainsKey(nodeId) Then
                ConstrainedDofs(nodeId) = New Dictionary(Of PointLoadType, Integer)
            End If
            ConstrainedDofs(nodeId)(dof) = 0
        End If
    End Sub

    ''' <summary>
    ''' Loads accumulate into the single load vector; loadCaseId is not used because the diagonal
    ''' system has only one case.
    ''' </summary>
    Public Sub ApplyLoad(ByVal nodeId As Integer, ByVal dof As PointLoadType, ByVal value As Double, ByVal loadCaseId As Integer) Implements ISolvable.ApplyLoad
        Dim globalDof As Integer = GetGlobalLoadDof(nodeId, dof)
        If globalDof >= 0 Then ' not an unused dof
            If Me.Axisymmetric Then
                ' convert 1 for Fourier harmonic
                LoadVector(globalDof) += value / (2 * Math.PI)
            Else
                LoadVector(globalDof) += value
            End If
        End If
    End Sub

    Public Sub ApplyStiffnessMatrix(ByVal matrix As ElementMatrix) Implements ISolvable.ApplyStiffnessMatrix
        ' no need for diagonal solvables
    End Sub

    ''' <summary>
    ''' Clones the current load vector and diagonal. The clones reflect whatever constraints and
    ''' loads were applied up to this call, so when it is called decides what ReactionForces
    ''' computes.
    ''' </summary>
    Public Sub PrepareForReactionForces()
        Me.LoadVectorReaction = CType(Me.LoadVector.Clone(), Double())
        Me.MatrixReaction = CType(Me.Matrix.Clone(), Double())
    End Sub

    Public Sub ReactionForces(ByVal Model As Lisa8.ModelData, ByRef timeStep As Integer)
        Dim globalDof As Integer
        Dim nodeId As Integer
        Dim typeOfDof As PointLoadType
        Dim reactionForce As Double

        For Each nodeId In ConstrainedDofs.Keys
            For Each typeOfDof In ConstrainedDofs(nodeId).Keys
                Dim type As PointLoadType

                globalDof = GetGlobalDof(nodeId, typeOfDof)
                ' Snapshot diagonal × current LoadVector entry − snapshot load, e.g. 50 × 0.2 − 4
                ' = 6. The current LoadVector is expected to hold solved values by then.
                reactionForce = (Me.MatrixReaction(globalDof) * Me.LoadVector(globalDof)) - Me.LoadVectorReaction(globalDof)

                If Model.IsAxisymmetric Then
                    reactionForce *= 2 * Math.PI ' convert Fourier harmonic from 1 to 2pi
                End If

                ' Only the three displacement types are mapped to forces here; rotations are not
                ' handled by this class.
                Select Case typeOfDof
                    Case PointLoadType.DisplX
                        type = PointLoadType.ForceX
                    Case PointLoadType.DisplY
                        type = PointLoadType.ForceY
                    Case PointLoadType.DisplZ
                        type = PointLoadType.ForceZ
                End Select

                ' Always written to a time-step slot; timeStep is passed ByRef but never changed.
                Model.TimeSteps.ReactionForce(timeStep, nodeId, type) = reactionForce

            Next typeOfDof
        Next nodeId
    End Sub

End Class

''' <summary>
''' Builds the stiffness matrix of an eigenvalue system and turns zero-valued constraints into
''' moving the dof to the end of the system; loads are ignored.
''' </summary>
Friend Class SolvableEigenValue
    Implements ISolvable

    Private Equations As EquationsEigenvalue
    Private DofsPerNode As Integer
    Private Dof1, Dof2, Dof3, Dof4, Dof5, Dof6 As PointLoadType

    ''' <summary>
    ''' Here dofMeanings lists only constraint types, up to six, read by array length; dofsPerNode
    ''' is given separately and drives the numbering.
    ''' </summary>
    Public Sub New(ByVal equations As EquationsEigenvalue, ByVal dofsPerNode As Integer, ByVal ParamArray dofMeanings() As PointLoadType)
        Me.Equations = equations
        Me.DofsPerNode = dofsPerNode
        If UBound(dofMeanings) >= 0 Then Me.Dof1 = dofMeanings(0)
        If UBound(dofMeanings) >= 1 Then Me.Dof2 = dofMeanings(1)
        If UBound(dofMeanings) >= 2 Then Me.Dof3 = dofMeanings(2)
        If UBound(dofMeanings) >= 3 Then Me.Dof4 = dofMeanings(3)
        If UBound(dofMeanings) >= 4 Then Me.Dof5 = dofMeanings(4)
        If UBound(dofMeanings) >= 5 Then Me.Dof6 = dofMeanings(5)
    End Sub

    Private Function GetGlobalDof(ByVal nodeId As Integer, ByVal dof As PointLoadType) As Integer
        Dim localDof As Integer
        Select Case dof
            Case Dof1
                localDof = 1
            Case Dof2
                localDof = 2
            Case Dof3
                localDof = 3
            Case Dof4
                localDof = 4
            Case Dof5
                localDof = 5
            Case Dof6
                localDof = 6
            Case Else
                localDof = 0
        End Select
        If localDof = 0 Then
            Return -1
        Else
            Return (nodeId * DofsPerNode) - DofsPerNode + localDof
        End If
    End Function

    Public Sub ApplyConstraint(ByVal nodeId As Integer, ByVal dof As PointLoadType, ByVal value As Double) Implements ISolvable.ApplyConstraint
        Dim globalDof As Integer = GetGlobalDof(nodeId, dof)
        ' Only zero constraints are honoured; a nonzero prescribed value is dropped because there
        ' is nothing to move for it.
        If globalDof >= 0 AndAlso value = 0 Then
            Equations.MoveDOFToEnd(globalDof)
        End If
    End Sub

    Public Sub ApplyLoad(ByVal nodeId As Integer, ByVal dof As PointLoadType, ByVal value As Double, ByVal loadCaseId As Integer) Implements ISolvable.ApplyLoad
    End Sub

    ''' <summary>
    ''' Unlike the K·u=F class, every term is added, including those below the diagonal, so
    ''' StiffnessReal receives the full matrix.
    ''' </summary>
    Public Sub ApplyStiffnessMatrix(ByVal matrix As ElementMatrix) Implements ISolvable.ApplyStiffnessMatrix
        Dim Jcol, ICOL As Integer     'stores column numbers
        Dim Jrow, IROW As Integer     'stores row number
        For JNOD1 As Integer = 1 To matrix.NumberOfNodes
            For JNOD2 As Integer = 1 To matrix.NumberOfNodes
                For J1 As Integer = 1 To matrix.DofsPerNode
                    Jrow = (JNOD1 - 1) * matrix.DofsPerNode + J1
                    IROW = (matrix.GlobalNode(JNOD1) - 1) * DofsPerNode + J1
                    For J2 As Integer = 1 To matrix.DofsPerNode
                        Jcol = (JNOD2 - 1) * matrix.DofsPerNode + J2
                        ICOL = (matrix.GlobalNode(JNOD2) - 1) * DofsPerNode + J2
                        Equations.StiffnessReal(IROW, ICOL) += matrix(Jrow, Jcol)
                    Next J2
                Next J1
            Next JNOD2
        Next JNOD1
    End Sub

    Public Sub AddMasterSlave(ByVal masterNode As Integer, ByVal masterDof As PointLoadType, ByVal slaveNode As Integer, ByVal slaveDof As PointLoadType)
        Dim globalMasterDof As Integer = GetGlobalDof(masterNode, masterDof)
        Dim globalSlaveDof As Integer = GetGlobalDof(slaveNode, slaveDof)
        If (globalMasterDof > -1) And (globalSlaveDof > -1) Then
            Equations.AddMasterSlave(globalMasterDof, globalSlaveDof)
        End If
    End Sub

    ''' <summary>
    ''' Moves a dof to the end without needing a constraint value, using the same dof numbering as
    ''' ApplyConstraint.
    ''' </summary>
    Public Sub MoveDOFToEnd(ByVal nodeId As Integer, ByVal dof As PointLoadType)
        Dim globalDof As Integer = GetGlobalDof(nodeId, dof)
        If globalDof > -1 Then
            Equations.MoveDOFToEnd(globalDof)
        End If
    End Sub

End Class

''' <summary>
''' Numbers equations for nodes that carry different numbers of dofs. Set each node's count through
''' the default property, then call Initialize to build the start addresses. Only after that do
''' GetGlobalDof, ApplyConstraint and NumberOfDofs give valid results.
''' </summary>
Friend Class SolvableUnsymmetric
    Implements ISolvable

    Private Equations As EquationsUnsymmetric
    ''' <summary>
    ''' First global equation number of each node, 1-based, filled by Initialize.
    ''' </summary>
    Public NADFM() As Integer
    ''' <summary>
    ''' Number of dofs on each node, set through the default property.
    ''' </summary>
    Private NODFM() As Integer
    Private NTOTV As Integer
    Private NumberOfNodes As Integer

    Public Sub New(ByVal equations As EquationsUnsymmetric, ByVal numberOfNodes As Integer)
        Me.Equations = equations
        Me.NumberOfNodes = numberOfNodes
        ' ReDim(n) gives indices 0 to n; nodes are 1-based and index 0 is unused.
        ReDim NADFM(numberOfNodes)
        ReDim NODFM(numberOfNodes)
    End Sub

    Public Sub ApplyConstraint(ByVal nodeId As Integer, ByVal dof As PointLoadType, ByVal value As Double) Implements ISolvable.ApplyConstraint
        Dim globalDof As Integer = GetGlobalDof(nodeId, dof)
        If globalDof >= 0 Then ' not an unused dof
            Equations.AddConstraint(globalDof, value)
        End If
    End Sub

    ''' <summary>
    ''' Lets callers write solvable(nodeId) = 3 to set a node's dof count before Initialize.
    ''' </summary>
    Default Public Property NumberOfDofsOnNode(ByVal nodeId As Integer) As Integer
        Get
            Return NODFM(nodeId)
        End Get
        Set(ByVal Value As Integer)
            NODFM(nodeId) = Value
        End Set
    End Property

    ''' <summary>
    ''' VelX is always the node's first equation. Pressure exists only on 3-dof nodes, as the second
    ''' equation, and VelY follows it. Example: NADFM = 7 with 3 dofs gives VelX 7, Pressure 8 and
    ''' VelY 9; with 2 dofs it gives VelX 7, VelY 8 and Pressure −1.
    ''' </summary>
    Public ReadOnly Property GetGlobalDof(ByVal nodeId As Integer, ByVal dof As PointLoadType) As Integer
        Get
            Select Case dof
                Case PointLoadType.VelX
                    Return NADFM(nodeId)
                Case PointLoadType.VelY
                    If NODFM(nodeId) = 2 Then
                        Return NADFM(nodeId) + 1
                    Else
                        Return NADFM(nodeId) + 2
                    End If
                Case PointLoadType.Pressure
                    If NODFM(nodeId) = 3 Then
                        Return NADFM(nodeId) + 1
                    Else
                        Return -1
                    End If
                Case Else
                    Return -1
            End Select
        End Get
    End Property

    Public Sub Initialize()

        ' Running sum of the dof counts: counts 2, 3, 2 give NADFM 1, 3, 6 and NTOTV = 6 + 2 − 1 =
        ' 7.
        NADFM(1) = 1 ' Update column height addresses
        For I As Integer = 2 To Me.NumberOfNodes
            NADFM(I) = NADFM(I - 1) + NODFM(I - 1)
        Next
        NTOTV = NADFM(Me.NumberOfNodes) + NODFM(Me.NumberOfNodes) - 1  ' total DOF

    End Sub

    ''' <summary>
    ''' Returns 0 until Initialize has run.
    ''' </summary>
    Public Function NumberOfDofs() As Integer
        Return NTOTV
    End Function

    Public Sub ApplyLoad(ByVal nodeId As Integer, ByVal dof As PointLoadType, ByVal value As Double, ByVal loadCaseId As Integer) Implements ISolvable.ApplyLoad
        ' nothing to do here
    End Sub

    Public Sub ApplyStiffnessMatrix(ByVal matrix As ElementMatrix) Implements ISolvable.ApplyStiffnessMatrix
        ' nothing to do here in unsymmetric case. Meant for heat flux or convection elements
    End Sub

End Class

''' <summary>
''' Projects nodal loads onto mode shapes to build modal forces for one time step. Each accepted
''' load adds X(dof, mode) × value to WN(mode, time step) for every mode. Dof numbers are mapped
''' through the eigenvalue system into the numbering that X uses.
''' </summary>
Friend Class SolvableModalResponse
    Implements ISolvable

    ''' <summary>
    ''' Modal force array indexed (mode, time step); it is the caller's array and is updated in
    ''' place.
    ''' </summary>
    Private WN(,) As Double
    ''' <summary>
    ''' Mode-shape array indexed (converted dof, mode).
    ''' </summary>
    Private X(,) As Double
    Private TimeStepId As Integer
    Private NumberOfModes As Integer
    Private LoadDof1, LoadDof2, LoadDof3, LoadDof4, LoadDof5, LoadDof6 As PointLoadType
    Private DofsPerNode As Integer
    Private Equations As EquationsEigenvalue

    ''' <summary>
    ''' dofMeanings here holds only load types, and their count becomes DofsPerNode for the
    ''' numbering.
    ''' </summary>
    Public Sub New(ByVal equations As EquationsEigenvalue, ByVal WN(,) As Double, ByVal X(,) As Double, ByVal numberOfModes As Integer, ByVal ParamArray dofMeanings() As PointLoadType)
        Me.Equations = equations
        Me.WN = WN
        Me.X = X
        Me.NumberOfModes = numberOfModes
        If UBound(dofMeanings) >= 0 Then LoadDof1 = dofMeanings(0)
        If UBound(dofMeanings) >= 1 Then LoadDof2 = dofMeanings(1)
        If UBound(dofMeanings) >= 2 Then LoadDof3 = dofMeanings(2)
        If UBound(dofMeanings) >= 3 Then LoadDof4 = dofMeanings(3)
        If UBound(dofMeanings) >= 4 Then LoadDof5 = dofMeanings(4)
        If UBound(dofMeanings) >= 5 Then LoadDof6 = dofMeanings(5)
        DofsPerNode = dofMeanings.Length
    End Sub

    Private Function GetGlobalDof(ByVal nodeId As Integer, ByVal dof As PointLoadType) As Integer
        Dim localDof As Integer
        Select Case dof
            Case LoadDof1
                localDof = 1
            Case LoadDof2
                localDof = 2
            Case LoadDof3
                localDof = 3
            Case LoadDof4
                localDof = 4
            Case LoadDof5
                localDof = 5
            Case LoadDof6
                localDof = 6
            Case Else
                localDof = 0
        End Select
        If localDof = 0 Then
            Return -1
        Else
            Dim origEquations As Integer = (nodeId * DofsPerNode) - DofsPerNode + localDof
            ' Converts the original equation number into the system's shrunk numbering so that it
            ' indexes rows of X.
            Return Equations.ConvertOrigDOFToShrunkDOF(origEquations)
        End If
    End Function

    ''' <summary>
    ''' Must be set before the loads of a step are applied; until it is set, loads go into time-step
    ''' column 0.
    ''' </summary>
    Public Sub SetTimeStep(ByVal TimeStepId As Integer)
        Me.TimeStepId = TimeStepId
    End Sub

    Public Sub ApplyConstraint(ByVal nodeId As Integer, ByVal dof As PointLoadType, ByVal value As Double) Implements ISolvable.ApplyConstraint
        ' nothing to do here
    End Sub

    Public Sub ApplyLoad(ByVal nodeId As Integer, ByVal dof As PointLoadType, ByVal value As Double, ByVal loadCaseId As Integer) Implements ISolvable.ApplyLoad
        Dim globalDof As Integer = GetGlobalDof(nodeId, dof)
        If globalDof >= 0 Then ' not an unused dof
            ' Example with two modes, X(5,1) = 0.3, X(5,2) = −0.1 and value 10: WN(1,t) gains 3
            ' and WN(2,t) gains −1.
            For I As Integer = 1 To Me.NumberOfModes
                WN(I, Me.TimeStepId) += X(globalDof, I) * value
            Next
        End If
    End Sub

    Public Sub ApplyStiffnessMatrix(ByVal matrix As ElementMatrix) Implements ISolvable.ApplyStiffnessMatrix
        ' nothing to do here
    End Sub

End Class

''' <summary>
''' Gathers constraints and loads by node and dof type without solving, then writes them out as a
''' version-7 LIML file. Constraints overwrite and loads add up.
''' </summary>
Friend Class SolvableLoadCollection
    Implements ISolvable

    Private Loads As NodePropertyCollection
    Private MightHaveThermalStrain As Boolean

    Public Sub New(ByVal mightHaveThermalStrain As Boolean)
        Me.Loads = New NodePropertyCollection
        Me.MightHaveThermalStrain = mightHaveThermalStrain
    End Sub

    Public Sub ApplyConstraint(ByVal nodeId As Integer, ByVal dof As PointLoadType, ByVal value As Double) Implements ISolvable.ApplyConstraint
        ' A constraint replaces any earlier value stored for the same node and dof type.
        Loads(nodeId, dof) = value
    End Sub

    Public Sub ApplyLoad(ByVal nodeId As Integer, ByVal dof As PointLoadType, ByVal value As Double, ByVal loadCaseId As Integer) Implements ISolvable.ApplyLoad
        ' Loads of the same node and type add up across calls; loadCaseId is not used.
        Loads(nodeId, dof) = Loads(nodeId, dof) + value
    End Sub

    Public Sub ApplyStiffnessMatrix(ByVal matrix As ElementMatrix) Implements ISolvable.ApplyStiffnessMatrix
        ' no need for load solvables
    End Sub

    ''' <summary>
    ''' Write a limlfile v7 only with currently assembles loads
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub WriteLimlFileV7(ByVal Writer As System.XML.XmlWriter, ByVal inALoadCase As Boolean, ByVal convertTemperatures As Boolean)

        ' Outside a load case a filtered copy is written: force and moment types are dropped, and
        ' so is temperature when thermal strain is possible. Every other type is kept, and Loads
        ' itself is left unchanged.
        Dim loadsToWrite As NodePropertyCollection
        If Not inALoadCase Then
            ' Convert for Superelement -> other SE writing
            loadsToWrite = New NodePropertyCollection
            Dim apoind As NodePropertyCollection.APointLoad
            apoind = Loads.GetFirst
            ' GetFirst/GetNext walk the collection until a point load of type Invalid marks the
            ' end.
            Do Until apoind.Type = PointLoadType.Invalid
                If apoind.Type <> PointLoadType.ForceX And apoind.Type <> PointLoadType.ForceY And apoind.Type <> PointLoadType.ForceZ And apoind.Type <> PointLoadType.MomX And apoind.Type <> PointLoadType.MomY And apoind.Type <> PointLoadType.MomZ Then
                    ' Temperature survives only when MightHaveThermalStrain is False; all
                    ' non-temperature types pass this test.
                    If apoind.Type <> PointLoadType.Temperature Or Me.MightHaveThermalStrain = False Then
                        loadsToWrite(apoind.Node, apoind.Type) = apoind.Value
                    End If
                End If
                apoind = Loads.GetNext
            Loop
        Else
            ' Inside a load case the collected loads are written unfiltered, using the same
            ' instance.
            loadsToWrite = Loads
        End If
        loadsToWrite.WriteLimlFile(Writer, allowForReactions:=True, fileFormatVersion:=LimlFormatVersion.v7, MightHaveThermalStrain:=Me.MightHaveThermalStrain, convertTemperatures:=convertTemperatures)

    End Sub

End Class
