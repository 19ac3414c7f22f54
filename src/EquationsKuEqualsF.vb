Imports System.ComponentModel
Imports System.Runtime.InteropServices

Public Class EquationsKuEqualsF

    '---------------------------------------------------------------------
    ' Data describing assembly ([K]{u}={F})
    '---------------------------------------------------------------------
    Public MasterOf() As Integer
    ''' <summary>
    ''' Indexed (DOF, load case) from 1. Holds loads until Solve and displacements after it.
    ''' </summary>
    Public PLOAD(,) As Double
    Public GESDOF, DOFsPerNode, NumberOfNodes, NumberOfLoadCases As Integer
    '---------------------------------------------------------------------
    ' Unused variables
    '---------------------------------------------------------------------
    Private SkyLineTop() As Integer
    Private Halfbandwidth As Integer
    '---------------------------------------------------------------------
    ' Storage for matrix, using "upper triangular CRS" method
    '---------------------------------------------------------------------
    Public a() As Double 'Array holding matrix values
    ''' <summary>
    ''' One-based CRS indices. ia has GESDOF + 1 row starts, and ja holds the column of each entry
    ''' in a, ascending within each row.
    ''' </summary>
    Private ia(), ja() As Integer

    '---------------------------------------------------------------------
    ' Native solver
    '---------------------------------------------------------------------
    Public Shared Sub LISApardiso(ByRef n As Integer, <[In]()> ByVal a() As Double, <[In]()> ByVal ia() As Integer, <[In]()> ByVal ja() As Integer, ByRef nrhs As Integer, <[In]()> ByVal b(,) As Double, <Out()> ByVal x(,) As Double, ByRef error1 As Integer)
        LSolverB.NativeSolver.LISApardiso(n, a, ia, ja, nrhs, b, x, error1)
    End Sub

    '---------------------------------------------------------------------
    ' Routine to clear the values in the equation set
    ' Retains sparsity of equation set, but all values set to zero
    '---------------------------------------------------------------------
    Public Sub ClearValues()
        ' ReDim without Preserve gives a new zeroed array of the same length, while ia and ja keep
        ' the pattern.
        ReDim a(UBound(a))
    End Sub

    '---------------------------------------------------------------------
    ' Property to get / set an entry in the matrix.
    ' As only the upper triangle is stored, one or both entries should be in upper triangle
    ' but may or may not be non-zero.
    ' So:
    '      write: entry is set if it is in storage, ignored otherwise
    '      read: Value of entry if it is in storage, zero otherwise
    '---------------------------------------------------------------------
    Default Public Property Matrix(ByVal row As Double, ByVal col As Double) As Double
        Get
            Dim Result As Double
            Dim LowIndex, HighIndex As Integer
            Dim FirstRow, LastRow, TargetRow As Integer
            ' Reads are symmetric. The smaller index picks the stored row, so Matrix(5, 2) returns
            ' the stored (2, 5) entry. An index of 0 returns zero.
            If col < row Then
                LowIndex = CInt(col)
                HighIndex = CInt(row)
            Else
                LowIndex = CInt(row)
                HighIndex = CInt(col)
            End If
            If LowIndex > 0 Then
                ' FirstRow and LastRow are exclusive one-based bounds on the row's entries. For
                ' example, a row at one-based positions 5 to 7 gives FirstRow 4, LastRow 8 and a
                ' first probe at 6. When the bounds are adjacent, nothing is left to test. The
                ' search relies on ja being ascending within each row.
                FirstRow = ia(LowIndex - 1) - 1 ' "-1" given origin offset
                LastRow = ia(LowIndex) - 1 + 1 ' "-1" given origin offset, "+1" array in VB stops before last entry
                Do
                    TargetRow = (LastRow - FirstRow) \ 2
                    If TargetRow > 0 Then
                        TargetRow = FirstRow + TargetRow
                        If ja(TargetRow - 1) < HighIndex Then ' "-1" given origin offset
                            FirstRow = TargetRow
                        ElseIf ja(TargetRow - 1) > HighIndex Then
                            LastRow = TargetRow ' guaranteed LastRow>TargetRow, so break the deadlock
                        Else
                            Result = a(TargetRow - 1)
                            Exit Do
                        End If
                    Else ' Have ruled out all possibilities, so entry is zero
                        Result = 0
                        Exit Do
                    End If
                Loop
            End If
            Return Result
        End Get
        Set(ByVal value As Double)
            ' Writes are not symmetric. Only row's stored columns are searched, so an entry with
            ' col < row, or one outside the sparsity pattern, is silently dropped. Callers that
            ' change both halves write both (i, j) and (j, i).
            Dim FirstRow, LastRow, TargetRow As Integer
            FirstRow = ia(row - 1) - 1 ' "-1" given origin offset
            LastRow = ia(row) - 1 + 1 ' "-1" given origin offset, "+1" array in VB stops before last entry
            Do
                TargetRow = (LastRow - FirstRow) \ 2
                If TargetRow > 0 Then
                    TargetRow = FirstRow + TargetRow
                    If ja(TargetRow - 1) < col Then ' "-1" given origin offset
                        FirstRow = TargetRow
                    ElseIf ja(TargetRow - 1) > col Then
                        LastRow = TargetRow ' guaranteed LastRow>TargetRow, so break the deadlock
                    Else
                        a(TargetRow - 1) = value
                        Exit Do
                    End If
                Else ' Have ruled out all possibilities, so quit
                    Exit Do
                End If
            Loop

        End Set

    End Property
    '---------------------------------------------------------------------
    ' Routines to write matrix or vector to a file, useful for debugging,
    ' as many packages can read this data file, and also solve as easily as UMF90!
    '---------------------------------------------------------------------
    Public Sub WriteMatrixToFileDense(ByVal FileName As String)

        Dim i, j As Integer
        Dim FileOut As Integer
        Dim OutData As Text.StringBuilder
        FileOut = FreeFile()
        FileOpen(FileOut, FileName, OpenMode.Output)
        ' Writes the full symmetric matrix. Each entry costs a binary search, so the time grows
        ' with GESDOF squared.
        For j = 1 To GESDOF
            OutData = New Text.StringBuilder(2 * GESDOF)
            For i = 1 To GESDOF
                OutData = OutData.Append(CStr(Matrix(j, i)))
                If i < GESDOF Then OutData = OutData.Append(",")
            Next
            PrintLine(FileOut, OutData.ToString)
        Next
        FileClose(FileOut)
    End Sub
    Public Sub WriteMatrixToFileSparse(ByVal FileName As String)

        Dim i, j As Integer
        Dim FileOut As Integer
        Dim OutData As String
        FileOut = FreeFile()
        FileOpen(FileOut, FileName, OpenMode.Output)
        For j = 1 To GESDOF
            ' Writes only the stored upper triangle, as one-based row, column, value lines.
            For i = ia(j - 1) To ia(j) - 1
                OutData = j & "," & ja(i - 1) & "," & a(i - 1)
                PrintLine(FileOut, OutData)
            Next
        Next
        FileClose(FileOut)
    End Sub

    Public Sub WriteVectorToFile(ByVal FileName As String)

        Dim i, k As Integer
        Dim FileOut As Integer
        Dim OutData As Text.StringBuilder

        FileOut = FreeFile()
        FileOpen(FileOut, FileName, OpenMode.Output)
        ' One line per DOF with load cases comma-separated; after Solve these are displacements.
        For k = 1 To GESDOF
            OutData = New Text.StringBuilder(2 * NumberOfLoadCases)
            For i = 1 To NumberOfLoadCases
                OutData = OutData.Append(CStr(PLOAD(k, i)))
                If i < NumberOfLoadCases Then OutData = OutData.Append(",")
            Next
            PrintLine(FileOut, OutData.ToString)
        Next

        FileClose(FileOut)

    End Sub

    '---------------------------------------------------------------------
    ' Routine to solve the matrix equation [K]{u}={F}
    '---------------------------------------------------------------------
    Public Function Solve(ByVal Thread As BackgroundWorker) As Boolean
        ' Loads are transposed to (load case, DOF) with zero origin, so each load case fills one
        ' contiguous block of the native right-hand side. AnswerMatrix uses the same layout.
        Dim BPLOAD(NumberOfLoadCases - 1, GESDOF - 1) As Double
        Dim AnswerMatrix(NumberOfLoadCases - 1, GESDOF - 1) As Double
        Dim i, j, k, index As Integer

        For index = 1 To NumberOfLoadCases
            For i = 1 To GESDOF
                BPLOAD(index - 1, i - 1) = PLOAD(i, index)
            Next
        Next

        Dim WorkSpace As Integer
        WorkSpace = 1000 ' Initial WorkSpace memory allocation in MB 

        ' Can tune the memory available for the solver here
        ' Tn becomes (10 / 7) = 1.43 times faster than Tm when it doesn't run out of memory
        ' e.g. tm=3000 MB (runs out of memory so uses hard disk) run time=350s, tn=6000MB (no hard disk), run time=240s

        ' PARDISO TUNING routine

        ' Turn off annoying "pardiso_74.dat" file
        System.Environment.SetEnvironmentVariable("MKL_PARDISO_OOC_PATH", CommonCode.TempFolder & "LISA_Solver_OOC")
        Dim IsConverged As Boolean
        IsConverged = False
        Do
            ' The first time it runs, it tests to see how much RAM there is.  If not enough,
            ' then it returns an answer of -2.  This code will reduce the WorkSpace ready 
            ' for the next time the MKL Solver is run.  After running a number of times, 
            ' (usually less than 3 loops) it reduces down the RAM the pardiso uses until 
            ' it runs somewhere close to realtime, 
            ' Usually only available on 4,6,8,12,16,24,48,64,96 and 128 GB machines and above
            System.Environment.SetEnvironmentVariable("MKL_PARDISO_OOC_MAX_CORE_SIZE", CStr(WorkSpace))
            IsConverged = True
            ' Marker value that any written solution overwrites; the loop condition tests whether
            ' it survived the call.
            AnswerMatrix(0, 0) = 1.23456987654321E+248

            ' k receives the solver status: 0 means success, -2 means retry with less memory, and
            ' any other value ends the solve below. The budget variable above is set before every
            ' call, so each retry sees the lowered WorkSpace.
            LISApardiso(GESDOF, a, ia, ja, NumberOfLoadCases, BPLOAD, AnswerMatrix, k)

            If k = -2 Then
                ' If error = -2 here then not enough RAM
                ' Loop back and re-run with lower amount of RAM set for PARDISO
                If WorkSpace <= 100 Then
                    k = -9
                Else
                    WorkSpace = WorkSpace - 100
                End If
            End If
            ' Allow operator to cancel process
            If Thread.CancellationPending Then
                ' Cancellation is only seen after a solver call returns, so one full solve can run
                ' before this exits.
                Return False
            End If
        Loop While k = -2 Or AnswerMatrix(0, 0) = 1.23456987654321E+248 And k = 0

        If k <> 0 Then

            If k = -9 Then
                Thread.ReportProgress(0, "  Error: Insufficient memory for solver")
            Else
                Thread.ReportProgress(0, "  Error " & k)
            End If
            Return False
        End If

        ' On success PLOAD no longer holds loads: each entry becomes the displacement for that DOF
        ' and load case. On failure or cancel PLOAD keeps the loads.
        For index = 1 To NumberOfLoadCases
            For j = 1 To GESDOF
                PLOAD(j, index) = AnswerMatrix(index - 1, j - 1)
            Next
        Next

        Return True

    End Function

    '---------------------------------------------------------------------
    ' Routines to couple degrees of freedom
    ' Don't call CoupleDOF in Matrix coalescing as hack to reduce DOFS to 3
    '---------------------------------------------------------------------
    Public Sub AddMasterSlave(ByVal MasterDof As Integer, ByVal SlaveDof As Integer)
        ' Only one level of coupling is followed: CoupleDOF and UnCoupleDOF read MasterOf(slave)
        ' directly, with no lookup of the master's own master.
        MasterOf(SlaveDof) = MasterDof
    End Sub
    Public Sub CoupleDOF()

        Dim AddingRowK(GESDOF), AddingColL(GESDOF) As Double
        Dim AddingRowP(GESDOF), AddingColQ(GESDOF) As Double
        Dim i, j, k As Integer

        For i = 1 To GESDOF

            If MasterOf(i) <> i Then


                For j = 1 To GESDOF
                    AddingRowK(j) = Matrix(i, j)
                    AddingColL(j) = Matrix(j, i)
                    AddingRowP(j) = Matrix(MasterOf(i), j)
                    AddingColQ(j) = Matrix(j, MasterOf(i))
                Next

                For j = 1 To GESDOF
                    AddingRowP(j) = AddingRowP(j) + AddingRowK(j)
                Next
                ' With the steps below, the master's diagonal collects all four terms K(m,m) +
                ' K(s,m) + K(m,s) + K(s,s), where m is the master and s the slave.
                AddingColQ(MasterOf(i)) = AddingColQ(MasterOf(i)) + AddingRowK(MasterOf(i))
                AddingColL(MasterOf(i)) = AddingColL(MasterOf(i)) + AddingRowK(i)
                For j = 1 To GESDOF
                    AddingRowK(j) = 0
                Next
                ' The slave's own row and column end up all zero, diagonal included. Its load
                ' moves to the master below.
                AddingColQ(i) = 0 : AddingColL(i) = 0
                For j = 1 To GESDOF
                    AddingColQ(j) = AddingColQ(j) + AddingColL(j)
                Next
                AddingRowP(MasterOf(i)) = AddingRowP(MasterOf(i)) + AddingColL(MasterOf(i))
                For j = 1 To GESDOF
                    AddingColL(j) = 0
                Next
                AddingRowP(i) = 0 : AddingRowK(i) = 0

                ' Both the row and the column are written because the setter keeps only entries
                ' with column >= row. Row writes cover entries right of the diagonal, and column
                ' writes cover those above it. Entries outside the pattern are dropped, so the
                ' master's row must already hold the slave's neighbours, which AllocateMatrix
                ' adds.
                For j = 1 To GESDOF ' Copy Row P into place
                    Matrix(MasterOf(i), j) = AddingRowP(j)
                    Matrix(j, MasterOf(i)) = AddingColQ(j) ' Copy Col Q into place
                    Matrix(i, j) = AddingRowK(j)
                    Matrix(j, i) = AddingColL(j)
                Next
                For k = 1 To NumberOfLoadCases
                    PLOAD(MasterOf(i), k) = PLOAD(MasterOf(i), k) + PLOAD(i, k)
                    PLOAD(i, k) = 0
                Next

            End If
        Next
    End Sub

    ''' <summary>
    ''' After Solve, copies each master's displacement to its slaves. Uncoupled DOFs map to
    ''' themselves and are unchanged.
    ''' </summary>
    Public Sub UnCoupleDOF()

        Dim i, j As Integer

        For j = 1 To NumberOfLoadCases
            For i = 1 To GESDOF
                PLOAD(i, j) = PLOAD(MasterOf(i), j)
            Next
        Next

    End Sub

    '---------------------------------------------------------------------
    ' Routine to insert large values into zero leading diagonals (prevent divide by zero)
    '---------------------------------------------------------------------
    Public Sub FillZeros()

        Dim i, j As Integer
        For i = 1 To GESDOF
            If Matrix(i, i) = 0 Then
                ' A DOF with no stiffness gets a huge diagonal and zero load, so it solves to zero
                ' instead of leaving the matrix singular. The test is exact equality with zero.
                Matrix(i, i) = 1.0E+20
                For j = 1 To NumberOfLoadCases
                    PLOAD(i, j) = 0
                Next
            End If
        Next

    End Sub

    '---------------------------------------------------------------------
    ' Routine to add a load at a Degree of Freedom (DOF) - single value
    '---------------------------------------------------------------------
    Public Sub AddLoad(ByVal globalDof As Integer, ByVal value As Double, ByVal LoadCase As Integer)
        PLOAD(globalDof, LoadCase) = PLOAD(globalDof, LoadCase) + value
    End Sub

    '---------------------------------------------------------------------
    'Impose specific Constraint on DOF
    '---------------------------------------------------------------------
    Public Sub AddConstraint(ByVal globalDof As Integer, ByVal value As Double)

        Dim i, j, index As Integer
        Dim TempD As Double

        ' Constraining a slave acts on its master.
        globalDof = MasterOf(globalDof) 'make sure only deal with MasterOf DOFs

        ' Column entries above the diagonal live in earlier rows, so each one is found by search.
        ' Those at and right of the diagonal are read directly from row globalDof below. Both must
        ' move to the loads before the row and column are zeroed.
        For i = 1 To globalDof - 1 ' doesn’t do for globalDof as reaction only at MasterOf DOF
            TempD = Matrix(i, globalDof) * value
            For j = 1 To NumberOfLoadCases
                PLOAD(i, j) = PLOAD(i, j) - TempD
            Next j
        Next i

        For index = ia(globalDof - 1) To ia(globalDof) - 1 ' Handles getting rid of upper triangle of K
            For j = 1 To NumberOfLoadCases
                PLOAD(ja(index - 1), j) = PLOAD(ja(index - 1), j) - a(index - 1) * value
            Next
        Next index

        ' This overwrites the diagonal term subtracted above. With a unit diagonal and a zero row
        ' and column, the solved value equals value in every load case.
        For j = 1 To NumberOfLoadCases
            PLOAD(globalDof, j) = value
        Next j

        For i = 1 To globalDof - 1
            Matrix(i, globalDof) = 0 ' Handles getting rid of lower triangle of K
        Next i

        For index = ia(globalDof - 1) To ia(globalDof) - 1
            a(index - 1) = 0
        Next index

        Matrix(globalDof, globalDof) = 1

    End Sub
    '---------------------------------------------------------------------
    ' Routine to "dive bomb", or try to find out why there is a zero value disrupting coalesce
    '---------------------------------------------------------------------
    Public Function DiveBomb(ByVal DOF As Integer, ByVal LoadCase As Integer) As Double

        Dim i, index As Integer
        DiveBomb = 0

        ' Returns the product of row DOF of the symmetric matrix with PLOAD for the load case.
        ' Entries left of the diagonal come from earlier rows by search, and the rest come from
        ' row DOF directly.
        For i = 1 To DOF - 1
            DiveBomb = DiveBomb + Matrix(i, DOF) * PLOAD(i, LoadCase)
        Next

        For index = ia(DOF - 1) To ia(DOF) - 1
            DiveBomb = DiveBomb + a(index - 1) * PLOAD(ja(index - 1), LoadCase)
        Next index

    End Function

    '---------------------------------------------------------------------
    ' Routine to initialize the assembly of [K]{u}={F}
    '---------------------------------------------------------------------
    Public Sub Initialize(ByVal Nodes As Integer, ByVal FHG As Integer, ByVal LoadCases As Integer)
        Dim i As Integer
        DOFsPerNode = FHG     ' Set number of DOFs per node
        NumberOfNodes = Nodes ' Set number of nodes
        GESDOF = NumberOfNodes * DOFsPerNode ' Total number of equations
        NumberOfLoadCases = LoadCases ' Total number of loadcases
        ' PLOAD and MasterOf are indexed from 1, with index 0 unused. MasterOf(i) = i marks DOF i
        ' as uncoupled. For example, 100 nodes with 6 DOFs each gives 600 equations.
        ReDim PLOAD(GESDOF, NumberOfLoadCases) ' Allocate RHS matrix
        ReDim MasterOf(GESDOF)
        For i = 1 To GESDOF
            MasterOf(i) = i
        Next
    End Sub

    '---------------------------------------------------------------------
    'Routine to allocate memory for matrix and assign global degree of freedom (GDOF)
    '---------------------------------------------------------------------
    Public Sub AllocateMatrix(ByRef ElementLinks(,) As Integer)
        Dim Type1, Type2 As Integer
        Dim GlobalDofCol, locDof, count As Integer
        Dim LastNode, UsedEntries As Integer
        Dim CurrentNode() As ArrayList
        Dim NumberOfElements As Integer
        Dim row, OverlapNode, col As Integer
        Dim keyVC As New SortedList

        ' Element rows start at 1. Column 0 holds each element's node count, and columns from 1
        ' hold node numbers from 1 to NumberOfNodes.
        NumberOfElements = ElementLinks.GetUpperBound(0)

        'Remove master-slave links for MasterOf DOFs
        Dim MasterDof As Integer
        Dim SlaveDof As Integer
        For locDof = 1 To NumberOfElements
            SlaveDof = ElementLinks(locDof, 0)
            ' The loop bound is read once, so node numbers appended below are not revisited. For
            ' each node with a coupled DOF, the master's node is appended to the element's node
            ' list, which puts the slave's neighbours into the master's row. Only the first
            ' coupled DOF per node is used (Exit For). ElementLinks is changed in place and needs
            ' spare columns past its node count.
            For MasterDof = 1 To ElementLinks(locDof, 0)
                For count = 1 To DOFsPerNode
                    If MasterOf((ElementLinks(locDof, MasterDof) - 1) * DOFsPerNode + count) <> (ElementLinks(locDof, MasterDof) - 1) * DOFsPerNode + count Then
                        SlaveDof = SlaveDof + 1
                        ' DOF to node is (dof - 1) \ DOFsPerNode + 1, e.g. DOF 7 with 3 per node
                        ' is node 3.
                        col = ((MasterOf((ElementLinks(locDof, MasterDof) - 1) * DOFsPerNode + count)) - 1) \ DOFsPerNode + 1
                        ElementLinks(locDof, SlaveDof) = col
                        Exit For
                    End If
                Next count
            Next MasterDof
            ElementLinks(locDof, 0) = SlaveDof
        Next locDof

        '-- create an arraylist for each node here
        ReDim CurrentNode(NumberOfNodes)
        For LastNode = 1 To NumberOfNodes
            CurrentNode(LastNode) = New ArrayList
        Next LastNode

        'attach all elements to each node
        Dim elementno As Integer
        Dim NodeCount As Integer
        For elementno = 1 To NumberOfElements
            For NodeCount = 1 To ElementLinks(elementno, 0)
                Call CurrentNode(ElementLinks(elementno, NodeCount)).Add(elementno)
            Next NodeCount
        Next elementno

        '-- count the non-zero entries of upper triangle of matrix
        Dim MomExists As Object
        For Type1 = 1 To GESDOF
            row = (Type1 - 1) \ DOFsPerNode + 1
            locDof = Type1 - row * DOFsPerNode + DOFsPerNode
            keyVC.Clear()
            ' The diagonal is always a key, so every row stores at least one entry, even for a
            ' node with no elements.
            keyVC(Type1) = vbNullString
            For Each MomExists In CurrentNode(row)
                Type2 = MomExists
                For NodeCount = 1 To ElementLinks(Type2, 0)
                    For count = 1 To DOFsPerNode
                        Dim j As Integer = (ElementLinks(Type2, NodeCount) - 1) * DOFsPerNode + count
                        ' Only columns at or right of the diagonal are kept. SortedList drops
                        ' duplicates and keeps keys ascending, which the binary search in Matrix
                        ' requires.
                        If j >= Type1 Then keyVC(j) = vbNullString
                    Next count
                Next NodeCount
            Next MomExists
            UsedEntries = UsedEntries + keyVC.Count
        Next Type1

        '---------------------------------------------------------------------
        '-- Put in the second part of the Compressed Row Storage CRS
        '--Traverse the structure second time adding the a() ,ja in the process traversing
        '---------------------------------------------------------------------
        ReDim a(UsedEntries - 1), ja(UsedEntries - 1), ia(GESDOF) ' from 0 to UsedEntries - 1, 0 to GESDOF
        GlobalDofCol = 1
        For Type1 = 1 To GESDOF
            row = (Type1 - 1) \ DOFsPerNode + 1
            locDof = Type1 - row * DOFsPerNode + DOFsPerNode
            keyVC.Clear()
            keyVC(Type1) = vbNullString
            For Each MomExists In CurrentNode(row)
                Type2 = MomExists
                For NodeCount = 1 To ElementLinks(Type2, 0)
                    For count = 1 To DOFsPerNode
                        OverlapNode = (ElementLinks(Type2, NodeCount) - 1) * DOFsPerNode + count
                        If OverlapNode >= Type1 Then keyVC(OverlapNode) = vbNullString
                    Next count
                Next NodeCount
            Next MomExists
            ' ia holds one-based start positions, so row r occupies a(ia(r - 1) - 1) to a(ia(r) -
            ' 2).
            ia(Type1 - 1) = GlobalDofCol
            For Each OverlapNode In keyVC.Keys
                ja(GlobalDofCol - 1) = OverlapNode
                GlobalDofCol = GlobalDofCol + 1
            Next
        Next Type1
        ' Closing entry one past the last, so the last row's range ends correctly; e.g. 10 entries
        ' gives 11.
        ia(GESDOF) = (UsedEntries + 1)

    End Sub

    '---------------------------------------------------------------------
    ' Routine to transform node for specified coordinate system
    '---------------------------------------------------------------------
    Public Sub TransformNode(ByVal TransformedNode As Integer, ByVal CoordinateAxis As Integer, ByVal CoordinateAngle As Double)

        Dim i, j, k, k2 As Integer
        Dim TransMatrix(DOFsPerNode, DOFsPerNode) As Double
        Dim IT(DOFsPerNode, DOFsPerNode) As Double
        Dim Temp As Double
        Dim RotRad As Double
        Dim LoadT(DOFsPerNode) As Double

        ' Applies K' = Tᵀ K T and F' = Tᵀ F to one node's rows and columns. Only blocks in the
        ' stored upper triangle are updated: blocks above the node's diagonal block (earlier
        ' nodes) get K T, and blocks right of it (later nodes) get Tᵀ K. The angle is in degrees,
        ' e.g. 90 gives π/2 radians.
        If CommonCode.NonZero(CoordinateAngle) Then

            RotRad = CoordinateAngle * Math.PI / 180

            ' Only axes 1, 2 and 3 fill TransMatrix. The arrays are indexed from 1, with index 0
            ' unused.
            Select Case CoordinateAxis
                Case 1 'x
                    TransMatrix(1, 1) = 1
                    TransMatrix(1, 2) = 0
                    TransMatrix(1, 3) = 0
                    TransMatrix(2, 1) = 0
                    TransMatrix(2, 2) = Math.Cos(RotRad)
                    TransMatrix(2, 3) = -Math.Sin(RotRad)
                    TransMatrix(3, 1) = 0
                    TransMatrix(3, 2) = Math.Sin(RotRad)
                    TransMatrix(3, 3) = Math.Cos(RotRad)
                Case 2 'y
                    TransMatrix(1, 1) = Math.Cos(RotRad)
                    TransMatrix(1, 2) = 0
                    TransMatrix(1, 3) = Math.Sin(RotRad)
                    TransMatrix(2, 1) = 0
                    TransMatrix(2, 2) = 1
                    TransMatrix(2, 3) = 0
                    TransMatrix(3, 1) = -Math.Sin(RotRad)
                    TransMatrix(3, 2) = 0
                    TransMatrix(3, 3) = Math.Cos(RotRad)
                Case 3 'Z
                    TransMatrix(1, 1) = Math.Cos(RotRad)
                    TransMatrix(1, 2) = -Math.Sin(RotRad)
                    TransMatrix(1, 3) = 0
                    TransMatrix(2, 1) = Math.Sin(RotRad)
                    TransMatrix(2, 2) = Math.Cos(RotRad)
                    TransMatrix(2, 3) = 0
                    TransMatrix(3, 1) = 0
                    TransMatrix(3, 2) = 0
                    TransMatrix(3, 3) = 1
            End Select

            ' With 6 DOFs per node, the rotational DOFs turn with the same 3 by 3 block; with 3,
            ' only the translations are rotated.
            If DOFsPerNode = 6 Then
                ' Fill in other three matrices in DOF case of 6
                TransMatrix(4, 4) = TransMatrix(1, 1)
                TransMatrix(4, 5) = TransMatrix(1, 2)
                TransMatrix(4, 6) = TransMatrix(1, 3)
                TransMatrix(5, 4) = TransMatrix(2, 1)
                TransMatrix(5, 5) = TransMatrix(2, 2)
                TransMatrix(5, 6) = TransMatrix(2, 3)
                TransMatrix(6, 4) = TransMatrix(3, 1)
                TransMatrix(6, 5) = TransMatrix(3, 2)
                TransMatrix(6, 6) = TransMatrix(3, 3)
            End If

            For i = 1 To TransformedNode - 1

                For j = 1 To DOFsPerNode
                    For k = 1 To DOFsPerNode
                        IT(j, k) = Matrix((i - 1) * DOFsPerNode + j, (TransformedNode - 1) * DOFsPerNode + k)
                    Next
                Next

                For j = 1 To DOFsPerNode
                    For k = 1 To DOFsPerNode
                        Temp = 0
                        For k2 = 1 To DOFsPerNode
                            Temp = Temp + IT(j, k2) * TransMatrix(k2, k)
                        Next
                        Matrix((i - 1) * DOFsPerNode + j, (TransformedNode - 1) * DOFsPerNode + k) = Temp
                    Next
                Next

            Next

            For i = TransformedNode + 1 To NumberOfNodes

                For j = 1 To DOFsPerNode
                    For k = 1 To DOFsPerNode
                        IT(j, k) = Matrix((TransformedNode - 1) * DOFsPerNode + j, (i - 1) * DOFsPerNode + k)
                    Next
                Next

                For j = 1 To DOFsPerNode
                    For k = 1 To DOFsPerNode
                        Temp = 0
                        For k2 = 1 To DOFsPerNode
                            Temp = Temp + TransMatrix(k2, j) * IT(k2, k)
                        Next
                        Matrix((TransformedNode - 1) * DOFsPerNode + j, (i - 1) * DOFsPerNode + k) = Temp
                    Next
                Next
            Next

            ' IT is reused as scratch for Tᵀ K_nn. Reads of the lower half of K_nn go through the
            ' symmetric getter, and writes to that half are dropped.
            Array.Clear(IT, 0, IT.Length)

            For j = 1 To DOFsPerNode
                For k = 1 To DOFsPerNode
                    Temp = 0
                    For k2 = 1 To DOFsPerNode
                        Temp = Temp + TransMatrix(k2, j) * Matrix((TransformedNode - 1) * DOFsPerNode + k2, (TransformedNode - 1) * DOFsPerNode + k)
                    Next
                    IT(j, k) = Temp
                Next
            Next

            For j = 1 To DOFsPerNode
                For k = 1 To DOFsPerNode
                    Temp = 0
                    For k2 = 1 To DOFsPerNode
                        Temp = Temp + IT(j, k2) * TransMatrix(k2, k)
                    Next
                    Matrix((TransformedNode - 1) * DOFsPerNode + j, (TransformedNode - 1) * DOFsPerNode + k) = Temp
                Next
            Next

            For j = 1 To NumberOfLoadCases
                For k = 1 To DOFsPerNode
                    Temp = 0
                    For k2 = 1 To DOFsPerNode
                        Temp = Temp + TransMatrix(k2, k) * PLOAD((TransformedNode - 1) * DOFsPerNode + k2, j)
                    Next
                    LoadT(k) = Temp
                Next
                For k = 1 To DOFsPerNode
                    PLOAD((TransformedNode - 1) * DOFsPerNode + k, j) = LoadT(k)
                Next
            Next

        End If

    End Sub

    '---------------------------------------------------------------------
    ' Routine to Untransform back to original coordinate system at end of run
    '---------------------------------------------------------------------
    Public Sub UnTransformNode(ByVal TransformedNode As Integer, ByVal CoordinateAxis As Integer, ByVal CoordinateAngle As Double)

        Dim Temp As Double
        Dim RotRad As Double
        Dim i, i2, j As Integer
        Dim LoadT(DOFsPerNode) As Double
        Dim TransMatrix(DOFsPerNode, DOFsPerNode) As Double

        ' Applies T to this node's displacements, undoing the Tᵀ of TransformNode because T is a
        ' rotation. It must use the same axis and angle as TransformNode and run after Solve, when
        ' PLOAD holds displacements. The matrix is not changed.
        If CommonCode.NonZero(CoordinateAngle) Then

            RotRad = CoordinateAngle * Math.PI / 180

            Select Case CoordinateAxis
                Case 1 'x
                    TransMatrix(1, 1) = 1
                    TransMatrix(1, 2) = 0
                    TransMatrix(1, 3) = 0
                    TransMatrix(2, 1) = 0
                    TransMatrix(2, 2) = Math.Cos(RotRad)
                    TransMatrix(2, 3) = -Math.Sin(RotRad)
                    TransMatrix(3, 1) = 0
                    TransMatrix(3, 2) = Math.Sin(RotRad)
                    TransMatrix(3, 3) = Math.Cos(RotRad)
                Case 2 'y
                    TransMatrix(1, 1) = Math.Cos(RotRad)
                    TransMatrix(1, 2) = 0
                    TransMatrix(1, 3) = Math.Sin(RotRad)
                    TransMatrix(2, 1) = 0
                    TransMatrix(2, 2) = 1
                    TransMatrix(2, 3) = 0
                    TransMatrix(3, 1) = -Math.Sin(RotRad)
                    TransMatrix(3, 2) = 0
                    TransMatrix(3, 3) = Math.Cos(RotRad)
                Case 3 'Z
                    TransMatrix(1, 1) = Math.Cos(RotRad)
                    TransMatrix(1, 2) = -Math.Sin(RotRad)
                    TransMatrix(1, 3) = 0
                    TransMatrix(2, 1) = Math.Sin(RotRad)
                    TransMatrix(2, 2) = Math.Cos(RotRad)
                    TransMatrix(2, 3) = 0
                    TransMatrix(3, 1) = 0
                    TransMatrix(3, 2) = 0
                    TransMatrix(3, 3) = 1
            End Select

            If DOFsPerNode = 6 Then
                ' Fill in other three matrices in DOF case of 6
                TransMatrix(4, 4) = TransMatrix(1, 1)
                TransMatrix(4, 5) = TransMatrix(1, 2)
                TransMatrix(4, 6) = TransMatrix(1, 3)
                TransMatrix(5, 4) = TransMatrix(2, 1)
                TransMatrix(5, 5) = TransMatrix(2, 2)
                TransMatrix(5, 6) = TransMatrix(2, 3)
                TransMatrix(6, 4) = TransMatrix(3, 1)
                TransMatrix(6, 5) = TransMatrix(3, 2)
                TransMatrix(6, 6) = TransMatrix(3, 3)
            End If

            For j = 1 To NumberOfLoadCases
                For i = 1 To DOFsPerNode
                    Temp = 0
                    For i2 = 1 To DOFsPerNode
                        Temp = Temp + TransMatrix(i, i2) * PLOAD((TransformedNode - 1) * DOFsPerNode + i2, j)
                    Next
                    LoadT(i) = Temp
                Next
                For i = 1 To DOFsPerNode
                    PLOAD((TransformedNode - 1) * DOFsPerNode + i, j) = LoadT(i)
                Next
            Next

        End If

    End Sub
End Class
