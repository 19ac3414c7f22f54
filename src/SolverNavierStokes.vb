' Solves the Navier-Stokes equations on a mesh of TRI6 and QUAD8 elements by assembling and
' solving over and over. Each pass rebuilds the unsymmetric system, handing the current estimate
' in PLOAD to element assembly, and solves it. ConvergeTest then compares the new solution in
' UGLOB with that estimate and moves the estimate toward it. Corner nodes carry X velocity,
' pressure and Y velocity, and other nodes carry only the two velocities; the same DOF order
' builds the element location tables and is used by PrintOut to read results back. Progress text
' and cancellation go through the BackgroundWorker kept in the module field Thread, which
' SolveNavierStokes must set before Message is called.
Option Strict On

Module SolverNavierStokes
    Private Thread As System.ComponentModel.BackgroundWorker
    Public Sub SolveNavierStokes(ByVal Model As ModelData, ByVal BackgroundThreadThread As System.ComponentModel.BackgroundWorker)
        Thread = BackgroundThreadThread
        Dim ITERGlobal As Integer
        Dim MAXIT As Integer
        Dim NEGESGlobal As Integer
        Dim NTOTV As Integer
        Dim PLOAD(), UGLOB() As Double

        Dim Equations As New EquationsUnsymmetric
        ' Wraps Equations and is indexed by node; each entry holds that node's DOF count until
        ' Initialize is called.
        Dim abstractEquations As New SolvableUnsymmetric(Equations, Model.NNGESGlobal)

        Dim converged As Boolean
        ITERGlobal = 0
        NEGESGlobal = Model.NEGESGlobal

        ' Hard cap on passes; the loop also ends as soon as ConvergeTest reports convergence.
        MAXIT = 10000

        'Assigement of DOF type
        For element As Integer = 1 To Model.NEGESGlobal
            ' Marks each element node as corner (1) or not (0); a node shared by several elements
            ' keeps the mark from the last element that visits it.
            For corner As Integer = 1 To Model.Element(element).EType
                If Model.Element(element).IsCorner(corner) Then
                    abstractEquations(Model.Element(element)(corner)) = 1
                Else
                    abstractEquations(Model.Element(element)(corner)) = 0
                End If
            Next corner
        Next element

        For node As Integer = 1 To Model.NNGESGlobal
            ' Adding 2 turns the marks into DOF counts: 3 for corner nodes (X velocity, pressure,
            ' Y velocity) and 2 for the others.
            abstractEquations(node) += 2
        Next node

        ' Called only once the counts are final; NTOTV is the resulting total, and PLOAD and UGLOB
        ' are used at indices 1 to NTOTV.
        abstractEquations.Initialize()
        NTOTV = abstractEquations.NumberOfDofs

        ReDim PLOAD(NTOTV), UGLOB(NTOTV)

        Dim prop As NodePropertyCollection.APointLoad
        Dim PointLoadTypeTemp As PointLoadType

        ' Start velocities seed the first estimate in PLOAD, and this pass runs first for that
        ' reason.
        prop = Model.GetFirstNodeProperty()
        Do While prop.Type <> PointLoadType.Invalid
            PointLoadTypeTemp = PointLoadType.Invalid
            Select Case prop.Type
                Case PointLoadType.StartVelX : PointLoadTypeTemp = PointLoadType.VelX
                Case PointLoadType.StartVelY : PointLoadTypeTemp = PointLoadType.VelY
            End Select
            If PointLoadTypeTemp <> PointLoadType.Invalid Then
                PLOAD(abstractEquations.GetGlobalDof(prop.Node, PointLoadTypeTemp)) = prop.Value
            End If
            prop = Model.GetNextNodeProperty()
        Loop

        ' Prescribed velocities are written second, so they override a start value on the same
        ' DOF.
        prop = Model.GetFirstNodeProperty()
        Do While prop.Type <> PointLoadType.Invalid
            PointLoadTypeTemp = PointLoadType.Invalid
            Select Case prop.Type
                Case PointLoadType.VelX : PointLoadTypeTemp = PointLoadType.VelX
                Case PointLoadType.VelY : PointLoadTypeTemp = PointLoadType.VelY
            End Select
            If PointLoadTypeTemp <> PointLoadType.Invalid Then
                PLOAD(abstractEquations.GetGlobalDof(prop.Node, PointLoadTypeTemp)) = prop.Value
            End If
            prop = Model.GetNextNodeProperty()
        Loop


        Do
            ITERGlobal += 1
            Thread.ReportProgress(0, "Increment " & CStr(ITERGlobal))
            ' The matrix is reset and rebuilt on every pass because element assembly receives the
            ' estimate in PLOAD, which changes between passes.
            Equations.Initialize(NTOTV)

            Dim LOK(,) As Integer
            ReDim LOK(Model.NEGESGlobal, 48)
            Dim offset As Integer
            For element As Integer = 1 To Model.NEGESGlobal
                Select Case Model.Element(element).Shape
                    ' Column 0 holds the element's DOF count: TRI6 has 3 corners x 3 + 3 mid-sides
                    ' x 2 = 15, and QUAD8 has 4 x 3 + 4 x 2 = 20. Columns from 1 on list the
                    ' global DOFs in local node order.
                    Case ShapeType.TRI6 : LOK(element, 0) = 15
                    Case ShapeType.QUAD8 : LOK(element, 0) = 20
                End Select
                offset = 1
                For corner As Integer = 1 To Model.Element(element).EType
                    If Model.Element(element).IsCorner(corner) Then
                        ' The corner order VelX, Pressure, VelY must match the offsets 0, 1 and 2
                        ' that PrintOut reads.
                        LOK(element, offset + 0) = abstractEquations.GetGlobalDof(Model.Element(element)(corner), PointLoadType.VelX)
                        LOK(element, offset + 1) = abstractEquations.GetGlobalDof(Model.Element(element)(corner), PointLoadType.Pressure)
                        LOK(element, offset + 2) = abstractEquations.GetGlobalDof(Model.Element(element)(corner), PointLoadType.VelY)
                        offset += 3
                    Else
                        LOK(element, offset + 0) = abstractEquations.GetGlobalDof(Model.Element(element)(corner), PointLoadType.VelX)
                        LOK(element, offset + 1) = abstractEquations.GetGlobalDof(Model.Element(element)(corner), PointLoadType.VelY)
                        offset += 2
                    End If
                Next corner
            Next element

            ' For each global DOF, this holds the list of elements touching its node, which
            ' AllocateMatrix uses together with LOK to reserve matrix storage.
            Dim columnForDof(NTOTV) As ArrayList
            For column As Integer = 1 To NTOTV
                columnForDof(column) = New ArrayList
            Next column
            For node As Integer = 1 To Model.NNGESGlobal
                Dim elements As ArrayList = Model.ElementsConnectedToNode(node)
                columnForDof(abstractEquations.GetGlobalDof(node, PointLoadType.VelX)) = elements
                If Model.IsMidSide(node) Then
                    columnForDof(abstractEquations.GetGlobalDof(node, PointLoadType.VelY)) = elements
                Else
                    columnForDof(abstractEquations.GetGlobalDof(node, PointLoadType.Pressure)) = elements
                    columnForDof(abstractEquations.GetGlobalDof(node, PointLoadType.VelY)) = elements
                End If

            Next node

            Equations.AllocateMatrix(columnForDof, LOK)

            For element As Integer = 1 To Model.NEGESGlobal
                ElementMatrices.ApplyElementNavierStokes(Equations, abstractEquations.NADFM, abstractEquations, PLOAD, Model.Element(element), Model.IsAxisymmetric)
            Next

            'Apply Constraints
            Model.ApplyConstraints(abstractEquations)
            'Solve the matrix and see if it worked and if we want to print
            Message("Solving Matrix")
            ' If the solver fails, the sub returns with no results and does not set
            ' SolverSucceeded.
            If Equations.Solve(Thread) = False Then
                Exit Sub
            End If

            'Reorganise results from the solver
            For node As Integer = 1 To NTOTV
                UGLOB(node) = Equations.Vector(node)
            Next node

            ' ConvergeTest also updates PLOAD in place, and that becomes the estimate for the next
            ' pass.
            If Thread.CancellationPending Then Exit Sub
            'Move results to output arrays and look to see if we've converged
            converged = ConvergeTest(Model, ITERGlobal, NTOTV, Model.GPF_TOL, UGLOB, PLOAD)


        Loop While converged = False And ITERGlobal < MAXIT

        ' Results come from UGLOB, the last raw solution, not from the relaxed estimate in PLOAD.
        PrintOut(Model, ITERGlobal, abstractEquations.NADFM, NEGESGlobal, Model.NNGESGlobal, UGLOB, PLOAD, abstractEquations)
        If converged = False Then
            Thread.ReportProgress(0, "Failed to converge")
        End If
        ' This is set even when the pass cap was reached, after the failure message.
        SolverSucceeded = True
    End Sub

    ''' <summary>
    ''' The relative change per DOF is |(new - old) / new|, skipping DOFs whose new value NonZero
    ''' rejects; any change above max(TOLER, 1e-11) fails the test. For example, new 2.0 and old 1.9
    ''' give 0.05, which fails with TOLER 0.01.
    ''' </summary>
    Private Function ConvergeTest(ByVal Model As ModelData, ByRef IITER As Integer, ByRef NTOTV As Integer, ByRef TOLER As Double, ByRef VARB1() As Double, ByRef VARB2() As Double) As Boolean
        Dim LARGE As Integer
        Dim ALOAD As Double
        ALOAD = 0
        ConvergeTest = True

        For GDOF As Integer = 1 To NTOTV
            If NonZero(VARB1(GDOF)) Then
                Dim change As Double = System.Math.Abs((VARB1(GDOF) - VARB2(GDOF)) / VARB1(GDOF))
                If change > System.Math.Max(TOLER, 1.0E-11) Then ConvergeTest = False
                If change > ALOAD Then
                    ALOAD = change
                    LARGE = GDOF
                End If
            End If
        Next
        Message("Largest change: " & CStr(CSng(ALOAD)))
        ' When converged, the estimate in VARB2 is left as it was.
        If ConvergeTest Then Exit Function

        If IITER = 1 Then
            'At 1st iteration set INITIAL variable = CHOSEN variable
            For GDOF As Integer = 1 To NTOTV
                VARB2(GDOF) = VARB1(GDOF)
            Next GDOF
        Else
            ' On later passes the estimate moves the fraction GPF_RELAX toward the new solution:
            ' old 1.0, new 2.0 and relax 0.5 give 1.5. A relax of 0 is treated as 1, which means
            ' full replacement.
            Dim GPF_RELAX As Double
            If Model.GPF_RELAX = 0 Then
                GPF_RELAX = 1.0
            Else
                GPF_RELAX = Model.GPF_RELAX
            End If
            For GDOF As Integer = 1 To NTOTV
                VARB2(GDOF) = VARB2(GDOF) + GPF_RELAX * (VARB1(GDOF) - VARB2(GDOF))
            Next
        End If
    End Function


    ''' <summary>
    ''' Copies the solution into per-node U, V and P columns using each node's DOF count. It then
    ''' fills pressure at non-corner nodes, which have no pressure DOF, with the mean of the
    ''' pressures at the local nodes before and after them in the element, wrapping from the last
    ''' back to the first. Finally it stores all three fields on the model.
    ''' </summary>
    Private Sub PrintOut(ByVal Model As ModelData, ByRef IITER As Integer, ByRef NADFM() As Integer, ByRef NELEM As Integer, ByRef NPOIN As Integer, ByRef VARB1() As Double, ByRef VARB2() As Double, ByVal abstractEquations As SolvableUnsymmetric)
        'From VARB1 to VARB2
        'Local Variables
        Dim IELEM As Integer      'Local  element  counter
        Dim ILOCL As Integer      'Local  element  node	counter
        Dim INODE As Integer      'Local  element  node	number
        Dim ILOCL2 As Integer      'Node	number	of	previous	node	in	element
        Dim ILOCL3 As Integer      'Node	number	of	next	node	in	element
        Dim KNODE3 As Integer      '
        Dim IPOIN As Integer      'Local	mesh	point	counter
        Dim IADDR As Integer      'Local	starting	address	for	retrieving	solution	fields
        Dim UVALU As Double      'Velocities value	in	the	x	direction	at	node	I
        Dim VVALU As Double      'Velocities value	in	the	y	direction	at	node	I
        Dim PVALU As Double      'Pressure	value	at	node	I
        Dim VARB2_2(,) As Double
        ReDim VARB2_2(NPOIN, 3)
        For IPOIN = 1 To NPOIN
            IADDR = NADFM(IPOIN)
            ' Three-DOF nodes hold pressure between the two velocities, matching the assembly
            ' order.
            If abstractEquations(IPOIN) = 3 Then
                UVALU = VARB1(IADDR + 0)
                VVALU = VARB1(IADDR + 2)
                PVALU = VARB1(IADDR + 1)
                VARB2_2(IPOIN, 1) = UVALU
                VARB2_2(IPOIN, 2) = VVALU
                VARB2_2(IPOIN, 3) = PVALU
            Else
                UVALU = VARB1(IADDR + 0)
                VVALU = VARB1(IADDR + 1)
                VARB2_2(IPOIN, 1) = UVALU
                VARB2_2(IPOIN, 2) = VVALU
            End If
        Next IPOIN
        For IELEM = 1 To NELEM
            For ILOCL = 1 To Model.Element(IELEM).EType
                If Not Model.Element(IELEM).IsCorner(ILOCL) Then
                    INODE = Model.Element(IELEM)(ILOCL)
                    ILOCL2 = Model.Element(IELEM)(ILOCL - 1)
                    ILOCL3 = ILOCL + 1
                    If ILOCL3 > Model.Element(IELEM).EType Then ILOCL3 = 1
                    KNODE3 = Model.Element(IELEM)(ILOCL3)
                    ' Mid-side pressures depend only on the corner values set in the first loop,
                    ' so that loop must finish first.
                    VARB2_2(INODE, 3) = (VARB2_2(ILOCL2, 3) + VARB2_2(KNODE3, 3)) / 2
                End If
            Next ILOCL
        Next IELEM

        For IPOIN = 1 To NPOIN
            Model.NodeFieldValue(FieldValueType.VelocityX, IPOIN) = VARB2_2(IPOIN, 1)
            Model.NodeFieldValue(FieldValueType.VelocityY, IPOIN) = VARB2_2(IPOIN, 2)
            Model.NodeFieldValue(FieldValueType.Pressure, IPOIN) = VARB2_2(IPOIN, 3)
        Next IPOIN
    End Sub

    ''' <summary>
    ''' Sends text only, with progress percentage 0.
    ''' </summary>
    Private Sub Message(ByVal MsgText As String)
        Thread.ReportProgress(0, MsgText)
    End Sub
End Module
