' Holds a sparse unsymmetric linear system in 1-based compressed row form and hands it to a native
' PARDISO solver. Initialize sets the number of DOFs and the right-hand side. AllocateMatrix then
' builds the sparsity pattern from element connectivity. After that, GlobalMatrix, Vector and
' AddConstraint fill and constrain the system, and Solve overwrites the right-hand side array with
' the solution. Only positions in the pattern can hold values.
#Region "Imports"

Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Graphics

#End Region

Public Class EquationsUnsymmetric

    Private TotalDOFs As Integer
    ''' <summary>
    ''' Right-hand side before Solve, solution after it. DOF n lives at index n - 1.
    ''' </summary>
    Private _Vector() As Double
    ''' <summary>
    ''' a holds the stored values and ja their 1-based column numbers. ia(r - 1) is the 1-based
    ''' position in a of row r's first entry, and ia(TotalDOFs) = nnz + 1 closes the last row.
    ''' </summary>
    Public a() As Double
    Private ia() As Integer
    Private ja() As Integer

    Public Sub Initialize(ByVal numberOfDofs As Integer)

        TotalDOFs = numberOfDofs

        ReDim _Vector(TotalDOFs - 1)

    End Sub

    Default Public Property GlobalMatrix(ByVal Row As Integer, ByVal Col As Integer) As Double
        Get

            If Row <= 0 Then Return 0.0#

            ' HighBound and LowBound are the exclusive ends of the row's 1-based positions, below
            ' and above it. For example, ia(Row - 1) = 5 and ia(Row) = 9 give 4 and 9, so the
            ' first probe is 4 + (9 - 4) \ 2 = 6. The search needs ascending columns within a row
            ' and stops once no position lies strictly between the ends.
            Dim HighBound As Integer = ia(Row - 1) - 1
            Dim LowBound As Integer = ia(Row) - 1 + 1
            Dim Mid As Integer

            Dim r As Integer
            Dim c As Integer

            Do

                Mid = (LowBound - HighBound) \ 2
                If Mid <= 0 Then Exit Do

                Mid = HighBound + Mid
                r = Row
                c = Col

                If ja(Mid - 1) < Col Then
                    HighBound = Mid
                ElseIf ja(Mid - 1) > Col Then
                    LowBound = Mid
                Else
                    Return a(Mid - 1)
                End If

            Loop

            ' Columns outside the row's pattern read as zero.
            Return 0.0#

        End Get

        Set(ByVal value As Double)

            ' Same search as the getter, but Row must be at least 1. A write to a column outside
            ' the pattern is dropped without effect.
            Dim HighBound As Integer = ia(Row - 1) - 1
            Dim LowBound As Integer = ia(Row) - 1 + 1
            Dim Mid As Integer

            Dim r As Integer
            Dim c As Integer

            Do

                Mid = (LowBound - HighBound) \ 2
                If Mid <= 0 Then Exit Do

                Mid = HighBound + Mid
                r = Row
                c = Col

                If ja(Mid - 1) < Col Then
                    HighBound = Mid
                ElseIf ja(Mid - 1) > Col Then
                    LowBound = Mid
                Else
                    a(Mid - 1) = value
                    Exit Do
                End If

            Loop

        End Set
    End Property

    Sub AllocateMatrix(ByRef DOFLinks() As Collections.ArrayList, ByRef ElementLinks(,) As Integer)

        Dim i As Integer

        Dim IDNode As Integer
        Dim IEle As Integer
        Dim I1 As Integer
        Dim J1 As Integer
        Dim K As Integer

        Const FirstStructureDOF As Integer = 1

        Dim Count As Integer
        Dim nnz As Integer

        ' SortedList keys come back ascending and without duplicates, giving each row the sorted,
        ' unique column list the binary search needs.
        Dim Links As New SortedList()

        nnz = 0
        ' The first pass only counts entries so the arrays can be sized; the second pass repeats
        ' the same union and writes the columns. Example: a DOF in two elements with DOFs {1, 2,
        ' 3} and {1, 3, 4} gets the row 1, 2, 3, 4, four entries.
        For J1 = FirstStructureDOF To TotalDOFs

            Links.Clear()
            For Each IEle In DOFLinks(J1)
                ' ElementLinks(IEle, 0) holds how many DOFs element IEle has, listed from column 1
                ' on.
                For I1 = 1 To ElementLinks(IEle, 0)
                    IDNode = ElementLinks(IEle, I1)
                    Links(IDNode) = Nothing
                Next
            Next

            nnz += Links.Count

        Next

        ' Freshly allocated, so every stored value starts at zero.
        ReDim a(0 To nnz - 1)
        ReDim ja(0 To nnz - 1)
        ReDim ia(0 To TotalDOFs)

        Count = 1

        For J1 = FirstStructureDOF To TotalDOFs

            Links.Clear()
            For Each IEle In DOFLinks(J1)
                For I1 = 1 To ElementLinks(IEle, 0)
                    IDNode = ElementLinks(IEle, I1)
                    Links(IDNode) = Nothing
                Next
            Next

            ia(J1 - 1) = Count

            For Each IDNode In Links.Keys
                ja(Count - 1) = IDNode
                Count = Count + 1
            Next

        Next

        ia(TotalDOFs) = nnz + 1

    End Sub

    Property Vector(ByVal DOF As Integer) As Double
        Get
            Return _Vector(DOF - 1)
        End Get
        Set(ByVal value As Double)
            _Vector(DOF - 1) = value
        End Set
    End Property

    Sub AddConstraint(ByVal DOF As Integer, ByVal Value As Double)

        Dim I1 As Integer

        ' Moves the known value to the right-hand side before the column is zeroed; reversing the
        ' order would lose column DOF. With Value = 2 and A(3, DOF) = 5, entry 3 of the right-hand
        ' side drops by 10.
        For I1 = 1 To TotalDOFs
            Vector(I1) = Vector(I1) - GlobalMatrix(I1, DOF) * Value
        Next

        ' Overwrites what the loop left in entry DOF so that, with the unit diagonal set below,
        ' the row reads x(DOF) = Value.
        Vector(DOF) = Value

        For I1 = 1 To TotalDOFs
            GlobalMatrix(DOF, I1) = 0.0#
            GlobalMatrix(I1, DOF) = 0.0#
        Next

        GlobalMatrix(DOF, DOF) = 1.0#

    End Sub

    Function Solve(ByVal Thread As System.ComponentModel.BackgroundWorker) As Boolean

        Dim ErrorCode As Integer
        Dim OOC_MaxCoreSize As Integer
        Dim MKL_PARDISO_OOC_PATH As String
        Dim RHS() As Double
        Dim refinesteps As Integer

        ' The native call writes its solution into _Vector, so the right-hand side is passed from
        ' a separate copy.
        RHS = CType(Me._Vector.Clone, Double())

        ' Starting at 1000 and losing 100 per -2 result, the limit reaches 0 after ten such
        ' attempts, which ends the retries with error -2.
        OOC_MaxCoreSize = 1000

        MKL_PARDISO_OOC_PATH = TempFolder & "LISA_Solver_OOC"
        System.Environment.SetEnvironmentVariable("MKL_PARDISO_OOC_PATH", MKL_PARDISO_OOC_PATH)

        Do
            Environment.SetEnvironmentVariable("MKL_PARDISO_OOC_MAX_CORE_SIZE", OOC_MaxCoreSize)

            ' Marker written before each attempt. If the solver reports success but the first
            ' entry still holds it, the loop runs the solve again.
            Me._Vector(0) = 1.2345698765432100E+248

            LISApardisoUnsym(TotalDOFs, a, ia, ja, RHS, _Vector, ErrorCode, refinesteps)

            ' On error -2 the out-of-core memory limit is lowered by 100 and the solve is retried
            ' while the limit stays above zero.
            If ErrorCode = -2 Then
                OOC_MaxCoreSize = OOC_MaxCoreSize - 100
            End If
            ' Cancellation is checked after every attempt, including successful ones.
            If Thread.CancellationPending Then Return False
        Loop While ((ErrorCode = -2) And (OOC_MaxCoreSize > 0)) Or ((Me._Vector(0) = 1.2345698765432100E+248) And (ErrorCode = 0))
        'temporary code. will be taken out once we are more sure that things are fully stable.

        If ErrorCode <> 0 Then
            Thread.ReportProgress(0, "  Error " & ErrorCode)
            Return False
        End If

        ' A zero error code can still leave NaN in the result, which is reported as no solution.
        If Double.IsNaN(Me._Vector(0)) Then
            Thread.ReportProgress(0, "  Error: No solution")
            Return False
        End If

        Return True

    End Function

    Public Shared Sub SolveGeneralLinear( _
  ByRef n As Integer, _
  <System.Runtime.InteropServices.In()> ByVal a() As Double, _
  <System.Runtime.InteropServices.In()> ByVal rhs() As Double, _
  <System.Runtime.InteropServices.Out()> ByVal solution() As Double, _
  ByRef error1 As Integer)
        ' Passes the arguments straight to LSolverB.NativeSolver. The In and Out attributes tell
        ' the interop marshaller which arrays to copy in and which to copy back.
        LSolverB.NativeSolver.SolveGeneralLinear(n, a, rhs, solution, error1)
    End Sub
    'not yet used

   Public Shared Sub LISApardisoUnsym( _
 ByRef n As Integer, _
 <System.Runtime.InteropServices.In()> ByVal a() As Double, _
 <System.Runtime.InteropServices.In()> ByVal ia() As Integer, _
 <System.Runtime.InteropServices.In()> ByVal ja() As Integer, _
 <System.Runtime.InteropServices.In()> ByVal b() As Double, _
 <System.Runtime.InteropServices.Out()> ByVal x() As Double, _
ByRef error1 As Integer, _
ByRef refinesteps As Integer)
        ' Arguments follow the layout built by AllocateMatrix: 1-based ia and ja, values in a,
        ' right-hand side in b, with the solution written to x.
        LSolverB.NativeSolver.LISApardisoUnsym(n, a, ia, ja, b, x, error1, refinesteps)
    End Sub
    'From Intels web site

End Class
