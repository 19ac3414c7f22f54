''' <summary>
''' Holds one element's data: shape, component id, truss and clipping flags, rotation-release flags
''' for each of its two end nodes, an orientation, and a fixed table of node numbers indexed by
''' local node. The indexed Links property and the default indexer both read and write that same
''' table, so element(i) and element.Links(i) are interchangeable. The parameterless Links hands out
''' a copy instead. DeepCopy gives the new element its own node table.
''' </summary>
Friend Class ElementImplementation

    Public Clipped As Boolean
    Public Shape As ShapeType
    ''' <summary>
    ''' Declared with upper bound 20, so local nodes 0 to 20 are valid (21 slots); any other index
    ''' throws IndexOutOfRangeException in the accessors below.
    ''' </summary>
    Private _Links(20) As Integer
    Public ComponentId As Integer
    Public Truss As Boolean
    Public Orientation As ElemOrientation
    Public ReleaseRotUNode1 As Boolean
    Public ReleaseRotVNode1 As Boolean
    Public ReleaseRotWNode1 As Boolean
    Public ReleaseRotUNode2 As Boolean
    Public ReleaseRotVNode2 As Boolean
    Public ReleaseRotWNode2 As Boolean

    Public Function DeepCopy() As ElementImplementation
        Dim Result As New ElementImplementation
        Result.Shape = Shape
        ' Cloning gives the copy its own array, so changing a node on either element afterwards
        ' leaves the other unchanged.
        Result._Links = _Links.Clone
        Result.ComponentId = ComponentId
        Result.Truss = Truss
        ' ElemOrientation is a structure, so this assignment copies its way, vector components and
        ' angle by value.
        Result.Orientation = Orientation
        Result.ReleaseRotUNode1 = ReleaseRotUNode1
        Result.ReleaseRotVNode1 = ReleaseRotVNode1
        Result.ReleaseRotWNode1 = ReleaseRotWNode1
        Result.ReleaseRotUNode2 = ReleaseRotUNode2
        Result.ReleaseRotVNode2 = ReleaseRotVNode2
        Result.ReleaseRotWNode2 = ReleaseRotWNode2
        Result.Clipped = Clipped
        Return Result
    End Function

    Public Property Links(ByVal LocalNode As Integer) As Integer
        Get
            Return _Links(LocalNode)
        End Get
        Set(ByVal Value As Integer)
            _Links(LocalNode) = Value
        End Set
    End Property

    Default Public Property Item(ByVal LocalNode As Integer) As Integer
        Get
            Return _Links(LocalNode)
        End Get
        Set(ByVal Value As Integer)
            _Links(LocalNode) = Value
        End Set
    End Property

    Public ReadOnly Property Links() As Integer()
        Get
            ' Returns a copy of the table, so changes to the returned array never reach the
            ' element; use the indexed form to write nodes.
            Return _Links.Clone
        End Get
    End Property

    Public Structure ElemOrientation
        Private _Way As OrientationType
        Public Property Way() As OrientationType
            Get
                Return _Way
            End Get
            Set(ByVal Value As OrientationType)

                ' Changing the way clears the stored components so values from the previous mode
                ' don't carry over; setting the current way again keeps them. _Way is updated
                ' last, so the Angle setter still sees the old way and only clears the angle when
                ' that old way is VectorV.
                If Value <> _Way Then
                    Value1 = 0.0
                    Value2 = 0.0
                    Value3 = 0.0
                    Angle = 0.0
                    _Way = Value
                End If

            End Set
        End Property

        Private Value1 As Double
        Public Property VectorX() As Double
            Get
                ' Vector components apply only to VectorU and VectorV; under any other way the
                ' getter returns Nothing, which is 0.0 for Double, and the setter discards the
                ' value.
                Select Case Way
                    Case OrientationType.VectorU, OrientationType.VectorV
                        Return Value1
                    Case Else
                        Return Nothing
                End Select
            End Get
            Set(ByVal Value As Double)
                Select Case Way
                    Case OrientationType.VectorU, OrientationType.VectorV
                        Value1 = Value
                End Select
            End Set
        End Property

        Private Value2 As Double
        Public Property VectorY() As Double
            Get
                Select Case Way
                    Case OrientationType.VectorU, OrientationType.VectorV
                        Return Value2
                    Case Else
                        Return Nothing
                End Select
            End Get
            Set(ByVal Value As Double)
                Select Case Way
                    Case OrientationType.VectorU, OrientationType.VectorV
                        Value2 = Value
                End Select
            End Set
        End Property

        Private Value3 As Double
        Public Property VectorZ() As Double
            Get
                Select Case Way
                    Case OrientationType.VectorU, OrientationType.VectorV
                        Return Value3
                    Case Else
                        Return Nothing
                End Select
            End Get
            Set(ByVal Value As Double)
                Select Case Way
                    Case OrientationType.VectorU, OrientationType.VectorV
                        Value3 = Value
                End Select
            End Set
        End Property

        Private _Angle As Double
        Public Property Angle() As Double
            Get
                ' The angle applies only to VectorV; under VectorU, for example, reads give 0.0
                ' and writes are ignored.
                Select Case Way
                    Case OrientationType.VectorV
                        Return _Angle
                    Case Else
                        Return Nothing
                End Select
            End Get
            Set(ByVal Value As Double)
                Select Case Way
                    Case OrientationType.VectorV
                        _Angle = Value
                End Select
            End Set
        End Property

    End Structure

End Class
