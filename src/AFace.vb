''' <summary>
''' Stores an element ID and a face ID packed into one integer as 8 × element + face, so the face
''' must stay within 0 to 7 to round-trip. For example, element 12 with Top (6) gives 102, and 102 \
''' 8 = 12 while 102 Mod 8 = 6. A packed value of zero reads as IsNothing, and assigning IsNothing
''' any value resets the packed value to zero.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> Public Structure AFace
    Private ElemAndFace As Integer
    ''' <summary>
    ''' The two sides of a flat element.
    ''' </summary>
    Public Enum FaceNumbering
        Bottom = 5
        Top = 6
    End Enum
    Public Sub New(ByVal NewElemID As Integer, ByVal NewFaceID As Integer)
        ElemAndFace = 8 * NewElemID + NewFaceID
    End Sub
    Public Property ElemID() As Integer
        Get
            ElemID = ElemAndFace \ 8
        End Get
        Set(ByVal Value As Integer)
            ElemAndFace = Value * 8 + (ElemAndFace Mod 8)
        End Set
    End Property
    Public Property FaceID() As Integer
        Get
            FaceID = ElemAndFace Mod 8
        End Get
        Set(ByVal Value As Integer)
            ElemAndFace = (ElemAndFace \ 8) * 8 + Value
        End Set
    End Property
    Public Property IsNothing() As Boolean
        Get
            IsNothing = ElemAndFace = 0
        End Get
        Set(ByVal Value As Boolean)
            ElemAndFace = 0
        End Set
    End Property
End Structure
