''' <summary>
''' Holds a Double together with a flag telling whether Value was ever assigned.
''' </summary>
Public Structure MaterialProperty
    Public IsPresent As Boolean
    Private _ValueDbl As Double
    Public Property Value() As Double
        Get
            Return _ValueDbl
        End Get
        Set(ByVal value As Double)
            _ValueDbl = value
            ' Assigning 0 still sets the flag, so an explicit zero differs from an unassigned
            ' default.
            IsPresent = True
        End Set
    End Property
End Structure
