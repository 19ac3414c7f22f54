''' <summary>
''' Collects faces that carry an identical triple of values so they can be turned into one face
''' selection. The constructor records the triple and the first face. CompareAdd appends further
''' faces only when all three values match, and reports this through its ByRef flag.
''' CreateNamedSelection then adds every collected face to a newly created face selection with an
''' empty name.
''' </summary>
Class TemporaryFaceLoad
    Private _value1 As Double
    Private _value2 As Double
    Private _value3 As Double
    Private faces As List(Of AFace)

    Public Sub New(ByVal testValue1 As Double, ByVal testValue2 As Double, ByVal testValue3 As Double, ByVal face As AFace)
        _value1 = testValue1
        _value2 = testValue2
        _value3 = testValue3
        faces = New List(Of AFace)
        faces.Add(face)
    End Sub

    Public ReadOnly Property Value1() As Double
        Get
            Return _value1
        End Get
    End Property
    Public ReadOnly Property Value2() As Double
        Get
            Return _value2
        End Get
    End Property
    Public ReadOnly Property Value3() As Double
        Get
            Return _value3
        End Get
    End Property

    ''' <summary>
    ''' The comparison uses exact floating-point equality. On a mismatch the face is not added and
    ''' matches is left untouched, so the caller must reset it before each call.
    ''' </summary>
    Public Sub CompareAdd(ByVal testValue1 As Double, ByVal testValue2 As Double, ByVal testValue3 As Double, ByVal face As AFace, ByRef matches As Boolean)
        If _value1 = testValue1 And _value2 = testValue2 And _value3 = testValue3 Then
            faces.Add(face)
            matches = True
        End If
    End Sub

    Public Function CreateNamedSelection(ByVal selectionProperties As SelectionPropertyCollection, ByVal namedSelections As NamedSelectionCollection) As INamedSelection
        Dim newNamedSelection As INamedSelection = namedSelections.AddFaceSelection("", 0)
        For Each face As AFace In faces
            namedSelections.AddFace(newNamedSelection, face)
        Next
        Return newNamedSelection
    End Function

End Class
