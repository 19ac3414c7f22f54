''' <summary>
''' Sorts by the key ElemId × 20 + LocalNode, which puts entries in element order and then local
''' node order as long as LocalNode stays within 0 to 19. For example, (3, 5) gives key 65, which
''' sorts before (4, 0) with key 80.
''' </summary>
Friend Structure ElementNode
    Implements IComparable(Of ElementNode)

    Public ElemId As Integer
    Public LocalNode As Integer

    Public Sub New(ByVal elemId As Integer, ByVal localNode As Integer)
        Me.ElemId = elemId
        Me.LocalNode = localNode
    End Sub

    Public Function CompareTo(ByVal other As ElementNode) As Integer Implements System.IComparable(Of ElementNode).CompareTo
        Return (ElemId * 20 + LocalNode).CompareTo(other.ElemId * 20 + other.LocalNode)
    End Function
End Structure
