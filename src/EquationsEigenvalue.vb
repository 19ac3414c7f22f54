' Holds the stiffness and mass matrices of a generalised eigenproblem and solves it through native
' LAPACK or ARPACK routines. Callers first call Initialize. They may then renumber DOFs with
' StartMovingDOFs, MoveDOFToEnd and FinishMovingDOFs, and record master/slave pairs. Next they
' build the storage: a packed upper triangle for the direct solver, or a one-based CSR upper
' triangle for the iterative one, whose pattern comes from AddElementToStructure plus
' AllocateMatrix() or from AllocateMatrix(ElementLinks). Entries are assembled through indexed
' properties that map indices through DOFPerm unless DisablePerm is set, and can be rotated per
' node or phase-coupled. Solve drops the DOFs moved to the end, calls the solver and keeps
' eigenvalues and eigenvectors for lookup through the same permutation.
Imports System.Runtime.InteropServices

Public Class EquationsEigenvalue
    ''' <summary>
    ''' Two doubles in sequential order, real part then imaginary part, so an array of these
    ''' marshals to native code as interleaved complex values.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure MKL_Complex16
        <MarshalAs(UnmanagedType.R8)> _
        Public real As Double
        <MarshalAs(UnmanagedType.R8)> _
        Public imag As Double
    End Structure

    ''' <summary>
    ''' Packed upper triangle of the real direct-solver matrices, stored column by column: entry (r,
    ''' c) with r &lt;= c sits at r + c(c-1)/2 - 1, so an n-DOF matrix needs n(n+1)/2 slots.
    ''' </summary>
    Private Mass1D() As Double
    Private Stiff1D() As Double

    ''' <summary>
    ''' Complex counterparts of Mass1D and Stiff1D with the same packed layout, allocated when
    ''' Complex is set with the direct solver.
    ''' </summary>
    Private Mass1DComplex() As MKL_Complex16
    Private Stiff1DComplex() As MKL_Complex16

    ''' <summary>
    ''' Per-row column lists for the iterative pattern: element (row, 0) is the count and elements
    ''' from 1 are unsorted column numbers. AllocateMatrix() sorts them into ja and then zeroes the
    ''' whole table.
    ''' </summary>
    Dim DOFLinksStiff(,) As Integer
    ''' <summary>
    ''' Values of the two CSR matrices. Both share the one pattern in ia and ja, so an index found
    ''' by MatrixSearch addresses either array.
    ''' </summary>
    Dim MassSparse() As Double
    Dim StiffSparse() As Double
    ''' <summary>
    ''' One-based CSR row index: row r occupies one-based positions ia(r-1) through ia(r)-1 of ja,
    ''' and the last element is one past the final position.
    ''' </summary>
    Dim ia() As Integer
    ''' <summary>
    ''' One-based column numbers, ascending within each row, which the binary search in MatrixSearch
    ''' depends on.
    ''' </summary>
    Dim ja() As Integer

    ''' <summary>
    ''' Second set of CSR buffers, the same size as the live ones. The complex shrink writes into
    ''' them and then swaps them with the live arrays.
    ''' </summary>
    Dim ShrunkStiff() As Double
    Dim ShrunkMass() As Double
    Dim Shrunki() As Integer
    Dim Shrunkj() As Integer

    Dim Complex As Boolean
    ''' <summary>
    ''' Chooses between packed dense storage and CSR storage in every accessor, allocator and in
    ''' Solve.
    ''' </summary>
    Dim MatrixSolver As EigenMatrixSolverType

    ''' <summary>
    ''' Eigenvectors indexed (solver DOF, mode) from 1. Rows follow the permuted numbering, which
    ''' EigenVectorReal and EigenVectorImag translate back to original DOFs.
    ''' </summary>
    Dim EigenvectorsReal(,) As Double
    Dim EigenvectorsImag(,) As Double

    ''' <summary>
    ''' Eigenvalues from index 1. Solve stores their square roots unless it runs a buckling case.
    ''' </summary>
    Public EigenValues() As Double

    Dim NumberOfNodes As Integer
    Dim DOFsPerNode As Integer
    ''' <summary>
    ''' Number of equations, NumberOfNodes times DOFsPerNode. ShrinkMatrices lowers it to
    ''' LastUnpermedDOF while Solve runs, and Solve restores it before returning.
    ''' </summary>
    Public TotalDOFs As Integer
    ''' <summary>
    ''' Modes requested by the caller. ActualNumberOfEigenVectors is the count Solve really asked
    ''' for after capping it to what the matrix size allows.
    ''' </summary>
    Public NumberOfEigenvectors As Integer
    Public ActualNumberOfEigenVectors As Integer


    ''' <summary>
    ''' Master DOF for each DOF from index 1, with 0 for a DOF that has no master.
    ''' </summary>
    Public MasterOf() As Integer
    ''' <summary>
    ''' Set by the StiffnessReal getter when an entry is not in the sparse pattern. TransformNode
    ''' clears it before reading each node block and skips the block if it became true.
    ''' </summary>
    Dim Absent As Boolean

    ''' <summary>
    ''' Maps each original DOF, from 1, to its row number in the matrices. DOFs moved to the end
    ''' take numbers above LastUnpermedDOF.
    ''' </summary>
    Dim DOFPerm() As Integer
    ''' <summary>
    ''' Highest number not handed to a moved DOF, and the number of DOFs Solve keeps.
    ''' </summary>
    Dim LastUnpermedDOF As Integer

    ''' <summary>
    ''' When set, the indexed properties use row and column numbers as stored and bypass DOFPerm.
    ''' The file readers and writers set it for their duration and clear it afterwards.
    ''' </summary>
    Public DisablePerm As Boolean

    ''' <summary>
    ''' Forwards to the native packed-storage real solver, asking for eigenvalues il through iu. The
    ''' In and Out attributes set which arrays are marshalled into the call and which come back out
    ''' of it.
    ''' </summary>
    Public Shared Sub SolveLAPACKReal(ByRef n As Integer, <[In]()> ByVal ap() As Double, <[In]()> ByVal bp() As Double, ByRef il As Integer, ByRef iu As Integer, <Out()> ByVal w() As Double, <Out()> ByVal z() As Double, ByRef info As Integer)
        LSolverB.NativeSolver.SolveLAPACKReal(n, ap, bp, il, iu, w, z, info)
    End Sub

    ''' <summary>
    ''' Complex packed-storage counterpart of SolveLAPACKReal. The eigenvalues come back as doubles
    ''' and the eigenvectors as complex values.
    ''' </summary>
    Public Shared Sub LISAeigencomplex(ByRef n As Integer, <[In]()> ByVal ap() As MKL_Complex16, <[In]()> ByVal bp() As MKL_Complex16, ByRef il As Integer, ByRef iu As Integer, <Out()> ByVal w() As Double, <Out()> ByVal z() As MKL_Complex16, ByRef info As Integer)
        LSolverB.NativeSolver.LISAeigencomplex(n, ap, bp, il, iu, w, z, info)
    End Sub

    ''' <summary>
    ''' Forwards the CSR mass and stiffness arrays and a shift sigma to the native Arnoldi solver.
    ''' info and dsserrorcode come back as separate error codes, and Solve retries while
    ''' dsserrorcode is -2.
    ''' </summary>
    Public Shared Sub SolveARPACKReal(ByRef NumEValues As Integer, ByRef n As Integer, <[In]()> ByVal massVal() As Double, <[In]()> ByVal massi() As Integer, <[In]()> ByVal massj() As Integer, <[In]()> ByVal stiffVal() As Double, <[In]()> ByVal stiffi() As Integer, <[In]()> ByVal stiffj() As Integer, ByRef info As Integer, ByRef dsserrorcode As Integer, ByRef ncv As Integer, ByRef sigma As Double, <Out()> ByVal EValues() As Double, <Out()> ByVal EVectors() As Double)
        LSolverB.NativeSolver.SolveARPACKReal(NumEValues, n, massVal, massi, massj, stiffVal, stiffi, stiffj, info, dsserrorcode, ncv, sigma, EValues, EVectors)
    End Sub

    ''' <summary>
    ''' Same interface as SolveARPACKReal. Solve uses it when the Buckling flag is set.
    ''' </summary>
    Public Shared Sub SolveARPACKRealBuckling(ByRef NumEValues As Integer, ByRef n As Integer, <[In]()> ByVal massVal() As Double, <[In]()> ByVal massi() As Integer, <[In]()> ByVal massj() As Integer, <[In]()> ByVal stiffVal() As Double, <[In]()> ByVal stiffi() As Integer, <[In]()> ByVal stiffj() As Integer, ByRef info As Integer, ByRef dsserrorcode As Integer, ByRef ncv As Integer, ByRef sigma As Double, <Out()> ByVal EValues() As Double, <Out()> ByVal EVectors() As Double)
        LSolverB.NativeSolver.SolveARPACKRealBuckling(NumEValues, n, massVal, massi, massj, stiffVal, stiffi, stiffj, info, dsserrorcode, ncv, sigma, EValues, EVectors)
    End Sub

    Public Shared Sub SolveARPACKComplex(ByRef NumEValues As Integer, ByRef n As Integer, <[In]()> ByVal massVal() As MKL_Complex16, <[In]()> ByVal massi() As Integer, <[In]()> ByVal massj() As Integer, <[In]()> ByVal stiffVal() As MKL_Complex16, <[In]()> ByVal stiffi() As Integer, <[In]()> ByVal stiffj() As Integer, ByRef info As Integer, ByRef dsserrorcode As Integer, ByRef ncv As Integer, ByRef sigma As MKL_Complex16, <Out()> ByVal EValues() As Double, <Out()> ByVal EVectors() As MKL_Complex16)
        ' Only the real part of sigma reaches the native call.
        LSolverB.NativeSolver.SolveARPACKComplex(NumEValues, n, massVal, massi, massj, stiffVal, stiffi, stiffj, info, dsserrorcode, ncv, sigma.real, EValues, EVectors)
    End Sub


    ''' <summary>
    ''' Binary search of one CSR row for a column, returning the zero-based value index or -1. The
    ''' open interval (firstRange, lastRange) holds the one-based positions still possible. Example:
    ''' a row at positions 5 to 7 gives first 4 and last 8. Mid becomes 6 and ja(5) is compared,
    ''' then mid becomes 5 or 7. Once the interval has no interior position, -1 results.
    ''' </summary>
    Private Function MatrixSearch(ByVal row As Integer, ByVal col As Integer) As Integer
        Dim firstRange As Integer
        Dim mid As Integer
        Dim lastRange As Integer

        ' Both bounds lie just outside the row, one before its first position and one after its
        ' last, so every position in the row is an interior candidate.
        firstRange = ia(row - 1) - 1
        lastRange = ia(row) - 1 + 1

        Do
            mid = (lastRange - firstRange) \ 2
            If mid <= 0 Then
                ' Element not present
                Return -1
            Else
                ' Reducing the search interval
                mid = firstRange + mid
                ' Search is completed
                If ja(mid - 1) < col Then
                    firstRange = mid
                ElseIf ja(mid - 1) > col Then
                    lastRange = mid
                Else
                    ' Converts the one-based position to the zero-based index used by the value
                    ' arrays.
                    Return mid - 1
                End If
            End If
        Loop
    End Function

    ''' <summary>
    ''' Real part of the mass matrix, addressed by original DOF numbers. Direct storage mirrors the
    ''' lower triangle onto the upper, so the matrix reads as symmetric. Sparse storage searches
    ''' with the smaller index as the row. A position outside the pattern, or a zero row index with
    ''' the sparse solver, reads as 0. Writes to the lower triangle are dropped.
    ''' </summary>
    Default Public Property MassReal(ByVal Row As Integer, ByVal Col As Integer) As Double
        Get
            ' DOFPerm maps both indices before the triangle test, so which half counts as stored
            ' depends on the new numbers, not on the caller's.
            If DisablePerm = False Then
                Row = DOFPerm(Row)
                Col = DOFPerm(Col)
            End If
            If MatrixSolver = EigenMatrixSolverType.DIRECT Then
                If Complex Then
                    If Col >= Row Then
                        ' Example: row 2, column 3 gives 2 + 3*2/2 - 1 = 4, the fifth slot, after
                        ' (1,1), (1,2), (2,2) and (1,3). Col*(Col-1) is always even, so the
                        ' floating division is exact before it converts back to an index.
                        Return Mass1DComplex(Row + (Col * (Col - 1) / 2) - 1).real
                    Else
                        Return Mass1DComplex(Col + (Row * (Row - 1) / 2) - 1).real
                    End If
                Else
                    If Col >= Row Then
                        Return Mass1D(Row + (Col * (Col - 1) / 2) - 1)
                    Else
                        Return Mass1D(Col + (Row * (Row - 1) / 2) - 1)
                    End If
                End If
            ElseIf MatrixSolver = EigenMatrixSolverType.ITERATIVE Then
                Dim mid As Integer
                Dim firstRow As Integer
                Dim lastCol As Integer
                Dim temp As Double
                ' Ordering the pair as (firstRow, lastCol) turns a lower-triangle request into the
                ' stored upper-triangle lookup.
                If Col < Row Then
                    firstRow = Col
                    lastCol = Row
                Else
                    firstRow = Row
                    lastCol = Col
                End If
                ' Both branches read the (row, column) entry. In the complex block layout this is
                ' the top-left block, which holds the real part.
                If Complex Then
                    If firstRow > 0 Then
                        mid = MatrixSearch(firstRow, lastCol)
                        If mid >= 0 Then
                            temp = MassSparse(mid)
                        Else
                            temp = 0
                        End If
                    End If
                Else
                    If firstRow > 0 Then
                        mid = MatrixSearch(firstRow, lastCol)
                        If mid >= 0 Then
                            temp = MassSparse(mid)
                        Else
                            temp = 0
                        End If
                    End If
                End If
                Return temp
            End If
        End Get
        Set(ByVal value As Double)
            If DisablePerm = False Then
                Row = DOFPerm(Row)
                Col = DOFPerm(Col)
            End If
            If MatrixSolver = EigenMatrixSolverType.DIRECT Then
                If Complex Then
                    ' Only upper-triangle writes are kept. A caller writing both (i, j) and (j, i)
                    ' sets the stored entry once, and the other write is discarded.
                    If Col >= Row Then
                        Mass1DComplex(Row + (Col * (Col - 1) / 2) - 1).real = value
                    Else
                        ' Do nothing
                    End If
                Else
                    If Col >= Row Then
                        Mass1D(Row + (Col * (Col - 1) / 2) - 1) = value
                    Else
                        ' Do nothing
                    End If
                End If
            ElseIf MatrixSolver = EigenMatrixSolverType.ITERATIVE Then
                Dim mid As Integer
                ' Complex sparse matrices are stored as a real block matrix of twice the size,
                ' with the real part in both diagonal blocks. So the value goes to (Row, Col) and
                ' to (Row+TotalDOFs, Col+TotalDOFs). Positions missing from the pattern are
                ' skipped without error.
                If Complex Then
                    If Col >= Row Then
                        mid = MatrixSearch(Row, Col)
                        If mid >= 0 Then
                            MassSparse(mid) = value
                        End If
                        mid = MatrixSearch(Row + TotalDOFs, Col + TotalDOFs)
                        If mid >= 0 Then
                            MassSparse(mid) = value
                        End If
                    Else
                        ' Do nothing
                    End If
                Else
                    If Col >= Row Then
                        mid = MatrixSearch(Row, Col)
                        If mid >= 0 Then
                            MassSparse(mid) = value
                        End If
                    Else
                        ' Do nothing
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Imaginary part of the complex mass matrix. Direct storage returns the stored upper value,
    ''' negated for a lower-triangle request, so the matrix reads as Hermitian. Sparse storage keeps
    ''' the negated imaginary part in the off-diagonal block, at a column offset of TotalDOFs.
    ''' </summary>
    Private Property MassImag(ByVal Row As Integer, ByVal Col As Integer) As Double
        Get
            If DisablePerm = False Then
                Row = DOFPerm(Row)
                Col = DOFPerm(Col)
            End If
            If MatrixSolver = EigenMatrixSolverType.DIRECT Then
                If Col >= Row Then
                    Return Mass1DComplex(Row + (Col * (Col - 1) / 2) - 1).imag
                Else
                    Return -Mass1DComplex(Col + (Row * (Row - 1) / 2) - 1).imag
                End If
            ElseIf MatrixSolver = EigenMatrixSolverType.ITERATIVE Then
                Dim mid As Integer
                Dim firstRow As Integer
                Dim lastCol As Integer
                Dim temp As Double
                If Col < Row Then
                    firstRow = Col
                    lastCol = Row
                Else
                    firstRow = Row
                    lastCol = Col
                End If
                If firstRow > 0 Then
                    ' Block entry (r, c + TotalDOFs) holds minus the imaginary part at (r, c),
                    ' hence this sign flip. The second flip below mirrors the value for a
                    ' lower-triangle request.
                    mid = MatrixSearch(firstRow, lastCol + TotalDOFs)
                    If mid >= 0 Then
                        temp = -MassSparse(mid)
                    Else
                        temp = 0
                    End If
                End If
                If Col >= Row Then
                    Return temp
                Else
                    Return -temp
                End If
            End If
        End Get
        Set(ByVal value As Double)
            If DisablePerm = False Then
                Row = DOFPerm(Row)
                Col = DOFPerm(Col)
            End If
            If MatrixSolver = EigenMatrixSolverType.DIRECT Then
                If Col >= Row Then
                    Mass1DComplex(Row + (Col * (Col - 1) / 2) - 1).imag = value
                Else
                    ' Do nothing
                End If
            ElseIf MatrixSolver = EigenMatrixSolverType.ITERATIVE Then
                Dim mid As Integer
                If Col >= Row Then
                    ' Example with TotalDOFs 10, Row 2, Col 5 and value v: position (2, 15) gets
                    ' -v and position (5, 12) gets v. These are the two entries of the
                    ' antisymmetric block that lie in the stored upper triangle.
                    mid = MatrixSearch(Row, Col + TotalDOFs)
                    If mid >= 0 Then
                        MassSparse(mid) = -value
                    End If
                    mid = MatrixSearch(Col, Row + TotalDOFs)
                    If mid >= 0 Then
                        MassSparse(mid) = value
                    End If
                Else
                    ' Do nothing
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same layout and rules as MassReal, applied to the stiffness arrays. The getter also sets
    ''' Absent when a sparse lookup misses.
    ''' </summary>
    Public Property StiffnessReal(ByVal Row As Integer, ByVal Col As Integer) As Double
        Get
            If DisablePerm = False Then
                Row = DOFPerm(Row)
                Col = DOFPerm(Col)
            End If
            If MatrixSolver = EigenMatrixSolverType.DIRECT Then
                If Complex Then
                    If Col >= Row Then
                        Return Stiff1DComplex(Row + (Col * (Col - 1) / 2) - 1).real
                    Else
                        Return Stiff1DComplex(Col + (Row * (Row - 1) / 2) - 1).real
                    End If
                Else
                    If Col >= Row Then
                        Return Stiff1D(Row + (Col * (Col - 1) / 2) - 1)
                    Else
                        Return Stiff1D(Col + (Row * (Row - 1) / 2) - 1)
                    End If
                End If
            ElseIf MatrixSolver = EigenMatrixSolverType.ITERATIVE Then
                Dim mid As Integer
                Dim firstRow As Integer
                Dim lastCol As Integer
                Dim temp As Double
                If Col < Row Then
                    firstRow = Col
                    lastCol = Row
                Else
                    firstRow = Row
                    lastCol = Col
                End If
                If Complex Then
                    If firstRow > 0 Then
                        mid = MatrixSearch(firstRow, lastCol)
                        If mid >= 0 Then
                            temp = StiffSparse(mid)
                        Else
                            ' TransformNode reads this flag to skip node blocks that lie outside
                            ' the pattern.
                            Absent = True
                            temp = 0
                        End If
                    End If
                Else
                    If firstRow > 0 Then
                        mid = MatrixSearch(firstRow, lastCol)
                        If mid >= 0 Then
                            temp = StiffSparse(mid)
                        Else
                            Absent = True
                            temp = 0
                        End If
                    End If
                End If
                Return temp
            End If
        End Get
        Set(ByVal value As Double)
            If DisablePerm = False Then
                Row = DOFPerm(Row)
                Col = DOFPerm(Col)
            End If
            If MatrixSolver = EigenMatrixSolverType.DIRECT Then
                If Complex Then
                    If Col >= Row Then
                        Stiff1DComplex(Row + (Col * (Col - 1) / 2) - 1).real = value
                    Else
                        ' Do nothing
                    End If
                Else
                    If Col >= Row Then
                        Stiff1D(Row + (Col * (Col - 1) / 2) - 1) = value
                    Else
                        ' Do nothing
                    End If
                End If
            ElseIf MatrixSolver = EigenMatrixSolverType.ITERATIVE Then
                Dim mid As Integer
                If Complex Then
                    If Col >= Row Then
                        mid = MatrixSearch(Row, Col)
                        If mid >= 0 Then
                            StiffSparse(mid) = value
                        End If
                        mid = MatrixSearch(Row + TotalDOFs, Col + TotalDOFs)
                        If mid >= 0 Then
                            StiffSparse(mid) = value
                        End If
                    Else
                        ' Do nothing
                    End If
                Else
                    If Col >= Row Then
                        mid = MatrixSearch(Row, Col)
                        If mid >= 0 Then
                            StiffSparse(mid) = value
                        End If
                    Else
                        ' Do nothing
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stiffness counterpart of MassImag, with the same sign rules for the packed and the block
    ''' storage.
    ''' </summary>
    Private Property StiffnessImag(ByVal Row As Integer, ByVal Col As Integer) As Double
        Get
            If DisablePerm = False Then
                Row = DOFPerm(Row)
                Col = DOFPerm(Col)
            End If
            If MatrixSolver = EigenMatrixSolverType.DIRECT Then
                If Col >= Row Then
                    Return Stiff1DComplex(Row + (Col * (Col - 1) / 2) - 1).imag
                Else
                    Return -Stiff1DComplex(Col + (Row * (Row - 1) / 2) - 1).imag
                End If
            ElseIf MatrixSolver = EigenMatrixSolverType.ITERATIVE Then
                Dim mid As Integer
                Dim firstRow As Integer
                Dim lastCol As Integer
                Dim temp As Double
                If Col < Row Then
                    firstRow = Col
                    lastCol = Row
                Else
                    firstRow = Row
                    lastCol = Col
                End If
                If firstRow > 0 Then
                    mid = MatrixSearch(firstRow, lastCol + TotalDOFs)
                    If mid >= 0 Then
                        temp = -StiffSparse(mid)
                    Else
                        temp = 0
                    End If
                End If
                If Col >= Row Then
                    Return temp
                Else
                    Return -temp
                End If
            End If
        End Get
        Set(ByVal value As Double)
            If DisablePerm = False Then
                Row = DOFPerm(Row)
                Col = DOFPerm(Col)
            End If
            If MatrixSolver = EigenMatrixSolverType.DIRECT Then
                If Col >= Row Then
                    Stiff1DComplex(Row + (Col * (Col - 1) / 2) - 1).imag = value
                Else
                    ' Do nothing
                End If
            ElseIf MatrixSolver = EigenMatrixSolverType.ITERATIVE Then
                Dim mid As Integer
                If Col >= Row Then
                    mid = MatrixSearch(Row, Col + TotalDOFs)
                    If mid >= 0 Then
                        StiffSparse(mid) = -value
                    End If
                    mid = MatrixSearch(Col, Row + TotalDOFs)
                    If mid >= 0 Then
                        StiffSparse(mid) = value
                    End If
                Else
                    ' Do nothing
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Drops the DOFs moved to the end, leaving TotalDOFs equal to LastUnpermedDOF. Packed upper
    ''' storage lists columns in order, so the first m columns form the first m(m+1)/2 slots and
    ''' only the count needs to change. Example: with 5 DOFs and 3 kept, slots 0 to 5 already form
    ''' the 3 by 3 matrix.
    ''' </summary>
    Private Sub ShrinkMatrices()
        If MatrixSolver = EigenMatrixSolverType.DIRECT Then
            TotalDOFs = LastUnpermedDOF
        Else
            Dim toZero() As Boolean
            Dim ColCount() As Integer
            ' Real sparse case: entries in columns above LastUnpermedDOF are removed in place.
            ' Each row stores only columns at or after itself, so rows past LastUnpermedDOF hold
            ' only such columns and disappear too.
            If MatrixSolver = EigenMatrixSolverType.ITERATIVE And Complex = False Then

                ReDim toZero(UBound(ja))
                ReDim ColCount(TotalDOFs)
                Dim zeroes As Integer = 0
                For i As Integer = 0 To TotalDOFs - 1 'i will correspond to rows
                    ' ColCount(i) counts the entries removed from rows before zero-based row i,
                    ' which is how far ia(i) must move down. Example: if the first row loses 2
                    ' entries and the second loses 1, ia(1) drops by 2 and ia(2) by 3.
                    ColCount(i) = zeroes
                    For j As Integer = ia(i) - 1 To ia(i + 1) - 2
                        If ja(j) > LastUnpermedDOF Then
                            toZero(j) = True
                            zeroes += 1
                        End If
                    Next
                Next
                For i As Integer = 0 To TotalDOFs
                    ia(i) -= ColCount(i)
                Next

                ' ia keeps one start per kept row plus the end marker.
                ReDim Preserve ia(LastUnpermedDOF)

                Dim ZerCount As Integer = 0
                ' Compacts values and columns toward the front in their original order. Slots past
                ' the final ZerCount keep their old contents.
                For i As Integer = 0 To UBound(ja)
                    If Not toZero(i) Then
                        StiffSparse(ZerCount) = StiffSparse(i)
                        MassSparse(ZerCount) = MassSparse(i)
                        ja(ZerCount) = ja(i)
                        ZerCount += 1
                    End If
                Next

                TotalDOFs = LastUnpermedDOF
            ElseIf MatrixSolver = EigenMatrixSolverType.ITERATIVE And Complex Then
                ' Complex sparse case: the block matrix is rebuilt into the Shrunk buffers. For
                ' each of the first LastUnpermedDOF rows, columns up to LastUnpermedDOF stay.
                ' Columns in the kept range of the second block shift down by TotalDOFs -
                ' LastUnpermedDOF. Example: with 10 DOFs and 8 kept, column 13 becomes 11 and
                ' column 19 is dropped.
                Dim count As Integer = 1
                Shrunki(0) = count
                For row As Integer = 1 To LastUnpermedDOF
                    For col As Integer = ia(row - 1) To ia(row) - 1
                        Dim sourcecol As Integer = ja(col - 1)
                        If sourcecol <= LastUnpermedDOF Then
                            'dest real
                            ShrunkStiff(count - 1) = StiffSparse(col - 1)
                            ShrunkMass(count - 1) = MassSparse(col - 1)
                            Shrunkj(count - 1) = sourcecol
                            count += 1
                        ElseIf sourcecol > TotalDOFs And sourcecol <= TotalDOFs + LastUnpermedDOF Then
                            'dest imag
                            ShrunkStiff(count - 1) = StiffSparse(col - 1)
                            ShrunkMass(count - 1) = MassSparse(col - 1)
                            Shrunkj(count - 1) = sourcecol - (TotalDOFs - LastUnpermedDOF)
                            count += 1
                        End If
                    Next
                    Shrunki(row) = count
                Next
                ' Rows of the second block store only columns above TotalDOFs, so one upper bound
                ' is enough. Row and column numbers then shift down by the same amount.
                For row As Integer = TotalDOFs + 1 To TotalDOFs + LastUnpermedDOF
                    For col As Integer = ia(row - 1) To ia(row) - 1
                        Dim sourcecol As Integer = ja(col - 1)
                        If sourcecol <= TotalDOFs + LastUnpermedDOF Then
                            'dest imag
                            ShrunkStiff(count - 1) = StiffSparse(col - 1)
                            ShrunkMass(count - 1) = MassSparse(col - 1)
                            Shrunkj(count - 1) = sourcecol - (TotalDOFs - LastUnpermedDOF)
                            count += 1
                        End If
                    Next
                    Shrunki(row - (TotalDOFs - LastUnpermedDOF)) = count
                Next

                ' Swapping references instead of copying keeps the full-sized arrays ready as the
                ' next shrink's target, so neither set is reallocated.
                Dim temp() As Double
                Dim temp2() As Double
                Dim tempi() As Integer
                Dim tempj() As Integer

                temp = StiffSparse
                temp2 = MassSparse
                tempi = ia
                tempj = ja

                StiffSparse = ShrunkStiff
                MassSparse = ShrunkMass
                ia = Shrunki
                ja = Shrunkj

                ShrunkStiff = temp
                ShrunkMass = temp2
                Shrunki = tempi
                Shrunkj = tempj

                TotalDOFs = LastUnpermedDOF
            Else
                ' Any other solver type is rejected.
                Throw New Exception("E101919")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets MasterOf to 0 for DOFs 1 to TotalDOFs. It must run after Initialize and before anything
    ''' reads MasterOf: AddMasterSlave, AddElementToStructure, AllocateMatrix(ElementLinks),
    ''' CoupleDOF or NormalizeEigenVectors.
    ''' </summary>
    Public Sub StartAddingMasterSlave()
        ReDim MasterOf(TotalDOFs)
        For i As Integer = 1 To TotalDOFs
            MasterOf(i) = 0 'Set All to slaves
        Next
    End Sub

    Public Sub AddMasterSlave(ByVal MasterDof As Integer, ByVal SlaveDof As Integer)
        ' Stored by slave index, so a later call for the same slave replaces its master.
        MasterOf(SlaveDof) = MasterDof 'Add a master/slave combination
    End Sub

    ''' <summary>
    ''' Builds the iterative CSR pattern from DOFLinksStiff after AddElementToStructure has filled
    ''' it. Direct storage just gets zeroed packed arrays. Complex matrices use 2*TotalDOFs rows for
    ''' the block form.
    ''' </summary>
    Public Sub AllocateMatrix()
        Dim NZValCount As Integer
        Dim DOFsInBlock As Integer

        If MatrixSolver = EigenMatrixSolverType.DIRECT Then
            If Complex Then
                ' Example: 4 DOFs need 4*5/2 = 10 packed slots, indices 0 to 9.
                ReDim Mass1DComplex(TotalDOFs * (TotalDOFs + 1) / 2 - 1)
                ReDim Stiff1DComplex(TotalDOFs * (TotalDOFs + 1) / 2 - 1)
            Else
                ReDim Mass1D(TotalDOFs * (TotalDOFs + 1) / 2 - 1)
                ReDim Stiff1D(TotalDOFs * (TotalDOFs + 1) / 2 - 1)
            End If
        ElseIf MatrixSolver = EigenMatrixSolverType.ITERATIVE Then
            If Complex Then
                DOFsInBlock = 2 * TotalDOFs
            Else
                DOFsInBlock = TotalDOFs
            End If

            NZValCount = 0
            ' The nonzero count is the sum of the per-row counts. It is exact because
            ' AddElementToStructure never stores a column twice in a row.
            For n As Integer = 1 To DOFsInBlock
                NZValCount = NZValCount + DOFLinksStiff(n, 0)
            Next

            Dim ArraysTooSmall As Boolean
            ArraysTooSmall = False
            ' Existing buffers are reused and zeroed when they are large enough. Otherwise both
            ' the live and the Shrunk arrays are reallocated to the exact count.
            If ja Is Nothing Then
                ArraysTooSmall = True
            ElseIf UBound(ja) < NZValCount - 1 Then
                ArraysTooSmall = True
            End If

            If ArraysTooSmall Then
                ReDim StiffSparse(NZValCount - 1)
                ReDim MassSparse(NZValCount - 1)
                ReDim ja(NZValCount - 1)

                ReDim ShrunkStiff(NZValCount - 1)
                ReDim ShrunkMass(NZValCount - 1)
                ReDim Shrunkj(NZValCount - 1)
            Else
                Array.Clear(StiffSparse, 0, NZValCount)
                Array.Clear(MassSparse, 0, NZValCount)
                Array.Clear(ja, 0, NZValCount)
            End If
            ReDim ia(DOFsInBlock)
            ReDim Shrunki(DOFsInBlock)

            Dim InsertCounter As Integer = 1
            Dim Low As Integer
            For I As Integer = 1 To DOFsInBlock
                ia(I - 1) = InsertCounter
                ' Selection sort per row: each pass takes the smallest remaining column and
                ' overwrites it with DOFsInBlock + 1, which is larger than any real column, so it
                ' is not picked again. Example: the list 7, 3, 5 emits 3, then 5, then 7. The cost
                ' grows with the square of the row length.
                For j As Integer = 1 To DOFLinksStiff(I, 0)
                    Low = DOFsInBlock + 1
                    Dim LowLoc As Integer
                    For k As Integer = 1 To DOFLinksStiff(I, 0)
                        If DOFLinksStiff(I, k) < Low Then
                            Low = DOFLinksStiff(I, k)
                            LowLoc = k
                        End If
                    Next
                    DOFLinksStiff(I, LowLoc) = DOFsInBlock + 1
                    ja(InsertCounter - 1) = Low
                    InsertCounter += 1
                Next
            Next
            ' End marker, one past the last one-based position.
            ia(DOFsInBlock) = NZValCount + 1
            ' Zeroed so that a later round of AddElementToStructure starts from empty counts.
            Array.Clear(DOFLinksStiff, 0, DOFLinksStiff.Length)
        End If
    End Sub

    ''' <summary>
    ''' Builds the iterative pattern from element connectivity instead of DOFLinksStiff.
    ''' ElementLinks(e, 0) is the node count of element e, and the entries from 1 are node numbers.
    ''' The array is changed in place when master nodes are appended, and the caller sees that
    ''' change.
    ''' </summary>
    Public Sub AllocateMatrix(ByRef ElementLinks(,) As Integer)
        Dim InvDOFPerm() As Integer
        Dim CurrDOF As Integer
        Dim NZCount As Integer
        Dim ZeroDiagonals As Boolean
        Dim ConnectedNodes() As ArrayList
        Dim NumberOfConnectedDOFs As Integer
        Dim ConnectedDOFs As SortedList

        If MatrixSolver = EigenMatrixSolverType.DIRECT Then
            If Complex Then
                ReDim Mass1DComplex(TotalDOFs * (TotalDOFs + 1) / 2 - 1)
                ReDim Stiff1DComplex(TotalDOFs * (TotalDOFs + 1) / 2 - 1)
            Else
                ReDim Mass1D(TotalDOFs * (TotalDOFs + 1) / 2 - 1)
                ReDim Stiff1D(TotalDOFs * (TotalDOFs + 1) / 2 - 1)
            End If
        ElseIf MatrixSolver = EigenMatrixSolverType.ITERATIVE Then
            ConnectedDOFs = New SortedList

            ' For each node, the first of its DOFs that has a master adds that master's node to
            ' the element, and the node's other DOFs are then skipped. The For bound is read once,
            ' so appended nodes are not scanned again in the same pass.
            For Element As Integer = 1 To ElementLinks.GetUpperBound(0)
                Dim NewNumDOFsInLink As Integer = ElementLinks(Element, 0)
                For Node As Integer = 1 To ElementLinks(Element, 0)
                    For Dof As Integer = 1 To DOFsPerNode
                        If MasterOf((ElementLinks(Element, Node) - 1) * DOFsPerNode + Dof) <> 0 Then
                            NewNumDOFsInLink += 1
                            ' Converts the master DOF to its node number. Example: with 3 DOFs per
                            ' node, DOF 8 gives (8-1)\3+1 = node 3.
                            Dim NewNode As Integer = (MasterOf((ElementLinks(Element, Node) - 1) * DOFsPerNode + Dof) - 1) \ DOFsPerNode + 1
                            ElementLinks(Element, NewNumDOFsInLink) = NewNode
                            Exit For
                        End If
                    Next
                Next
                ElementLinks(Element, 0) = NewNumDOFsInLink
            Next

            ' Lists the elements touching each node. An element can appear twice for a node, and
            ' the SortedList below absorbs the repeats.
            ReDim ConnectedNodes(NumberOfNodes)
            For NodeNo As Integer = 1 To NumberOfNodes
                ConnectedNodes(NodeNo) = New ArrayList
            Next
            For Element As Integer = 1 To ElementLinks.GetUpperBound(0)
                For Node As Integer = 1 To ElementLinks(Element, 0)
                    ConnectedNodes(ElementLinks(Element, Node)).Add(Element)
                Next
            Next

            ' Inverse of DOFPerm, so rows can be visited in new-numbering order. It relies on
            ' FinishMovingDOFs having made DOFPerm a permutation of 1 to TotalDOFs.
            ReDim InvDOFPerm(TotalDOFs)
            For I As Integer = 1 To TotalDOFs
                InvDOFPerm(DOFPerm(I)) = I
            Next

            ' The first pass only counts. For each new row it collects the distinct new DOF
            ' numbers at or after that row, taken from all DOFs of the elements touching the row's
            ' node. Duplicates collapse as SortedList keys.
            For NewDof As Integer = 1 To TotalDOFs
                Dim OldDof As Integer = InvDOFPerm(NewDof)

                Dim OldNodeNo As Integer = (OldDof - 1) \ DOFsPerNode + 1
                ConnectedDOFs.Clear()

                For Each Element As Integer In ConnectedNodes(OldNodeNo)
                    For Node As Integer = 1 To ElementLinks(Element, 0)
                        For Dof As Integer = 1 To DOFsPerNode
                            CurrDOF = DOFPerm((ElementLinks(Element, Node) - 1) * DOFsPerNode + Dof)
                            If CurrDOF >= NewDof Then
                                ConnectedDOFs(CurrDOF) = Nothing
                            End If
                        Next
                    Next
                Next
                ' NumberOfConnectedDOFs starts at 0 as a local Integer and ends as the total
                ' nonzero count.
                NumberOfConnectedDOFs += ConnectedDOFs.Count
            Next
            ZeroDiagonals = False
            If ja Is Nothing Then
                ZeroDiagonals = True
            ElseIf UBound(ja) < NumberOfConnectedDOFs - 1 Then
                ZeroDiagonals = True
            End If

            ' Same reuse rule as in AllocateMatrix(): existing buffers are zeroed when large
            ' enough.
            If ZeroDiagonals Then
                ReDim StiffSparse(NumberOfConnectedDOFs - 1)
                ReDim MassSparse(NumberOfConnectedDOFs - 1)
                ReDim ja(NumberOfConnectedDOFs - 1)

                ReDim ShrunkStiff(NumberOfConnectedDOFs - 1)
                ReDim ShrunkMass(NumberOfConnectedDOFs - 1)
                ReDim Shrunkj(NumberOfConnectedDOFs - 1)
            Else
                Array.Clear(StiffSparse, 0, NumberOfConnectedDOFs)
                Array.Clear(MassSparse, 0, NumberOfConnectedDOFs)
                Array.Clear(ja, 0, NumberOfConnectedDOFs)
            End If
            ReDim ia(TotalDOFs)
            ReDim Shrunki(TotalDOFs)

            ' The second pass repeats the same collection and writes the keys. SortedList yields
            ' them in ascending order, which gives the per-row ordering MatrixSearch needs.
            NZCount = 1
            For NewDof As Integer = 1 To TotalDOFs
                Dim OldDof As Integer = InvDOFPerm(NewDof)

                Dim OldNodeNo As Integer = (OldDof - 1) \ DOFsPerNode + 1
                ConnectedDOFs.Clear()

                For Each Element As Integer In ConnectedNodes(OldNodeNo)
                    For Node As Integer = 1 To ElementLinks(Element, 0)
                        For Dof As Integer = 1 To DOFsPerNode
                            CurrDOF = DOFPerm((ElementLinks(Element, Node) - 1) * DOFsPerNode + Dof)
                            If CurrDOF >= NewDof Then
                                ConnectedDOFs(CurrDOF) = Nothing
                            End If
                        Next
                    Next
                Next

                ia(NewDof - 1) = NZCount
                For Each Key As Integer In ConnectedDOFs.Keys
                    CurrDOF = Key
                    ja(NZCount - 1) = CurrDOF
                    NZCount += 1
                Next
            Next
            ia(TotalDOFs) = NumberOfConnectedDOFs + 1
        End If

    End Sub

    ''' <summary>
    ''' Starts a renumbering: every DOF is unassigned (0) and the last free number is TotalDOFs.
    ''' </summary>
    Public Sub StartMovingDOFs()
        ReDim DOFPerm(TotalDOFs)
        LastUnpermedDOF = TotalDOFs
    End Sub

    ''' <summary>
    ''' Gives a DOF the highest free number and lowers the limit. A DOF already moved keeps its
    ''' number. Example: with 5 DOFs, moving 2 then 4 sets DOFPerm(2)=5, DOFPerm(4)=4 and
    ''' LastUnpermedDOF=3.
    ''' </summary>
    Public Sub MoveDOFToEnd(ByVal DOFToMove As Integer)
        If DOFPerm(DOFToMove) = 0 Then
            DOFPerm(DOFToMove) = LastUnpermedDOF
            LastUnpermedDOF -= 1
        End If
    End Sub

    ''' <summary>
    ''' Numbers the unmoved DOFs from 1 upward in original order. Continuing the example, DOFs 1, 3
    ''' and 5 become 1, 2 and 3. An exception is thrown if the count of numbers handed out differs
    ''' from LastUnpermedDOF.
    ''' </summary>
    Public Sub FinishMovingDOFs()
        Dim I As Integer
        Dim NewDOFPerm As Integer = 0
        For I = 1 To TotalDOFs
            If DOFPerm(I) = 0 Then
                NewDOFPerm += 1
                DOFPerm(I) = NewDOFPerm
            End If
        Next
        If Not NewDOFPerm = LastUnpermedDOF Then Throw New Exception("E949955")

    End Sub

    ''' <summary>
    ''' Sets the sizes and solver choice and allocates eigenvalue and eigenvector arrays indexed
    ''' from 1. For the complex iterative case the link table gets 2*TotalDOFs rows for the block
    ''' form and column slots up to 1000. The other calls in this class assume this has run first.
    ''' </summary>
    Public Sub Initialize(ByVal Nodes As Integer, ByVal DOFs As Integer, ByVal NumberOfModes As Integer, ByVal ComplexMatrices As Boolean, ByVal TheMatrixSolver As EigenMatrixSolverType)
        NumberOfNodes = Nodes
        DOFsPerNode = DOFs
        TotalDOFs = NumberOfNodes * DOFsPerNode
        Complex = ComplexMatrices
        MatrixSolver = TheMatrixSolver
        NumberOfEigenvectors = NumberOfModes
        ReDim EigenvectorsReal(TotalDOFs, NumberOfEigenvectors)
        ReDim EigenValues(TotalDOFs)
        If Complex Then
            ReDim EigenvectorsImag(TotalDOFs, NumberOfEigenvectors)
            If MatrixSolver = EigenMatrixSolverType.ITERATIVE Then
                ReDim DOFLinksStiff(2 * TotalDOFs, 1000)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records the sparsity pattern of one element, where etype is its node count and
    ''' Links(1..etype) are its nodes. Each DOF is taken both directly and through its master, so
    ''' the pattern also covers the couplings CoupleDOF creates later. Only pairs whose new numbers
    ''' satisfy DOF2 &gt;= DOF1 are kept, giving the upper triangle.
    ''' </summary>
    Public Sub AddElementToStructure(ByVal Links() As Integer, ByVal etype As Integer)
        Dim DOF1 As Integer
        Dim DOF2 As Integer
        Dim ExtraConnectionsAdded As Boolean

        Select Case MatrixSolver
            Case EigenMatrixSolverType.ITERATIVE
                For i As Integer = 1 To etype
                    For j As Integer = 1 To DOFsPerNode
                        For n1 As Integer = 1 To 2

                            If n1 = 1 Then
                                DOF1 = (Links(i) - 1) * DOFsPerNode + j
                                DOF1 = DOFPerm(DOF1)
                            Else
                                DOF1 = (Links(i) - 1) * DOFsPerNode + j
                                If MasterOf(DOF1) <> 0 Then
                                    DOF1 = MasterOf(DOF1)
                                End If
                                DOF1 = DOFPerm(DOF1)
                            End If

                            For u As Integer = 1 To etype
                                For k As Integer = 1 To DOFsPerNode
                                    For n2 As Integer = 1 To 2

                                        If n2 = 1 Then
                                            DOF2 = (Links(u) - 1) * DOFsPerNode + k
                                            DOF2 = DOFPerm(DOF2)
                                        Else
                                            DOF2 = (Links(u) - 1) * DOFsPerNode + k
                                            If MasterOf(DOF2) <> 0 Then
                                                DOF2 = MasterOf(DOF2)
                                            End If
                                            DOF2 = DOFPerm(DOF2)
                                        End If

                                        If DOF2 >= DOF1 Then
                                            ExtraConnectionsAdded = False
                                            For d As Integer = 1 To DOFLinksStiff(DOF1, 0)
                                                If DOFLinksStiff(DOF1, d) = DOF2 Then
                                                    ExtraConnectionsAdded = True
                                                    Exit For
                                                End If
                                            Next
                                            If Not ExtraConnectionsAdded Then
                                                ' Throws when a row is nearly full. In the complex
                                                ' case DOF1's row can grow by two entries, hence its
                                                ' tighter bound.
                                                If DOFLinksStiff(DOF1, 0) >= UBound(DOFLinksStiff, 2) - 1 OrElse DOFLinksStiff(DOF2, 0) >= UBound(DOFLinksStiff, 2) Then
                                                    Throw New Exception("E625543")
                                                End If
                                                ' Complex pattern of the block form, with n equal to
                                                ' TotalDOFs. It adds (DOF1, DOF2) in the top-left
                                                ' block, (DOF1, DOF2+n) and (DOF2, DOF1+n) in the
                                                ' off-diagonal block, and (DOF1+n, DOF2+n) in the
                                                ' bottom-right block. On the diagonal the two
                                                ' off-diagonal positions coincide, so only one is
                                                ' added. The duplicate test checks only DOF2 in row
                                                ' DOF1, since the others are added together with it.
                                                If Me.Complex Then
                                                    DOFLinksStiff(DOF1, 0) = DOFLinksStiff(DOF1, 0) + 1
                                                    DOFLinksStiff(DOF1, DOFLinksStiff(DOF1, 0)) = DOF2
                                                    DOFLinksStiff(DOF1, 0) = DOFLinksStiff(DOF1, 0) + 1
                                                    DOFLinksStiff(DOF1, DOFLinksStiff(DOF1, 0)) = DOF2 + TotalDOFs

                                                    DOFLinksStiff(DOF1 + TotalDOFs, 0) = DOFLinksStiff(DOF1 + TotalDOFs, 0) + 1
                                                    DOFLinksStiff(DOF1 + TotalDOFs, DOFLinksStiff(DOF1 + TotalDOFs, 0)) = DOF2 + TotalDOFs


                                                    If Not DOF2 = DOF1 Then
                                                        DOFLinksStiff(DOF2, 0) = DOFLinksStiff(DOF2, 0) + 1
                                                        DOFLinksStiff(DOF2, DOFLinksStiff(DOF2, 0)) = DOF1 + TotalDOFs
                                                    End If
                                                Else
                                                    DOFLinksStiff(DOF1, 0) = DOFLinksStiff(DOF1, 0) + 1
                                                    DOFLinksStiff(DOF1, DOFLinksStiff(DOF1, 0)) = DOF2
                                                End If
                                            End If
                                        End If
                                    Next n2
                                Next k
                            Next u
                        Next n1
                    Next j
                Next i
        End Select

    End Sub

    ''' <summary>
    ''' Adds an element mass matrix into the global mass matrix, with LOK mapping local nodes to
    ''' global ones. Local DOF f of local node nd sits at row (nd-1)*DOFsPerNode + f of Mass.
    ''' Example: with 3 DOFs per node, local node 2, DOF 1 is row 4, and global node 7 makes it DOF
    ''' 19. Lower-triangle writes are dropped, so each symmetric pair is added once.
    ''' </summary>
    Public Sub AddElementMassMatrix(ByVal Etype As Integer, ByVal LOK() As Integer, ByVal Mass(,) As Double)
        For nd1 As Integer = 1 To Etype
            For nd2 As Integer = 1 To Etype
                For f1 As Integer = 1 To DOFsPerNode
                    Dim uf1 As Integer = nd1 * DOFsPerNode - DOFsPerNode + f1
                    Dim df1 As Integer = LOK(nd1) * DOFsPerNode - DOFsPerNode + f1
                    For f2 As Integer = 1 To DOFsPerNode
                        Dim uf2 As Integer = nd2 * DOFsPerNode - DOFsPerNode + f2
                        Dim df2 As Integer = LOK(nd2) * DOFsPerNode - DOFsPerNode + f2
                        Me.MassReal(df1, df2) = Me.MassReal(df1, df2) + Mass(uf1, uf2)
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Loads complex eigenvectors from a text listing. A line starting with Column sets the mode,
    ''' and each later non-blank line is the value for the next DOF. The first 'i' on a value line
    ''' becomes a space, and a ' + ' or ' - ' separator splits the real and imaginary parts. Values
    ''' go to raw rows without DOFPerm and convert from text implicitly.
    ''' </summary>
    Public Sub ReadEigenVectorsFromFile(ByVal Filename As String)
        Dim Lines() As String
        Lines = IO.File.ReadAllLines(Filename)
        Dim ColCount As Integer
        Dim ColNum As Integer
        For I As Integer = 0 To UBound(Lines)
            If Left(LTrim(Lines(I)), 6) = "Column" Then
                Dim Temp() As String
                Temp = Split(Lines(I), "mn ")
                ' Example: 'Column 3' splits on 'mn ' into 'Colu' and '3', so ColNum becomes 3.
                ColNum = Temp(1)
                ColCount = 1
            ElseIf LTrim(Lines(I)) = "" Then
                ' Ignore the blank lines
            Else
                If InStr(Lines(I), "i") > 0 Then
                    Mid(Lines(I), InStr(Lines(I), "i"), 1) = " "
                End If
                If InStr(Lines(I), " + ") > 0 Then
                    Dim Temp() As String
                    Temp = Split(Lines(I), " + ")
                    EigenvectorsReal(ColCount, ColNum) = Temp(0)
                    EigenvectorsImag(ColCount, ColNum) = Temp(1)
                ElseIf InStr(Lines(I), " - ") > 0 Then
                    Dim Temp() As String
                    Temp = Split(Lines(I), " - ")
                    EigenvectorsReal(ColCount, ColNum) = Temp(0)
                    ' The separator carried the sign, so the imaginary part is negated.
                    EigenvectorsImag(ColCount, ColNum) = -CDbl(Temp(1))
                Else
                    ' A line without a separator is a purely real value.
                    EigenvectorsReal(ColCount, ColNum) = Lines(I)
                    EigenvectorsImag(ColCount, ColNum) = 0
                End If
                ColCount += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Dumps the DOF renumbering and both full matrices to Equations.m as script text. The script
    ''' solves the same generalised problem and prints the square roots of its eigenvalues.
    ''' DisablePerm is held during the dump, so the matrices appear in stored numbering. PrintVal 1
    ''' rounds each complex entry to Single before printing, and 0 prints it at full precision.
    ''' </summary>
    Public Sub WriteToFile()
        Dim I As Integer
        Dim J As Integer
        Dim PrintVal As Integer
        Dim MFile As Integer

        PrintVal = 1
        DisablePerm = True

        MFile = FreeFile()
        FileOpen(MFile, "Equations.m", OpenMode.Output)
        PrintLine(MFile, "DOF renumbering")
        For I = 1 To UBound(DOFPerm)
            Print(MFile, I)
            PrintLine(MFile, vbTab & DOFPerm(I))
        Next
        Print(MFile, "Stiffness = [")
        For I = 1 To TotalDOFs
            For J = 1 To TotalDOFs
                If Me.Complex Then
                    If PrintVal = 0 Then
                        Print(MFile, CStr(Me.StiffnessReal(I, J)))
                        Print(MFile, "+" & Me.StiffnessImag(I, J) & "i ")
                    ElseIf PrintVal = 1 Then
                        Print(MFile, CStr(CSng(Me.StiffnessReal(I, J))))
                        Print(MFile, "+" & CSng(Me.StiffnessImag(I, J)) & "i ")
                    End If
                Else
                    Print(MFile, Me.StiffnessReal(I, J) & " ")
                End If
                Print(MFile, vbTab)
            Next J
            ' Rows are separated by ' ;...', a script line continuation, except after the last
            ' row.
            If I < TotalDOFs Then PrintLine(MFile, " ;...")
        Next I
        PrintLine(MFile, "];")

        Print(MFile, "Mass = [")
        For I = 1 To TotalDOFs
            For J = 1 To TotalDOFs
                If Me.Complex Then
                    If PrintVal = 0 Then
                        Print(MFile, CStr(Me.MassReal(I, J)))
                        Print(MFile, "+" & Me.MassImag(I, J) & "i ")
                    ElseIf PrintVal = 1 Then
                        Print(MFile, CStr(CSng(Me.MassReal(I, J))))
                        Print(MFile, "+" & CSng(Me.MassImag(I, J)) & "i ")
                    End If
                    Print(MFile, vbTab)
                Else
                    Print(MFile, Me.MassReal(I, J) & " ")
                End If
            Next J
            If I < TotalDOFs Then PrintLine(MFile, " ;...")
        Next I
        PrintLine(MFile, "];")

        PrintLine(MFile, "[eig_vector, D] = eig(Stiffness, Mass);")
        PrintLine(MFile, "eig_value = diag(D);")
        PrintLine(MFile, "disp('eigenvalues (w) are:');")
        PrintLine(MFile, "sqrt(eig_value())")

        PrintLine(MFile, "disp('eigenvectors are:');")
        PrintLine(MFile, "eig_vector();")
        FileClose(MFile)
        DisablePerm = False
    End Sub

    ''' <summary>
    ''' Rotates a node of the structure prior to solving
    ''' </summary>
    ''' <param name="TransformedNode">The node to rotate</param>
    ''' <param name="CoordinateAxis">The axis of rotation</param>
    ''' <param name="CoordinateAngle"> The magnitude of rotation in degrees</param>
    ''' <remarks></remarks>
    Public Sub TransformNode(ByVal TransformedNode As Integer, ByVal CoordinateAxis As Integer, ByVal CoordinateAngle As Double)
        ' Rotates one node's DOFs in both matrices. With R the rotation below, each coupling block
        ' with another node becomes block times R or R-transpose times block. The node's own block
        ' becomes R-transpose times block times R. Theta converts degrees to radians. Axes 1 and 2
        ' write index 3, so they need at least three DOFs per node. Axis 3 also works with two.
        Dim Theta As Double
        Dim TempVariable As Double
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim L As Integer
        Dim Transformation(DOFsPerNode, DOFsPerNode) As Double
        Dim WorkStorage(DOFsPerNode, DOFsPerNode) As Double
        Dim RealWorkStorage(DOFsPerNode, DOFsPerNode) As Double

        ' Nothing changes unless NonZero accepts the angle.
        If NonZero(CoordinateAngle) Then
            Theta = CoordinateAngle * Math.PI / 180
            Select Case CoordinateAxis
                Case 1
                    Transformation(1, 1) = 1
                    Transformation(2, 2) = Math.Cos(Theta)
                    Transformation(2, 3) = -Math.Sin(Theta)
                    Transformation(3, 2) = Math.Sin(Theta)
                    Transformation(3, 3) = Math.Cos(Theta)
                Case 2
                    Transformation(1, 1) = Math.Cos(Theta)
                    Transformation(1, 3) = Math.Sin(Theta)
                    Transformation(2, 2) = 1
                    Transformation(3, 1) = -Math.Sin(Theta)
                    Transformation(3, 3) = Math.Cos(Theta)

                ' Example: at 90 degrees, cos is 0 and sin is 1, so R maps the first component
                ' onto the second and the second onto minus the first.
                Case 3
                    Transformation(1, 1) = Math.Cos(Theta)
                    Transformation(1, 2) = -Math.Sin(Theta)
                    Transformation(2, 1) = Math.Sin(Theta)
                    Transformation(2, 2) = Math.Cos(Theta)
                    If DOFsPerNode >= 3 Then
                        Transformation(3, 3) = 1
                    End If
            End Select
            ' Nodes numbered below the transformed node: their DOFs are the block's rows, so R
            ' multiplies from the right.
            For NodeNo As Integer = 1 To TransformedNode - 1
                ' Cleared before each block is read. Any stiffness entry missing from the sparse
                ' pattern marks the whole block as uncoupled, and the block is skipped. The direct
                ' solver never sets the flag, so with it every block is rotated.
                Me.Absent = False
                For K = 1 To DOFsPerNode
                    For L = 1 To DOFsPerNode
                        RealWorkStorage(K, L) = Me.StiffnessReal((NodeNo - 1) * DOFsPerNode + K, (TransformedNode - 1) * DOFsPerNode + L)
                        WorkStorage(K, L) = Me.MassReal((NodeNo - 1) * DOFsPerNode + K, (TransformedNode - 1) * DOFsPerNode + L)
                    Next
                Next
                If Not Me.Absent Then
                    For K = 1 To DOFsPerNode
                        For L = 1 To DOFsPerNode
                            TempVariable = 0
                            For J = 1 To DOFsPerNode
                                TempVariable = TempVariable + RealWorkStorage(K, J) * Transformation(J, L)
                            Next
                            ' Both (i, j) and (j, i) are written because DOFPerm decides which one
                            ' is the stored upper entry. The setter discards the other.
                            Me.StiffnessReal((NodeNo - 1) * DOFsPerNode + K, (TransformedNode - 1) * DOFsPerNode + L) = TempVariable
                            Me.StiffnessReal((TransformedNode - 1) * DOFsPerNode + L, (NodeNo - 1) * DOFsPerNode + K) = TempVariable

                            TempVariable = 0
                            For J = 1 To DOFsPerNode
                                TempVariable = TempVariable + WorkStorage(K, J) * Transformation(J, L)
                            Next
                            Me.MassReal((NodeNo - 1) * DOFsPerNode + K, (TransformedNode - 1) * DOFsPerNode + L) = TempVariable
                            Me.MassReal((TransformedNode - 1) * DOFsPerNode + L, (NodeNo - 1) * DOFsPerNode + K) = TempVariable
                        Next
                    Next
                End If
            Next
            ' Nodes numbered above: the transformed node's DOFs are the rows, so R-transpose
            ' multiplies from the left.
            For NodeNo As Integer = TransformedNode + 1 To NumberOfNodes
                Me.Absent = False
                For K = 1 To DOFsPerNode
                    For L = 1 To DOFsPerNode
                        RealWorkStorage(K, L) = Me.StiffnessReal((TransformedNode - 1) * DOFsPerNode + K, (NodeNo - 1) * DOFsPerNode + L)
                        WorkStorage(K, L) = Me.MassReal((TransformedNode - 1) * DOFsPerNode + K, (NodeNo - 1) * DOFsPerNode + L)
                    Next
                Next
                If Not Me.Absent Then
                    For K = 1 To DOFsPerNode
                        For L = 1 To DOFsPerNode
                            TempVariable = 0
                            For J = 1 To DOFsPerNode
                                TempVariable = TempVariable + Transformation(J, K) * RealWorkStorage(J, L)
                            Next
                            Me.StiffnessReal((TransformedNode - 1) * DOFsPerNode + K, (NodeNo - 1) * DOFsPerNode + L) = TempVariable
                            Me.StiffnessReal((NodeNo - 1) * DOFsPerNode + L, (TransformedNode - 1) * DOFsPerNode + K) = TempVariable

                            TempVariable = 0
                            For J = 1 To DOFsPerNode
                                TempVariable = TempVariable + Transformation(J, K) * WorkStorage(J, L)
                            Next
                            Me.MassReal((TransformedNode - 1) * DOFsPerNode + K, (NodeNo - 1) * DOFsPerNode + L) = TempVariable
                            Me.MassReal((NodeNo - 1) * DOFsPerNode + L, (TransformedNode - 1) * DOFsPerNode + K) = TempVariable
                        Next
                    Next
                End If
            Next
            ' The work arrays are reused for the node's own block. They first hold R-transpose
            ' times the block, read entirely before anything is written back.
            Array.Clear(RealWorkStorage, 0, RealWorkStorage.Length)
            Array.Clear(WorkStorage, 0, WorkStorage.Length)
            For I = 1 To DOFsPerNode
                For J = 1 To DOFsPerNode
                    TempVariable = 0
                    For K = 1 To DOFsPerNode
                        TempVariable = TempVariable + Transformation(K, I) * Me.StiffnessReal((TransformedNode - 1) * DOFsPerNode + K, (TransformedNode - 1) * DOFsPerNode + J)
                    Next
                    RealWorkStorage(I, J) = TempVariable

                    TempVariable = 0
                    For K = 1 To DOFsPerNode
                        TempVariable = TempVariable + Transformation(K, I) * Me.MassReal((TransformedNode - 1) * DOFsPerNode + K, (TransformedNode - 1) * DOFsPerNode + J)
                    Next
                    WorkStorage(I, J) = TempVariable
                Next
            Next
            ' Multiplying by R completes the rotated diagonal block, written entry by entry.
            ' Lower-triangle writes are discarded.
            For I = 1 To DOFsPerNode
                For J = 1 To DOFsPerNode
                    TempVariable = 0
                    For K = 1 To DOFsPerNode
                        TempVariable = TempVariable + RealWorkStorage(I, K) * Transformation(K, J)
                    Next
                    Me.StiffnessReal((TransformedNode - 1) * DOFsPerNode + I, (TransformedNode - 1) * DOFsPerNode + J) = TempVariable

                    TempVariable = 0
                    For K = 1 To DOFsPerNode
                        TempVariable = TempVariable + WorkStorage(I, K) * Transformation(K, J)
                    Next
                    Me.MassReal((TransformedNode - 1) * DOFsPerNode + I, (TransformedNode - 1) * DOFsPerNode + J) = TempVariable
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Applies R, built exactly as in TransformNode, to the node's components of every requested
    ''' eigenvector. This undoes the change of variables TransformNode applied to the matrices. Each
    ''' mode goes through WorkStorage first, so the product reads only unrotated values. The same
    ''' axis rules and the NonZero check apply.
    ''' </summary>
    Public Sub UnTransformNode(ByVal TransformedNode As Integer, ByVal CoordinateAxis As Integer, ByVal CoordinateAngle As Double)
        Dim WorkStorage(DOFsPerNode) As Double
        Dim Transformation(DOFsPerNode, DOFsPerNode) As Double
        Dim Theta As Double
        Dim TempVariable As Double
        If NonZero(CoordinateAngle) Then
            Theta = CoordinateAngle * Math.PI / 180
            Select Case CoordinateAxis
                Case 1
                    Transformation(1, 1) = 1
                    Transformation(2, 2) = Math.Cos(Theta)
                    Transformation(2, 3) = -Math.Sin(Theta)
                    Transformation(3, 2) = Math.Sin(Theta)
                    Transformation(3, 3) = Math.Cos(Theta)
                Case 2
                    Transformation(1, 1) = Math.Cos(Theta)
                    Transformation(1, 3) = Math.Sin(Theta)
                    Transformation(2, 2) = 1
                    Transformation(3, 1) = -Math.Sin(Theta)
                    Transformation(3, 3) = Math.Cos(Theta)

                Case 3
                    Transformation(1, 1) = Math.Cos(Theta)
                    Transformation(1, 2) = -Math.Sin(Theta)
                    Transformation(2, 1) = Math.Sin(Theta)
                    Transformation(2, 2) = Math.Cos(Theta)
                    If DOFsPerNode >= 3 Then
                        Transformation(3, 3) = 1
                    End If
            End Select

            For J As Integer = 1 To Me.NumberOfEigenvectors
                For I As Integer = 1 To Me.DOFsPerNode
                    TempVariable = 0
                    For K As Integer = 1 To DOFsPerNode
                        ' EigenVectorReal maps the original DOF through DOFPerm to the solver row.
                        TempVariable += Transformation(I, K) * Me.EigenVectorReal((TransformedNode - 1) * DOFsPerNode + K, J)
                    Next
                    WorkStorage(I) = TempVariable
                Next
                For I As Integer = 1 To DOFsPerNode
                    Me.EigenVectorReal((TransformedNode - 1) * DOFsPerNode + I, J) = WorkStorage(I)
                Next
                ' The imaginary parts are rotated separately with the same matrix.
                If Complex Then
                    For I As Integer = 1 To DOFsPerNode
                        TempVariable = 0
                        For K As Integer = 1 To DOFsPerNode
                            TempVariable += Transformation(I, K) * Me.EigenVectorImag((TransformedNode - 1) * DOFsPerNode + K, J)
                        Next
                        WorkStorage(I) = TempVariable
                    Next
                    For I As Integer = 1 To DOFsPerNode
                        Me.EigenVectorImag((TransformedNode - 1) * DOFsPerNode + I, J) = WorkStorage(I)
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' For complex matrices, folds each slave DOF into its master with phase Psi. The slave's row
    ''' is added to the master's row times e^(-i Psi), and the slave's column to the master's column
    ''' times e^(i Psi). DOFs whose MasterOf is 0 or themselves are skipped. Real matrices are left
    ''' unchanged.
    ''' </summary>
    Public Sub CoupleDOF(ByVal Psi As Double, ByVal NumberOfPairs As Integer, ByVal Thread As System.ComponentModel.BackgroundWorker)
        If Complex Then
            Dim RowStorK(TotalDOFs) As Double
            Dim SlaveStorK(TotalDOFs) As Double
            Dim RowStorI(TotalDOFs) As Double
            Dim SlaveStorI(TotalDOFs) As Double
            Dim RowStorM(TotalDOFs) As Double
            Dim SlaveStorM(TotalDOFs) As Double
            Dim RowStorMI(TotalDOFs) As Double
            Dim SlaveStorMI(TotalDOFs) As Double
            Dim OtherSlaveStorK(TotalDOFs) As Double
            Dim OtherSlaveStorI(TotalDOFs) As Double
            Dim OtherSlaveStorM(TotalDOFs) As Double
            Dim OtherSlaveStorMI(TotalDOFs) As Double

            Dim c As Double = Math.Cos(Psi)
            Dim s As Double = Math.Sin(Psi)
            Dim Count As Integer = 0

            For SlaveDof As Integer = 1 To Me.TotalDOFs
                Dim MasterDOF As Integer = MasterOf(SlaveDof)
                If MasterDOF <> 0 And MasterDOF <> SlaveDof Then
                    Count += 1
                    'Fetch the rows
                    For Column As Integer = 1 To TotalDOFs
                        RowStorK(Column) = Me.StiffnessReal(MasterDOF, Column)
                        RowStorI(Column) = Me.StiffnessImag(MasterDOF, Column)
                        RowStorM(Column) = Me.MassReal(MasterDOF, Column)
                        RowStorMI(Column) = Me.MassImag(MasterDOF, Column)

                        SlaveStorK(Column) = Me.StiffnessReal(Column, MasterDOF)
                        SlaveStorI(Column) = Me.StiffnessImag(Column, MasterDOF)
                        SlaveStorM(Column) = Me.MassReal(Column, MasterDOF)
                        SlaveStorMI(Column) = Me.MassImag(Column, MasterDOF)

                        OtherSlaveStorK(Column) = Me.StiffnessReal(Column, SlaveDof)
                        OtherSlaveStorI(Column) = Me.StiffnessImag(Column, SlaveDof)
                        OtherSlaveStorM(Column) = Me.MassReal(Column, SlaveDof)
                        OtherSlaveStorMI(Column) = Me.MassImag(Column, SlaveDof)
                    Next
                    For Column As Integer = 1 To TotalDOFs
                        ' Adds (a + ib)(c - is) = (ac + bs) + i(bc - as), with a and b taken from
                        ' the slave's row.
                        RowStorK(Column) = RowStorK(Column) + Me.StiffnessReal(SlaveDof, Column) * c + Me.StiffnessImag(SlaveDof, Column) * s
                        RowStorI(Column) = RowStorI(Column) - Me.StiffnessReal(SlaveDof, Column) * s + Me.StiffnessImag(SlaveDof, Column) * c

                        RowStorM(Column) = RowStorM(Column) + Me.MassReal(SlaveDof, Column) * c + Me.MassImag(SlaveDof, Column) * s
                        RowStorMI(Column) = RowStorMI(Column) - Me.MassReal(SlaveDof, Column) * s + Me.MassImag(SlaveDof, Column) * c
                    Next
                    ' The master column's entry at the master row takes the already updated row
                    ' value, which includes the slave-row term.
                    SlaveStorK(MasterDOF) = RowStorK(MasterDOF)
                    SlaveStorI(MasterDOF) = RowStorI(MasterDOF)

                    SlaveStorM(MasterDOF) = RowStorM(MasterDOF)
                    SlaveStorMI(MasterDOF) = RowStorMI(MasterDOF)


                    ' The slave column's entry at the master row also uses the updated row value.
                    ' After the column step, the master diagonal holds K(m,m) + K(s,m)e^(-i Psi) +
                    ' K(m,s)e^(i Psi) + K(s,s).
                    OtherSlaveStorK(MasterDOF) = RowStorK(SlaveDof)
                    OtherSlaveStorI(MasterDOF) = RowStorI(SlaveDof)

                    OtherSlaveStorM(MasterDOF) = RowStorM(SlaveDof)
                    OtherSlaveStorMI(MasterDOF) = RowStorMI(SlaveDof)

                    For Column As Integer = 1 To TotalDOFs
                        ' Adds (a + ib)(c + is) = (ac - bs) + i(as + bc), with a and b taken from
                        ' the slave's column.
                        SlaveStorK(Column) = SlaveStorK(Column) + OtherSlaveStorK(Column) * c - OtherSlaveStorI(Column) * s
                        SlaveStorI(Column) = SlaveStorI(Column) + OtherSlaveStorK(Column) * s + OtherSlaveStorI(Column) * c

                        SlaveStorM(Column) = SlaveStorM(Column) + OtherSlaveStorM(Column) * c - OtherSlaveStorMI(Column) * s
                        SlaveStorMI(Column) = SlaveStorMI(Column) + OtherSlaveStorM(Column) * s + OtherSlaveStorMI(Column) * c
                    Next

                    ' The setters keep only the upper-triangle entries among these writes. In
                    ' permuted numbering, the row writes therefore cover columns after the master
                    ' and the column writes cover rows before it.
                    For Column As Integer = 1 To TotalDOFs
                        Me.StiffnessReal(MasterDOF, Column) = RowStorK(Column)
                        Me.StiffnessImag(MasterDOF, Column) = RowStorI(Column)
                        Me.MassReal(MasterDOF, Column) = RowStorM(Column)
                        Me.MassImag(MasterDOF, Column) = RowStorMI(Column)

                        Me.StiffnessReal(Column, MasterDOF) = SlaveStorK(Column)
                        Me.StiffnessImag(Column, MasterDOF) = SlaveStorI(Column)
                        Me.MassReal(Column, MasterDOF) = SlaveStorM(Column)
                        Me.MassImag(Column, MasterDOF) = SlaveStorMI(Column)
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes the stiffness matrix as comma-separated rows, one line per row and every entry
    ''' including zeros. It reads through StiffnessReal, so the current DisablePerm setting applies.
    ''' </summary>
    Private Sub WriteStiffnessMatrixToFileDense(ByVal FileName As String)
        Dim MFile As Integer = FreeFile()
        FileOpen(MFile, FileName, OpenMode.Output)
        For myRow As Integer = 1 To TotalDOFs
            Dim s As New Text.StringBuilder(2 * TotalDOFs)
            For myCol As Integer = 1 To TotalDOFs
                s = s.Append(CStr(StiffnessReal(myRow, myCol)))
                If myCol < TotalDOFs Then
                    s = s.Append(",")
                End If
            Next
            PrintLine(MFile, s.ToString())
        Next
        FileClose(MFile)
    End Sub

    ''' <summary>
    ''' Mass counterpart of WriteStiffnessMatrixToFileDense, with the same row layout.
    ''' </summary>
    Private Sub WriteMassMatrixToFileDense(ByVal FileName As String)
        Dim MFile As Integer = FreeFile()
        FileOpen(MFile, FileName, OpenMode.Output)
        For myRow As Integer = 1 To TotalDOFs
            Dim s As New Text.StringBuilder(2 * TotalDOFs)
            For myCol As Integer = 1 To TotalDOFs
                s = s.Append(CStr(Me.MassReal(myRow, myCol)))
                If myCol < TotalDOFs Then
                    s = s.Append(",")
                End If
            Next
            PrintLine(MFile, s.ToString())
        Next
        FileClose(MFile)
    End Sub

    ''' <summary>
    ''' Writes one 'row,column,value' line per stored entry, straight from the CSR arrays. Only the
    ''' upper triangle appears, numbered as the solver sees it. It reads ia and ja, so it applies to
    ''' the iterative storage. The Finally block closes the file even when a write fails.
    ''' </summary>
    Public Sub WriteStiffnessMatrixToFileSparse(ByVal FileName As String)
        Dim MFile As Integer = FreeFile()
        FileOpen(MFile, FileName, OpenMode.Output)
        Try
            For myRow As Integer = 1 To TotalDOFs
                For i As Integer = ia(myRow - 1) To ia(myRow) - 1
                    Dim s As String
                    s = myRow & "," & ja(i - 1) & "," & StiffSparse(i - 1)
                    PrintLine(MFile, s)
                Next
            Next
        Finally
            FileClose(MFile)
        End Try
    End Sub

    ''' <summary>
    ''' Mass counterpart of WriteStiffnessMatrixToFileSparse.
    ''' </summary>
    Public Sub WriteMassMatrixToFileSparse(ByVal FileName As String)
        Dim MFile As Integer = FreeFile()
        FileOpen(MFile, FileName, OpenMode.Output)
        Try
            For myRow As Integer = 1 To TotalDOFs
                For i As Integer = ia(myRow - 1) To ia(myRow) - 1
                    Dim s As String
                    s = myRow & "," & ja(i - 1) & "," & MassSparse(i - 1)
                    PrintLine(MFile, s)
                Next
            Next
        Finally
            FileClose(MFile)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the eigen solution after assembly. It shrinks to the kept DOFs, optionally dumps
    ''' matrices and renumbering, clears the eigenvector arrays and calls the chosen native solver.
    ''' It then copies vectors and values out and restores TotalDOFs. It returns False when either
    ''' native error code is nonzero, after reporting it through Thread, and the results are still
    ''' copied.
    ''' </summary>
    Public Function Solve(ByVal SpectralTranslation As Double, ByVal Thread As System.ComponentModel.BackgroundWorker, ByVal StiffnessFileName As String, ByVal MassFileName As String, ByVal DOFRenumberFileName As String, ByVal DenseFileFormatStiffness As Boolean, ByVal DenseFileFormatMass As Boolean, ByVal Buckling As Boolean) As Boolean
        Dim NTotDOFs As Integer = TotalDOFs
        Dim I As Integer
        Dim ierr As Integer = 0
        Dim dsserrorcode As Integer
        Dim EValues() As Double

        Dim myu As Integer

        ' Everything below sees TotalDOFs as the kept count until the final line restores it.
        ShrinkMatrices()

        DisablePerm = True
        ' File output errors are reported and then ignored, so the solve still runs.
        If Not StiffnessFileName = "" Then
            Thread.ReportProgress(0, "Writing stiffness matrix to file " & StiffnessFileName)
            Try
                If DenseFileFormatStiffness Then
                    Me.WriteStiffnessMatrixToFileDense(StiffnessFileName)
                Else
                    Me.WriteStiffnessMatrixToFileSparse(StiffnessFileName)
                End If
            Catch ex As System.Exception
                Thread.ReportProgress(0, "Error writing to file")
            End Try
        End If
        If Not MassFileName = "" Then
            Thread.ReportProgress(0, "Writing mass matrix to file " & MassFileName)
            Try
                If DenseFileFormatMass Then
                    Me.WriteMassMatrixToFileDense(MassFileName)
                Else
                    Me.WriteMassMatrixToFileSparse(MassFileName)
                End If

            Catch ex As System.Exception
                Thread.ReportProgress(0, "Error writing to file")
            End Try
        End If
        DisablePerm = False

        If Not DOFRenumberFileName = "" Then
            Thread.ReportProgress(0, "Writing DOF numbering to file " & DOFRenumberFileName)
            Try
                myu = FreeFile()
                FileOpen(myu, DOFRenumberFileName, OpenMode.Output)
                For I = 1 To NTotDOFs
                    ' TotalDOFs is the kept count here, so DOFs moved to the end are written as 0.
                    If DOFPerm(I) > TotalDOFs Then
                        PrintLine(myu, "0")
                    Else
                        PrintLine(myu, CStr(DOFPerm(I)))
                    End If
                Next
            Catch ex As System.Exception
                Thread.ReportProgress(0, "Error writing to file")
            Finally
                FileClose(myu)
            End Try
        End If
        Select Case MatrixSolver
            Case EigenMatrixSolverType.DIRECT
                Thread.ReportProgress(0, "Solving matrices with LAPACK")
            Case EigenMatrixSolverType.ITERATIVE
                Thread.ReportProgress(0, "Solving matrices with Arnoldi")
        End Select
        Array.Clear(EigenvectorsReal, 0, EigenvectorsReal.Length)
        If Not EigenvectorsImag Is Nothing Then
            ' Cleared with EigenvectorsReal's length, since both arrays have the same shape from
            ' Initialize.
            Array.Clear(EigenvectorsImag, 0, EigenvectorsReal.Length)
        End If

        If MatrixSolver = EigenMatrixSolverType.DIRECT Then
            ' The direct solver can return at most one mode per DOF.
            If Me.NumberOfEigenvectors <= TotalDOFs Then
                Me.ActualNumberOfEigenVectors = Me.NumberOfEigenvectors
            Else
                Me.ActualNumberOfEigenVectors = TotalDOFs
            End If
            ReDim EValues(Me.ActualNumberOfEigenVectors)
            If Me.Complex Then
                Dim EVectors(TotalDOFs * TotalDOFs - 1) As MKL_Complex16
                LISAeigencomplex(TotalDOFs, Stiff1DComplex, Mass1DComplex, 1, Me.ActualNumberOfEigenVectors, EValues, EVectors, ierr)

                For I = 1 To TotalDOFs
                    For J As Integer = 1 To Me.ActualNumberOfEigenVectors
                        EigenvectorsReal(I, J) = EVectors((J - 1) * TotalDOFs + I - 1).real
                        EigenvectorsImag(I, J) = EVectors((J - 1) * TotalDOFs + I - 1).imag
                    Next
                Next
            Else
                Dim EVectors(TotalDOFs * TotalDOFs - 1) As Double
                SolveLAPACKReal(TotalDOFs, Stiff1D, Mass1D, 1, Me.ActualNumberOfEigenVectors, EValues, EVectors, ierr)

                For I = 1 To TotalDOFs
                    For J As Integer = 1 To Me.ActualNumberOfEigenVectors
                        EigenvectorsReal(I, J) = EVectors((J - 1) * TotalDOFs + I - 1)
                    Next
                Next
            End If

        ElseIf MatrixSolver = EigenMatrixSolverType.ITERATIVE Then
            If Me.Complex Then
                ' The iterative solver is limited to TotalDOFs - 1 modes.
                If Me.NumberOfEigenvectors <= TotalDOFs - 1 Then
                    Me.ActualNumberOfEigenVectors = Me.NumberOfEigenvectors
                Else
                    Me.ActualNumberOfEigenVectors = TotalDOFs - 1
                End If

                ' The complex problem is solved in its real block form of size 2*TotalDOFs, where
                ' each eigenvalue appears twice. Twice the modes are requested, and the basis size
                ' ncv is three times that, capped at 2*TotalDOFs. Example: 5 modes with 100 DOFs
                ' gives 30.
                Dim ncv As Integer = Me.ActualNumberOfEigenVectors * 2 * 3
                If ncv > TotalDOFs * 2 Then
                    ncv = TotalDOFs * 2
                End If
                ReDim EValues(Me.NumberOfEigenvectors * 2)
                Dim sigma As MKL_Complex16
                sigma.real = SpectralTranslation
                sigma.imag = 0
                Dim EVectors(TotalDOFs * 2 * 2 * Me.ActualNumberOfEigenVectors - 1) As Double
                Dim mymem As Integer = 1000
                ' These environment variables set the folder and in-core memory limit that MKL
                ' PARDISO uses for out-of-core storage, with TempFolder as the folder prefix.
                Environment.SetEnvironmentVariable("MKL_PARDISO_OOC_PATH", TempFolder & "LISA_Solver_OOC")
                ' While the native call returns dsserrorcode -2, it is retried with
                ' MKL_PARDISO_OOC_MAX_CORE_SIZE lowered by 100, from 1000 down to 100.
                Do
                    Environment.SetEnvironmentVariable("MKL_PARDISO_OOC_MAX_CORE_SIZE", mymem)
                    If Buckling Then
                        SolveARPACKRealBuckling(Me.ActualNumberOfEigenVectors * 2, TotalDOFs * 2, MassSparse, ia, ja, StiffSparse, ia, ja, ierr, dsserrorcode, ncv, SpectralTranslation, EValues, EVectors)
                    Else
                        SolveARPACKReal(Me.ActualNumberOfEigenVectors * 2, TotalDOFs * 2, MassSparse, ia, ja, StiffSparse, ia, ja, ierr, dsserrorcode, ncv, SpectralTranslation, EValues, EVectors)
                    End If
                    mymem -= 100
                Loop While dsserrorcode = -2 And mymem > 0
                For I = 1 To TotalDOFs
                    For J As Integer = 1 To Me.ActualNumberOfEigenVectors
                        ' Each returned mode pair takes 4*TotalDOFs entries. The first vector's
                        ' first half becomes the real part and its second half the imaginary part.
                        EigenvectorsReal(I, J) = EVectors((J - 1) * 2 * 2 * TotalDOFs + I - 1)
                        EigenvectorsImag(I, J) = EVectors((J - 1) * 2 * 2 * TotalDOFs + I - 1 + TotalDOFs)
                    Next
                Next
            Else
                If Me.NumberOfEigenvectors <= TotalDOFs - 1 Then
                    Me.ActualNumberOfEigenVectors = Me.NumberOfEigenvectors
                Else
                    Me.ActualNumberOfEigenVectors = TotalDOFs - 1
                End If

                ' The basis size is three times the modes, capped at TotalDOFs. Example: 10 modes
                ' with 25 DOFs gives 30, capped to 25.
                Dim ncv As Integer = Me.ActualNumberOfEigenVectors * 3
                If ncv > TotalDOFs Then
                    ncv = TotalDOFs
                End If
                ReDim EValues(Me.NumberOfEigenvectors)
                ' Sized by the requested count, which is never less than the actual count.
                Dim EVectors(TotalDOFs * Me.NumberOfEigenvectors - 1) As Double
                Dim mymem As Integer = 1000
                Environment.SetEnvironmentVariable("MKL_PARDISO_OOC_PATH", TempFolder & "LISA_Solver_OOC")
                Do
                    Environment.SetEnvironmentVariable("MKL_PARDISO_OOC_MAX_CORE_SIZE", mymem)
                    If Buckling Then
                        SolveARPACKRealBuckling(Me.ActualNumberOfEigenVectors, TotalDOFs, MassSparse, ia, ja, StiffSparse, ia, ja, ierr, dsserrorcode, ncv, SpectralTranslation, EValues, EVectors)
                    Else
                        SolveARPACKReal(Me.ActualNumberOfEigenVectors, TotalDOFs, MassSparse, ia, ja, StiffSparse, ia, ja, ierr, dsserrorcode, ncv, SpectralTranslation, EValues, EVectors)
                    End If
                    mymem -= 100
                Loop While dsserrorcode = -2 And mymem > 0

                For I = 1 To TotalDOFs
                    For J As Integer = 1 To Me.ActualNumberOfEigenVectors
                        EigenvectorsReal(I, J) = EVectors((J - 1) * TotalDOFs + I - 1)
                    Next
                Next
            End If
        End If

        Solve = True
        ' dsserrorcode keeps its initial 0 on the direct path, which never passes it to a native
        ' call.
        If Not dsserrorcode = 0 Then
            Thread.ReportProgress(0, "Error P" & dsserrorcode)
            Solve = False
        End If
        If Not ierr = 0 Then
            Thread.ReportProgress(0, "Error " & ierr)
            Solve = False
        End If
        ' The complex iterative solver returns each eigenvalue twice in a row, so every second
        ' value is taken.
        For I = 1 To ActualNumberOfEigenVectors
            If MatrixSolver = EigenMatrixSolverType.ITERATIVE And Complex Then
                EigenValues(I) = EValues((I - 1) * 2)
            Else
                EigenValues(I) = EValues(I - 1)
            End If

        Next
        ' For a non-buckling run the square root is stored, so 400 becomes 20. Buckling values are
        ' kept as returned.
        If Not Buckling Then
            For I = 1 To ActualNumberOfEigenVectors
                EigenValues(I) = Math.Sqrt(EigenValues(I))
            Next
        End If

        ' Restores the full DOF count saved at the start, which the eigenvector properties and
        ' loops over original DOFs use.
        TotalDOFs = NTotDOFs
    End Function

    ''' <summary>
    ''' Reads by solver row number, without going through DOFPerm.
    ''' </summary>
    Public ReadOnly Property EigenVectorRealCondensed(ByVal DOF As Integer, ByVal ModeNo As Integer) As Double
        Get
            Return EigenvectorsReal(DOF, ModeNo)
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes by original DOF number. A DOF moved to the end maps to a row above the kept
    ''' count, which Solve cleared and did not fill, so it reads 0 after a solve.
    ''' </summary>
    Public Property EigenVectorReal(ByVal DOF As Integer, ByVal ModeNo As Integer) As Double
        Get
            Return EigenvectorsReal(DOFPerm(DOF), ModeNo)
        End Get
        Set(ByVal value As Double)
            EigenvectorsReal(DOFPerm(DOF), ModeNo) = value
        End Set
    End Property

    Public Property EigenVectorImag(ByVal DOF As Integer, ByVal ModeNo As Integer) As Double
        Get
            Return EigenvectorsImag(DOFPerm(DOF), ModeNo)
        End Get
        Set(ByVal value As Double)
            EigenvectorsImag(DOFPerm(DOF), ModeNo) = value
        End Set
    End Property

    ''' <summary>
    ''' Replaces both matrices with entries read from box.sti and box.mas. Each file is a stream of
    ''' row, column, value triples in stored numbering, because DisablePerm is set. Lower-triangle
    ''' triples are dropped by the setters, and only the real arrays are cleared beforehand.
    ''' </summary>
    Private Sub ReadCalculixMatrices()
        Dim StiffnessFile As Integer
        Dim MassFile As Integer
        Dim val2 As Double
        Dim FileName As String
        Dim dof1r As Integer
        Dim dof1i As Integer

        DisablePerm = True
        Select Case Me.MatrixSolver
            Case EigenMatrixSolverType.ITERATIVE
                Array.Clear(MassSparse, 0, MassSparse.Length)
                Array.Clear(StiffSparse, 0, StiffSparse.Length)
            Case EigenMatrixSolverType.DIRECT
                Array.Clear(Mass1D, 0, Mass1D.Length)
                Array.Clear(Stiff1D, 0, Stiff1D.Length)
        End Select
        FileName = "box.sti"
        StiffnessFile = FreeFile()
        FileOpen(StiffnessFile, FileName, OpenMode.Input)
        Do While Not EOF(StiffnessFile)
            Input(StiffnessFile, dof1r)
            Input(StiffnessFile, dof1i)
            Input(StiffnessFile, val2)
            StiffnessReal(dof1r, dof1i) = val2
        Loop
        FileClose(StiffnessFile)
        FileName = "box.mas"
        MassFile = FreeFile()
        FileOpen(MassFile, FileName, OpenMode.Input)

        Do While Not EOF(MassFile)
            Input(MassFile, dof1r)
            Input(MassFile, dof1i)
            Input(MassFile, val2)
            Me.MassReal(dof1r, dof1i) = val2
        Loop
        FileClose(MassFile)
        DisablePerm = False
    End Sub

    ''' <summary>
    ''' Writes the eigenvalues and the real parts of the eigenvectors to results.m as two script
    ''' arrays, one eigenvector row per line, in solver numbering.
    ''' </summary>
    Private Sub WriteResultsToMFile()
        Dim mymf As Integer
        Dim loopVar As Integer
        Dim J As Integer
        Dim I As Integer

        mymf = FreeFile()
        FileOpen(mymf, "results.m", OpenMode.Output)
        Print(mymf, "EValues=[")
        For loopVar = 1 To NumberOfEigenvectors
            Print(mymf, EigenValues(loopVar) & " ")
        Next
        PrintLine(mymf, "];")
        Print(mymf, "EVectors=[")
        For I = 1 To TotalDOFs
            For J = 1 To NumberOfEigenvectors
                Print(mymf, EigenvectorsReal(I, J) & " ")
            Next
            PrintLine(mymf, ";...")
        Next
        PrintLine(mymf, "];")
        FileClose(mymf)
    End Sub

    ''' <summary>
    ''' For complex results, scales each mode to unit length. The sum of squared real and imaginary
    ''' parts is taken over DOFs with no master, read through DOFPerm, and its square root divides
    ''' every stored row. Example: components 3 and 4i give 5, so they become 0.6 and 0.8i. Real
    ''' results are left unchanged.
    ''' </summary>
    Public Sub NormalizeEigenVectors()
        If Complex Then
            For J As Integer = 1 To NumberOfEigenvectors
                Dim RMS As Double
                RMS = 0
                For I As Integer = 1 To TotalDOFs
                    If MasterOf(I) = 0 Then
                        RMS += (EigenVectorReal(I, J)) ^ 2
                        RMS += (EigenVectorImag(I, J)) ^ 2
                    End If
                Next
                RMS = Math.Sqrt(RMS)
                If NonZero(RMS) Then
                    For I As Integer = 1 To TotalDOFs
                        EigenvectorsReal(I, J) = EigenvectorsReal(I, J) / RMS
                        EigenvectorsImag(I, J) = EigenvectorsImag(I, J) / RMS
                    Next
                End If
            Next
        End If
    End Sub

    Public Function ConvertOrigDOFToShrunkDOF(ByVal DOFNo As Integer) As Integer
        ' Example: with DOFPerm(3)=2, DOFPerm(4)=4 and LastUnpermedDOF 3, DOF 3 gives 2 and DOF 4
        ' gives 0, marking a DOF dropped by Solve.
        If DOFPerm(DOFNo) <= LastUnpermedDOF Then Return DOFPerm(DOFNo) Else Return 0
    End Function

    Public Function ShrunkTotalDOFS() As Integer
        ' Number of DOFs kept when Solve shrinks the matrices.
        Return LastUnpermedDOF
    End Function

    Public Sub AddInertia(ByVal DOFno As Integer, ByVal Mass As Double)
        ' Adds a point mass to one diagonal entry, addressed by original DOF number. The read and
        ' the write go through the same DOFPerm mapping.
        MassReal(DOFno, DOFno) = MassReal(DOFno, DOFno) + Mass
    End Sub

End Class
