' Stand-in for the native solver library LSolverB.dll (dense BLAS/LAPACK products, solves and
' eigenproblems, and the sparse PARDISO and ARPACK routines the equation classes call through
' DllImport). The numerics are handed on to MathNet.Numerics (dense) and CSparse (sparse).
' Scalars come ByRef as the native routines took pointers; arrays are written in place.
' Sparse matrices arrive as 1-based compressed rows (ia has n + 1 row starts, ja the ascending
' columns); the symmetric ones hold the upper triangle only. Error codes follow the native
' ones the callers test: 0 is success, PARDISO -4 and DSS -1 a zero pivot (a singular matrix),
' LAPACK info i > 0 a zero pivot in row i, or n + i when the second matrix is not definite.
Public Module NativeSolver

    Private Const PardisoZeroPivot As Integer = -4
    Private Const DssZeroPivot As Integer = -1

    ''' <summary>
    ''' BLAS dgemm with beta 1: c = c + alpha * op(a) * op(b), every matrix column by column. a is m x k
    ''' (k x m when transa is 1), b is k x n (n x k when transb is 1) and c is m x n.
    ''' </summary>
    Public Sub matrixmatrix(ByRef transa As Integer, ByRef transb As Integer, ByRef m As Integer, ByRef n As Integer, ByRef k As Integer, ByRef alpha As Double, ByVal a As Double(), ByVal b As Double(), ByVal c As Double())
        Dim am, bm, cm As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix
        If transa = 0 Then am = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(m, k, a) Else am = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(k, m, a)
        If transb = 0 Then bm = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(k, n, b) Else bm = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(n, k, b)
        ' Bound to c, so the product is added to what the caller's array holds.
        cm = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(m, n, c)
        If transa <> 0 Then am = am.Transpose()
        If transb <> 0 Then bm = bm.Transpose()
        cm.Add(am.Multiply(bm).Multiply(alpha), cm)
    End Sub

    ''' <summary>
    ''' LAPACK dgesv for one right-hand side; a is n x n row by row. error1 is 0, or the 1-based
    ''' row of an exactly zero pivot, in which case solution is not written.
    ''' </summary>
    Public Sub SolveGeneralLinear(ByRef n As Integer, ByVal a As Double(), ByVal rhs As Double(), ByVal solution As Double(), ByRef error1 As Integer)
        Dim lu = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.DenseOfRowMajor(n, n, a).LU()
        For i As Integer = 0 To n - 1
            If lu.U(i, i) = 0 Then
                error1 = i + 1
                Return
            End If
        Next
        Dim x = lu.Solve(MathNet.Numerics.LinearAlgebra.Vector(Of Double).Build.DenseOfArray(rhs))
        Array.Copy(x.ToArray(), solution, n)
        error1 = 0
    End Sub

    ''' <summary>
    ''' PARDISO, real symmetric: the upper triangle in a, ia, ja. b and x are (load case, DOF), so
    ''' each of the nrhs load cases is one contiguous block.
    ''' </summary>
    Public Sub LISApardiso(ByRef n As Integer, ByVal a() As Double, ByVal ia() As Integer, ByVal ja() As Integer, ByRef nrhs As Integer, ByVal b(,) As Double, ByVal x(,) As Double, ByRef error1 As Integer)
        Dim ldl As CSparse.Double.Factorization.SparseLDL
        Try
            ldl = CSparse.Double.Factorization.SparseLDL.Create(SymColumns(n, a, ia, ja, 0, Nothing, Nothing, Nothing), CSparse.ColumnOrdering.MinimumDegreeAtPlusA)
        Catch ex As Exception
            error1 = PardisoZeroPivot
            Return
        End Try
        ' A pivot that is zero but for rounding, next to its own diagonal entry, is a zero pivot as
        ' well: a structure free to move leaves such pivots.
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim d = CType(ldl.GetType().GetField("D", flags).GetValue(ldl), Double())
        Dim pinv As Integer() = ldl.GetType().GetField("S", flags).GetValue(ldl).pinv
        For row As Integer = 0 To n - 1
            For p As Integer = ia(row) - 1 To ia(row + 1) - 2
                If ja(p) - 1 = row AndAlso Math.Abs(d(If(pinv Is Nothing, row, pinv(row)))) <= Math.Abs(a(p)) * 0.000000000001 Then
                    error1 = PardisoZeroPivot
                    Return
                End If
            Next
        Next
        Dim rhs(n - 1), sol(n - 1) As Double
        For lc As Integer = 0 To nrhs - 1
            For i As Integer = 0 To n - 1
                rhs(i) = b(lc, i)
            Next
            ldl.Solve(rhs, sol)
            For i As Integer = 0 To n - 1
                x(lc, i) = sol(i)
            Next
        Next
        error1 = 0
    End Sub

    ''' <summary>
    ''' PARDISO, real unsymmetric: every entry in a, ia, ja, one right-hand side. No iterative
    ''' refinement is done, so refinesteps is 0.
    ''' </summary>
    Public Sub LISApardisoUnsym(ByRef n As Integer, ByVal a() As Double, ByVal ia() As Integer, ByVal ja() As Integer, ByVal b() As Double, ByVal x() As Double, ByRef error1 As Integer, ByRef refinesteps As Integer)
        Dim nnz As Integer = ia(n) - 1
        Dim rows(nnz - 1), cols(n) As Integer
        Dim v(nnz - 1) As Double
        For i As Integer = 0 To n
            cols(i) = ia(i) - 1
        Next
        For i As Integer = 0 To nnz - 1
            rows(i) = ja(i) - 1
            v(i) = a(i)
        Next
        ' Compressed rows read as compressed columns are the transpose.
        Dim at As New CSparse.Double.SparseMatrix(n, n, v, rows, cols)
        refinesteps = 0
        Try
            CSparse.Double.Factorization.SparseLU.Create(at.Transpose(), CSparse.ColumnOrdering.MinimumDegreeAtPlusA, 1.0).Solve(b, x)
        Catch ex As Exception
            error1 = PardisoZeroPivot
            Return
        End Try
        error1 = 0
    End Sub

    ''' <summary>
    ''' LAPACK dspgvx: a x = lambda b x with a symmetric and b symmetric positive definite, both
    ''' packed upper triangles column by column. Eigenvalues il to iu (1-based, ascending) go to
    ''' w and their b-normalised vectors, n long each, one after another to z.
    ''' </summary>
    Public Sub SolveLAPACKReal(ByRef n As Integer, ByVal ap() As Double, ByVal bp() As Double, ByRef il As Integer, ByRef iu As Integer, ByVal w() As Double, ByVal z() As Double, ByRef info As Integer)
        If 3 * iu < n AndAlso FewLowest(n, ap, bp, 1, il, iu, w, z, info) Then Return
        Dim am = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.Dense(n, n)
        Dim bm = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.Dense(n, n)
        For j As Integer = 0 To n - 1
            For i As Integer = 0 To j
                am(i, j) = ap(i + j * (j + 1) \ 2) : am(j, i) = am(i, j)
                bm(i, j) = bp(i + j * (j + 1) \ 2) : bm(j, i) = bm(i, j)
            Next
        Next
        Dim linv As MathNet.Numerics.LinearAlgebra.Matrix(Of Double)
        Try
            linv = LowerInverse(bm.Cholesky().Factor)
        Catch ex As Exception
            info = n + 1
            Return
        End Try
        ' Standard form L^-1 a L^-T y = lambda y, x = L^-T y.
        Dim cm = linv * am * linv.Transpose()
        cm = (cm + cm.Transpose()) * 0.5
        Dim evd = cm.Evd(MathNet.Numerics.LinearAlgebra.Symmetricity.Symmetric)
        Dim order = Enumerable.Range(0, n).OrderBy(Function(i) evd.EigenValues(i).Real).ToArray()
        For j As Integer = il To iu
            w(j - il) = evd.EigenValues(order(j - 1)).Real
            Array.Copy(linv.TransposeThisAndMultiply(evd.EigenVectors.Column(order(j - 1))).ToArray(), 0, z, (j - il) * n, n)
        Next
        info = 0
    End Sub

    ''' <summary>
    ''' LAPACK zhpgvx: the complex Hermitian form of SolveLAPACKReal. ap, bp and z are arrays of
    ''' two-double (real, imaginary) structures; w gets the real eigenvalues.
    ''' </summary>
    Public Sub LISAeigencomplex(ByRef n As Integer, ByVal ap As Array, ByVal bp As Array, ByRef il As Integer, ByRef iu As Integer, ByVal w() As Double, ByVal z As Array, ByRef info As Integer)
        Dim ad = ComplexToDoubles(ap), bd = ComplexToDoubles(bp)
        Dim zd(2 * z.Length - 1) As Double
        If 3 * iu < n AndAlso FewLowest(n, ad, bd, 2, il, iu, w, zd, info) Then
            DoublesToComplex(zd, z)
            Return
        End If
        Dim am = MathNet.Numerics.LinearAlgebra.Matrix(Of System.Numerics.Complex).Build.Dense(n, n)
        Dim bm = MathNet.Numerics.LinearAlgebra.Matrix(Of System.Numerics.Complex).Build.Dense(n, n)
        For j As Integer = 0 To n - 1
            For i As Integer = 0 To j
                Dim p As Integer = 2 * (i + j * (j + 1) \ 2)
                am(i, j) = New System.Numerics.Complex(ad(p), ad(p + 1)) : am(j, i) = System.Numerics.Complex.Conjugate(am(i, j))
                bm(i, j) = New System.Numerics.Complex(bd(p), bd(p + 1)) : bm(j, i) = System.Numerics.Complex.Conjugate(bm(i, j))
            Next
        Next
        Dim linv As MathNet.Numerics.LinearAlgebra.Matrix(Of System.Numerics.Complex)
        Try
            linv = LowerInverse(bm.Cholesky().Factor)
        Catch ex As Exception
            info = n + 1
            Return
        End Try
        Dim cm = linv * am * linv.ConjugateTranspose()
        cm = (cm + cm.ConjugateTranspose()) * 0.5
        Dim evd = cm.Evd(MathNet.Numerics.LinearAlgebra.Symmetricity.Hermitian)
        Dim order = Enumerable.Range(0, n).OrderBy(Function(i) evd.EigenValues(i).Real).ToArray()
        For j As Integer = il To iu
            w(j - il) = evd.EigenValues(order(j - 1)).Real
            Dim xv = linv.ConjugateTransposeThisAndMultiply(evd.EigenVectors.Column(order(j - 1)))
            For i As Integer = 0 To n - 1
                zd(2 * ((j - il) * n + i)) = xv(i).Real
                zd(2 * ((j - il) * n + i) + 1) = xv(i).Imaginary
            Next
        Next
        DoublesToComplex(zd, z)
        info = 0
    End Sub

    ''' <summary>
    ''' ARPACK shift-invert mode: the NumEValues eigenvalues of stiff x = lambda mass x nearest
    ''' sigma, ascending in EValues, with their mass-normalised vectors n long one after another
    ''' in EVectors.
    ''' </summary>
    Public Sub SolveARPACKReal(ByRef NumEValues As Integer, ByRef n As Integer, ByVal massVal() As Double, ByVal massi() As Integer, ByVal massj() As Integer, ByVal stiffVal() As Double, ByVal stiffi() As Integer, ByVal stiffj() As Integer, ByRef info As Integer, ByRef dsserrorcode As Integer, ByRef ncv As Integer, ByRef sigma As Double, ByVal EValues() As Double, ByVal EVectors() As Double)
        NearShift(NumEValues, n, massVal, massi, massj, stiffVal, stiffi, stiffj, False, ncv, sigma, EValues, EVectors, info, dsserrorcode)
    End Sub

    ''' <summary>
    ''' ARPACK buckling mode: as SolveARPACKReal with the geometric stiffness in place of the mass;
    ''' the vectors are normalised against the stiffness.
    ''' </summary>
    Public Sub SolveARPACKRealBuckling(ByRef NumEValues As Integer, ByRef n As Integer, ByVal massVal() As Double, ByVal massi() As Integer, ByVal massj() As Integer, ByVal stiffVal() As Double, ByVal stiffi() As Integer, ByVal stiffj() As Integer, ByRef info As Integer, ByRef dsserrorcode As Integer, ByRef ncv As Integer, ByRef sigma As Double, ByVal EValues() As Double, ByVal EVectors() As Double)
        NearShift(NumEValues, n, massVal, massi, massj, stiffVal, stiffi, stiffj, True, ncv, sigma, EValues, EVectors, info, dsserrorcode)
    End Sub

    ''' <summary>
    ''' Complex Hermitian form of SolveARPACKReal; values and vectors are two-double structures
    ''' and sigma is the real shift. It is solved as the real symmetric problem of order 2n,
    ''' [Re -Im; Im Re], whose eigenvalues come in pairs; one of each pair is kept.
    ''' </summary>
    Public Sub SolveARPACKComplex(ByRef NumEValues As Integer, ByRef n As Integer, ByVal massVal As Array, ByVal massi() As Integer, ByVal massj() As Integer, ByVal stiffVal As Array, ByVal stiffi() As Integer, ByVal stiffj() As Integer, ByRef info As Integer, ByRef dsserrorcode As Integer, ByRef ncv As Integer, ByVal sigma As Double, ByVal EValues() As Double, ByVal EVectors As Array)
        Dim mv() As Double = Nothing, mi() As Integer = Nothing, mj() As Integer = Nothing
        Dim kv() As Double = Nothing, ki() As Integer = Nothing, kj() As Integer = Nothing
        RealForm(n, ComplexToDoubles(massVal), massi, massj, mv, mi, mj)
        RealForm(n, ComplexToDoubles(stiffVal), stiffi, stiffj, kv, ki, kj)
        Dim vals(2 * NumEValues - 1), vecs(4 * n * NumEValues - 1), zd(2 * EVectors.Length - 1) As Double
        NearShift(2 * NumEValues, 2 * n, mv, mi, mj, kv, ki, kj, False, Math.Max(2 * ncv, 2 * NumEValues + 1), sigma, vals, vecs, info, dsserrorcode)
        For j As Integer = 0 To NumEValues - 1
            EValues(j) = vals(2 * j)
            For i As Integer = 0 To n - 1
                zd(2 * (j * n + i)) = vecs(2 * j * 2 * n + i)
                zd(2 * (j * n + i) + 1) = vecs(2 * j * 2 * n + n + i)
            Next
        Next
        DoublesToComplex(zd, EVectors)
    End Sub

    ' ---------------------------------------------------------------------------------------
    ' Helpers
    ' ---------------------------------------------------------------------------------------

    ''' <summary>
    ''' The lowest few eigenpairs of a dense packed pencil (width 1 real, 2 for (real, imaginary)
    ''' pairs), found from its nonzero pattern by NearShift: when a - shift b is positive definite
    ''' for a shift just below the diagonal ratios, no eigenvalue lies below the shift and those
    ''' nearest it are the lowest. False when b is not definite or the shift does not hold, and
    ''' the dense route decides.
    ''' </summary>
    Private Function FewLowest(ByVal n As Integer, ByVal ad() As Double, ByVal bd() As Double, ByVal width As Integer, ByVal il As Integer, ByVal iu As Integer, ByVal w() As Double, ByVal zd() As Double, ByRef info As Integer) As Boolean
        Dim av() As Double = Nothing, ai() As Integer = Nothing, aj() As Integer = Nothing
        Dim bv() As Double = Nothing, bi() As Integer = Nothing, bj() As Integer = Nothing
        PackedToRows(n, ad, width, av, ai, aj)
        PackedToRows(n, bd, width, bv, bi, bj)
        Dim m As Integer = n, nev As Integer = iu
        If width = 2 Then
            RealForm(n, av, ai, aj, av, ai, aj)
            RealForm(n, bv, bi, bj, bv, bi, bj)
            m = 2 * n : nev = 2 * iu
        End If
        Try
            CSparse.Double.Factorization.SparseCholesky.Create(SymColumns(m, bv, bi, bj, 0, Nothing, Nothing, Nothing), CSparse.ColumnOrdering.MinimumDegreeAtPlusA)
        Catch ex As Exception
            Return False
        End Try
        Dim lo As Double = Double.MaxValue
        For i As Integer = 0 To n - 1
            Dim p As Integer = width * (i + i * (i + 1) \ 2)
            If bd(p) > 0 Then lo = Math.Min(lo, ad(p) / bd(p))
        Next
        If Not lo > 0 Then Return False
        Dim vals(nev - 1), vecs(m * nev - 1) As Double, dss As Integer
        NearShift(nev, m, bv, bi, bj, av, ai, aj, False, 0, -0.00000001 * lo, vals, vecs, info, dss, True)
        If dss <> 0 Then Return False
        For j As Integer = il To iu
            ' In the 2n form each eigenvalue comes twice; the first of the pair is taken.
            Dim q As Integer = width * (j - 1)
            w(j - il) = vals(q)
            For i As Integer = 0 To n - 1
                If width = 1 Then
                    zd((j - il) * n + i) = vecs(q * m + i)
                Else
                    zd(2 * ((j - il) * n + i)) = vecs(q * m + i)
                    zd(2 * ((j - il) * n + i) + 1) = vecs(q * m + n + i)
                End If
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' 1-based upper compressed rows of a packed upper triangle (width 1 real, 2 for (real,
    ''' imaginary) pairs), keeping the diagonal and the nonzero entries.
    ''' </summary>
    Private Sub PackedToRows(ByVal n As Integer, ByVal d() As Double, ByVal width As Integer, ByRef v() As Double, ByRef ia() As Integer, ByRef ja() As Integer)
        Dim lv As New List(Of Double), lj As New List(Of Integer)
        ReDim ia(n)
        For r As Integer = 0 To n - 1
            ia(r) = lj.Count + 1
            For c As Integer = r To n - 1
                Dim p As Integer = width * (r + c * (c + 1) \ 2)
                If c = r OrElse d(p) <> 0 OrElse (width = 2 AndAlso d(p + 1) <> 0) Then
                    lj.Add(c + 1)
                    For t As Integer = 0 To width - 1
                        lv.Add(d(p + t))
                    Next
                End If
            Next
        Next
        ia(n) = lj.Count + 1
        v = lv.ToArray() : ja = lj.ToArray()
    End Sub

    ''' <summary>Inverse of a lower triangular matrix by forward substitution, column by column.</summary>
    Private Function LowerInverse(ByVal l As MathNet.Numerics.LinearAlgebra.Matrix(Of Double)) As MathNet.Numerics.LinearAlgebra.Matrix(Of Double)
        Dim n As Integer = l.RowCount
        Dim lr() As Double = l.ToRowMajorArray(), inv(n * n - 1) As Double, x(n - 1) As Double
        For j As Integer = 0 To n - 1
            x(j) = 1 / lr(j * n + j)
            inv(j * n + j) = x(j)
            For i As Integer = j + 1 To n - 1
                Dim s As Double = 0
                For k As Integer = j To i - 1
                    s += lr(i * n + k) * x(k)
                Next
                x(i) = -s / lr(i * n + i)
                inv(j * n + i) = x(i)
            Next
        Next
        Return New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(n, n, inv)
    End Function

    Private Function LowerInverse(ByVal l As MathNet.Numerics.LinearAlgebra.Matrix(Of System.Numerics.Complex)) As MathNet.Numerics.LinearAlgebra.Matrix(Of System.Numerics.Complex)
        Dim n As Integer = l.RowCount
        Dim lr() As System.Numerics.Complex = l.ToRowMajorArray(), inv(n * n - 1) As System.Numerics.Complex, x(n - 1) As System.Numerics.Complex
        For j As Integer = 0 To n - 1
            x(j) = 1 / lr(j * n + j)
            inv(j * n + j) = x(j)
            For i As Integer = j + 1 To n - 1
                Dim s As System.Numerics.Complex = 0
                For k As Integer = j To i - 1
                    s += lr(i * n + k) * x(k)
                Next
                x(i) = -s / lr(i * n + i)
                inv(j * n + i) = x(i)
            Next
        Next
        Return New MathNet.Numerics.LinearAlgebra.Complex.DenseMatrix(n, n, inv)
    End Function

    ''' <summary>
    ''' The whole symmetric matrix by columns, for CSparse, of val(ia, ja) plus scale times
    ''' val2(ia2, ja2), both 1-based upper compressed rows (val2 may be Nothing). CSparse's LDL
    ''' with a fill-reducing ordering needs both triangles.
    ''' </summary>
    Private Function SymColumns(ByVal n As Integer, ByVal val() As Double, ByVal ia() As Integer, ByVal ja() As Integer, ByVal scale As Double, ByVal val2() As Double, ByVal ia2() As Integer, ByVal ja2() As Integer) As CSparse.Storage.CompressedColumnStorage(Of Double)
        Dim coo As New CSparse.Storage.CoordinateStorage(Of Double)(n, n, 2 * (ia(n) - 1))
        For r As Integer = 0 To n - 1
            For p As Integer = ia(r) - 1 To ia(r + 1) - 2
                coo.At(r, ja(p) - 1, val(p))
                If ja(p) - 1 <> r Then coo.At(ja(p) - 1, r, val(p))
            Next
            If val2 IsNot Nothing Then
                For p As Integer = ia2(r) - 1 To ia2(r + 1) - 2
                    coo.At(r, ja2(p) - 1, scale * val2(p))
                    If ja2(p) - 1 <> r Then coo.At(ja2(p) - 1, r, scale * val2(p))
                Next
            End If
        Next
        ' Duplicates are summed.
        Return CSparse.Storage.CompressedColumnStorage(Of Double).OfIndexed(coo)
    End Function

    ''' <summary>y = A x for a symmetric A held as its 1-based upper compressed rows.</summary>
    Private Sub SymMultiply(ByVal n As Integer, ByVal val() As Double, ByVal ia() As Integer, ByVal ja() As Integer, ByVal x() As Double, ByVal y() As Double)
        Array.Clear(y, 0, n)
        For r As Integer = 0 To n - 1
            Dim s As Double = 0
            For p As Integer = ia(r) - 1 To ia(r + 1) - 2
                Dim c As Integer = ja(p) - 1
                s += val(p) * x(c)
                If c <> r Then y(c) += val(p) * x(r)
            Next
            y(r) += s
        Next
    End Sub

    Private Function Dot(ByVal a() As Double, ByVal b() As Double) As Double
        Dim s As Double = 0
        For i As Integer = 0 To a.Length - 1
            s += a(i) * b(i)
        Next
        Return s
    End Function

    ''' <summary>
    ''' The nev eigenvalues of k x = lambda g x nearest sigma (g is the mass, or the geometric
    ''' stiffness when buckling) by a thick-restarted block Lanczos on OP = (k - sigma g)^-1 g,
    ''' which is self-adjoint in the inner product of b = g (b = k when buckling). Ritz values
    ''' theta of OP give lambda = sigma + 1 / theta. The block of two keeps pairs of equal
    ''' eigenvalues, which the complex 2n form always has.
    ''' </summary>
    Private Sub NearShift(ByVal nev As Integer, ByVal n As Integer, ByVal gv() As Double, ByVal gi() As Integer, ByVal gj() As Integer, ByVal kv() As Double, ByVal ki() As Integer, ByVal kj() As Integer, ByVal buckling As Boolean, ByVal ncv As Integer, ByVal sigma As Double, ByVal EValues() As Double, ByVal EVectors() As Double, ByRef info As Integer, ByRef dsserrorcode As Integer, Optional ByVal definite As Boolean = False)
        Const Tol As Double = 0.000000001
        Const MaxRestarts As Integer = 500
        ' k - sigma g; with definite set it must be positive definite, or the zero pivot code
        ' is returned.
        Dim ldl As CSparse.Factorization.ISolver(Of Double)
        Try
            Dim sm = SymColumns(n, kv, ki, kj, -sigma, gv, gi, gj)
            If definite Then
                ldl = CSparse.Double.Factorization.SparseCholesky.Create(sm, CSparse.ColumnOrdering.MinimumDegreeAtPlusA)
            Else
                ldl = CSparse.Double.Factorization.SparseLDL.Create(sm, CSparse.ColumnOrdering.MinimumDegreeAtPlusA)
            End If
        Catch ex As Exception
            dsserrorcode = DssZeroPivot
            info = 0
            Return
        End Try
        dsserrorcode = 0
        Dim bv() As Double = gv, bi() As Integer = gi, bj() As Integer = gj
        If buckling Then bv = kv : bi = ki : bj = kj

        Dim blk As Integer = Math.Min(2, n)
        Dim cap As Integer = Math.Min(n, Math.Max(ncv, 2 * nev + 2 * blk + 2))
        Dim V(cap - 1)(), Y(cap - 1)() As Double
        Dim H(cap - 1, cap - 1) As Double
        Dim m As Integer = 0          ' vectors in the basis, b-orthonormal
        Dim e As Integer = 0          ' of them, the first e have had OP applied
        Dim noGrow As Boolean = False ' the basis spans an invariant subspace
        Dim rnd As New Random(1)
        Dim tmp(n - 1) As Double

        Dim applyOp = Function(x() As Double) As Double()
                          Dim z(n - 1) As Double
                          SymMultiply(n, gv, gi, gj, x, tmp)
                          ldl.Solve(tmp, z)
                          Return z
                      End Function
        Dim randomStart = Function() As Double()
                              Dim r(n - 1) As Double
                              For i As Integer = 0 To n - 1
                                  r(i) = rnd.NextDouble() - 0.5
                              Next
                              Return applyOp(r)
                          End Function
        ' b-orthogonalises w against the basis twice; coef gets the summed coefficients. When
        ' append is set and w keeps a part of its own, that part joins the basis and beta is
        ' its b-norm.
        Dim orthogonalise = Function(w() As Double, coef() As Double, append As Boolean, ByRef beta As Double) As Boolean
                                For pass As Integer = 1 To 2
                                    For i As Integer = 0 To m - 1
                                        Dim c As Double = Dot(Y(i), w)
                                        coef(i) += c
                                        Dim vi() As Double = V(i)
                                        For t As Integer = 0 To n - 1
                                            w(t) -= c * vi(t)
                                        Next
                                    Next
                                Next
                                If Not append Then Return False
                                Dim yw(n - 1) As Double
                                SymMultiply(n, bv, bi, bj, w, yw)
                                Dim b2 As Double = Dot(w, yw)
                                Dim c2 As Double = 0
                                For i As Integer = 0 To m - 1
                                    c2 += coef(i) * coef(i)
                                Next
                                If b2 <= 1.0E-20 * (c2 + b2) Or b2 <= 0 Then Return False
                                beta = Math.Sqrt(b2)
                                For t As Integer = 0 To n - 1
                                    w(t) /= beta : yw(t) /= beta
                                Next
                                V(m) = w : Y(m) = yw : m += 1
                                Return True
                            End Function

        Dim dummy As Double
        For s As Integer = 1 To blk
            orthogonalise(randomStart(), New Double(cap - 1) {}, True, dummy)
        Next

        Dim theta() As Double = Nothing, svec As MathNet.Numerics.LinearAlgebra.Matrix(Of Double) = Nothing
        Dim pick() As Integer = Nothing
        info = 1
        For restart As Integer = 0 To MaxRestarts
            ' Expand until the basis is full; when it spans the whole space or an invariant
            ' subspace the rest are projected without growing it.
            Do While e < m
                Dim full As Boolean = (m = n Or noGrow)
                If m = cap And Not full Then Exit Do
                Dim coef(cap - 1) As Double, beta As Double = 0
                Dim before As Integer = m
                Dim grown As Boolean = orthogonalise(applyOp(V(e)), coef, Not full, beta)
                For i As Integer = 0 To before - 1
                    H(i, e) = coef(i) : H(e, i) = coef(i)
                Next
                If grown Then
                    H(before, e) = beta : H(e, before) = beta
                ElseIf Not full Then
                    ' Breakdown: continue from a fresh direction, or stop growing.
                    If Not orthogonalise(randomStart(), New Double(cap - 1) {}, True, dummy) Then noGrow = True
                End If
                e += 1
            Loop

            ' Rayleigh-Ritz on the expanded part.
            Dim hm = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.Dense(e, e, Function(i, j) 0.5 * (H(i, j) + H(j, i)))
            Dim evd = hm.Evd(MathNet.Numerics.LinearAlgebra.Symmetricity.Symmetric)
            svec = evd.EigenVectors
            theta = New Double(e - 1) {}
            For i As Integer = 0 To e - 1
                theta(i) = evd.EigenValues(i).Real
            Next
            Dim th() As Double = theta
            pick = Enumerable.Range(0, e).OrderByDescending(Function(i) Math.Abs(th(i))).ToArray()
            Dim converged As Boolean = True
            For q As Integer = 0 To Math.Min(nev, e) - 1
                Dim res As Double = 0
                For r As Integer = e To m - 1
                    Dim t As Double = 0
                    For j As Integer = 0 To e - 1
                        t += H(r, j) * svec(j, pick(q))
                    Next
                    res += t * t
                Next
                If Math.Sqrt(res) > Tol * Math.Abs(theta(pick(q))) Then converged = False
            Next
            If converged Then
                info = 0
                Exit For
            End If
            If restart = MaxRestarts Then Exit For

            ' Thick restart: keep the best Ritz vectors and the vectors not yet expanded.
            Dim u As Integer = m - e
            Dim keep As Integer = Math.Min(nev + (cap - u - nev) \ 2, cap - u - 1)
            Dim nv(cap - 1)(), ny(cap - 1)() As Double
            Dim nh(cap - 1, cap - 1) As Double
            For q As Integer = 0 To keep - 1
                nv(q) = New Double(n - 1) {} : ny(q) = New Double(n - 1) {}
                For j As Integer = 0 To e - 1
                    Dim c As Double = svec(j, pick(q))
                    Dim vj() As Double = V(j), yj() As Double = Y(j), vq() As Double = nv(q), yq() As Double = ny(q)
                    For t As Integer = 0 To n - 1
                        vq(t) += c * vj(t) : yq(t) += c * yj(t)
                    Next
                Next
                nh(q, q) = theta(pick(q))
                For r As Integer = 0 To u - 1
                    Dim t As Double = 0
                    For j As Integer = 0 To e - 1
                        t += H(e + r, j) * svec(j, pick(q))
                    Next
                    nh(keep + r, q) = t : nh(q, keep + r) = t
                Next
            Next
            For r As Integer = 0 To u - 1
                nv(keep + r) = V(e + r) : ny(keep + r) = Y(e + r)
            Next
            V = nv : Y = ny : H = nh
            e = keep : m = keep + u
        Next

        ' The nev Ritz pairs nearest sigma, ascending in lambda.
        Dim found As Integer = Math.Min(nev, e)
        Dim lam(found - 1) As Double
        For q As Integer = 0 To found - 1
            lam(q) = sigma + 1 / theta(pick(q))
        Next
        Dim order = Enumerable.Range(0, found).OrderBy(Function(q) lam(q)).ToArray()
        For o As Integer = 0 To found - 1
            Dim q As Integer = order(o)
            EValues(o) = lam(q)
            Array.Clear(EVectors, o * n, n)
            For j As Integer = 0 To e - 1
                Dim c As Double = svec(j, pick(q))
                Dim vj() As Double = V(j)
                For t As Integer = 0 To n - 1
                    EVectors(o * n + t) += c * vj(t)
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' The real symmetric 2n form [Re -Im; Im Re] of a Hermitian matrix given as its 1-based
    ''' upper compressed rows with (real, imaginary) pairs in d; upper triangle, 1-based rows out.
    ''' </summary>
    Private Sub RealForm(ByVal n As Integer, ByVal d() As Double, ByVal ia() As Integer, ByVal ja() As Integer, ByRef v() As Double, ByRef ri() As Integer, ByRef rj() As Integer)
        Dim coo As New CSparse.Storage.CoordinateStorage(Of Double)(2 * n, 2 * n, 4 * (ia(n) - 1))
        For r As Integer = 0 To n - 1
            For p As Integer = ia(r) - 1 To ia(r + 1) - 2
                Dim c As Integer = ja(p) - 1
                ' Stored by columns of the lower triangle, which are the upper rows.
                coo.At(c, r, d(2 * p))
                coo.At(n + c, n + r, d(2 * p))
                coo.At(n + c, r, -d(2 * p + 1))
                If c <> r Then coo.At(n + r, c, d(2 * p + 1))
            Next
        Next
        Dim lower = CSparse.Storage.CompressedColumnStorage(Of Double).OfIndexed(coo)
        Dim nnz As Integer = lower.NonZerosCount
        ReDim v(nnz - 1), ri(2 * n), rj(nnz - 1)
        Array.Copy(lower.Values, v, nnz)
        For i As Integer = 0 To 2 * n
            ri(i) = lower.ColumnPointers(i) + 1
        Next
        For i As Integer = 0 To nnz - 1
            rj(i) = lower.RowIndices(i) + 1
        Next
    End Sub

    ''' <summary>Copies an array of (real, imaginary) double structures to plain doubles.</summary>
    Private Function ComplexToDoubles(ByVal src As Array) As Double()
        Dim d(2 * src.Length - 1) As Double
        Dim h = Runtime.InteropServices.GCHandle.Alloc(src, Runtime.InteropServices.GCHandleType.Pinned)
        Try
            Runtime.InteropServices.Marshal.Copy(h.AddrOfPinnedObject(), d, 0, d.Length)
        Finally
            h.Free()
        End Try
        Return d
    End Function

    Private Sub DoublesToComplex(ByVal d() As Double, ByVal dest As Array)
        Dim h = Runtime.InteropServices.GCHandle.Alloc(dest, Runtime.InteropServices.GCHandleType.Pinned)
        Try
            Runtime.InteropServices.Marshal.Copy(d, 0, h.AddrOfPinnedObject(), d.Length)
        Finally
            h.Free()
        End Try
    End Sub

End Module
