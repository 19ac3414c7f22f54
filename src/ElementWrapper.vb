Imports Microsoft.Xna.Framework

''' <summary>
''' Holds no element data of its own beyond its fields; every flag, orientation and link property
''' reads or writes actualElement, so two wrappers built on the same record see each other's
''' changes.
''' </summary>
Friend Class ElementWrapper

    ''' <summary>
    ''' The stored element record that property reads and writes are forwarded to; node links,
    ''' shape, component id and flags live there.
    ''' </summary>
    Private actualElement As ElementImplementation
    ''' <summary>
    ''' Owning model, used for node coordinates (XGlobal, YGlobal, ZGlobal), component lookups, the
    ''' view-change flag, display settings and the analysis type.
    ''' </summary>
    Private model As ModelData
    Private elementNumber As Integer

    ''' <summary>
    ''' Stores the three arguments as given without checking them.
    ''' </summary>
    Sub New(ownerModel As ModelData, elementImplementation As ElementImplementation, elemID As Integer)
        Me.actualElement = elementImplementation
        Me.model = ownerModel
        Me.elementNumber = elemID
    End Sub

    ''' <summary>
    ''' Builds a new ElementImplementation carrying this element's shape, component, truss flag,
    ''' orientation, the six rotation releases and the clip flag; its node links stay at whatever a
    ''' new ElementImplementation starts with, so the caller must assign connectivity before the
    ''' copy is used as a mesh element.
    ''' </summary>
    Function GetCopyWithoutLinks() As ElementImplementation
        Dim CopyIt As New ElementImplementation
        CopyIt.Shape = Me.Shape
        CopyIt.ComponentId = actualElement.ComponentId

        CopyIt.Truss = Me.Truss
        CopyIt.Orientation = Me.Orientation
        CopyIt.ReleaseRotUNode1 = Me.ReleaseRotUNode1
        CopyIt.ReleaseRotVNode1 = Me.ReleaseRotVNode1
        CopyIt.ReleaseRotWNode1 = Me.ReleaseRotWNode1
        CopyIt.ReleaseRotUNode2 = Me.ReleaseRotUNode2
        CopyIt.ReleaseRotVNode2 = Me.ReleaseRotVNode2
        CopyIt.ReleaseRotWNode2 = Me.ReleaseRotWNode2

        CopyIt.Clipped = Me.Clipped
        Return CopyIt
    End Function
#Region "Node Connectivity"

    ''' <summary>
    ''' Global node number of a local node, read through actualElement's default indexer; local
    ''' numbers run from 1 to EType, as the coordinate loops below use them.
    ''' </summary>
    Public ReadOnly Property Links(LocalNode As Integer) As Integer
        Get
            Return actualElement(LocalNode)
        End Get
    End Property

    ''' <summary>
    ''' Marked Default so callers can index the wrapper itself: for a QUAD4 wrapper e, e(3) returns
    ''' the global node of its third corner, the same value as e.Links(3).
    ''' </summary>
    Default Public ReadOnly Property Item(LocalNode As Integer) As Integer
        Get
            Return actualElement(LocalNode)
        End Get
    End Property

    ''' <summary>
    ''' Returns the record's whole link array in one call rather than one entry.
    ''' </summary>
    Public ReadOnly Property Links As Integer()
        Get
            Return actualElement.Links
        End Get
    End Property

#End Region

#Region "Element component, Material, Color"

    ''' <summary>
    ''' The component id selects the material and colour (Material, ElementColor) and the
    ''' component-level visibility used by Visible.
    ''' </summary>
    Property ComponentId As Integer
        Get
            Return actualElement.ComponentId
        End Get
        Set(value As Integer)
            ' Raises the model's MeshInterior view-change flag before storing the new id; this is
            ' the only setter in the class that touches ViewChanges, so flag, truss or orientation
            ' edits are not signalled this way.
            model.ViewChanges.MeshInterior = True
            actualElement.ComponentId = value
        End Set
    End Property

    ''' <summary>
    ''' Looks the material wrapper up by ComponentId on every call, so it follows any later
    ''' ComponentId change; AreaOfFace and RenderedThickness reach material properties through it.
    ''' </summary>
    Function Material() As MaterialWrapper
        Return model.Components.MaterialWrapper(ComponentId)
    End Function

    ''' <summary>
    ''' Colour is resolved per call from the component in the same way, not stored on the element.
    ''' </summary>
    Function ElementColor() As System.Drawing.Color
        Return model.Components.ElementColor(ComponentId)
    End Function

#End Region

#Region "Shape and Orientation"

    ''' <summary>
    ''' Read-only here: the shape is fixed by the record, and every shape-dependent Select in this
    ''' class keys on it.
    ''' </summary>
    ReadOnly Property Shape As ShapeType
        Get
            Return actualElement.Shape
        End Get
    End Property

    ''' <summary>
    ''' Gets or replaces the whole orientation value held by the record; the write-only members
    ''' below change single parts of it in place.
    ''' </summary>
    Property Orientation() As ElementImplementation.ElemOrientation
        Get
            Return actualElement.Orientation
        End Get
        Set(value As ElementImplementation.ElemOrientation)
            actualElement.Orientation = value
        End Set
    End Property

    ''' <summary>
    ''' This and the four setters after it each write one part of actualElement.Orientation (way,
    ''' vector X, Y, Z, angle) and have no getters; read the parts back through Orientation.
    ''' </summary>
    WriteOnly Property OrientationWay() As OrientationType
        Set(value As OrientationType)
            actualElement.Orientation.Way = value
        End Set
    End Property

    WriteOnly Property OrientationVectorX() As Double
        Set(value As Double)
            actualElement.Orientation.VectorX = value
        End Set
    End Property

    WriteOnly Property OrientationVectorY() As Double
        Set(value As Double)
            actualElement.Orientation.VectorY = value
        End Set
    End Property

    WriteOnly Property OrientationVectorZ() As Double
        Set(value As Double)
            actualElement.Orientation.VectorZ = value
        End Set
    End Property

    WriteOnly Property OrientationAngle() As Double
        Set(value As Double)
            actualElement.Orientation.Angle = value
        End Set
    End Property

#End Region

#Region "Element Flags"

    ''' <summary>
    ''' Clipped elements count as not visible in Visible regardless of their component's visibility.
    ''' </summary>
    Property Clipped As Boolean
        Get
            Return actualElement.Clipped
        End Get
        Set(value As Boolean)
            actualElement.Clipped = value
        End Set
    End Property

    ''' <summary>
    ''' Truss flag, passed through to the record and carried over by GetCopyWithoutLinks.
    ''' </summary>
    Property Truss As Boolean
        Get
            Return actualElement.Truss
        End Get
        Set(value As Boolean)
            actualElement.Truss = value
        End Set
    End Property

    ''' <summary>
    ''' The six ReleaseRot properties pass the U, V and W rotation-release flags of Node1 and Node2
    ''' straight to the record; all six are carried over by GetCopyWithoutLinks.
    ''' </summary>
    Property ReleaseRotUNode1 As Boolean
        Get
            Return actualElement.ReleaseRotUNode1
        End Get
        Set(value As Boolean)
            actualElement.ReleaseRotUNode1 = value
        End Set
    End Property

    Property ReleaseRotVNode1 As Boolean
        Get
            Return actualElement.ReleaseRotVNode1
        End Get
        Set(value As Boolean)
            actualElement.ReleaseRotVNode1 = value
        End Set
    End Property

    Property ReleaseRotWNode1 As Boolean
        Get
            Return actualElement.ReleaseRotWNode1
        End Get
        Set(value As Boolean)
            actualElement.ReleaseRotWNode1 = value
        End Set
    End Property

    Property ReleaseRotUNode2 As Boolean
        Get
            Return actualElement.ReleaseRotUNode2
        End Get
        Set(value As Boolean)
            actualElement.ReleaseRotUNode2 = value
        End Set
    End Property

    Property ReleaseRotVNode2 As Boolean
        Get
            Return actualElement.ReleaseRotVNode2
        End Get
        Set(value As Boolean)
            actualElement.ReleaseRotVNode2 = value
        End Set
    End Property

    Property ReleaseRotWNode2 As Boolean
        Get
            Return actualElement.ReleaseRotWNode2
        End Get
        Set(value As Boolean)
            actualElement.ReleaseRotWNode2 = value
        End Set
    End Property

#End Region

#Region "Element Visibility"

    ''' <summary>
    ''' True only when the component is visible and the element is not clipped; a visible component
    ''' with Clipped = True gives False.
    ''' </summary>
    Function Visible() As Boolean
        ' Uses And rather than AndAlso, so the component lookup runs even when the element is
        ' clipped.
        Dim z As Boolean = model.Components.Visible(ComponentId) And ( _
            Me.Clipped = False)
        Return z
    End Function

#End Region

#Region "Element Integration"

    ''' <summary>
    ''' QUAD4 and QUAD8 return True, TRI6 and QUAD9 return False, and any other shape drops out of
    ''' the Select and returns the default False.
    ''' </summary>
    Function ReducedIntegrationShear() As Boolean
        Select Case Shape
            Case lisa8.ShapeType.TRI6 : Return False
            Case lisa8.ShapeType.QUAD4 : Return True
            Case lisa8.ShapeType.QUAD8 : Return True
            Case lisa8.ShapeType.QUAD9 : Return False
        End Select
    End Function

#End Region

#Region "Node Coordinates"

    ''' <summary>
    ''' Converts the local node to its global number through the record, then asks the model for
    ''' that node's global X, passing False as the second argument; GetY and GetZ do the same for Y
    ''' and Z.
    ''' </summary>
    Function GetX(LocalNode As Integer) As Double
        Return model.XGlobal(actualElement(LocalNode), False)
    End Function

    Function GetY(LocalNode As Integer) As Double
        Return model.YGlobal(actualElement(LocalNode), False)
    End Function

    Function GetZ(LocalNode As Integer) As Double
        Return model.ZGlobal(actualElement(LocalNode), False)
    End Function

    ''' <summary>
    ''' Collects X for nodes 1..EType into an array of length EType + 1 whose slot 0 stays 0,
    ''' matching the 1-based node arrays of ShapeFunctions and the derivative routines; a HEX8 fills
    ''' Xa(1) to Xa(8).
    ''' </summary>
    Function GetAllX() As Double()
        Dim Xa(EType) As Double
        For Node = 1 To EType
            Xa(Node) = GetX(Node)
        Next
        Return Xa
    End Function

    ''' <summary>
    ''' Same layout as GetAllX: slot 0 stays 0 and slots 1..EType hold Y.
    ''' </summary>
    Function GetAllY() As Double()
        Dim Ya(EType) As Double
        For Node = 1 To EType
            Ya(Node) = GetY(Node)
        Next
        Return Ya
    End Function

    ''' <summary>
    ''' Same layout for Z; planar elements still get their Z values from the model.
    ''' </summary>
    Function GetAllZ() As Double()
        Dim Za(EType) As Double
        For Node = 1 To EType
            Za(Node) = GetZ(Node)
        Next
        Return Za
    End Function


#End Region

#Region "Shape, Order, Face Shape"

    ''' <summary>
    ''' Case and surrounding spaces are ignored, and "hex20" maps to HEX20, the 20-node shape. An
    ''' unknown name returns LINE2 instead of throwing, and a Nothing name throws
    ''' NullReferenceException.
    ''' </summary>
    Public Shared Function ShapeByName(ShapeName As String) As ShapeType
        Dim Name As String
        Name = ShapeName.ToLower.Trim
        If Name = "line2" Then Return ShapeType.LINE2
        If Name = "line3" Then Return ShapeType.LINE3
        If Name = "tri3" Then Return ShapeType.TRI3
        If Name = "tri6" Then Return ShapeType.TRI6
        If Name = "quad4" Then Return ShapeType.QUAD4
        If Name = "quad8" Then Return ShapeType.QUAD8
        If Name = "quad9" Then Return ShapeType.QUAD9
        ' quad12 maps to QUAD12, which ShapeName names back, but EType and NumberOfGaussianPoints
        ' return 0 for it and FaceShape throws.
        If Name = "quad12" Then Return ShapeType.QUAD12
        If Name = "tet4" Then Return ShapeType.TET4
        If Name = "tet10" Then Return ShapeType.TET10
        If Name = "pyr5" Then Return ShapeType.PYR5
        If Name = "pyr13" Then Return ShapeType.PYR13
        If Name = "wedge6" Then Return ShapeType.WEDGE6
        If Name = "wedge15" Then Return ShapeType.WEDGE15
        If Name = "hex8" Then Return ShapeType.HEX8
        If Name = "hex20" Then Return ShapeType.HEX20

        ' With this fallback, ShapeByName(ShapeName(s)) returns s for every shape ShapeName
        ' accepts.
        Return ShapeType.LINE2
    End Function

    ''' <summary>
    ''' Inverse of ShapeByName, producing the lower-case names it reads:
    ''' ShapeName(ShapeType.WEDGE15) gives "wedge15", which ShapeByName turns back into WEDGE15.
    ''' </summary>
    Public Shared Function ShapeName(Shape As ShapeType) As String
        Select Case Shape
            Case lisa8.ShapeType.LINE2 : Return "line2"
            Case lisa8.ShapeType.LINE3 : Return "line3"
            Case lisa8.ShapeType.TRI3 : Return "tri3"
            Case lisa8.ShapeType.TRI6 : Return "tri6"
            Case lisa8.ShapeType.QUAD4 : Return "quad4"
            Case lisa8.ShapeType.QUAD8 : Return "quad8"
            Case lisa8.ShapeType.QUAD9 : Return "quad9"
            Case lisa8.ShapeType.QUAD12 : Return "quad12"
            Case lisa8.ShapeType.TET4 : Return "tet4"
            Case lisa8.ShapeType.TET10 : Return "tet10"
            Case lisa8.ShapeType.PYR5 : Return "pyr5"
            Case lisa8.ShapeType.PYR13 : Return "pyr13"
            Case lisa8.ShapeType.WEDGE6 : Return "wedge6"
            Case lisa8.ShapeType.WEDGE15 : Return "wedge15"
            Case lisa8.ShapeType.HEX8 : Return "hex8"
            Case lisa8.ShapeType.HEX20 : Return "hex20"
        End Select
        ' Reached for any ShapeType value not listed above.
        Throw New Exception("E890802")
    End Function

    ''' <summary>
    ''' Node count of this element, taken from its own Shape through the shared overload; array
    ''' sizes such as NR(Me.EType) and node loop bounds across the class depend on it.
    ''' </summary>
    ReadOnly Property EType() As Integer
        Get
            Return EType(Me.Shape)
        End Get
    End Property

    ''' <summary>
    ''' Shared so a node count is available without an element: EType(ShapeType.PYR13) is 13. Shapes
    ''' without a case, QUAD12 among them, fall out of the Select and give 0, which makes node loops
    ''' run zero times.
    ''' </summary>
    Public Shared ReadOnly Property EType(ByVal Shape As ShapeType) As Integer
        Get
            Select Case Shape
                Case lisa8.ShapeType.LINE2 : Return 2
                Case lisa8.ShapeType.LINE3 : Return 3
                Case lisa8.ShapeType.TRI3 : Return 3
                Case lisa8.ShapeType.TRI6 : Return 6
                Case lisa8.ShapeType.QUAD4 : Return 4
                Case lisa8.ShapeType.QUAD8 : Return 8
                Case lisa8.ShapeType.QUAD9 : Return 9
                Case lisa8.ShapeType.TET4 : Return 4
                Case lisa8.ShapeType.TET10 : Return 10
                Case lisa8.ShapeType.PYR5 : Return 5
                Case lisa8.ShapeType.PYR13 : Return 13
                Case lisa8.ShapeType.WEDGE6 : Return 6
                Case lisa8.ShapeType.WEDGE15 : Return 15
                Case lisa8.ShapeType.HEX8 : Return 8
                Case lisa8.ShapeType.HEX20 : Return 20
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Face numbering per shape: lines use 1 for the whole line and 2 and 3 for its end points;
    ''' planar shapes use their edges first and then 5 and 6 for the whole surface in two node
    ''' orders; solids number their bounding faces. A FaceID outside a shape's list drops to the
    ''' exception, except for TET4, TET10, HEX8 and HEX20, which return one face type for any
    ''' FaceID.
    ''' </summary>
    Function FaceShape(FaceID As Integer) As FaceShapeType
        Select Case Shape
            Case lisa8.ShapeType.LINE2
                If FaceID = 1 Then Return FaceShapeType.Line2
                If FaceID = 2 Then Return FaceShapeType.Point
                If FaceID = 3 Then Return FaceShapeType.Point
            Case lisa8.ShapeType.LINE3
                If FaceID = 1 Then Return FaceShapeType.Line3
                If FaceID = 2 Then Return FaceShapeType.Point
                If FaceID = 3 Then Return FaceShapeType.Point
            Case lisa8.ShapeType.TRI3
                ' Triangles have only three edges, so FaceID 4 is reported as Empty rather than
                ' throwing, and faces 5 and 6 mean the same for triangles and quadrilaterals;
                ' FaceIDs leaves 4 out for triangles.
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Then Return FaceShapeType.Line2
                If FaceID = 4 Then Return FaceShapeType.Empty
                If FaceID = 5 Then Return FaceShapeType.Tri3
                If FaceID = 6 Then Return FaceShapeType.Tri3
            Case lisa8.ShapeType.TRI6
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Then Return FaceShapeType.Line3
                If FaceID = 4 Then Return FaceShapeType.Empty
                If FaceID = 5 Then Return FaceShapeType.Tri6
                If FaceID = 6 Then Return FaceShapeType.Tri6
            Case lisa8.ShapeType.QUAD4
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Or FaceID = 4 Then Return FaceShapeType.Line2
                If FaceID = 5 Then Return FaceShapeType.Quad4
                If FaceID = 6 Then Return FaceShapeType.Quad4
            Case lisa8.ShapeType.QUAD8
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Or FaceID = 4 Then Return FaceShapeType.Line3
                If FaceID = 5 Then Return FaceShapeType.Quad8
                If FaceID = 6 Then Return FaceShapeType.Quad8
            Case lisa8.ShapeType.QUAD9
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Or FaceID = 4 Then Return FaceShapeType.Line3
                If FaceID = 5 Then Return FaceShapeType.Quad9
                If FaceID = 6 Then Return FaceShapeType.Quad9
            ' Every face of a tetrahedron is a triangle, so FaceID is not checked; FaceShape(9) on
            ' a TET4 also returns Tri3.
            Case lisa8.ShapeType.TET4
                Return FaceShapeType.Tri3
            Case lisa8.ShapeType.TET10
                Return FaceShapeType.Tri6
            Case lisa8.ShapeType.PYR5
                ' Faces 1-4 are the triangular sides meeting at apex node 5 and face 5 is the
                ' four-corner base, as in FaceNodesPyr5.
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Or FaceID = 4 Then Return FaceShapeType.Tri3
                If FaceID = 5 Then Return FaceShapeType.Quad4
            Case lisa8.ShapeType.PYR13
                If FaceID = 1 Or FaceID = 2 Or FaceID = 3 Or FaceID = 4 Then Return FaceShapeType.Tri6
                If FaceID = 5 Then Return FaceShapeType.Quad8
            ' Faces 1 and 2 are the triangular ends (nodes 1-3 and 4-6 in FaceNodesWedge6), faces
            ' 3-5 the quadrilateral sides.
            Case lisa8.ShapeType.WEDGE6
                If FaceID = 1 Or FaceID = 2 Then Return FaceShapeType.Tri3
                If FaceID = 3 Or FaceID = 4 Or FaceID = 5 Then Return FaceShapeType.Quad4
            Case lisa8.ShapeType.WEDGE15
                If FaceID = 1 Or FaceID = 2 Then Return FaceShapeType.Tri6
                If FaceID = 3 Or FaceID = 4 Or FaceID = 5 Then Return FaceShapeType.Quad8
            Case lisa8.ShapeType.HEX8
                Return FaceShapeType.Quad4
            Case lisa8.ShapeType.HEX20
                Return FaceShapeType.Quad8
        End Select
        ' Reached when the shape has no case or its branch has no match for FaceID, for example
        ' QUAD4 face 7.
        Throw New Exception("E487251")
    End Function

#End Region

#Region "Face Node from Corner Node"

    ''' <summary>
    ''' Local number of the first midside node of a face, the node that follows the face's first
    ''' corner in its FaceNodes row: for HEX20 face 1, listed 1,12,4,11,3,10,2,9, it returns 12.
    ''' Linear shapes and unlisted FaceIDs fall through and return 0.
    ''' </summary>
    Private Function GetFaceMidsideNode1(ByVal FaceID As Integer) As Integer
        Select Case Shape
            Case lisa8.ShapeType.LINE3
                If FaceID = 1 Then Return 2
            Case lisa8.ShapeType.TRI6
                If FaceID = 1 Then Return 2
                If FaceID = 2 Then Return 4
                If FaceID = 3 Then Return 6
                If FaceID = 5 Then Return 2
                If FaceID = 6 Then Return 6
            ' QUAD8 and QUAD9 share the same edge and surface midsides; QUAD9's centre node 9
            ' comes only from GetFaceMidSideNode5.
            Case lisa8.ShapeType.QUAD8, lisa8.ShapeType.QUAD9
                If FaceID = 1 Then Return 2
                If FaceID = 2 Then Return 4
                If FaceID = 3 Then Return 6
                If FaceID = 4 Then Return 8
                If FaceID = 5 Then Return 2
                If FaceID = 6 Then Return 8
            ' Tetrahedral faces have three midsides, spread over GetFaceMidsideNode1 to 3; the
            ' fourth-midside lookup throws for TET10.
            Case lisa8.ShapeType.TET10
                If FaceID = 1 Then Return 7
                If FaceID = 2 Then Return 5
                If FaceID = 3 Then Return 10
                If FaceID = 4 Then Return 8
            Case lisa8.ShapeType.PYR13
                If FaceID = 1 Then Return 6
                If FaceID = 2 Then Return 7
                If FaceID = 3 Then Return 8
                If FaceID = 4 Then Return 9
                If FaceID = 5 Then Return 9
            Case lisa8.ShapeType.WEDGE15
                If FaceID = 1 Then Return 9
                If FaceID = 2 Then Return 13
                If FaceID = 3 Then Return 7
                If FaceID = 4 Then Return 8
                If FaceID = 5 Then Return 9
            Case lisa8.ShapeType.HEX20
                If FaceID = 1 Then Return 12
                If FaceID = 2 Then Return 17
                If FaceID = 3 Then Return 9
                If FaceID = 4 Then Return 10
                If FaceID = 5 Then Return 11
                If FaceID = 6 Then Return 12

        End Select
    End Function

    ''' <summary>
    ''' Second midside of a face, between its second and third corners in FaceNodes order. Edge
    ''' faces have only one midside, so LINE3 and the edge FaceIDs of the planar shapes fall through
    ''' to 0.
    ''' </summary>
    Private Function GetFaceMidsideNode2(ByVal FaceID As Integer) As Integer
        Select Case Shape
            Case lisa8.ShapeType.TRI6
                If FaceID = 5 Then Return 4
                If FaceID = 6 Then Return 4
            Case lisa8.ShapeType.QUAD8, lisa8.ShapeType.QUAD9
                If FaceID = 5 Then Return 4
                If FaceID = 6 Then Return 6
            Case lisa8.ShapeType.TET10
                If FaceID = 1 Then Return 6
                If FaceID = 2 Then Return 9
                If FaceID = 3 Then Return 9
                If FaceID = 4 Then Return 10
            Case lisa8.ShapeType.PYR13
                If FaceID = 1 Then Return 11
                If FaceID = 2 Then Return 12
                If FaceID = 3 Then Return 13
                If FaceID = 4 Then Return 10
                If FaceID = 5 Then Return 8
            Case lisa8.ShapeType.WEDGE15
                If FaceID = 1 Then Return 8
                If FaceID = 2 Then Return 14
                If FaceID = 3 Then Return 11
                If FaceID = 4 Then Return 12
                If FaceID = 5 Then Return 10
            Case lisa8.ShapeType.HEX20
                If FaceID = 1 Then Return 11
                If FaceID = 2 Then Return 18
                If FaceID = 3 Then Return 14
                If FaceID = 4 Then Return 15
                If FaceID = 5 Then Return 16
                If FaceID = 6 Then Return 13

        End Select
    End Function

    ''' <summary>
    ''' Third midside; for TRI6 face 6, listed 1,6,5,4,3,2, the midsides are 6, 4 and 2, so this
    ''' returns 2.
    ''' </summary>
    Private Function GetFaceMidsideNode3(ByVal FaceID As Integer) As Integer
        Select Case Shape
            Case lisa8.ShapeType.TRI6
                If FaceID = 5 Then Return 6
                If FaceID = 6 Then Return 2
            Case lisa8.ShapeType.QUAD8, lisa8.ShapeType.QUAD9
                If FaceID = 5 Then Return 6
                If FaceID = 6 Then Return 4
            Case lisa8.ShapeType.TET10
                If FaceID = 1 Then Return 5
                If FaceID = 2 Then Return 8
                If FaceID = 3 Then Return 6
                If FaceID = 4 Then Return 7
            Case lisa8.ShapeType.PYR13
                If FaceID = 1 Then Return 10
                If FaceID = 2 Then Return 11
                If FaceID = 3 Then Return 12
                If FaceID = 4 Then Return 13
                If FaceID = 5 Then Return 7
            Case lisa8.ShapeType.WEDGE15
                If FaceID = 1 Then Return 7
                If FaceID = 2 Then Return 15
                If FaceID = 3 Then Return 13
                If FaceID = 4 Then Return 14
                If FaceID = 5 Then Return 15
            Case lisa8.ShapeType.HEX20
                If FaceID = 1 Then Return 10
                If FaceID = 2 Then Return 19
                If FaceID = 3 Then Return 17
                If FaceID = 4 Then Return 18
                If FaceID = 5 Then Return 19
                If FaceID = 6 Then Return 20
        End Select
    End Function

    ''' <summary>
    ''' Fourth midside, which only four-cornered faces have; asking for it on a triangular face of
    ''' TET10, PYR13 or WEDGE15 throws, while shapes with no case here return 0.
    ''' </summary>
    Private Function GetFaceMidsideNode4(ByVal FaceID As Integer) As Integer
        Select Case Shape
            Case lisa8.ShapeType.QUAD8, lisa8.ShapeType.QUAD9
                If FaceID = 5 Then Return 8
                If FaceID = 6 Then Return 2
            Case lisa8.ShapeType.TET10
                Throw New Exception("E452352")
            Case lisa8.ShapeType.PYR13
                If FaceID = 1 Then Throw New Exception("E594502")
                If FaceID = 2 Then Throw New Exception("E594502")
                If FaceID = 3 Then Throw New Exception("E594502")
                If FaceID = 4 Then Throw New Exception("E594502")
                If FaceID = 5 Then Return 6
            Case lisa8.ShapeType.WEDGE15
                If FaceID = 1 Then Throw New Exception("E252933")
                If FaceID = 2 Then Throw New Exception("E252933")
                If FaceID = 3 Then Return 10
                If FaceID = 4 Then Return 11
                If FaceID = 5 Then Return 12
            Case lisa8.ShapeType.HEX20
                If FaceID = 1 Then Return 9
                If FaceID = 2 Then Return 20
                If FaceID = 3 Then Return 13
                If FaceID = 4 Then Return 14
                If FaceID = 5 Then Return 15
                If FaceID = 6 Then Return 16
        End Select
    End Function

    ''' <summary>
    ''' The only face with a fifth midside position is a QUAD9 surface, whose fifth entry is centre
    ''' node 9 whatever FaceID is passed; every other shape returns 0.
    ''' </summary>
    Private Function GetFaceMidSideNode5() As Integer
        Select Case Shape
            Case lisa8.ShapeType.QUAD9
                Return 9
        End Select
    End Function

    ''' <summary>
    ''' First corner of a face, equal to the first entry of that face's FaceNodes row; for LINE2 and
    ''' LINE3 faces 2 and 3 are the single end nodes (1 and 2, or 1 and 3 for LINE3). The Empty
    ''' triangle face 4 and any other unlisted pair reach the exception.
    ''' </summary>
    Private Function GetFaceNode1(ByVal FaceID As Integer) As Integer
        If Shape = lisa8.ShapeType.LINE2 Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 1
            If FaceID = 3 Then Return 2
        End If
        If Shape = lisa8.ShapeType.LINE3 Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 1
            If FaceID = 3 Then Return 3
        End If
        If Shape = lisa8.ShapeType.TRI3 Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 2
            If FaceID = 3 Then Return 3
            If FaceID = 5 Then Return 1
            If FaceID = 6 Then Return 3
        End If
        If Shape = lisa8.ShapeType.TRI6 Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 3
            If FaceID = 3 Then Return 5
            If FaceID = 5 Then Return 1
            If FaceID = 6 Then Return 1
        End If
        If Shape = lisa8.ShapeType.QUAD4 Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 2
            If FaceID = 3 Then Return 3
            If FaceID = 4 Then Return 4
            If FaceID = 5 Then Return 1
            If FaceID = 6 Then Return 4
        End If
        If Shape = lisa8.ShapeType.QUAD8 Or Shape = lisa8.ShapeType.QUAD9 Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 3
            If FaceID = 3 Then Return 5
            If FaceID = 4 Then Return 7
            If FaceID = 5 Then Return 1
            If FaceID = 6 Then Return 1
        End If
        ' Linear and quadratic solids share one branch because the quadratic shapes number their
        ' corners first, as IsCorner shows.
        If Shape = lisa8.ShapeType.TET4 Or Shape = lisa8.ShapeType.TET10 Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 1
            If FaceID = 3 Then Return 3
            If FaceID = 4 Then Return 1
        End If
        If Shape = lisa8.ShapeType.PYR5 Or Shape = lisa8.ShapeType.PYR13 Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 2
            If FaceID = 3 Then Return 3
            If FaceID = 4 Then Return 4
            If FaceID = 5 Then Return 1
        End If
        If Shape = lisa8.ShapeType.WEDGE6 Or Shape = lisa8.ShapeType.WEDGE15 Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 4
            If FaceID = 3 Then Return 1
            If FaceID = 4 Then Return 2
            If FaceID = 5 Then Return 3
        End If
        If Shape = lisa8.ShapeType.HEX8 Or Shape = lisa8.ShapeType.HEX20 Then
            If FaceID = 1 Then Return 1
            If FaceID = 2 Then Return 5
            If FaceID = 3 Then Return 1
            If FaceID = 4 Then Return 2
            If FaceID = 5 Then Return 3
            If FaceID = 6 Then Return 4
        End If
        ' Any shape and face pair not matched above ends here, including the Empty triangle face
        ' 4.
        Throw New Exception("E238970")
    End Function

    ''' <summary>
    ''' Second corner of a face; the point faces 2 and 3 of lines have none and throw.
    ''' </summary>
    Private Function GetFaceNode2(ByVal FaceID As Integer) As Integer
        ' Single-line nested If: returns 2 only when the shape is LINE2 and FaceID is 1; any other
        ' FaceID for a line falls through every later test to the exception.
        If Shape = lisa8.ShapeType.LINE2 Then If FaceID = 1 Then Return 2
        If Shape = lisa8.ShapeType.LINE3 Then If FaceID = 1 Then Return 3
        If Shape = lisa8.ShapeType.TRI3 Then
            If FaceID = 1 Then Return 2
            If FaceID = 2 Then Return 3
            If FaceID = 3 Then Return 1
            If FaceID = 5 Then Return 2
            If FaceID = 6 Then Return 2
        End If
        If Shape = lisa8.ShapeType.TRI6 Then
            If FaceID = 1 Then Return 3
            If FaceID = 2 Then Return 5
            If FaceID = 3 Then Return 1
            If FaceID = 5 Then Return 3
            If FaceID = 6 Then Return 5
        End If
        If Shape = lisa8.ShapeType.QUAD4 Then
            If FaceID = 1 Then Return 2
            If FaceID = 2 Then Return 3
            If FaceID = 3 Then Return 4
            If FaceID = 4 Then Return 1
            If FaceID = 5 Then Return 2
            If FaceID = 6 Then Return 3
        End If
        If Shape = lisa8.ShapeType.QUAD8 Or Shape = lisa8.ShapeType.QUAD9 Then
            If FaceID = 1 Then Return 3
            If FaceID = 2 Then Return 5
            If FaceID = 3 Then Return 7
            If FaceID = 4 Then Return 1
            If FaceID = 5 Then Return 3
            If FaceID = 6 Then Return 7
        End If
        If Shape = lisa8.ShapeType.TET4 Or Shape = lisa8.ShapeType.TET10 Then
            If FaceID = 1 Then Return 3
            If FaceID = 2 Then Return 2
            If FaceID = 3 Then Return 4
            If FaceID = 4 Then Return 4
        End If
        If Shape = lisa8.ShapeType.PYR5 Or Shape = lisa8.ShapeType.PYR13 Then
            If FaceID = 1 Then Return 2
            If FaceID = 2 Then Return 3
            If FaceID = 3 Then Return 4
            If FaceID = 4 Then Return 1
            If FaceID = 5 Then Return 4
        End If
        If Shape = lisa8.ShapeType.WEDGE6 Or Shape = lisa8.ShapeType.WEDGE15 Then
            If FaceID = 1 Then Return 3
            If FaceID = 2 Then Return 5
            If FaceID = 3 Then Return 2
            If FaceID = 4 Then Return 3
            If FaceID = 5 Then Return 1
        End If
        If Shape = lisa8.ShapeType.HEX8 Or Shape = lisa8.ShapeType.HEX20 Then
            If FaceID = 1 Then Return 4
            If FaceID = 2 Then Return 6
            If FaceID = 3 Then Return 2
            If FaceID = 4 Then Return 3
            If FaceID = 5 Then Return 4
            If FaceID = 6 Then Return 1
        End If
        Throw New Exception("E238971")

    End Function

    ''' <summary>
    ''' Third corner, which only triangular and quadrilateral faces have; edge faces and point faces
    ''' throw. For PYR5 and PYR13 faces 1-4 it is apex 5.
    ''' </summary>
    Private Function GetFaceNode3(ByVal FaceID As Integer) As Integer
        If Shape = lisa8.ShapeType.TRI3 Then
            If FaceID = 5 Then Return 3
            If FaceID = 6 Then Return 1
        End If
        If Shape = lisa8.ShapeType.TRI6 Then
            If FaceID = 5 Then Return 5
            If FaceID = 6 Then Return 3
        End If
        If Shape = lisa8.ShapeType.QUAD4 Then
            If FaceID = 5 Then Return 3
            If FaceID = 6 Then Return 2
        End If
        If Shape = lisa8.ShapeType.QUAD8 Or Shape = lisa8.ShapeType.QUAD9 Then
            If FaceID = 5 Then Return 5
            If FaceID = 6 Then Return 5
        End If
        If Shape = lisa8.ShapeType.TET4 Or Shape = lisa8.ShapeType.TET10 Then
            If FaceID = 1 Then Return 2
            If FaceID = 2 Then Return 4
            If FaceID = 3 Then Return 2
            If FaceID = 4 Then Return 3
        End If
        If Shape = lisa8.ShapeType.PYR5 Or Shape = lisa8.ShapeType.PYR13 Then
            If FaceID = 1 Then Return 5
            If FaceID = 2 Then Return 5
            If FaceID = 3 Then Return 5
            If FaceID = 4 Then Return 5
            If FaceID = 5 Then Return 3
        End If
        If Shape = lisa8.ShapeType.WEDGE6 Or Shape = lisa8.ShapeType.WEDGE15 Then
            If FaceID = 1 Then Return 2
            If FaceID = 2 Then Return 6
            If FaceID = 3 Then Return 5
            If FaceID = 4 Then Return 6
            If FaceID = 5 Then Return 4
        End If
        If Shape = lisa8.ShapeType.HEX8 Or Shape = lisa8.ShapeType.HEX20 Then
            If FaceID = 1 Then Return 3
            If FaceID = 2 Then Return 7
            If FaceID = 3 Then Return 6
            If FaceID = 4 Then Return 7
            If FaceID = 5 Then Return 8
            If FaceID = 6 Then Return 5
        End If
        Throw New Exception("E238972")
    End Function

    ''' <summary>
    ''' Fourth corner, which only four-cornered faces have; HEX8 face 3 gives 5, the last entry of
    ''' its row 1,2,6,5.
    ''' </summary>
    Private Function GetFaceNode4(ByVal FaceID As Integer) As Integer
        If Shape = lisa8.ShapeType.QUAD4 Then
            If FaceID = 5 Then Return 4
            If FaceID = 6 Then Return 1
        End If
        If Shape = lisa8.ShapeType.QUAD8 Or Shape = lisa8.ShapeType.QUAD9 Then
            If FaceID = 5 Then Return 7
            If FaceID = 6 Then Return 3
        End If
        ' The parentheses group the two pyramid shapes before the And, so only base face 5 returns
        ' 2 and the triangular sides reach the exception.
        If (Shape = lisa8.ShapeType.PYR5 Or Shape = lisa8.ShapeType.PYR13) And FaceID = 5 Then Return 2
        If Shape = lisa8.ShapeType.WEDGE6 Or Shape = lisa8.ShapeType.WEDGE15 Then
            If FaceID = 3 Then Return 4
            If FaceID = 4 Then Return 5
            If FaceID = 5 Then Return 6
        End If
        If Shape = lisa8.ShapeType.HEX8 Or Shape = lisa8.ShapeType.HEX20 Then
            If FaceID = 1 Then Return 2
            If FaceID = 2 Then Return 8
            If FaceID = 3 Then Return 5
            If FaceID = 4 Then Return 6
            If FaceID = 5 Then Return 7
            If FaceID = 6 Then Return 8
        End If
        Throw New Exception("E238973")
    End Function

    ''' <summary>
    ''' Dispatches to the corner lookup for position FaceNode (1-4) of face FaceID; positions
    ''' outside 1-4 fall out of the Select and return 0. NumFaceCornerNodes gives how many positions
    ''' a face has.
    ''' </summary>
    Public Function FaceCornerNode(ByVal FaceNode As Integer, FaceID As Integer) As Integer
        Select Case FaceNode
            Case 1 : Return GetFaceNode1(FaceID)
            Case 2 : Return GetFaceNode2(FaceID)
            Case 3 : Return GetFaceNode3(FaceID)
            Case 4 : Return GetFaceNode4(FaceID)
        End Select
    End Function

    ''' <summary>
    ''' Same dispatch for midside positions 1-5, with NumFaceMidNodes giving the count; position 5
    ''' ignores FaceID and exists only for QUAD9's centre node. QUAD8 face 5, position 3 returns 6.
    ''' </summary>
    Public Function FaceMidsideNode(ByVal FaceNode As Integer, FaceID As Integer) As Integer
        Select Case FaceNode
            Case 1 : Return GetFaceMidsideNode1(FaceID)
            Case 2 : Return GetFaceMidsideNode2(FaceID)
            Case 3 : Return GetFaceMidsideNode3(FaceID)
            Case 4 : Return GetFaceMidsideNode4(FaceID)
            Case 5 : Return GetFaceMidSideNode5()
        End Select
    End Function

    ''' <summary>
    ''' Face-to-node tables indexed (FaceID - 1, FaceNode - 1): the first bound is the face count
    ''' minus one and the second the largest face's node count minus one. Unused slots hold 0, which
    ''' is not a local node number here, so for mixed shapes such as PYR5 the triangular rows end
    ''' with a 0.
    ''' </summary>
    Private Shared FaceNodesLine2(2, 1) As Integer
    Private Shared FaceNodesLine3(2, 2) As Integer
    Private Shared FaceNodesTri3(5, 2) As Integer
    Private Shared FaceNodesTri6(5, 5) As Integer
    Private Shared FaceNodesQuad4(5, 3) As Integer
    Private Shared FaceNodesQuad8(5, 7) As Integer
    Private Shared FaceNodesQuad9(5, 8) As Integer
    Private Shared FaceNodesTet4(3, 2) As Integer
    Private Shared FaceNodesTet10(3, 5) As Integer
    Private Shared FaceNodesPyr5(4, 3) As Integer
    Private Shared FaceNodesPyr13(4, 7) As Integer
    Private Shared FaceNodesWedge6(4, 3) As Integer
    Private Shared FaceNodesWedge15(4, 7) As Integer
    Private Shared FaceNodesHex8(5, 3) As Integer
    Private Shared FaceNodesHex20(5, 7) As Integer

    ''' <summary>
    ''' Runs once before the class is first used and fills every FaceNodes table; FaceAnyNode reads
    ''' them, and no other member writes them.
    ''' </summary>
    Shared Sub New()

        ' LINE2 face 1 is the whole line; faces 2 and 3 are the single end nodes, padded with 0.
        FaceNodesLine2(0, 0) = 1
        FaceNodesLine2(0, 1) = 2

        FaceNodesLine2(1, 0) = 1
        FaceNodesLine2(1, 1) = 0
        FaceNodesLine2(2, 0) = 2
        FaceNodesLine2(2, 1) = 0

        ' LINE3 face 1 lists all three nodes with midside 2 between the ends; its end faces are
        ' nodes 1 and 3.
        FaceNodesLine3(0, 0) = 1
        FaceNodesLine3(0, 1) = 2
        FaceNodesLine3(0, 2) = 3

        FaceNodesLine3(1, 0) = 1
        FaceNodesLine3(1, 1) = 0
        FaceNodesLine3(1, 2) = 0
        FaceNodesLine3(2, 0) = 3
        FaceNodesLine3(2, 1) = 0
        FaceNodesLine3(2, 2) = 0

        ' Edge faces 1-3 run corner to corner around the triangle (1-2, 2-3, 3-1), with the third
        ' slot 0.
        FaceNodesTri3(0, 0) = 1
        FaceNodesTri3(0, 1) = 2
        FaceNodesTri3(0, 2) = 0

        FaceNodesTri3(1, 0) = 2
        FaceNodesTri3(1, 1) = 3
        FaceNodesTri3(1, 2) = 0

        FaceNodesTri3(2, 0) = 3
        FaceNodesTri3(2, 1) = 1
        FaceNodesTri3(2, 2) = 0

        ' Face 4 has no nodes; FaceShape calls it Empty and FaceIDs skips it.
        FaceNodesTri3(3, 0) = 0
        FaceNodesTri3(3, 1) = 0
        FaceNodesTri3(3, 2) = 0

        FaceNodesTri3(4, 0) = 1
        FaceNodesTri3(4, 1) = 2
        FaceNodesTri3(4, 2) = 3

        ' Face 6 is the surface of face 5 with the node order reversed, so it winds the other way.
        FaceNodesTri3(5, 0) = 3
        FaceNodesTri3(5, 1) = 2
        FaceNodesTri3(5, 2) = 1

        FaceNodesTri6(0, 0) = 1
        FaceNodesTri6(0, 1) = 2
        FaceNodesTri6(0, 2) = 3
        FaceNodesTri6(0, 3) = 0
        FaceNodesTri6(0, 4) = 0
        FaceNodesTri6(0, 5) = 0

        FaceNodesTri6(1, 0) = 3
        FaceNodesTri6(1, 1) = 4
        FaceNodesTri6(1, 2) = 5
        FaceNodesTri6(1, 3) = 0
        FaceNodesTri6(1, 4) = 0
        FaceNodesTri6(1, 5) = 0

        FaceNodesTri6(2, 0) = 5
        FaceNodesTri6(2, 1) = 6
        FaceNodesTri6(2, 2) = 1
        FaceNodesTri6(2, 3) = 0
        FaceNodesTri6(2, 4) = 0
        FaceNodesTri6(2, 5) = 0

        FaceNodesTri6(3, 0) = 0
        FaceNodesTri6(3, 1) = 0
        FaceNodesTri6(3, 2) = 0
        FaceNodesTri6(3, 3) = 0
        FaceNodesTri6(3, 4) = 0
        FaceNodesTri6(3, 5) = 0

        FaceNodesTri6(4, 0) = 1
        FaceNodesTri6(4, 1) = 2
        FaceNodesTri6(4, 2) = 3
        FaceNodesTri6(4, 3) = 4
        FaceNodesTri6(4, 4) = 5
        FaceNodesTri6(4, 5) = 6

        ' TRI6 face 6 keeps node 1 first and then walks the ring backwards, 1,6,5,4,3,2, so
        ' corners still sit in odd positions.
        FaceNodesTri6(5, 0) = 1
        FaceNodesTri6(5, 1) = 6
        FaceNodesTri6(5, 2) = 5
        FaceNodesTri6(5, 3) = 4
        FaceNodesTri6(5, 4) = 3
        FaceNodesTri6(5, 5) = 2

        FaceNodesQuad4(0, 0) = 1
        FaceNodesQuad4(0, 1) = 2
        FaceNodesQuad4(0, 2) = 0
        FaceNodesQuad4(0, 3) = 0

        FaceNodesQuad4(1, 0) = 2
        FaceNodesQuad4(1, 1) = 3
        FaceNodesQuad4(1, 2) = 0
        FaceNodesQuad4(1, 3) = 0

        FaceNodesQuad4(2, 0) = 3
        FaceNodesQuad4(2, 1) = 4
        FaceNodesQuad4(2, 2) = 0
        FaceNodesQuad4(2, 3) = 0

        FaceNodesQuad4(3, 0) = 4
        FaceNodesQuad4(3, 1) = 1
        FaceNodesQuad4(3, 2) = 0
        FaceNodesQuad4(3, 3) = 0

        FaceNodesQuad4(4, 0) = 1
        FaceNodesQuad4(4, 1) = 2
        FaceNodesQuad4(4, 2) = 3
        FaceNodesQuad4(4, 3) = 4

        ' QUAD4 face 6 is face 5 reversed: 4,3,2,1.
        FaceNodesQuad4(5, 0) = 4
        FaceNodesQuad4(5, 1) = 3
        FaceNodesQuad4(5, 2) = 2
        FaceNodesQuad4(5, 3) = 1

        FaceNodesQuad8(0, 0) = 1
        FaceNodesQuad8(0, 1) = 2
        FaceNodesQuad8(0, 2) = 3
        FaceNodesQuad8(0, 3) = 0
        FaceNodesQuad8(0, 4) = 0
        FaceNodesQuad8(0, 5) = 0
        FaceNodesQuad8(0, 6) = 0
        FaceNodesQuad8(0, 7) = 0

        FaceNodesQuad8(1, 0) = 3
        FaceNodesQuad8(1, 1) = 4
        FaceNodesQuad8(1, 2) = 5
        FaceNodesQuad8(1, 3) = 0
        FaceNodesQuad8(1, 4) = 0
        FaceNodesQuad8(1, 5) = 0
        FaceNodesQuad8(1, 6) = 0
        FaceNodesQuad8(1, 7) = 0

        FaceNodesQuad8(2, 0) = 5
        FaceNodesQuad8(2, 1) = 6
        FaceNodesQuad8(2, 2) = 7
        FaceNodesQuad8(2, 3) = 0
        FaceNodesQuad8(2, 4) = 0
        FaceNodesQuad8(2, 5) = 0
        FaceNodesQuad8(2, 6) = 0
        FaceNodesQuad8(2, 7) = 0

        FaceNodesQuad8(3, 0) = 7
        FaceNodesQuad8(3, 1) = 8
        FaceNodesQuad8(3, 2) = 1
        FaceNodesQuad8(3, 3) = 0
        FaceNodesQuad8(3, 4) = 0
        FaceNodesQuad8(3, 5) = 0
        FaceNodesQuad8(3, 6) = 0
        FaceNodesQuad8(3, 7) = 0

        FaceNodesQuad8(4, 0) = 1
        FaceNodesQuad8(4, 1) = 2
        FaceNodesQuad8(4, 2) = 3
        FaceNodesQuad8(4, 3) = 4
        FaceNodesQuad8(4, 4) = 5
        FaceNodesQuad8(4, 5) = 6
        FaceNodesQuad8(4, 6) = 7
        FaceNodesQuad8(4, 7) = 8

        FaceNodesQuad8(5, 0) = 1
        FaceNodesQuad8(5, 1) = 8
        FaceNodesQuad8(5, 2) = 7
        FaceNodesQuad8(5, 3) = 6
        FaceNodesQuad8(5, 4) = 5
        FaceNodesQuad8(5, 5) = 4
        FaceNodesQuad8(5, 6) = 3
        FaceNodesQuad8(5, 7) = 2

        FaceNodesQuad9(0, 0) = 1
        FaceNodesQuad9(0, 1) = 2
        FaceNodesQuad9(0, 2) = 3
        FaceNodesQuad9(0, 3) = 0
        FaceNodesQuad9(0, 4) = 0
        FaceNodesQuad9(0, 5) = 0
        FaceNodesQuad9(0, 6) = 0
        FaceNodesQuad9(0, 7) = 0
        FaceNodesQuad9(0, 8) = 0

        FaceNodesQuad9(1, 0) = 3
        FaceNodesQuad9(1, 1) = 4
        FaceNodesQuad9(1, 2) = 5
        FaceNodesQuad9(1, 3) = 0
        FaceNodesQuad9(1, 4) = 0
        FaceNodesQuad9(1, 5) = 0
        FaceNodesQuad9(1, 6) = 0
        FaceNodesQuad9(1, 7) = 0
        FaceNodesQuad9(1, 8) = 0

        FaceNodesQuad9(2, 0) = 5
        FaceNodesQuad9(2, 1) = 6
        FaceNodesQuad9(2, 2) = 7
        FaceNodesQuad9(2, 3) = 0
        FaceNodesQuad9(2, 4) = 0
        FaceNodesQuad9(2, 5) = 0
        FaceNodesQuad9(2, 6) = 0
        FaceNodesQuad9(2, 7) = 0
        FaceNodesQuad9(2, 8) = 0

        FaceNodesQuad9(3, 0) = 7
        FaceNodesQuad9(3, 1) = 8
        FaceNodesQuad9(3, 2) = 1
        FaceNodesQuad9(3, 3) = 0
        FaceNodesQuad9(3, 4) = 0
        FaceNodesQuad9(3, 5) = 0
        FaceNodesQuad9(3, 6) = 0
        FaceNodesQuad9(3, 7) = 0
        FaceNodesQuad9(3, 8) = 0

        FaceNodesQuad9(4, 0) = 1
        FaceNodesQuad9(4, 1) = 2
        FaceNodesQuad9(4, 2) = 3
        FaceNodesQuad9(4, 3) = 4
        FaceNodesQuad9(4, 4) = 5
        FaceNodesQuad9(4, 5) = 6
        FaceNodesQuad9(4, 6) = 7
        FaceNodesQuad9(4, 7) = 8
        FaceNodesQuad9(4, 8) = 9

        ' QUAD9 face 6 walks the eight boundary nodes backwards from node 1 and keeps centre node
        ' 9 last, as in face 5.
        FaceNodesQuad9(5, 0) = 1
        FaceNodesQuad9(5, 1) = 8
        FaceNodesQuad9(5, 2) = 7
        FaceNodesQuad9(5, 3) = 6
        FaceNodesQuad9(5, 4) = 5
        FaceNodesQuad9(5, 5) = 4
        FaceNodesQuad9(5, 6) = 3
        FaceNodesQuad9(5, 7) = 2
        FaceNodesQuad9(5, 8) = 9

        ' Read by the right-hand rule, each tetrahedron face's normal points away from the
        ' element: face 1 takes nodes 1, 3, 2 at (0,0,0), (0,1,0), (1,0,0) per Node_R/S/T, and the
        ' cross product of 1→3 and 3→2 is (0,0,-1), away from node 4 at (0,0,1).
        FaceNodesTet4(0, 0) = 1
        FaceNodesTet4(0, 1) = 3
        FaceNodesTet4(0, 2) = 2

        FaceNodesTet4(1, 0) = 1
        FaceNodesTet4(1, 1) = 2
        FaceNodesTet4(1, 2) = 4

        FaceNodesTet4(2, 0) = 3
        FaceNodesTet4(2, 1) = 4
        FaceNodesTet4(2, 2) = 2

        FaceNodesTet4(3, 0) = 1
        FaceNodesTet4(3, 1) = 4
        FaceNodesTet4(3, 2) = 3

        ' TET10 rows alternate corner and midside: face 1 reads 1,7,3,6,2,5, i.e. corner 1,
        ' midside 7 on edge 1-3, corner 3 and so on, in the corner order of TET4 face 1. Odd
        ' positions equal FaceCornerNode and even positions FaceMidsideNode for the same face.
        FaceNodesTet10(0, 0) = 1
        FaceNodesTet10(0, 1) = 7
        FaceNodesTet10(0, 2) = 3
        FaceNodesTet10(0, 3) = 6
        FaceNodesTet10(0, 4) = 2
        FaceNodesTet10(0, 5) = 5

        FaceNodesTet10(1, 0) = 1
        FaceNodesTet10(1, 1) = 5
        FaceNodesTet10(1, 2) = 2
        FaceNodesTet10(1, 3) = 9
        FaceNodesTet10(1, 4) = 4
        FaceNodesTet10(1, 5) = 8

        FaceNodesTet10(2, 0) = 3
        FaceNodesTet10(2, 1) = 10
        FaceNodesTet10(2, 2) = 4
        FaceNodesTet10(2, 3) = 9
        FaceNodesTet10(2, 4) = 2
        FaceNodesTet10(2, 5) = 6

        FaceNodesTet10(3, 0) = 1
        FaceNodesTet10(3, 1) = 8
        FaceNodesTet10(3, 2) = 4
        FaceNodesTet10(3, 3) = 10
        FaceNodesTet10(3, 4) = 3
        FaceNodesTet10(3, 5) = 7

        ' Triangular sides each end at apex 5, with the fourth slot 0.
        FaceNodesPyr5(0, 0) = 1
        FaceNodesPyr5(0, 1) = 2
        FaceNodesPyr5(0, 2) = 5
        FaceNodesPyr5(0, 3) = 0

        FaceNodesPyr5(1, 0) = 2
        FaceNodesPyr5(1, 1) = 3
        FaceNodesPyr5(1, 2) = 5
        FaceNodesPyr5(1, 3) = 0

        FaceNodesPyr5(2, 0) = 3
        FaceNodesPyr5(2, 1) = 4
        FaceNodesPyr5(2, 2) = 5
        FaceNodesPyr5(2, 3) = 0

        FaceNodesPyr5(3, 0) = 4
        FaceNodesPyr5(3, 1) = 1
        FaceNodesPyr5(3, 2) = 5
        FaceNodesPyr5(3, 3) = 0

        ' The base runs 1,4,3,2, against the corner numbering, so its right-hand-rule normal is
        ' (0,0,-4), pointing down away from the apex.
        FaceNodesPyr5(4, 0) = 1
        FaceNodesPyr5(4, 1) = 4
        FaceNodesPyr5(4, 2) = 3
        FaceNodesPyr5(4, 3) = 2

        ' PYR13 side rows alternate corners and midsides, e.g. face 1: corner 1, midside 6, corner
        ' 2, midside 11, apex 5, midside 10; the last two slots stay 0 for these six-node faces.
        FaceNodesPyr13(0, 0) = 1
        FaceNodesPyr13(0, 1) = 6
        FaceNodesPyr13(0, 2) = 2
        FaceNodesPyr13(0, 3) = 11
        FaceNodesPyr13(0, 4) = 5
        FaceNodesPyr13(0, 5) = 10
        FaceNodesPyr13(0, 6) = 0
        FaceNodesPyr13(0, 7) = 0

        FaceNodesPyr13(1, 0) = 2
        FaceNodesPyr13(1, 1) = 7
        FaceNodesPyr13(1, 2) = 3
        FaceNodesPyr13(1, 3) = 12
        FaceNodesPyr13(1, 4) = 5
        FaceNodesPyr13(1, 5) = 11
        FaceNodesPyr13(1, 6) = 0
        FaceNodesPyr13(1, 7) = 0

        FaceNodesPyr13(2, 0) = 3
        FaceNodesPyr13(2, 1) = 8
        FaceNodesPyr13(2, 2) = 4
        FaceNodesPyr13(2, 3) = 13
        FaceNodesPyr13(2, 4) = 5
        FaceNodesPyr13(2, 5) = 12
        FaceNodesPyr13(2, 6) = 0
        FaceNodesPyr13(2, 7) = 0

        FaceNodesPyr13(3, 0) = 4
        FaceNodesPyr13(3, 1) = 9
        FaceNodesPyr13(3, 2) = 1
        FaceNodesPyr13(3, 3) = 10
        FaceNodesPyr13(3, 4) = 5
        FaceNodesPyr13(3, 5) = 13
        FaceNodesPyr13(3, 6) = 0
        FaceNodesPyr13(3, 7) = 0

        FaceNodesPyr13(4, 0) = 1
        FaceNodesPyr13(4, 1) = 9
        FaceNodesPyr13(4, 2) = 4
        FaceNodesPyr13(4, 3) = 8
        FaceNodesPyr13(4, 4) = 3
        FaceNodesPyr13(4, 5) = 7
        FaceNodesPyr13(4, 6) = 2
        FaceNodesPyr13(4, 7) = 6

        ' Wedge end faces: face 1 is the bottom triangle read 1,3,2 and face 2 the top one read
        ' 4,5,6; the opposite windings give normals (0,0,-1) and (0,0,1), both pointing out.
        FaceNodesWedge6(0, 0) = 1
        FaceNodesWedge6(0, 1) = 3
        FaceNodesWedge6(0, 2) = 2
        FaceNodesWedge6(0, 3) = 0

        FaceNodesWedge6(1, 0) = 4
        FaceNodesWedge6(1, 1) = 5
        FaceNodesWedge6(1, 2) = 6
        FaceNodesWedge6(1, 3) = 0

        ' Each quadrilateral side pairs a bottom edge with the top edge above it, e.g. face 3 is
        ' 1,2,5,4.
        FaceNodesWedge6(2, 0) = 1
        FaceNodesWedge6(2, 1) = 2
        FaceNodesWedge6(2, 2) = 5
        FaceNodesWedge6(2, 3) = 4

        FaceNodesWedge6(3, 0) = 2
        FaceNodesWedge6(3, 1) = 3
        FaceNodesWedge6(3, 2) = 6
        FaceNodesWedge6(3, 3) = 5

        FaceNodesWedge6(4, 0) = 3
        FaceNodesWedge6(4, 1) = 1
        FaceNodesWedge6(4, 2) = 4
        FaceNodesWedge6(4, 3) = 6


        ' WEDGE15 rows interleave corners and midsides; triangle rows use six slots and leave two
        ' 0s, quadrilateral rows use all eight, e.g. face 3 reads 1,7,2,11,5,13,4,10.
        FaceNodesWedge15(0, 0) = 1
        FaceNodesWedge15(0, 1) = 9
        FaceNodesWedge15(0, 2) = 3
        FaceNodesWedge15(0, 3) = 8
        FaceNodesWedge15(0, 4) = 2
        FaceNodesWedge15(0, 5) = 7
        FaceNodesWedge15(0, 6) = 0
        FaceNodesWedge15(0, 7) = 0

        FaceNodesWedge15(1, 0) = 4
        FaceNodesWedge15(1, 1) = 13
        FaceNodesWedge15(1, 2) = 5
        FaceNodesWedge15(1, 3) = 14
        FaceNodesWedge15(1, 4) = 6
        FaceNodesWedge15(1, 5) = 15
        FaceNodesWedge15(1, 6) = 0
        FaceNodesWedge15(1, 7) = 0

        FaceNodesWedge15(2, 0) = 1
        FaceNodesWedge15(2, 1) = 7
        FaceNodesWedge15(2, 2) = 2
        FaceNodesWedge15(2, 3) = 11
        FaceNodesWedge15(2, 4) = 5
        FaceNodesWedge15(2, 5) = 13
        FaceNodesWedge15(2, 6) = 4
        FaceNodesWedge15(2, 7) = 10

        FaceNodesWedge15(3, 0) = 2
        FaceNodesWedge15(3, 1) = 8
        FaceNodesWedge15(3, 2) = 3
        FaceNodesWedge15(3, 3) = 12
        FaceNodesWedge15(3, 4) = 6
        FaceNodesWedge15(3, 5) = 14
        FaceNodesWedge15(3, 6) = 5
        FaceNodesWedge15(3, 7) = 11

        FaceNodesWedge15(4, 0) = 3
        FaceNodesWedge15(4, 1) = 9
        FaceNodesWedge15(4, 2) = 1
        FaceNodesWedge15(4, 3) = 10
        FaceNodesWedge15(4, 4) = 4
        FaceNodesWedge15(4, 5) = 15
        FaceNodesWedge15(4, 6) = 6
        FaceNodesWedge15(4, 7) = 12

        ' HEX8 faces: 1 is the bottom (1,4,3,2), 2 the top (5,6,7,8), and 3-6 the sides starting
        ' on edges 1-2, 2-3, 3-4 and 4-1. With Node_R/S/T, face 1 gives the normal (0,0,-4) and
        ' face 2 gives (0,0,4), both pointing out.
        FaceNodesHex8(0, 0) = 1
        FaceNodesHex8(0, 1) = 4
        FaceNodesHex8(0, 2) = 3
        FaceNodesHex8(0, 3) = 2

        FaceNodesHex8(1, 0) = 5
        FaceNodesHex8(1, 1) = 6
        FaceNodesHex8(1, 2) = 7
        FaceNodesHex8(1, 3) = 8

        FaceNodesHex8(2, 0) = 1
        FaceNodesHex8(2, 1) = 2
        FaceNodesHex8(2, 2) = 6
        FaceNodesHex8(2, 3) = 5

        FaceNodesHex8(3, 0) = 2
        FaceNodesHex8(3, 1) = 3
        FaceNodesHex8(3, 2) = 7
        FaceNodesHex8(3, 3) = 6

        FaceNodesHex8(4, 0) = 3
        FaceNodesHex8(4, 1) = 4
        FaceNodesHex8(4, 2) = 8
        FaceNodesHex8(4, 3) = 7

        FaceNodesHex8(5, 0) = 4
        FaceNodesHex8(5, 1) = 1
        FaceNodesHex8(5, 2) = 5
        FaceNodesHex8(5, 3) = 8

        ' HEX20 rows interleave each corner with the midside on the following edge, in the corner
        ' order of HEX8: face 1 reads 1,12,4,11,3,10,2,9.
        FaceNodesHex20(0, 0) = 1
        FaceNodesHex20(0, 1) = 12
        FaceNodesHex20(0, 2) = 4
        FaceNodesHex20(0, 3) = 11
        FaceNodesHex20(0, 4) = 3
        FaceNodesHex20(0, 5) = 10
        FaceNodesHex20(0, 6) = 2
        FaceNodesHex20(0, 7) = 9

        FaceNodesHex20(1, 0) = 5
        FaceNodesHex20(1, 1) = 17
        FaceNodesHex20(1, 2) = 6
        FaceNodesHex20(1, 3) = 18
        FaceNodesHex20(1, 4) = 7
        FaceNodesHex20(1, 5) = 19
        FaceNodesHex20(1, 6) = 8
        FaceNodesHex20(1, 7) = 20

        ' Side faces mix bottom, vertical and top midsides: face 3 has bottom midside 9, vertical
        ' midsides 14 and 13 and top midside 17.
        FaceNodesHex20(2, 0) = 1
        FaceNodesHex20(2, 1) = 9
        FaceNodesHex20(2, 2) = 2
        FaceNodesHex20(2, 3) = 14
        FaceNodesHex20(2, 4) = 6
        FaceNodesHex20(2, 5) = 17
        FaceNodesHex20(2, 6) = 5
        FaceNodesHex20(2, 7) = 13

        FaceNodesHex20(3, 0) = 2
        FaceNodesHex20(3, 1) = 10
        FaceNodesHex20(3, 2) = 3
        FaceNodesHex20(3, 3) = 15
        FaceNodesHex20(3, 4) = 7
        FaceNodesHex20(3, 5) = 18
        FaceNodesHex20(3, 6) = 6
        FaceNodesHex20(3, 7) = 14

        FaceNodesHex20(4, 0) = 3
        FaceNodesHex20(4, 1) = 11
        FaceNodesHex20(4, 2) = 4
        FaceNodesHex20(4, 3) = 16
        FaceNodesHex20(4, 4) = 8
        FaceNodesHex20(4, 5) = 19
        FaceNodesHex20(4, 6) = 7
        FaceNodesHex20(4, 7) = 15

        FaceNodesHex20(5, 0) = 4
        FaceNodesHex20(5, 1) = 12
        FaceNodesHex20(5, 2) = 1
        FaceNodesHex20(5, 3) = 13
        FaceNodesHex20(5, 4) = 5
        FaceNodesHex20(5, 5) = 20
        FaceNodesHex20(5, 6) = 8
        FaceNodesHex20(5, 7) = 16

    End Sub

    ''' <summary>
    ''' Returns the element-local node at position faceNode of face faceID from the shared tables,
    ''' with corners, midsides and QUAD9's centre in one numbering. For QUAD4, position 2 of face 3
    ''' reads FaceNodesQuad4(2, 1) = 4. Positions past a face's real node count return 0, indices
    ''' beyond a table's bounds throw IndexOutOfRangeException, and shapes without a table, such as
    ''' QUAD12, return 0.
    ''' </summary>
    Public Function FaceAnyNode(ByVal faceNode As Integer, ByVal faceID As Integer) As Integer
        Select Case Shape
            Case lisa8.ShapeType.LINE2 : Return FaceNodesLine2(faceID - 1, faceNode - 1)
            Case lisa8.ShapeType.LINE3 : Return FaceNodesLine3(faceID - 1, faceNode - 1)
            Case lisa8.ShapeType.TRI3 : Return FaceNodesTri3(faceID - 1, faceNode - 1)
            Case lisa8.ShapeType.TRI6 : Return FaceNodesTri6(faceID - 1, faceNode - 1)
            Case lisa8.ShapeType.QUAD4 : Return FaceNodesQuad4(faceID - 1, faceNode - 1)
            Case lisa8.ShapeType.QUAD8 : Return FaceNodesQuad8(faceID - 1, faceNode - 1)
            Case lisa8.ShapeType.QUAD9 : Return FaceNodesQuad9(faceID - 1, faceNode - 1)
            Case lisa8.ShapeType.TET4 : Return FaceNodesTet4(faceID - 1, faceNode - 1)
            Case lisa8.ShapeType.TET10 : Return FaceNodesTet10(faceID - 1, faceNode - 1)
            Case lisa8.ShapeType.PYR5 : Return FaceNodesPyr5(faceID - 1, faceNode - 1)
            Case lisa8.ShapeType.PYR13 : Return FaceNodesPyr13(faceID - 1, faceNode - 1)
            Case lisa8.ShapeType.WEDGE6 : Return FaceNodesWedge6(faceID - 1, faceNode - 1)
            Case lisa8.ShapeType.WEDGE15 : Return FaceNodesWedge15(faceID - 1, faceNode - 1)
            Case lisa8.ShapeType.HEX8 : Return FaceNodesHex8(faceID - 1, faceNode - 1)
            Case lisa8.ShapeType.HEX20 : Return FaceNodesHex20(faceID - 1, faceNode - 1)
        End Select
    End Function

#End Region

#Region "Element Node Properties"

    ''' <summary>
    ''' Defined only for the quadratic shapes; linear shapes, QUAD9 and any other value throw.
    ''' Corners are the odd nodes of TRI6 and QUAD8 and the lowest-numbered nodes of the solids, so
    ''' HEX20 node 8 is a corner and node 9 is not; other numbers drop out of the Select and return
    ''' False.
    ''' </summary>
    Public Function IsCorner(ByVal LocalNode As Integer) As Boolean
        Select Case Shape
            Case lisa8.ShapeType.TRI6
                If LocalNode = 1 Then Return True
                If LocalNode = 3 Then Return True
                If LocalNode = 5 Then Return True
            Case lisa8.ShapeType.QUAD8
                If LocalNode = 1 Then Return True
                If LocalNode = 3 Then Return True
                If LocalNode = 5 Then Return True
                If LocalNode = 7 Then Return True
            Case lisa8.ShapeType.TET10 : If LocalNode <= 4 Then Return True
            Case lisa8.ShapeType.PYR13 : If LocalNode <= 5 Then Return True
            Case lisa8.ShapeType.WEDGE15 : If LocalNode <= 6 Then Return True
            Case lisa8.ShapeType.HEX20 : If LocalNode <= 8 Then Return True
            Case Else : Throw New Exception("E329551")
        End Select
    End Function

    ''' <summary>
    ''' Maps a corner of a quadratic element to its number in the linear shape from LinearEquiv:
    ''' TRI6 node 5 becomes TRI3 node 3 and QUAD8 node 7 becomes QUAD4 node 4. For the solids
    ''' corners already come first, so the number is returned unchanged; TRI6 and QUAD8 midside
    ''' nodes fall out and give 0.
    ''' </summary>
    Function LinearNodeNumber(LocalNode As Integer) As Integer
        Select Case Shape
            Case lisa8.ShapeType.TRI6
                If LocalNode = 1 Then Return 1
                If LocalNode = 3 Then Return 2
                If LocalNode = 5 Then Return 3
            Case lisa8.ShapeType.QUAD8
                If LocalNode = 1 Then Return 1
                If LocalNode = 3 Then Return 2
                If LocalNode = 5 Then Return 3
                If LocalNode = 7 Then Return 4
            Case lisa8.ShapeType.TET10 : Return LocalNode
            Case lisa8.ShapeType.PYR13 : Return LocalNode
            Case lisa8.ShapeType.WEDGE15 : Return LocalNode
            Case lisa8.ShapeType.HEX20 : Return LocalNode
            Case Else : Throw New Exception("E329823")
        End Select
    End Function

    ''' <summary>
    ''' Linear counterpart of each quadratic shape, for the same six shapes IsCorner and
    ''' LinearNodeNumber accept; QUAD9 and the linear shapes throw.
    ''' </summary>
    Function LinearEquiv() As ShapeType
        Select Case Shape
            Case lisa8.ShapeType.TRI6 : Return lisa8.ShapeType.TRI3
            Case lisa8.ShapeType.QUAD8 : Return lisa8.ShapeType.QUAD4
            Case lisa8.ShapeType.TET10 : Return lisa8.ShapeType.TET4
            Case lisa8.ShapeType.PYR13 : Return lisa8.ShapeType.PYR5
            Case lisa8.ShapeType.WEDGE15 : Return lisa8.ShapeType.WEDGE6
            Case lisa8.ShapeType.HEX20 : Return lisa8.ShapeType.HEX8
            Case Else : Throw New Exception("E761143")
        End Select
    End Function

    ''' <summary>
    ''' Position of a node's unknown in the element's combined vector for TRI6 and QUAD8, where
    ''' every node carries VelX and VelY and only corners carry Pressure. Nodes are walked in order,
    ''' each taking VelX, then Pressure if it is a corner, then VelY: node 1 gets 1,2,3, midside 2
    ''' gets 4 and 5, corner 3 gets 6,7,8. QUAD8 thus uses 20 slots and TRI6 15. Other shapes, other
    ''' DOFid values and pressure at midside nodes return 0.
    ''' </summary>
    Function NSdof(ByVal LocalNode As Integer, ByVal DOFid As PointLoadType) As Integer
        Select Case Me.Shape
            Case lisa8.ShapeType.TRI6, lisa8.ShapeType.QUAD8
                If DOFid = PointLoadType.VelX Then
                    Select Case LocalNode
                        Case 1 : Return 1
                        Case 2 : Return 4
                        Case 3 : Return 6
                        Case 4 : Return 9
                        Case 5 : Return 11
                        Case 6 : Return 14
                        Case 7 : Return 16
                        Case 8 : Return 19
                    End Select
                ElseIf DOFid = PointLoadType.VelY Then
                    Select Case LocalNode
                        Case 1 : Return 3
                        Case 2 : Return 5
                        Case 3 : Return 8
                        Case 4 : Return 10
                        Case 5 : Return 13
                        Case 6 : Return 15
                        Case 7 : Return 18
                        Case 8 : Return 20
                    End Select
                ElseIf DOFid = PointLoadType.Pressure Then
                    Select Case LocalNode
                        Case 1 : Return 2
                        Case 3 : Return 7
                        Case 5 : Return 12
                        Case 7 : Return 17
                    End Select
                End If
        End Select
    End Function

#End Region

#Region "Element Shape Properties"

    ''' <summary>
    ''' LINE2 and LINE3 only; IsLine, IsFlat and IsVolume cover disjoint sets, and QUAD12 is in none
    ''' of them.
    ''' </summary>
    Function IsLine() As Boolean
        If (Me.Shape = lisa8.ShapeType.LINE2 Or Me.Shape = lisa8.ShapeType.LINE3) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Triangles and quadrilaterals other than QUAD12.
    ''' </summary>
    Function IsFlat() As Boolean
        If (Me.Shape = lisa8.ShapeType.TRI3 Or Me.Shape = lisa8.ShapeType.TRI6 Or _
            Me.Shape = lisa8.ShapeType.QUAD4 Or Me.Shape = lisa8.ShapeType.QUAD8 Or Me.Shape = lisa8.ShapeType.QUAD9) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' The eight solid shapes: tetrahedra, pyramids, wedges and hexahedra in linear and quadratic
    ''' form.
    ''' </summary>
    Function IsVolume() As Boolean
        If (Me.Shape = lisa8.ShapeType.PYR5 Or Me.Shape = lisa8.ShapeType.PYR13 Or _
            Me.Shape = lisa8.ShapeType.TET4 Or Me.Shape = lisa8.ShapeType.TET10 Or _
            Me.Shape = lisa8.ShapeType.WEDGE6 Or Me.Shape = lisa8.ShapeType.WEDGE15 Or _
            Me.Shape = lisa8.ShapeType.HEX8 Or Me.Shape = lisa8.ShapeType.HEX20) Then Return True
        Return False
    End Function

#End Region

#Region "Gauss Point Integration Weights and Location"

    ''' <summary>
    ''' Lists the face numbers that exist for this shape, in the numbering FaceShape and the face
    ''' lookups use; shapes with no case get an empty list. A QUAD8 yields 1-6, a WEDGE6 1-5.
    ''' </summary>
    Function FaceIDs() As IEnumerable(Of Integer)
        Dim L As New List(Of Integer)()
        Select Case Shape
            Case lisa8.ShapeType.LINE2, lisa8.ShapeType.LINE3
                L.Add(1)
                L.Add(2)
                L.Add(3)
            ' Face 4 is left out for triangles because it is the Empty face.
            Case lisa8.ShapeType.TRI3, lisa8.ShapeType.TRI6
                L.Add(1)
                L.Add(2)
                L.Add(3)
                L.Add(5)
                L.Add(6)
            Case lisa8.ShapeType.QUAD4, lisa8.ShapeType.QUAD8, lisa8.ShapeType.QUAD9
                L.Add(1)
                L.Add(2)
                L.Add(3)
                L.Add(4)
                L.Add(5)
                L.Add(6)
            Case lisa8.ShapeType.TET4, lisa8.ShapeType.TET10
                L.Add(1)
                L.Add(2)
                L.Add(3)
                L.Add(4)
            Case lisa8.ShapeType.PYR5, lisa8.ShapeType.PYR13, lisa8.ShapeType.WEDGE6, lisa8.ShapeType.WEDGE15
                L.Add(1)
                L.Add(2)
                L.Add(3)
                L.Add(4)
                L.Add(5)
            Case lisa8.ShapeType.HEX8, lisa8.ShapeType.HEX20
                L.Add(1)
                L.Add(2)
                L.Add(3)
                L.Add(4)
                L.Add(5)
                L.Add(6)
        End Select
        Return L
    End Function

    ''' <summary>
    ''' Weight of Gauss point Gaussint, to pair with GP_R, GP_S and GP_T of the same point; reduced
    ''' must match the flag given to NumberOfGaussianPoints and the coordinate functions. For every
    ''' shape listed, the weights add up to the size of the parametric region: 0.5 for triangles, 1
    ''' for quadrilaterals and wedges, 1/6 for tetrahedra, 4/3 for pyramids, 8 for hexahedra.
    ''' Gaussint is ByRef but only read. Unlisted point numbers and shapes return 0.
    ''' </summary>
    Function GaussWeight(ByRef Gaussint As Integer, Optional reduced As Boolean = False) As Double
        Dim weightR, weightS, weightT, one, third As Double
        Select Case Shape
            ' One-point rule: the single weight 0.5 is the whole area of the parametric triangle,
            ' whatever Gaussint is.
            Case lisa8.ShapeType.TRI3 : Return 0.5
            Case lisa8.ShapeType.TRI6
                ' Four-point rule with a negative centroid weight: -0.28125 + 3 ×
                ' 0.2604166666666667 = 0.5.
                If reduced Then
                    Select Case Gaussint
                        Case 1 : Return -0.28125
                        Case 2 : Return 0.2604166666666667
                        Case 3 : Return 0.2604166666666667
                        Case 4 : Return 0.2604166666666667
                    End Select
                Else
                    ' Seven points: the centroid plus two groups of three, 0.1125 + 3 ×
                    ' 0.0661970764 + 3 × 0.0629695903 ≈ 0.5.
                    Select Case Gaussint
                        Case 1 : Return 0.1125
                        Case 2 : Return 0.0661970764
                        Case 3 : Return 0.0661970764
                        Case 4 : Return 0.0661970764
                        Case 5 : Return 0.0629695903
                        Case 6 : Return 0.0629695903
                        Case 7 : Return 0.0629695903
                    End Select
                End If
            ' Reduced uses one point at the centre with weight 1; full uses four points of 0.25,
            ' again totalling 1 over the unit square.
            Case lisa8.ShapeType.QUAD4
                If reduced Then
                    Return 1
                Else
                    Return 0.25
                End If
            ' Reduced is four points of 0.25; full is a 3 × 3 grid where corner points get 0.0772,
            ' edge points 0.1235 and centre point 5 gets 0.1975, summing to about 1.
            Case lisa8.ShapeType.QUAD8, lisa8.ShapeType.QUAD9
                If reduced Then
                    Return 0.25
                Else
                    Select Case Gaussint
                        Case 1 : Return 0.07716049382716049
                        Case 2 : Return 0.12345679012345678
                        Case 3 : Return 0.07716049382716049
                        Case 4 : Return 0.12345679012345678
                        Case 5 : Return 0.19753086419753085
                        Case 6 : Return 0.12345679012345678
                        Case 7 : Return 0.07716049382716049
                        Case 8 : Return 0.12345679012345678
                        Case 9 : Return 0.07716049382716049
                    End Select
                End If
            ' A single point carrying the whole parametric tetrahedron volume of about 1/6.
            Case lisa8.ShapeType.TET4 : Return 0.1666666666667
            ' TET10 ignores reduced: a centroid weight of -0.13333 plus four points of 0.075 gives
            ' about 0.16667.
            Case lisa8.ShapeType.TET10
                Select Case Gaussint
                    Case 1 : Return -0.13333333333336
                    Case 2 : Return 0.075000000000015
                    Case 3 : Return 0.075000000000015
                    Case 4 : Return 0.075000000000015
                    Case 5 : Return 0.075000000000015
                End Select
            ' Points 1-4 form the upper layer and 5-8 the lower one (see GP_T); 4 × 0.100786 + 4 ×
            ' 0.232547 ≈ 1.3333, the parametric pyramid volume.
            Case lisa8.ShapeType.PYR5
                Select Case Gaussint
                    Case 1, 2, 3, 4 : Return 0.100785882079825
                    Case 5, 6, 7, 8 : Return 0.232547451253508
                End Select
            ' 27 points in three layers of nine: weightR serves points 1-9, weightS 10-18 and
            ' weightT 19-27, matching the three T values in GP_T, so these names mark layers
            ' rather than axes. Within a layer the in-plane factor is one (0.5556) for each
            ' non-zero R or S coordinate and third (0.8889) for each zero one: point 5, at R = S =
            ' 0, gets weightR × third × third.
            Case lisa8.ShapeType.PYR13
                one = 0.555555555555556
                third = 0.888888888888889
                weightR = 0.029950703008581
                weightS = 0.146246269259866
                weightT = 0.157136361064887
                Select Case Gaussint
                    Case 1, 3, 7, 9 : Return weightR * one * one
                    Case 2, 4, 6, 8 : Return weightR * one * third
                    Case 5 : Return weightR * third * third
                    Case 10, 12, 16, 18 : Return weightS * one * one
                    Case 11, 13, 15, 17 : Return weightS * one * third
                    Case 14 : Return weightS * third * third
                    Case 19, 21, 25, 27 : Return weightT * one * one
                    Case 20, 22, 24, 26 : Return weightT * one * third
                    Case 23 : Return weightT * third * third
                End Select
            ' Three layers of three points (1-3, 4-6, 7-9, by GP_T); the outer layers take 0.0926
            ' and the middle one 0.1481 per point, and 6 × 0.0926 + 3 × 0.1481 ≈ 1.
            Case lisa8.ShapeType.WEDGE6
                Select Case Gaussint
                    Case 1, 2, 3, 7, 8, 9 : Return 0.092592592592593
                    Case 4, 5, 6 : Return 0.148148148148148
                    Case Else : Return 0.16666666666666666
                End Select
            ' Six points per layer in three layers; the middle layer (7-12) carries 0.1333 and
            ' 0.0148, the outer layers 0.0833 and 0.00926, totalling about 1.
            Case lisa8.ShapeType.WEDGE15
                Select Case Gaussint
                    Case 1, 2, 3, 13, 14, 15 : Return 0.083333333333333
                    Case 4, 5, 6, 16, 17, 18 : Return 0.009259259259259
                    Case 7, 8, 9 : Return 0.133333333333333
                    Case 10, 11, 12 : Return 0.014814814814815
                End Select
            ' Eight points of weight 1, totalling 8 over the cube from -1 to 1.
            Case lisa8.ShapeType.HEX8 : Return 1
            ' Here one is 0.8889 and third 0.5556, the reverse of the PYR13 assignment. Each
            ' weight takes one for every coordinate of the point that is 0 and third for every
            ' coordinate at ±0.7746, so centre point 14 is one³ ≈ 0.7023 and corner point 1 is
            ' third³ ≈ 0.1715; all 27 add up to (2 × 0.5556 + 0.8889)³ = 8.
            Case lisa8.ShapeType.HEX20
                one = 0.888888888888889
                third = 0.555555555555555
                Select Case Gaussint
                    Case 1 : Return third * third * third
                    Case 2 : Return one * third * third
                    Case 3 : Return third * third * third
                    Case 4 : Return one * third * third
                    Case 5 : Return one * one * third
                    Case 6 : Return one * third * third
                    Case 7 : Return third * third * third
                    Case 8 : Return one * third * third
                    Case 9 : Return third * third * third
                    Case 10 : Return one * third * third
                    Case 11 : Return one * one * third
                    Case 12 : Return one * third * third
                    Case 13 : Return one * one * third
                    Case 14 : Return one * one * one
                    Case 15 : Return one * third * one
                    Case 16 : Return one * third * third
                    Case 17 : Return one * one * third
                    Case 18 : Return one * third * third
                    Case 19 : Return third * third * third
                    Case 20 : Return one * third * third
                    Case 21 : Return third * third * third
                    Case 22 : Return one * third * third
                    Case 23 : Return one * one * third
                    Case 24 : Return one * third * third
                    Case 25 : Return third * third * third
                    Case 26 : Return one * third * third
                    Case 27 : Return third * third * third
                End Select
        End Select
    End Function

    ''' <summary>
    ''' First parametric coordinate of a Gauss point. Triangles, quadrilaterals, tetrahedra and
    ''' wedges use the 0-to-1 range that Node_R uses for them, pyramids and hexahedra -1 to 1. Point
    ''' numbers must run from 1 to NumberOfGaussianPoints with the same reduced flag; numbers and
    ''' shapes without a case return 0.
    ''' </summary>
    Function GP_R(GaussianPointNumber As Integer, Optional reduced As Boolean = False) As Double
        Select Case Shape
            ' Single point at the centroid (1/3, 1/3).
            Case lisa8.ShapeType.TRI3
                Return 1 / 3

            Case lisa8.ShapeType.TRI6
                If reduced Then
                    Select Case GaussianPointNumber
                        Case 1 : Return 1 / 3
                        Case 2 : Return 1 / 5
                        Case 3 : Return 1 / 5
                        Case 4 : Return 3 / 5
                    End Select
                Else
                    ' Point 1 is the centroid; in points 2-4 the odd value 0.059715872 sits in 1 -
                    ' R - S, then in R, then in S, and points 5-7 do the same with 0.797426985.
                    Select Case GaussianPointNumber
                        Case 1 : Return 1 / 3
                        Case 2 : Return 0.470142064
                        Case 3 : Return 0.059715872
                        Case 4 : Return 0.470142064
                        Case 5 : Return 0.101286507
                        Case 6 : Return 0.797426985
                        Case 7 : Return 0.101286507
                    End Select
                End If

            ' Full rule: R alternates low, high, low, high while GP_S stays low for points 1-2 and
            ' high for 3-4, so point numbers run along R first; 1/2 ± 0.5/√3 gives about 0.2113
            ' and 0.7887.
            Case lisa8.ShapeType.QUAD4
                If reduced Then
                    Return 1 / 2
                Else
                    Select Case GaussianPointNumber
                        Case 1 : Return 1 / 2 - 0.5 / Math.Sqrt(3)
                        Case 2 : Return 1 / 2 + 0.5 / Math.Sqrt(3)
                        Case 3 : Return 1 / 2 - 0.5 / Math.Sqrt(3)
                        Case 4 : Return 1 / 2 + 0.5 / Math.Sqrt(3)
                    End Select
                End If

            ' Reduced reuses QUAD4's four-point positions; full is a 3 × 3 grid with R cycling
            ' 0.1127, 0.5, 0.8873 fastest and GP_S stepping every three points.
            Case lisa8.ShapeType.QUAD8, lisa8.ShapeType.QUAD9
                If reduced Then
                    Select Case GaussianPointNumber
                        Case 1 : Return 1 / 2 - 0.5 / Math.Sqrt(3)
                        Case 2 : Return 1 / 2 + 0.5 / Math.Sqrt(3)
                        Case 3 : Return 1 / 2 - 0.5 / Math.Sqrt(3)
                        Case 4 : Return 1 / 2 + 0.5 / Math.Sqrt(3)
                    End Select
                Else
                    Select Case GaussianPointNumber
                        Case 1 : Return 0.1127016654
                        Case 2 : Return 0.5
                        Case 3 : Return 0.8872983346
                        Case 4 : Return 0.1127016654
                        Case 5 : Return 0.5
                        Case 6 : Return 0.8872983346
                        Case 7 : Return 0.1127016654
                        Case 8 : Return 0.5
                        Case 9 : Return 0.8872983346
                    End Select
                End If

            Case lisa8.ShapeType.TET4
                Return 1 / 4
            ' Point 1 is the centroid; each of points 2-4 has one coordinate 1/2 and the other two
            ' 0.16666667, and point 5 has all three at 0.16666667 (see GP_S and GP_T).
            Case lisa8.ShapeType.TET10
                Select Case GaussianPointNumber
                    Case 1 : Return 1 / 4
                    Case 2 : Return 1 / 2
                    Case 3 : Return 0.16666667
                    Case 4 : Return 0.16666667
                    Case 5 : Return 0.16666667
                End Select
            ' Points 1-4 lie at R, S = ±0.2632 on the upper layer and 5-8 at ±0.5066 on the lower,
            ' wider layer, following the narrowing of the pyramid toward T = 1.
            Case lisa8.ShapeType.PYR5
                Select Case GaussianPointNumber
                    Case 1 : Return 0.26318405556971386
                    Case 2 : Return 0.26318405556971386
                    Case 3 : Return -0.26318405556971386
                    Case 4 : Return -0.26318405556971386
                    Case 5 : Return 0.5066163033497878
                    Case 6 : Return 0.5066163033497878
                    Case 7 : Return -0.5066163033497878
                    Case 8 : Return -0.5066163033497878
                End Select
            ' Within each nine-point layer R holds for three consecutive points while GP_S cycles,
            ' and the in-plane spread grows downward: ±0.2285 on the top layer (T ≈ 0.705) up to
            ' ±0.7181 on the bottom one (T ≈ 0.073).
            Case lisa8.ShapeType.PYR13
                Select Case GaussianPointNumber
                    Case 1, 2, 3 : Return -0.22850430565396754
                    Case 4, 5, 6 : Return 0
                    Case 7, 8, 9 : Return 0.22850430565396754
                    Case 10, 11, 12 : Return -0.5058087078539246
                    Case 13, 14, 15 : Return 0
                    Case 16, 17, 18 : Return 0.5058087078539246
                    Case 19, 20, 21 : Return -0.7180557413198884
                    Case 22, 23, 24 : Return 0
                    Case 25, 26, 27 : Return 0.7180557413198884
                End Select
            ' The same three in-plane points (1/6, 1/6), (4/6, 1/6) and (1/6, 4/6) repeat on each
            ' of the three T layers.
            Case lisa8.ShapeType.WEDGE6
                Select Case GaussianPointNumber
                    Case 1 : Return 1 / 6
                    Case 2 : Return 4 / 6
                    Case 3 : Return 1 / 6

                    Case 4 : Return 1 / 6
                    Case 5 : Return 4 / 6
                    Case 6 : Return 1 / 6

                    Case 7 : Return 1 / 6
                    Case 8 : Return 4 / 6
                    Case 9 : Return 1 / 6
                    Case Else
                        Select Case GaussianPointNumber
                            Case 1 : Return 1 / 6
                            Case 2 : Return 4 / 6
                            Case 3 : Return 1 / 6

                            Case 4 : Return 1 / 6
                            Case 5 : Return 4 / 6
                            Case 6 : Return 1 / 6
                        End Select
                End Select
            ' Per layer, points 1-3 sit at the three arrangements of (1/6, 1/6, 2/3) and points
            ' 4-6 at the triangle's edge midpoints with R and S in {0, 1/2}; the pattern repeats
            ' every six point numbers.
            Case lisa8.ShapeType.WEDGE15
                Select Case GaussianPointNumber
                    Case 1, 2, 7, 8, 13, 14 : Return 0.166666666666667
                    Case 3, 9, 15 : Return 0.666666666666667
                    Case 4, 10, 16 : Return 0
                    Case 5, 6, 11, 12, 17, 18 : Return 0.5
                End Select

            ' Gauss point k has the sign pattern of node k in Node_R, Node_S and Node_T, at
            ' ±0.5774, so point 1 is the one nearest node 1.
            Case lisa8.ShapeType.HEX8
                Select Case GaussianPointNumber
                    Case 1 : Return -0.577350269189626
                    Case 2 : Return 0.577350269189626
                    Case 3 : Return 0.577350269189626
                    Case 4 : Return -0.577350269189626
                    Case 5 : Return -0.577350269189626
                    Case 6 : Return 0.577350269189626
                    Case 7 : Return 0.577350269189626
                    Case 8 : Return -0.577350269189626
                End Select
            ' R cycles -0.7746, 0, 0.7746 fastest, GP_S steps every three points and GP_T every
            ' nine, so point 14 is the centre.
            Case lisa8.ShapeType.HEX20
                Select Case GaussianPointNumber
                    Case 1 : Return -0.774596669241483
                    Case 2 : Return 0
                    Case 3 : Return 0.774596669241483
                    Case 4 : Return -0.774596669241483
                    Case 5 : Return 0
                    Case 6 : Return 0.774596669241483
                    Case 7 : Return -0.774596669241483
                    Case 8 : Return 0
                    Case 9 : Return 0.774596669241483


                    Case 10 : Return -0.774596669241483
                    Case 11 : Return 0
                    Case 12 : Return 0.774596669241483
                    Case 13 : Return -0.774596669241483
                    Case 14 : Return 0
                    Case 15 : Return 0.774596669241483
                    Case 16 : Return -0.774596669241483
                    Case 17 : Return 0
                    Case 18 : Return 0.774596669241483


                    Case 19 : Return -0.774596669241483
                    Case 20 : Return 0
                    Case 21 : Return 0.774596669241483
                    Case 22 : Return -0.774596669241483
                    Case 23 : Return 0
                    Case 24 : Return 0.774596669241483
                    Case 25 : Return -0.774596669241483
                    Case 26 : Return 0
                    Case 27 : Return 0.774596669241483

                End Select
        End Select
    End Function

    ''' <summary>
    ''' Second parametric coordinate, with the same ranges, point numbering and defaults as GP_R.
    ''' </summary>
    Function GP_S(GaussianPointNumber As Integer, Optional reduced As Boolean = False) As Double
        Select Case Shape
            Case lisa8.ShapeType.TRI3
                Return 1 / 3
            Case lisa8.ShapeType.TRI6
                If reduced Then
                    Select Case GaussianPointNumber
                        Case 1 : Return 1 / 3
                        Case 2 : Return 3 / 5
                        Case 3 : Return 1 / 5
                        Case 4 : Return 1 / 5
                    End Select
                Else
                    Select Case GaussianPointNumber
                        Case 1 : Return 1 / 3
                        Case 2 : Return 0.470142064
                        Case 3 : Return 0.470142064
                        Case 4 : Return 0.059715872
                        Case 5 : Return 0.101286507
                        Case 6 : Return 0.101286507
                        Case 7 : Return 0.797426985
                    End Select
                End If

            ' S stays low for points 1-2 and high for 3-4, the slower of the two grid directions.
            Case lisa8.ShapeType.QUAD4
                If reduced Then
                    Return 1 / 2
                Else
                    Select Case GaussianPointNumber
                        Case 1 : Return 1 / 2 - 0.5 / Math.Sqrt(3)
                        Case 2 : Return 1 / 2 - 0.5 / Math.Sqrt(3)
                        Case 3 : Return 1 / 2 + 0.5 / Math.Sqrt(3)
                        Case 4 : Return 1 / 2 + 0.5 / Math.Sqrt(3)
                    End Select
                End If

            ' The reduced rule writes its positions as the literals 0.211325 and 0.788675 instead
            ' of computing them as GP_R does.
            Case lisa8.ShapeType.QUAD8, lisa8.ShapeType.QUAD9
                If reduced Then
                    Select Case GaussianPointNumber
                        Case 1 : Return 0.211325
                        Case 2 : Return 0.211325
                        Case 3 : Return 0.788675
                        Case 4 : Return 0.788675
                    End Select
                Else
                    Select Case GaussianPointNumber
                        Case 1 : Return 0.1127016654
                        Case 2 : Return 0.1127016654
                        Case 3 : Return 0.1127016654
                        Case 4 : Return 0.5
                        Case 5 : Return 0.5
                        Case 6 : Return 0.5
                        Case 7 : Return 0.8872983346
                        Case 8 : Return 0.8872983346
                        Case 9 : Return 0.8872983346
                    End Select
                End If


            Case lisa8.ShapeType.TET4
                Return 1 / 4
            Case lisa8.ShapeType.TET10
                Select Case GaussianPointNumber
                    Case 1 : Return 1 / 4
                    Case 2 : Return 0.16666667
                    Case 3 : Return 1 / 2
                    Case 4 : Return 0.16666667
                    Case 5 : Return 0.16666667
                End Select
            Case lisa8.ShapeType.PYR5
                Select Case GaussianPointNumber
                    Case 1 : Return 0.26318405556971386
                    Case 2 : Return -0.26318405556971386
                    Case 3 : Return -0.26318405556971386
                    Case 4 : Return 0.26318405556971386
                    Case 5 : Return 0.5066163033497878
                    Case 6 : Return -0.5066163033497878
                    Case 7 : Return -0.5066163033497878
                    Case 8 : Return 0.5066163033497878
                End Select
            ' S cycles fastest inside each layer (points 1, 4 and 7 share the low value), the
            ' reverse of GP_R's grouping.
            Case lisa8.ShapeType.PYR13
                Select Case GaussianPointNumber
                    Case 1, 4, 7 : Return -0.22850430565396754
                    Case 2, 5, 8 : Return 0
                    Case 3, 6, 9 : Return 0.22850430565396754
                    Case 10, 13, 16 : Return -0.5058087078539246
                    Case 11, 14, 17 : Return 0
                    Case 12, 15, 18 : Return 0.5058087078539246
                    Case 19, 22, 25 : Return -0.7180557413198884
                    Case 20, 23, 26 : Return 0
                    Case 21, 24, 27 : Return 0.7180557413198884
                End Select
            Case lisa8.ShapeType.WEDGE6
                Select Case GaussianPointNumber
                    Case 1 : Return 1 / 6
                    Case 2 : Return 1 / 6
                    Case 3 : Return 4 / 6

                    Case 4 : Return 1 / 6
                    Case 5 : Return 1 / 6
                    Case 6 : Return 4 / 6

                    Case 7 : Return 1 / 6
                    Case 8 : Return 1 / 6
                    Case 9 : Return 4 / 6
                    Case Else
                        Select Case GaussianPointNumber
                            Case 1 : Return 1 / 6
                            Case 2 : Return 1 / 6
                            Case 3 : Return 4 / 6

                            Case 4 : Return 1 / 6
                            Case 5 : Return 1 / 6
                            Case 6 : Return 4 / 6
                        End Select
                End Select
            ' Paired with GP_R, point 2 is (1/6, 2/3) and point 5 is (1/2, 0).
            Case lisa8.ShapeType.WEDGE15
                Select Case GaussianPointNumber
                    Case 1, 3, 7, 9, 13, 15 : Return 0.166666666666667
                    Case 2, 8, 14 : Return 0.666666666666667
                    Case 4, 6, 10, 12, 16, 18 : Return 0.5
                    Case 5, 11, 17 : Return 0
                End Select

            Case lisa8.ShapeType.HEX8
                Select Case GaussianPointNumber
                    Case 1 : Return -0.577350269189626
                    Case 2 : Return -0.577350269189626
                    Case 3 : Return 0.577350269189626
                    Case 4 : Return 0.577350269189626
                    Case 5 : Return -0.577350269189626
                    Case 6 : Return -0.577350269189626
                    Case 7 : Return 0.577350269189626
                    Case 8 : Return 0.577350269189626
                End Select
            Case lisa8.ShapeType.HEX20
                Select Case GaussianPointNumber
                    Case 1 : Return -0.774596669241483
                    Case 2 : Return -0.774596669241483
                    Case 3 : Return -0.774596669241483
                    Case 4 : Return 0
                    Case 5 : Return 0
                    Case 6 : Return 0
                    Case 7 : Return 0.774596669241483
                    Case 8 : Return 0.774596669241483
                    Case 9 : Return 0.774596669241483

                    Case 10 : Return -0.774596669241483
                    Case 11 : Return -0.774596669241483
                    Case 12 : Return -0.774596669241483
                    Case 13 : Return 0
                    Case 14 : Return 0
                    Case 15 : Return 0
                    Case 16 : Return 0.774596669241483
                    Case 17 : Return 0.774596669241483
                    Case 18 : Return 0.774596669241483

                    Case 19 : Return -0.774596669241483
                    Case 20 : Return -0.774596669241483
                    Case 21 : Return -0.774596669241483
                    Case 22 : Return 0
                    Case 23 : Return 0
                    Case 24 : Return 0
                    Case 25 : Return 0.774596669241483
                    Case 26 : Return 0.774596669241483
                    Case 27 : Return 0.774596669241483
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Third parametric coordinate; it takes no reduced flag, and every shape whose rule depends on
    ''' reduced (TRI6, QUAD4, QUAD8, QUAD9) is planar. Planar shapes get 0 (QUAD9 by falling out of
    ''' the Select), as do unlisted point numbers.
    ''' </summary>
    Function GP_T(GaussianPointNumber As Integer) As Double

        Select Case Shape
            Case lisa8.ShapeType.TRI3 : Return 0
            Case lisa8.ShapeType.TRI6 : Return 0
            Case lisa8.ShapeType.QUAD4 : Return 0
            Case lisa8.ShapeType.QUAD8 : Return 0
            Case lisa8.ShapeType.TET4 : Return 1 / 4
            Case lisa8.ShapeType.TET10
                Select Case GaussianPointNumber
                    Case 1 : Return 1 / 4
                    Case 2 : Return 0.16666667
                    Case 3 : Return 0.16666667
                    Case 4 : Return 1 / 2
                    Case 5 : Return 0.16666667
                End Select
            ' Upper layer T ≈ 0.544 for points 1-4 and lower layer T ≈ 0.1225 for points 5-8, both
            ' below the apex value T = 1.
            Case lisa8.ShapeType.PYR5
                Select Case GaussianPointNumber
                    Case 1, 2, 3, 4 : Return 0.544151844011225
                    Case 5, 6, 7, 8 : Return 0.122514822655441
                End Select
            ' Three layers of nine points, all below T = 1, which keeps the (1 - T) divisions in
            ' the pyramid functions finite.
            Case lisa8.ShapeType.PYR13
                Select Case GaussianPointNumber
                    Case 1, 2, 3, 4, 5, 6, 7, 8, 9 : Return 0.705002209888498
                    Case 10, 11, 12, 13, 14, 15, 16, 17, 18 : Return 0.347003766038352
                    Case 19, 20, 21, 22, 23, 24, 25, 26, 27 : Return 0.07299402407315
                End Select
            ' Layers at T = -0.7746, 0 and 0.7746 across the wedge's thickness from -1 to 1.
            Case lisa8.ShapeType.WEDGE6
                Select Case GaussianPointNumber
                    Case 1, 2, 3 : Return -0.774596669241483
                    Case 4, 5, 6 : Return 0
                    Case 7, 8, 9 : Return 0.774596669241483


                    Case Else
                        Select Case GaussianPointNumber
                            Case 1, 2, 3 : Return -0.5773502691896257
                            Case 4, 5, 6 : Return 0.5773502691896257
                        End Select
                End Select
            ' Three layers of six points at T = -0.7746, 0 and 0.7746, matching the two triangle
            ' groups in GP_R and GP_S.
            Case lisa8.ShapeType.WEDGE15
                Select Case GaussianPointNumber
                    Case 1, 2, 3, 4, 5, 6 : Return -0.7745966692414834
                    Case 7, 8, 9, 10, 11, 12 : Return 0
                    Case 13, 14, 15, 16, 17, 18 : Return 0.7745966692414834
                    Case Else
                        Select Case GaussianPointNumber
                            Case 1, 2, 3, 4, 5, 6, 7 : Return -0.7745966692414834
                            Case 8, 9, 10, 11, 12, 13, 14 : Return 0
                            Case 15, 16, 17, 18, 19, 20, 21 : Return 0.7745966692414834
                        End Select
                End Select

            Case lisa8.ShapeType.HEX8
                Select Case GaussianPointNumber
                    Case 1 : Return -0.577350269189626
                    Case 2 : Return -0.577350269189626
                    Case 3 : Return -0.577350269189626
                    Case 4 : Return -0.577350269189626
                    Case 5 : Return 0.577350269189626
                    Case 6 : Return 0.577350269189626
                    Case 7 : Return 0.577350269189626
                    Case 8 : Return 0.577350269189626
                End Select
            ' T holds over each block of nine points, the slowest of the three grid directions.
            Case lisa8.ShapeType.HEX20
                'gausspoint z
                Select Case GaussianPointNumber
                    Case 1 : Return -0.774596669241483
                    Case 2 : Return -0.774596669241483
                    Case 3 : Return -0.774596669241483
                    Case 4 : Return -0.774596669241483
                    Case 5 : Return -0.774596669241483
                    Case 6 : Return -0.774596669241483
                    Case 7 : Return -0.774596669241483
                    Case 8 : Return -0.774596669241483
                    Case 9 : Return -0.774596669241483

                    Case 10 : Return 0
                    Case 11 : Return 0
                    Case 12 : Return 0
                    Case 13 : Return 0
                    Case 14 : Return 0
                    Case 15 : Return 0
                    Case 16 : Return 0
                    Case 17 : Return 0
                    Case 18 : Return 0

                    Case 19 : Return 0.774596669241483
                    Case 20 : Return 0.774596669241483
                    Case 21 : Return 0.774596669241483
                    Case 22 : Return 0.774596669241483
                    Case 23 : Return 0.774596669241483
                    Case 24 : Return 0.774596669241483
                    Case 25 : Return 0.774596669241483
                    Case 26 : Return 0.774596669241483
                    Case 27 : Return 0.774596669241483
                End Select
        End Select
    End Function

#End Region

#Region "Node Location Relative to Location of Nodal Values on Faces"

    ''' <summary>
    ''' Parametric R coordinate of local node NodeNo, in the coordinates ShapeFunctions and GP_R
    ''' use; for example TET10 node 5 is at (1/2, 0, 0), where N(5) = 4R(1 - R - S - T) = 1.
    ''' Unlisted node numbers return 0 and shapes without a case throw.
    ''' </summary>
    Function Node_R(NodeNo As Integer) As Double
        Select Case Shape
            ' Lines run from R = 0 at node 1 to R = 1 at the last node, with LINE3's middle node
            ' at 1/2.
            Case lisa8.ShapeType.LINE2
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 1
                End Select
            Case lisa8.ShapeType.LINE3
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 1 / 2
                    Case 3 : Return 1
                End Select
            Case lisa8.ShapeType.TRI3
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 1
                    Case 3 : Return 0
                End Select
            ' TRI6 nodes go around the triangle corner, midside, corner: 1 (0,0), 2 (1/2,0), 3
            ' (1,0), 4 (1/2,1/2), 5 (0,1), 6 (0,1/2).
            Case lisa8.ShapeType.TRI6
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 1 / 2
                    Case 3 : Return 1
                    Case 4 : Return 1 / 2
                    Case 5 : Return 0
                    Case 6 : Return 0
                End Select
            Case lisa8.ShapeType.QUAD4
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 1
                    Case 3 : Return 1
                    Case 4 : Return 0
                End Select
            ' QUAD8 and QUAD9 walk the square boundary counter-clockwise from (0,0), alternating
            ' corner and midside; QUAD9 adds node 9 at the centre.
            Case lisa8.ShapeType.QUAD8, lisa8.ShapeType.QUAD9
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 1 / 2
                    Case 3 : Return 1
                    Case 4 : Return 1
                    Case 5 : Return 1
                    Case 6 : Return 1 / 2
                    Case 7 : Return 0
                    Case 8 : Return 0
                    Case 9 : Return 1 / 2
                End Select
            Case lisa8.ShapeType.TET4
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 1
                    Case 3 : Return 0
                    Case 4 : Return 0
                End Select
            ' TET10 midsides: 5 on edge 1-2, 6 on 2-3, 7 on 1-3, 8 on 1-4, 9 on 2-4 and 10 on 3-4.
            Case lisa8.ShapeType.TET10
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 1
                    Case 3 : Return 0
                    Case 4 : Return 0
                    Case 5 : Return 1 / 2
                    Case 6 : Return 1 / 2
                    Case 7 : Return 0
                    Case 8 : Return 0
                    Case 9 : Return 1 / 2
                    Case 10 : Return 0
                End Select
            ' Pyramid base corners lie at R, S = ±1 and apex 5 above the centre at T = 1 (see
            ' Node_T).
            Case lisa8.ShapeType.PYR5
                Select Case NodeNo
                    Case 1 : Return 1
                    Case 2 : Return -1
                    Case 3 : Return -1
                    Case 4 : Return 1
                    Case 5 : Return 0
                End Select
            ' PYR13 midsides 6-9 lie on the base edges (6 between nodes 1 and 2) and 10-13 halfway
            ' up the edges to the apex, at R, S = ±1/2 and T = 1/2.
            Case lisa8.ShapeType.PYR13
                Select Case NodeNo
                    Case 1 : Return 1
                    Case 2 : Return -1
                    Case 3 : Return -1
                    Case 4 : Return 1
                    Case 5 : Return 0
                    Case 6 : Return 0
                    Case 7 : Return -1
                    Case 8 : Return 0
                    Case 9 : Return 1
                    Case 10 : Return 1 / 2
                    Case 11 : Return -1 / 2
                    Case 12 : Return -1 / 2
                    Case 13 : Return 1 / 2
                End Select
            ' Wedge nodes 1-3 form the bottom triangle and 4-6 the top one directly above, sharing
            ' R and S.
            Case lisa8.ShapeType.WEDGE6
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 1
                    Case 3 : Return 0
                    Case 4 : Return 0
                    Case 5 : Return 1
                    Case 6 : Return 0
                End Select
            Case lisa8.ShapeType.WEDGE15
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 1
                    Case 3 : Return 0
                    Case 4 : Return 0
                    Case 5 : Return 1
                    Case 6 : Return 0
                    Case 7 : Return 1 / 2
                    Case 8 : Return 1 / 2
                    Case 9 : Return 0
                    Case 10 : Return 0
                    Case 11 : Return 1
                    Case 12 : Return 0
                    Case 13 : Return 1 / 2
                    Case 14 : Return 1 / 2
                    Case 15 : Return 0
                End Select
            ' HEX8 corners: 1-4 go around the bottom (T = -1) and 5-8 repeat them on top.
            Case lisa8.ShapeType.HEX8
                Select Case NodeNo
                    Case 1 : Return -1
                    Case 2 : Return 1
                    Case 3 : Return 1
                    Case 4 : Return -1
                    Case 5 : Return -1
                    Case 6 : Return 1
                    Case 7 : Return 1
                    Case 8 : Return -1
                End Select
            ' HEX20 midsides: 9-12 on the bottom edges starting with edge 1-2, 13-16 on the
            ' vertical edges above nodes 1-4, and 17-20 on the top edges.
            Case lisa8.ShapeType.HEX20
                Select Case NodeNo
                    Case 1 : Return -1
                    Case 2 : Return 1
                    Case 3 : Return 1
                    Case 4 : Return -1
                    Case 5 : Return -1
                    Case 6 : Return 1
                    Case 7 : Return 1
                    Case 8 : Return -1
                    Case 9 : Return 0
                    Case 10 : Return 1
                    Case 11 : Return 0
                    Case 12 : Return -1
                    Case 13 : Return -1
                    Case 14 : Return 1
                    Case 15 : Return 1
                    Case 16 : Return -1
                    Case 17 : Return 0
                    Case 18 : Return 1
                    Case 19 : Return 0
                    Case 20 : Return -1

                End Select
            ' Thrown for shapes without a case, QUAD12 among them; unlisted node numbers of a
            ' known shape return 0 instead.
            Case Else : Throw New Exception("E315192")
        End Select
    End Function

    ''' <summary>
    ''' Second parametric node coordinate; lines have none and return 0, and the defaults match
    ''' Node_R.
    ''' </summary>
    Function Node_S(NodeNo As Integer) As Double
        Select Case Shape
            Case lisa8.ShapeType.LINE2 : Return 0
            Case lisa8.ShapeType.LINE3 : Return 0
            Case lisa8.ShapeType.TRI3
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 0
                    Case 3 : Return 1
                End Select
            Case lisa8.ShapeType.TRI6
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 0
                    Case 3 : Return 0
                    Case 4 : Return 1 / 2
                    Case 5 : Return 1
                    Case 6 : Return 1 / 2
                End Select
            Case lisa8.ShapeType.QUAD4
                Select Case NodeNo
                    ' Two Case clauses share each line through the colon separator: nodes 1 and 2
                    ' are at S = 0, nodes 3 and 4 at S = 1.
                    Case 1 : Return 0 : Case 2 : Return 0
                    Case 3 : Return 1 : Case 4 : Return 1
                End Select
            Case lisa8.ShapeType.QUAD8, lisa8.ShapeType.QUAD9
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 0
                    Case 3 : Return 0
                    Case 4 : Return 1 / 2
                    Case 5 : Return 1
                    Case 6 : Return 1
                    Case 7 : Return 1
                    Case 8 : Return 1 / 2
                    Case 9 : Return 1 / 2
                End Select
            Case lisa8.ShapeType.TET4
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 0
                    Case 3 : Return 1
                    Case 4 : Return 0
                End Select
            Case lisa8.ShapeType.TET10
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 0
                    Case 3 : Return 1
                    Case 4 : Return 0
                    Case 5 : Return 0
                    Case 6 : Return 1 / 2
                    Case 7 : Return 1 / 2
                    Case 8 : Return 0
                    Case 9 : Return 0
                    Case 10 : Return 1 / 2
                End Select
            Case lisa8.ShapeType.PYR5
                Select Case NodeNo
                    Case 1 : Return 1
                    Case 2 : Return 1
                    Case 3 : Return -1
                    Case 4 : Return -1
                    Case 5 : Return 0
                End Select
            Case lisa8.ShapeType.PYR13
                Select Case NodeNo
                    Case 1 : Return 1
                    Case 2 : Return 1
                    Case 3 : Return -1
                    Case 4 : Return -1
                    Case 5 : Return 0
                    Case 6 : Return 1
                    Case 7 : Return 0
                    Case 8 : Return -1
                    Case 9 : Return 0
                    Case 10 : Return 1 / 2
                    Case 11 : Return 1 / 2
                    Case 12 : Return -1 / 2
                    Case 13 : Return -1 / 2
                End Select
            Case lisa8.ShapeType.WEDGE6
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 0
                    Case 3 : Return 1
                    Case 4 : Return 0
                    Case 5 : Return 0
                    Case 6 : Return 1
                End Select
            Case lisa8.ShapeType.WEDGE15
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 0
                    Case 3 : Return 1
                    Case 4 : Return 0
                    Case 5 : Return 0
                    Case 6 : Return 1
                    Case 7 : Return 0
                    Case 8 : Return 1 / 2
                    Case 9 : Return 1 / 2
                    Case 10 : Return 0
                    Case 11 : Return 0
                    Case 12 : Return 1
                    Case 13 : Return 0
                    Case 14 : Return 1 / 2
                    Case 15 : Return 1 / 2
                End Select
            Case lisa8.ShapeType.HEX8
                Select Case NodeNo
                    Case 1 : Return -1
                    Case 2 : Return -1
                    Case 3 : Return 1
                    Case 4 : Return 1
                    Case 5 : Return -1
                    Case 6 : Return -1
                    Case 7 : Return 1
                    Case 8 : Return 1
                End Select
            Case lisa8.ShapeType.HEX20
                Select Case NodeNo
                    Case 1 : Return -1
                    Case 2 : Return -1
                    Case 3 : Return 1
                    Case 4 : Return 1
                    Case 5 : Return -1
                    Case 6 : Return -1
                    Case 7 : Return 1
                    Case 8 : Return 1
                    Case 9 : Return -1
                    Case 10 : Return 0
                    Case 11 : Return 1
                    Case 12 : Return 0
                    Case 13 : Return -1
                    Case 14 : Return -1
                    Case 15 : Return 1
                    Case 16 : Return 1
                    Case 17 : Return -1
                    Case 18 : Return 0
                    Case 19 : Return 1
                    Case 20 : Return 0
                End Select
            Case Else : Throw New Exception("E315193")
        End Select
    End Function

    ''' <summary>
    ''' Third parametric node coordinate: 0 for lines and planar shapes, 0 to 1 for tetrahedra and
    ''' pyramids, -1 to 1 for wedges and hexahedra.
    ''' </summary>
    Function Node_T(NodeNo As Integer) As Double
        Select Case Shape
            Case lisa8.ShapeType.LINE2 : Return 0
            Case lisa8.ShapeType.LINE3 : Return 0
            Case lisa8.ShapeType.TRI3 : Return 0
            Case lisa8.ShapeType.TRI6 : Return 0
            Case lisa8.ShapeType.QUAD4 : Return 0
            Case lisa8.ShapeType.QUAD8 : Return 0
            Case lisa8.ShapeType.QUAD9 : Return 0
            Case lisa8.ShapeType.TET4
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 0
                    Case 3 : Return 0
                    Case 4 : Return 1
                End Select
            Case lisa8.ShapeType.TET10
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 0
                    Case 3 : Return 0
                    Case 4 : Return 1
                    Case 5 : Return 0
                    Case 6 : Return 0
                    Case 7 : Return 0
                    Case 8 : Return 1 / 2
                    Case 9 : Return 1 / 2
                    Case 10 : Return 1 / 2
                End Select
            Case lisa8.ShapeType.PYR5
                Select Case NodeNo
                    Case 1, 2, 3, 4 : Return 0
                    Case 5 : Return 1
                End Select
            Case lisa8.ShapeType.PYR13
                Select Case NodeNo
                    Case 1 : Return 0
                    Case 2 : Return 0
                    Case 3 : Return 0
                    Case 4 : Return 0
                    Case 5 : Return 1
                    Case 6 : Return 0
                    Case 7 : Return 0
                    Case 8 : Return 0
                    Case 9 : Return 0
                    Case 10 : Return 1 / 2
                    Case 11 : Return 1 / 2
                    Case 12 : Return 1 / 2
                    Case 13 : Return 1 / 2
                End Select
            Case lisa8.ShapeType.WEDGE6
                Select Case NodeNo
                    Case 1 : Return -1
                    Case 2 : Return -1
                    Case 3 : Return -1
                    Case 4 : Return 1
                    Case 5 : Return 1
                    Case 6 : Return 1
                End Select
            Case lisa8.ShapeType.WEDGE15
                Select Case NodeNo
                    Case 1 : Return -1
                    Case 2 : Return -1
                    Case 3 : Return -1
                    Case 4 : Return 1
                    Case 5 : Return 1
                    Case 6 : Return 1
                    Case 7 : Return -1
                    Case 8 : Return -1
                    Case 9 : Return -1
                    Case 10 : Return 0
                    Case 11 : Return 0
                    Case 12 : Return 0
                    Case 13 : Return 1
                    Case 14 : Return 1
                    Case 15 : Return 1

                End Select
            Case lisa8.ShapeType.HEX8
                Select Case NodeNo
                    Case 1 : Return -1
                    Case 2 : Return -1
                    Case 3 : Return -1
                    Case 4 : Return -1
                    Case 5 : Return 1
                    Case 6 : Return 1
                    Case 7 : Return 1
                    Case 8 : Return 1
                End Select
            ' Corners and top and bottom midsides take T = ±1; vertical midsides 13-16 sit at T =
            ' 0.
            Case lisa8.ShapeType.HEX20
                Select Case NodeNo
                    Case 1 : Return -1
                    Case 2 : Return -1
                    Case 3 : Return -1
                    Case 4 : Return -1

                    Case 5 : Return 1
                    Case 6 : Return 1
                    Case 7 : Return 1
                    Case 8 : Return 1

                    Case 9 : Return -1
                    Case 10 : Return -1
                    Case 11 : Return -1
                    Case 12 : Return -1

                    Case 13 : Return 0
                    Case 14 : Return 0
                    Case 15 : Return 0
                    Case 16 : Return 0

                    Case 17 : Return 1
                    Case 18 : Return 1
                    Case 19 : Return 1
                    Case 20 : Return 1

                End Select
            Case Else : Throw New Exception("E315194")
        End Select
    End Function

#End Region

#Region "Shape Function Integration and Derivatives"

    ''' <summary>
    ''' Point count of the rule chosen by reduced; TRI6, QUAD4, QUAD8 and QUAD9 change with it and
    ''' the other shapes ignore it. The count bounds the point numbers for GP_R, GP_S, GP_T and
    ''' GaussWeight; lines and other unlisted shapes return 0.
    ''' </summary>
    Function NumberOfGaussianPoints(Optional reduced As Boolean = False) As Integer
        Select Case Shape
            Case lisa8.ShapeType.TRI3 : Return 1
            Case lisa8.ShapeType.TRI6
                If reduced Then Return 4 Else Return 7
            Case lisa8.ShapeType.QUAD4
                If reduced Then Return 1 Else Return 4
            Case lisa8.ShapeType.QUAD8, lisa8.ShapeType.QUAD9
                If reduced Then Return 4 Else Return 9
            Case lisa8.ShapeType.TET4 : Return 1
            Case lisa8.ShapeType.TET10 : Return 5
            Case lisa8.ShapeType.PYR5 : Return 8
            Case lisa8.ShapeType.PYR13 : Return 27
            Case lisa8.ShapeType.WEDGE6 : Return 9
            Case lisa8.ShapeType.WEDGE15 : Return 18
            Case lisa8.ShapeType.HEX8 : Return 8
            Case lisa8.ShapeType.HEX20 : Return 27
        End Select
    End Function

    ''' <summary>
    ''' Writes the parametric derivatives dN/dR, dN/dS and dN/dT of each node's shape function at
    ''' (R, S, T) into NR, NS and NT at indices 1..EType, in the node numbering of ShapeFunctions.
    ''' The arrays must be sized for the node count; NT is ByVal, but as an array its elements are
    ''' still written into the caller's array. Lines write only NR, planar shapes NR and NS, and
    ''' solids also NT.
    ''' </summary>
    Sub ShapeFunctionDerivatives(ByVal R As Double, ByVal S As Double, ByVal T As Double, ByRef NR() As Double, ByRef NS() As Double, ByVal NT() As Double, Optional ByVal overrideShape As ShapeType = Nothing)
        ' An omitted override arrives as the enum's default value and is replaced by this
        ' element's own Shape.
        If overrideShape = Nothing Then overrideShape = Me.Shape
        Select Case overrideShape
            ' Linear line: N1 = 1 - R and N2 = R, so the slopes are constant.
            Case lisa8.ShapeType.LINE2
                NR(1) = -1
                NR(2) = 1
            ' Derivatives of LINE3's quadratic functions; at R = 0 they are -3, 4 and -1.
            Case lisa8.ShapeType.LINE3
                NR(1) = 4 * R - 3
                NR(2) = 4 - 8 * R
                NR(3) = 4 * R - 1
            Case lisa8.ShapeType.TRI3
                NR(1) = -1
                NR(2) = 1
                NR(3) = 0
                NS(1) = -1
                NS(2) = 0
                NS(3) = 1
            ' TRI6 derivatives in R and S; node 1's coordinate 1 - R - S enters with slope -1 in
            ' both directions.
            Case lisa8.ShapeType.TRI6
                NR(1) = -3 + 4 * R + 4 * S
                NR(2) = 4 - 8 * R - 4 * S
                NR(3) = 4 * R - 1
                NR(4) = 4 * S
                NR(5) = 0
                NR(6) = -4 * S
                ' Expands to 1 - 4(1 - R - S), the same value as NR(1); at R = S = 0 both are -3.
                NS(1) = -(1 - R - S + (1 - R - S) - 1) - 2 * (1 - R - S)
                NS(2) = -4 * R
                NS(3) = 0
                NS(4) = 4 * R
                NS(5) = S + S - 1 + 2 * S
                NS(6) = 4 * (1 - R - S) - 4 * S
            ' Bilinear QUAD4 on the unit square: NR(1) = S - 1 comes from N1 = (1 - R)(1 - S).
            Case lisa8.ShapeType.QUAD4
                NR(1) = S - 1
                NR(2) = 1 - S
                NR(3) = S
                NR(4) = -S
                NS(1) = R - 1
                NS(2) = -R
                NS(3) = R
                NS(4) = 1 - R
            ' TR, TS and the TRS terms are shared factors of the eight functions written out in
            ' ShapeFunctions; corner derivatives (odd indices) are set first, then midsides
            ' (even).
            Case lisa8.ShapeType.QUAD8
                Dim TR, TS, TRS0, TRSa, TRSb, TRSc As Double
                TR = 1 - R
                TS = 1 - S
                TRS0 = 1 - 2 * (R + S)
                TRSa = 1 - 2 * (R - S)
                TRSb = 3 - 2 * (R + S)
                TRSc = 1 + 2 * (R - S)

                NR(1) = -TS * (TRS0 + 2 * TR)
                NR(3) = -TS * (TRSa - 2 * R)
                NR(5) = -S * (TRSb - 2 * R)
                NR(7) = -S * (2 * TR - TRSc)

                NR(2) = 4 * TS * (TR - R)
                NR(4) = 4 * S * TS
                NR(6) = 4 * S * (TR - R)
                NR(8) = -4 * S * TS

                NS(1) = -TR * (TRS0 + 2 * TS)
                NS(3) = -R * (2 * TS - TRSa)
                NS(5) = -R * (TRSb - 2 * S)
                NS(7) = -TR * (TRSc - 2 * S)

                NS(2) = -4 * R * TR
                NS(4) = 4 * R * (TS - S)
                NS(6) = 4 * R * TR
                NS(8) = 4 * TR * (TS - S)

            ' The QUAD9 formulas are written for R and S from -1 to 1, so the 0-to-1 inputs are
            ' remapped here; being ByVal, the caller's values are untouched.
            Case lisa8.ShapeType.QUAD9
                R = 2 * R - 1
                S = 2 * S - 1
                Dim R2, RS, RS2, R2S, S2, RS2x2, Rx2, RSx2, Sx2, R2Sx2 As Double
                R2 = R ^ 2
                RS = S * R
                RS2 = R * S ^ 2
                R2S = R ^ 2 * S
                S2 = S ^ 2
                RS2x2 = R * S ^ 2 * 2
                Rx2 = R * 2
                RSx2 = S * R * 2
                Sx2 = S * 2
                R2Sx2 = R ^ 2 * S * 2

                NR(1) = 1 / 4 * (RS2x2 - RSx2 - S2 + S)
                NR(2) = -RS2 + RS
                NR(3) = 1 / 4 * (RS2x2 - RSx2 + S2 - S)
                NR(4) = 1 / 2 * (Rx2 - RS2x2 + 1 - S2)
                NR(5) = 1 / 4 * (RS2x2 + RSx2 + S2 + S)
                NR(6) = -RS2 - RS
                NR(7) = 1 / 4 * (RS2x2 + RSx2 - S2 - S)
                NR(8) = 1 / 2 * (Rx2 - RS2x2 - 1 + S2)
                NR(9) = RS2x2 - Rx2

                NS(1) = 1 / 4 * (R2Sx2 - R2 - RSx2 + R)
                NS(2) = 1 / 2 * (Sx2 - R2Sx2 - 1 + R2)
                NS(3) = 1 / 4 * (R2Sx2 - R2 + RSx2 - R)
                NS(4) = -R2S - RS
                NS(5) = 1 / 4 * (R2Sx2 + R2 + RSx2 + R)
                NS(6) = 1 / 2 * (Sx2 - R2Sx2 + 1 - R2)
                NS(7) = 1 / 4 * (R2Sx2 + R2 - RSx2 - R)
                NS(8) = RS - R2S
                NS(9) = R2Sx2 - Sx2
                ' Chain rule for the remap: d(2R - 1)/dR = 2, so each derivative taken in the
                ' remapped coordinates is doubled to give the derivative in the caller's R and S.
                For Node = 1 To 9
                    NR(Node) = 2 * NR(Node)
                    NS(Node) = 2 * NS(Node)
                Next
            ' Constant slopes of the linear tetrahedron functions 1 - R - S - T, R, S and T.
            Case lisa8.ShapeType.TET4
                NR(1) = -1
                NR(2) = 1
                NR(3) = 0
                NR(4) = 0
                NS(1) = -1
                NS(2) = 0
                NS(3) = 1
                NS(4) = 0
                NT(1) = -1
                NT(2) = 0
                NT(3) = 0
                NT(4) = 1
            ' nr4, NS4 and NT4 hold 4R, 4S and 4T; at the centroid R = S = T = 1/4 each is 1, so
            ' NR(1) and NR(2) are both 0 there.
            Case lisa8.ShapeType.TET10
                Dim nr4, NS4, NT4 As Double
                nr4 = 4 * R
                NS4 = 4 * S
                NT4 = 4 * T
                NR(1) = nr4 + NS4 + NT4 - 3
                NR(2) = nr4 - 1
                NR(3) = 0
                NR(4) = 0
                NR(5) = 4 - 2 * nr4 - NS4 - NT4
                NR(6) = NS4
                NR(7) = -NS4
                NR(8) = -NT4
                NR(9) = NT4
                NR(10) = 0
                NS(1) = NS4 + nr4 + NT4 - 3
                NS(2) = 0
                NS(3) = NS4 - 1
                NS(4) = 0
                NS(5) = -nr4
                NS(6) = nr4
                NS(7) = 4 - nr4 - 2 * NS4 - NT4
                NS(8) = -NT4
                NS(9) = 0
                NS(10) = NT4
                NT(1) = NT4 + nr4 + NS4 - 3
                NT(2) = 0
                NT(3) = 0
                NT(4) = NT4 - 1
                NT(5) = -nr4
                NT(6) = 0
                NT(7) = -NS4
                NT(8) = 4 - nr4 - NS4 - 2 * NT4
                NT(9) = nr4
                NT(10) = NS4
            ' PYR5 functions contain R·S·T/(1 - T), which divides by zero at the apex, so T = 1
            ' takes fixed derivative values instead of the formulas.
            Case lisa8.ShapeType.PYR5
                If T = 1 Then
                    NR(1) = 1 / 4
                    NR(2) = -1 / 4
                    NR(3) = -1 / 4
                    NR(4) = 1 / 4
                    NR(5) = 0
                    NS(1) = 1 / 4
                    NS(2) = 1 / 4
                    NS(3) = -1 / 4
                    NS(4) = -1 / 4
                    NS(5) = 0
                    NT(1) = -1 / 4
                    NT(2) = -1 / 4
                    NT(3) = -1 / 4
                    NT(4) = -1 / 4
                    NT(5) = 1
                Else
                    ' Away from the apex, d/dR of the R·S·T/(1 - T) term is S·T/(1 - T), and d/dT
                    ' gives R·S/(1 - T)².
                    NR(1) = 1 / 4 * (1 + S + S * T / (1 - T))
                    NR(2) = 1 / 4 * (-1 * (1 + S) - S * T / (1 - T))
                    NR(3) = 1 / 4 * (-1 * (1 - S) + S * T / (1 - T))
                    NR(4) = 1 / 4 * (1 - S - S * T / (1 - T))
                    NR(5) = 0

                    NS(1) = 1 / 4 * ((1 + R) * 1 + R * T / (1 - T))
                    NS(2) = 1 / 4 * ((1 - R) * 1 - R * T / (1 - T))
                    NS(3) = 1 / 4 * ((1 - R) * -1 + R * T / (1 - T))
                    NS(4) = 1 / 4 * ((1 + R) * -1 - R * T / (1 - T))
                    NS(5) = 0

                    NT(1) = 1 / 4 * (-1 + R * S / (1 - T) ^ 2)
                    NT(2) = 1 / 4 * (-1 - R * S / (1 - T) ^ 2)
                    NT(3) = 1 / 4 * (-1 + R * S / (1 - T) ^ 2)
                    NT(4) = 1 / 4 * (-1 - R * S / (1 - T) ^ 2)
                    NT(5) = 1
                End If
            ' Same apex guard as PYR5: T = 1 takes the constants below, any other T the rational
            ' formulas in the Else branch.
            Case lisa8.ShapeType.PYR13
                If T = 1 Then
                    NR(1) = -0.25
                    NR(2) = 0.25
                    NR(3) = 0.25
                    NR(4) = -0.25
                    NR(5) = 0
                    NR(6) = 0
                    NR(7) = 0
                    NR(8) = 0
                    NR(9) = 0
                    NR(10) = 1
                    NR(11) = -1
                    NR(12) = -1
                    NR(13) = 1

                    NS(1) = -0.25
                    NS(2) = -0.25
                    NS(3) = 0.25
                    NS(4) = 0.25
                    NS(5) = 0
                    NS(6) = 0
                    NS(7) = 0
                    NS(8) = 0
                    NS(9) = 0
                    NS(10) = 1
                    NS(11) = 1
                    NS(12) = -1
                    NS(13) = -1

                    NT(1) = 0.25
                    NT(2) = 0.25
                    NT(3) = 0.25
                    NT(4) = 0.25
                    NT(5) = 3 * 1
                    NT(6) = 0
                    NT(7) = 0
                    NT(8) = 0
                    NT(9) = 0
                    NT(10) = -1
                    NT(11) = -1
                    NT(12) = -1
                    NT(13) = -1
                Else
                    ' RP/RM, SP/SM and TP/TM are 1 ± R, 1 ± S and 1 ± T; the formulas below divide
                    ' by TM or TM², which the T = 1 guard above keeps nonzero.
                    Dim RP, RM, SP, SM, TP, TM As Double

                    RP = 1 + R
                    RM = 1 - R
                    SP = 1 + S
                    SM = 1 - S
                    TP = 1 + T
                    TM = 1 - T

                    NR(1) = (1 / 4) * (RP * SP - T + R * S * T / TM) _
                            + (1 / 4) * (SP + S * T / TM) * (R + S - 1)
                    NR(2) = -(1 / 4) * (RM * SP - T - R * S * T / TM) _
                            + (1 / 4) * (-SP - S * T / TM) * (-R + S - 1)
                    NR(3) = -(1 / 4) * (RM * SM - T + R * S * T / TM) _
                            + (1 / 4) * (-SM + S * T / TM) * (-R - S - 1)
                    NR(4) = (1 / 4) * (RP * SM - T - R * S * T / TM) _
                            + (1 / 4) * (SM - S * T / TM) * (R - S - 1)
                    NR(5) = 0
                    NR(6) = (TM + S) / (2 * TM) * (TM - R - (TM + R))
                    NR(7) = -(TM + S) * (TM - S) / (2 * TM)
                    NR(8) = (TM - S) / (2 * TM) * (TM - R - (TM + R))
                    NR(9) = (TM + S) * (TM - S) / (2 * TM)
                    NR(10) = T * (TM + S) / TM
                    NR(11) = -T * (TM + S) / TM
                    NR(12) = -T * (TM - S) / TM
                    NR(13) = T * (TM - S) / TM

                    NS(1) = (1 / 4) * (RP * SP - T + R * S * T / TM) _
                            + (1 / 4) * (RP + R * T / TM) * (R + S - 1)
                    NS(2) = (1 / 4) * (RM * SP - T - R * S * T / TM) _
                            + (1 / 4) * (RM - R * T / TM) * (-R + S - 1)
                    NS(3) = -(1 / 4) * (RM * SM - T + R * S * T / TM) _
                            + (1 / 4) * (-RM + R * T / TM) * (-R - S - 1)
                    NS(4) = -(1 / 4) * (RP * SM - T - R * S * T / TM) _
                            + (1 / 4) * (-RP - R * T / TM) * (R - S - 1)
                    NS(5) = 0
                    NS(6) = (TM + R) * (TM - R) / (2 * TM)
                    NS(7) = (TM - R) / (2 * TM) * (TM - S - (TM + S))
                    NS(8) = -(TM + R) * (TM - R) / (2 * TM)
                    NS(9) = (TM + R) / (2 * TM) * (TM - S - (TM + S))
                    NS(10) = T * (TM + R) / TM
                    NS(11) = T * (TM - R) / TM
                    NS(12) = -T * (TM - R) / TM
                    NS(13) = -T * (TM + R) / TM

                    NT(1) = (1 / 4) * (R + S - 1) _
                            * (-1 + (R * S * TM + R * S * T) / TM ^ 2)
                    NT(2) = (1 / 4) * (-R + S - 1) _
                            * (-1 - (R * S * TM + R * S * T) / TM ^ 2)
                    NT(3) = (1 / 4) * (-R - S - 1) _
                            * (-1 + (R * S * TM + R * S * T) / TM ^ 2)
                    NT(4) = (1 / 4) * (R - S - 1) _
                            * (-1 - (R * S * TM + R * S * T) / TM ^ 2)
                    ' Derivative of the apex function N5 = T(2T - 1).
                    NT(5) = 4 * T - 1
                    NT(6) = (((-2 + 2 * T) * (TM + S) - (TM + R) * (TM - R)) _
                            * 2 * TM + 2 * (TM + R) * (TM - R) * (TM + S)) _
                            / (4 * TM ^ 2)
                    NT(7) = (((-2 + 2 * T) * (TM - R) - (TM + S) * (TM - S)) _
                            * 2 * TM + 2 * (TM + S) * (TM - S) * (TM - R)) _
                            / (4 * TM ^ 2)
                    NT(8) = (((-2 + 2 * T) * (TM - S) - (TM + R) * (TM - R)) _
                            * 2 * TM + 2 * (TM + R) * (TM - R) * (TM - S)) _
                            / (4 * TM ^ 2)
                    NT(9) = (((-2 + 2 * T) * (TM + R) - (TM + S) * (TM - S)) _
                            * 2 * TM + 2 * (TM + S) * (TM - S) * (TM + R)) _
                            / (4 * TM ^ 2)
                    NT(10) = (((1 + R - 2 * T) * (TM + S) - T - R * T + T ^ 2) _
                             * TM + T * (TM + R) * (TM + S)) / TM ^ 2
                    NT(11) = (((1 - R - 2 * T) * (TM + S) - T + R * T + T ^ 2) _
                             * TM + T * (TM - R) * (TM + S)) / TM ^ 2
                    NT(12) = (((1 - R - 2 * T) * (TM - S) - T + R * T + T ^ 2) _
                             * TM + T * (TM - R) * (TM - S)) / TM ^ 2
                    NT(13) = (((1 + R - 2 * T) * (TM - S) - T - R * T + T ^ 2) _
                             * TM + T * (TM + R) * (TM - S)) / TM ^ 2
                End If
            ' Linear triangle in R and S times linear interpolation in T from -1 to 1, e.g. N1 =
            ' (1 - R - S)(1 - T)/2.
            Case lisa8.ShapeType.WEDGE6
                NR(1) = -1 / 2 * (1 - T)
                NR(2) = 1 / 2 * (1 - T)
                NR(3) = 0
                NR(4) = -1 / 2 * (1 + T)
                NR(5) = 1 / 2 * (1 + T)
                NR(6) = 0

                NS(1) = -1 / 2 * (1 - T)
                NS(2) = 0
                NS(3) = 1 / 2 * (1 - T)
                NS(4) = -1 / 2 * (1 + T)
                NS(5) = 0
                NS(6) = 1 / 2 * (1 + T)

                NT(1) = -(1 - R - S) / 2
                NT(2) = -R / 2
                NT(3) = -S / 2
                NT(4) = (1 - R - S) / 2
                NT(5) = R / 2
                NT(6) = S / 2
            ' Derivatives of the WEDGE15 functions in ShapeFunctions; NR(3), NR(6), NS(2) and
            ' NS(5) are 0 because N3 and N6 do not involve R and N2 and N5 do not involve S.
            Case lisa8.ShapeType.WEDGE15
                NR(1) = -1 / 2 * (1 - T) * (-T - 2 * R - 2 * S) _
                        - (1 - R - S) * (1 - T)
                NR(2) = 1 / 2 * (1 - T) * (-T + 2 * R - 2) + R * (1 - T)
                NR(3) = 0
                NR(4) = 1 / 2 * (1 + T) * (4 * R + 4 * S - T - 2)
                NR(5) = 1 / 2 * (1 + T) * (T + 2 * R - 2) + R * (1 + T)
                NR(6) = 0
                NR(7) = 2 * (1 - R - S) * (1 - T) - 2 * R * (1 - T)
                NR(8) = 2 * S * (1 - T)
                NR(9) = -2 * S * (1 - T)
                NR(10) = -(1 - T ^ 2)
                NR(11) = 1 - T ^ 2
                NR(12) = 0
                NR(13) = 2 * (1 - R - S) * (1 + T) - 2 * R * (1 + T)
                NR(14) = 2 * S * (1 + T)
                NR(15) = -2 * S * (1 + T)

                NS(1) = -1 / 2 * (1 - T) * (-T - 2 * R - 2 * S) _
                        - (1 - T) * (1 - R - S)
                NS(2) = 0
                NS(3) = 1 / 2 * (1 - T) * (-T + 2 * S - 2) + S * (1 - T)
                NS(4) = -1 / 2 * (1 + T) * (T - 2 * R - 2 * S) _
                        - (1 - R - S) * (1 + T)
                NS(5) = 0
                NS(6) = 1 / 2 * (1 + T) * (T + 2 * S - 2) + S * (1 + T)
                NS(7) = -2 * R * (1 - T)
                NS(8) = 2 * R * (1 - T)
                NS(9) = 2 * (1 - T) * (1 - R - S) - 2 * S * (1 - T)
                NS(10) = -(1 - T ^ 2)
                NS(11) = 0
                NS(12) = 1 - T ^ 2
                NS(13) = -2 * R * (1 + T)
                NS(14) = 2 * R * (1 + T)
                NS(15) = 2 * (1 + T) * (1 - R - S) - 2 * S * (1 + T)

                NT(1) = -1 / 2 * (1 - R - S) * (-T - 2 * R - 2 * S) _
                        - 1 / 2 * (1 - R - S) * (1 - T)

                NT(2) = -1 / 2 * R * (-T + 2 * R - 2) - 1 / 2 * R * (1 - T)

                NT(3) = -1 / 2 * S * (-T + 2 * S - 2) - 1 / 2 * S * (1 - T)

                NT(4) = 1 / 2 * (1 - R - S) * (T - 2 * R - 2 * S) _
                        + 1 / 2 * (1 - R - S) * (1 + T)

                NT(5) = 1 / 2 * R * (T + 2 * R - 2) + 1 / 2 * R * (1 + T)

                NT(6) = -1 / 2 * S + 1 / 2 * S * 2 * T + S ^ 2

                NT(7) = -2 * R * (1 - R - S)
                NT(8) = -2 * R * S
                NT(9) = -2 * S * (1 - R - S)
                NT(10) = -2 * T * (1 - R - S)
                NT(11) = -2 * T * R
                NT(12) = -2 * T * S
                NT(13) = 2 * R * (1 - R - S)
                NT(14) = 2 * R * S
                NT(15) = 2 * S * (1 - R - S)
            ' Trilinear HEX8: each NR term is ±1/8, the sign of R at that node, times the other
            ' two factors (1 ± S)(1 ± T).
            Case lisa8.ShapeType.HEX8
                NR(1) = -1 / 8 * (1 + S * -1) * (1 + T * -1)
                NR(2) = 1 / 8 * (1 + S * -1) * (1 + T * -1)
                NR(3) = 1 / 8 * (1 + S * 1) * (1 + T * -1)
                NR(4) = -1 / 8 * (1 + S * 1) * (1 + T * -1)
                NR(5) = -1 / 8 * (1 + S * -1) * (1 + T * 1)
                NR(6) = 1 / 8 * (1 + S * -1) * (1 + T * 1)
                NR(7) = 1 / 8 * (1 + S * 1) * (1 + T * 1)
                NR(8) = -1 / 8 * (1 + S * 1) * (1 + T * 1)

                NS(1) = 1 / 8 * (1 + R * -1) * -1 * (1 + T * -1)
                NS(2) = 1 / 8 * (1 + R * 1) * -1 * (1 + T * -1)
                NS(3) = 1 / 8 * (1 + R * 1) * 1 * (1 + T * -1)
                NS(4) = 1 / 8 * (1 + R * -1) * 1 * (1 + T * -1)
                NS(5) = 1 / 8 * (1 + R * -1) * -1 * (1 + T * 1)
                NS(6) = 1 / 8 * (1 + R * 1) * -1 * (1 + T * 1)
                NS(7) = 1 / 8 * (1 + R * 1) * 1 * (1 + T * 1)
                NS(8) = 1 / 8 * (1 + R * -1) * 1 * (1 + T * 1)

                NT(1) = 1 / 8 * (1 + R * -1) * (1 + S * -1) * -1
                NT(2) = 1 / 8 * (1 + R * 1) * (1 + S * -1) * -1
                NT(3) = 1 / 8 * (1 + R * 1) * (1 + S * 1) * -1
                NT(4) = 1 / 8 * (1 + R * -1) * (1 + S * 1) * -1
                NT(5) = 1 / 8 * (1 + R * -1) * (1 + S * -1) * 1
                NT(6) = 1 / 8 * (1 + R * 1) * (1 + S * -1) * 1
                NT(7) = 1 / 8 * (1 + R * 1) * (1 + S * 1) * 1
                NT(8) = 1 / 8 * (1 + R * -1) * (1 + S * 1) * 1
            ' Uses the factor names of ShapeFunctions' HEX20 case; RR, SS and TT are -2R, -2S and
            ' -2T, the derivatives of R2, S2 and T2.
            Case lisa8.ShapeType.HEX20
                Dim RP, RM, SP, SM, TP, TM, R2, S2, T2, RR, SS, TT As Double

                RP = 1 + R
                RM = 1 - R
                SP = 1 + S
                SM = 1 - S
                TP = 1 + T
                TM = 1 - T
                R2 = (1 - R * R)
                S2 = (1 - S * S)
                T2 = (1 - T * T)
                RR = -2 * R
                SS = -2 * S
                TT = -2 * T

                NR(1) = 0.125 * (-SM * TM + S2 * TM - RR * SM * TM + SM * T2)
                NR(2) = 0.125 * (SM * TM - RR * SM * TM - S2 * TM - SM * T2)
                NR(3) = 0.125 * (SP * TM - RR * SP * TM - S2 * TM - SP * T2)
                NR(4) = 0.125 * (-SP * TM - RR * SP * TM + S2 * TM + SP * T2)

                NR(5) = 0.125 * (-SM * TP + S2 * TP - RR * SM * TP + SM * T2)
                NR(6) = 0.125 * (SM * TP - RR * SM * TP - S2 * TP - SM * T2)
                NR(7) = 0.125 * (SP * TP - RR * SP * TP - S2 * TP - SP * T2)
                NR(8) = 0.125 * (-SP * TP - RR * SP * TP + S2 * TP + SP * T2)

                NR(9) = 0.25 * (RR * SM * TM)
                NR(10) = 0.25 * (S2 * TM)
                NR(11) = 0.25 * (RR * SP * TM)
                NR(12) = 0.25 * (-S2 * TM)

                NR(13) = 0.25 * (-SM * T2)
                NR(14) = 0.25 * (SM * T2)
                NR(15) = 0.25 * (SP * T2)
                NR(16) = 0.25 * (-SP * T2)

                NR(17) = 0.25 * (RR * SM * TP)
                NR(18) = 0.25 * (S2 * TP)
                NR(19) = 0.25 * (RR * SP * TP)
                NR(20) = 0.25 * (-S2 * TP)

                ' Indices are assigned in groups by face, out of numeric order, but each of 1..20
                ' is written once for NR, NS and NT.
                NS(7) = 0.125 * (RP * TP - R2 * TP - RP * SS * TP - RP * T2)
                NS(8) = 0.125 * (RM * TP - R2 * TP - RM * SS * TP - RM * T2)
                NS(5) = 0.125 * (-RM * TP - RM * SS * TP + R2 * TP + RM * T2)
                NS(6) = 0.125 * (-RP * TP + R2 * TP - RP * SS * TP + RP * T2)

                NS(3) = 0.125 * (RP * TM - R2 * TM - RP * SS * TM - RP * T2)
                NS(4) = 0.125 * (RM * TM - R2 * TM - RM * SS * TM - RM * T2)
                NS(1) = 0.125 * (-RM * TM - RM * SS * TM + R2 * TM + RM * T2)
                NS(2) = 0.125 * (-RP * TM + R2 * TM - RP * SS * TM + RP * T2)

                NS(19) = 0.25 * (R2 * TP)
                NS(20) = 0.25 * (RM * SS * TP)
                NS(17) = 0.25 * (-R2 * TP)
                NS(18) = 0.25 * (RP * SS * TP)

                NS(11) = 0.25 * (R2 * TM)
                NS(12) = 0.25 * (RM * SS * TM)
                NS(9) = 0.25 * (-R2 * TM)
                NS(10) = 0.25 * (RP * SS * TM)

                NS(15) = 0.25 * (RP * T2)
                NS(16) = 0.25 * (RM * T2)
                NS(13) = 0.25 * (-RM * T2)
                NS(14) = 0.25 * (-RP * T2)

                NT(7) = 0.125 * (RP * SP - R2 * SP - RP * S2 - RP * SP * TT)
                NT(8) = 0.125 * (RM * SP - R2 * SP - RM * S2 - RM * SP * TT)
                NT(5) = 0.125 * (RM * SM - RM * S2 - R2 * SM - RM * SM * TT)
                NT(6) = 0.125 * (RP * SM - R2 * SM - RP * S2 - RP * SM * TT)

                NT(3) = 0.125 * (-RP * SP + R2 * SP + RP * S2 - RP * SP * TT)
                NT(4) = 0.125 * (-RM * SP + R2 * SP + RM * S2 - RM * SP * TT)
                NT(1) = 0.125 * (-RM * SM + RM * S2 + R2 * SM - RM * SM * TT)
                NT(2) = 0.125 * (-RP * SM + R2 * SM + RP * S2 - RP * SM * TT)

                NT(19) = 0.25 * (R2 * SP)
                NT(20) = 0.25 * (RM * S2)
                NT(17) = 0.25 * (R2 * SM)
                NT(18) = 0.25 * (RP * S2)

                NT(11) = 0.25 * (-R2 * SP)
                NT(12) = 0.25 * (-RM * S2)
                NT(9) = 0.25 * (-R2 * SM)
                NT(10) = 0.25 * (-RP * S2)

                NT(15) = 0.25 * (RP * SP * TT)
                NT(16) = 0.25 * (RM * SP * TT)
                NT(13) = 0.25 * (RM * SM * TT)
                NT(14) = 0.25 * (RP * SM * TT)
        End Select
    End Sub

    ''' <summary>
    ''' The planar form: same as above with no NT, which planar shapes never write.
    ''' </summary>
    Sub ShapeFunctionDerivatives(ByVal R As Double, ByVal S As Double, ByVal T As Double, ByRef NR() As Double, ByRef NS() As Double)
        ' Passes Nothing for NT, so volume shapes must use the full overload: writing NT(1) on
        ' Nothing throws NullReferenceException.
        ShapeFunctionDerivatives(R, S, T, NR, NS, Nothing)
    End Sub

    ''' <summary>
    ''' Writes the shape-function values at (R, S, T) into N(1..EType), in the parametric
    ''' coordinates of Node_R/S/T and the Gauss point functions; TransformRSTtoXYZ sums N(k) times
    ''' node coordinates with them. N must be long enough for the node count. At QUAD8 node 2, (1/2,
    ''' 0), N(2) = 4 · 1/2 · 1 · 1/2 = 1 while N(1) = (1/2)(1)(0) = 0.
    ''' </summary>
    Sub ShapeFunctions(ByVal R As Double, ByVal S As Double, ByVal T As Double, ByRef N() As Double, Optional overrideShape As ShapeType = Nothing)
        If overrideShape = Nothing Then overrideShape = Me.Shape
        Select Case overrideShape
            Case lisa8.ShapeType.LINE2
                N(1) = 1 - R
                N(2) = R
            Case lisa8.ShapeType.LINE3
                N(1) = (1 - R) * (1 - 2 * R)
                N(2) = 4 * R * (1 - R)
                N(3) = -R * (1 - 2 * R)
            Case lisa8.ShapeType.TRI3
                N(1) = 1 - R - S
                N(2) = R
                N(3) = S
            Case lisa8.ShapeType.TRI6
                ' TRI6 in barycentric form with L = 1 - R - S: corners N1 = L(2L - 1), N3 = R(2R -
                ' 1), N5 = S(2S - 1), and each midside is 4 times the product of its two
                ' neighbouring coordinates.
                N(1) = (1 - R - S) * (1 - R - S - R - S)
                N(3) = R * (R + R - 1)
                N(5) = S * (S + S - 1)
                N(2) = 4 * (1 - R - S) * R
                N(4) = 4 * R * S
                N(6) = 4 * S * (1 - R - S)

            ' Bilinear on the unit square; the four values always add up to 1.
            Case lisa8.ShapeType.QUAD4
                N(1) = (1 - R) * (1 - S)
                N(2) = R * (1 - S)
                N(3) = R * S
                N(4) = S * (1 - R)
            ' At the centre (1/2, 1/2) each corner gets -1/4 and each midside 1/2, again adding up
            ' to 1.
            Case lisa8.ShapeType.QUAD8
                N(1) = (1 - R) * (1 - S) * (1 - 2 * R - 2 * S)
                N(2) = 4 * R * (1 - S) * (1 - R)
                N(3) = -R * (1 - S) * (1 - 2 * R + 2 * S)
                N(4) = 4 * R * S * (1 - S)
                N(5) = -R * S * (3 - 2 * R - 2 * S)
                N(6) = 4 * R * S * (1 - R)
                N(7) = -S * (1 - R) * (1 + 2 * R - 2 * S)
                N(8) = 4 * S * (1 - R) * (1 - S)


            ' Remaps R and S to -1..1 before the Lagrange products, as the derivative routine
            ' does; R and S are ByVal, so the caller's values stay in 0..1.
            Case lisa8.ShapeType.QUAD9
                R = 2 * R - 1
                S = 2 * S - 1
                N(1) = (1 / 4) * (R ^ 2 * S ^ 2 - S * R ^ 2 _
                                - R * S ^ 2 + R * S)
                N(2) = (1 / 2) * (S ^ 2 - R ^ 2 * S ^ 2 _
                                - S + S * R ^ 2)
                N(3) = (1 / 4) * (R ^ 2 * S ^ 2 - S * R ^ 2 _
                                + R * S ^ 2 - R * S)
                N(4) = (1 / 2) * (R * R - R ^ 2 * S ^ 2 _
                                + R - R * S ^ 2)
                N(5) = (1 / 4) * (R ^ 2 * S ^ 2 + S * R ^ 2 _
                                + R * S ^ 2 + R * S)
                N(6) = (1 / 2) * (S ^ 2 - R ^ 2 * S ^ 2 _
                                + S - S * R ^ 2)
                N(7) = (1 / 4) * (R ^ 2 * S ^ 2 + S * R ^ 2 _
                                - R * S ^ 2 - R * S)
                N(8) = (1 / 2) * (R * R - R ^ 2 * S ^ 2 _
                                - R + R * S ^ 2)
                ' Centre function (1 - R²)(1 - S²), equal to 1 at R = S = 0, the point (1/2, 1/2)
                ' before remapping.
                N(9) = 1 - S ^ 2 - R * R + R ^ 2 * S ^ 2

            Case lisa8.ShapeType.TET4
                N(1) = 1 - R - S - T
                N(2) = R
                N(3) = S
                N(4) = T
            ' FR, FS and FT hold 4R, 4S and 4T for the midside terms; at node 5 (1/2, 0, 0), N(5)
            ' = 2 · (1 - 1/2) = 1.
            Case lisa8.ShapeType.TET10
                Dim FR As Double = 4 * R
                Dim FS As Double = 4 * S
                Dim FT As Double = 4 * T
                N(1) = 2 * R ^ 2 + 2 * S ^ 2 + 2 * T ^ 2 + 4 * R * S + 4 * R * T + 4 * S * T - 3 * R - 3 * S - 3 * T + 1
                N(2) = 2 * R ^ 2 - R
                N(3) = 2 * S ^ 2 - S
                N(4) = 2 * T ^ 2 - T
                N(5) = FR * (1 - R - S - T)
                N(6) = 4 * R * S
                N(7) = FS * (1 - R - S - T)
                N(8) = FT * (1 - R - S - T)
                N(9) = 4 * R * T
                N(10) = 4 * S * T

            ' Needs T below 1 because of the division by 1 - T; at the base centre (0, 0, 0) each
            ' of N1-N4 is 1/4 and N5 = 0.
            Case lisa8.ShapeType.PYR5
                N(1) = 1 / 4 * ((1 + R) * (1 + S) - T + R * S * T / (1 - T))
                N(2) = 1 / 4 * ((1 - R) * (1 + S) - T - R * S * T / (1 - T))
                N(3) = 1 / 4 * ((1 - R) * (1 - S) - T + R * S * T / (1 - T))
                N(4) = 1 / 4 * ((1 + R) * (1 - S) - T - R * S * T / (1 - T))
                N(5) = T
            ' Same (1 - T) division; the PYR13 Gauss points all have T below 1.
            Case lisa8.ShapeType.PYR13
                N(1) = 1 / 4 * (R + S - 1) _
                     * ((1 + R) * (1 + S) - T + R * S * T / (1 - T))
                N(2) = 1 / 4 * (-R + S - 1) _
                     * ((1 - R) * (1 + S) - T - R * S * T / (1 - T))
                N(3) = 1 / 4 * (-R - S - 1) _
                     * ((1 - R) * (1 - S) - T + R * S * T / (1 - T))
                N(4) = 1 / 4 * (R - S - 1) _
                     * ((1 + R) * (1 - S) - T - R * S * T / (1 - T))
                ' Apex function T(2T - 1): 1 at T = 1, and 0 at the base and at mid-height T =
                ' 1/2, where midsides 10-13 sit.
                N(5) = T * (2 * T - 1)
                N(6) = (1 + R - T) * (1 - R - T) * (1 + S - T) _
                     / (2 * (1 - T))
                N(7) = (1 + S - T) * (1 - S - T) * (1 - R - T) _
                     / (2 * (1 - T))
                N(8) = (1 + R - T) * (1 - R - T) * (1 - S - T) _
                     / (2 * (1 - T))
                N(9) = (1 + S - T) * (1 - S - T) * (1 + R - T) _
                     / (2 * (1 - T))
                N(10) = T * (1 + R - T) * (1 + S - T) / (1 - T)
                N(11) = T * (1 - R - T) * (1 + S - T) / (1 - T)
                N(12) = T * (1 - R - T) * (1 - S - T) / (1 - T)
                N(13) = T * (1 + R - T) * (1 - S - T) / (1 - T)


            ' At node 4 (0, 0, 1), N4 = 1 · 1/2 · 2 = 1.
            Case lisa8.ShapeType.WEDGE6
                N(1) = (1 - R - S) / 2 * (1 - T)
                N(2) = R / 2 * (1 - T)
                N(3) = S / 2 * (1 - T)
                N(4) = (1 - R - S) / 2 * (1 + T)
                N(5) = R / 2 * (1 + T)
                N(6) = S / 2 * (1 + T)
            ' L1 is the third triangle coordinate 1 - R - S; the corner functions are quadratic in
            ' the triangle coordinates and in T.
            Case lisa8.ShapeType.WEDGE15
                Dim L1 As Double
                L1 = 1 - S - R
                ' At node 1 (0, 0, -1), L1 = 1 and N1 = -1 - 0.5 + 1 + 0.5 + 1 = 1.
                N(1) = -L1 + 0.5 * L1 * T + L1 ^ 2 + 0.5 * L1 * T ^ 2 - L1 ^ 2 * T
                N(2) = -R + 0.5 * R * T + R ^ 2 + 0.5 * R * T ^ 2 - R ^ 2 * T
                N(3) = -S + 0.5 * S * T + S ^ 2 + 0.5 * S * T ^ 2 - S ^ 2 * T

                N(4) = -L1 - 0.5 * L1 * T + L1 ^ 2 + 0.5 * L1 * T ^ 2 + L1 ^ 2 * T
                N(5) = -R - 0.5 * R * T + R ^ 2 + 0.5 * R * T ^ 2 + R ^ 2 * T
                N(6) = -S - 0.5 * S * T + S ^ 2 + 0.5 * S * T ^ 2 + S ^ 2 * T

                N(7) = R - S + L1 - R * T + S * T - L1 * T _
                       - R ^ 2 + S ^ 2 - L1 ^ 2 + R ^ 2 * T _
                       - S ^ 2 * T + L1 ^ 2 * T

                N(8) = R + S - L1 - R * T - S * T + L1 * T _
                       - R ^ 2 - S ^ 2 + L1 ^ 2 + R ^ 2 * T _
                       + S ^ 2 * T - L1 ^ 2 * T

                N(9) = -R + S + L1 + R * T - S * T - L1 * T _
                       + R ^ 2 - S ^ 2 - L1 ^ 2 - R ^ 2 * T _
                       + S ^ 2 * T + L1 ^ 2 * T

                ' Vertical midsides carry a factor (1 - T²), so node 10 at (0, 0, 0) gets N10 = L1
                ' = 1.
                N(10) = L1 - L1 * T ^ 2
                N(11) = R - R * T ^ 2
                N(12) = S - S * T ^ 2

                N(13) = R - S + L1 + R * T - S * T + L1 * T _
                        - R ^ 2 + S ^ 2 - L1 ^ 2 - R ^ 2 * T _
                        + S ^ 2 * T - L1 ^ 2 * T
                N(14) = R + S - L1 + R * T + S * T - L1 * T _
                        - R ^ 2 - S ^ 2 + L1 ^ 2 - R ^ 2 * T _
                        - S ^ 2 * T + L1 ^ 2 * T
                N(15) = -R + S + L1 - R * T + S * T + L1 * T _
                        + R ^ 2 - S ^ 2 - L1 ^ 2 + R ^ 2 * T _
                        - S ^ 2 * T - L1 ^ 2 * T

            ' Trilinear HEX8; the ±1 factors written out match each node's Node_R/S/T signs, so
            ' node 1 at (-1,-1,-1) gets N(1) = 2 · 2 · 2 / 8 = 1.
            Case lisa8.ShapeType.HEX8
                N(1) = 1 / 8 * (1 + R * -1) * (1 + S * -1) * (1 + T * -1)
                N(2) = 1 / 8 * (1 + R * 1) * (1 + S * -1) * (1 + T * -1)
                N(3) = 1 / 8 * (1 + R * 1) * (1 + S * 1) * (1 + T * -1)
                N(4) = 1 / 8 * (1 + R * -1) * (1 + S * 1) * (1 + T * -1)
                N(5) = 1 / 8 * (1 + R * -1) * (1 + S * -1) * (1 + T * 1)
                N(6) = 1 / 8 * (1 + R * 1) * (1 + S * -1) * (1 + T * 1)
                N(7) = 1 / 8 * (1 + R * 1) * (1 + S * 1) * (1 + T * 1)
                N(8) = 1 / 8 * (1 + R * -1) * (1 + S * 1) * (1 + T * 1)
            ' Each corner function is the trilinear product minus three terms that each carry one
            ' of R2, S2 and T2; at node 1 (-1,-1,-1), RM = SM = TM = 2 and R2 = S2 = T2 = 0, so
            ' N(1) = 0.125 · 8 = 1, and at midside node 9 (0,-1,-1), N(1) = 0.125 · (4 - 4) = 0.
            Case lisa8.ShapeType.HEX20
                Dim RP, RM, SP, SM, TP, TM, R2, S2, T2 As Double
                RP = 1 + R
                RM = 1 - R
                SP = 1 + S
                SM = 1 - S
                TP = 1 + T
                TM = 1 - T
                R2 = 1 - R * R
                S2 = 1 - S * S
                T2 = 1 - T * T
                Dim RR, SS, TT As Double
                RR = -2 * R
                SS = -2 * S
                TT = -2 * T

                N(7) = 0.125 * (RP * SP * TP - R2 * SP * TP - RP * S2 * TP - RP * SP * T2)
                N(8) = 0.125 * (RM * SP * TP - R2 * SP * TP - RM * S2 * TP - RM * SP * T2)
                N(5) = 0.125 * (RM * SM * TP - RM * S2 * TP - R2 * SM * TP - RM * SM * T2)

                N(6) = 0.125 * (RP * SM * TP - R2 * SM * TP - RP * S2 * TP - RP * SM * T2)
                N(3) = 0.125 * (RP * SP * TM - R2 * SP * TM - RP * S2 * TM - RP * SP * T2)
                N(4) = 0.125 * (RM * SP * TM - R2 * SP * TM - RM * S2 * TM - RM * SP * T2)

                N(1) = 0.125 * (RM * SM * TM - RM * S2 * TM - R2 * SM * TM - RM * SM * T2)
                N(2) = 0.125 * (RP * SM * TM - R2 * SM * TM - RP * S2 * TM - RP * SM * T2)

                ' Midside functions: 1/4 times (1 - x²) along the edge's own direction times the
                ' linear factors of the other two directions; at node 9, N(9) = 0.25 · 1 · 2 · 2 =
                ' 1.
                N(19) = 0.25 * R2 * SP * TP
                N(20) = 0.25 * RM * S2 * TP
                N(17) = 0.25 * R2 * SM * TP
                N(18) = 0.25 * RP * S2 * TP

                N(11) = 0.25 * R2 * SP * TM
                N(12) = 0.25 * RM * S2 * TM
                N(9) = 0.25 * R2 * SM * TM
                N(10) = 0.25 * RP * S2 * TM


                N(15) = 0.25 * RP * SP * T2
                N(16) = 0.25 * RM * SP * T2
                N(13) = 0.25 * RM * SM * T2
                N(14) = 0.25 * RP * SM * T2
        End Select
    End Sub

    ''' <summary>
    ''' Reorders a 1-based node-value array for TRI3, TRI6, QUAD4, QUAD8 and QUAD9 so the nodes are
    ''' read in the opposite direction around the element; QUAD4 values for nodes 1,2,3,4 come back
    ''' in order 2,1,4,3. The same swap applied twice restores the input, and UnInvertNodeValues
    ''' applies it row by row to a two-dimensional array.
    ''' </summary>
    Sub InvertNodeValues(ByRef nodeValues() As Double, Optional overrideShape As ShapeType = Nothing)
        ' Scratch array of 21 slots (0..20): after the copy, slot 0 and each slot past the shape's
        ' node count are 0 in the caller's array, and nodeValues may have at most 21 elements for
        ' Array.Copy to succeed.
        Dim newValues(20) As Double
        Dim Converted As Boolean = True
        If overrideShape = Nothing Then overrideShape = Me.Shape
        Select Case overrideShape
            Case lisa8.ShapeType.TRI3
                newValues(1) = nodeValues(2)
                newValues(2) = nodeValues(1)
                newValues(3) = nodeValues(3)

            Case lisa8.ShapeType.TRI6
                newValues(1) = nodeValues(3)
                newValues(2) = nodeValues(2)
                newValues(3) = nodeValues(1)
                newValues(4) = nodeValues(6)
                newValues(5) = nodeValues(5)
                newValues(6) = nodeValues(4)

            Case lisa8.ShapeType.QUAD4
                newValues(1) = nodeValues(2)
                newValues(2) = nodeValues(1)
                newValues(3) = nodeValues(4)
                newValues(4) = nodeValues(3)
            Case lisa8.ShapeType.QUAD8
                newValues(1) = nodeValues(3)
                newValues(2) = nodeValues(2)
                newValues(3) = nodeValues(1)
                newValues(4) = nodeValues(8)

                newValues(5) = nodeValues(7)
                newValues(6) = nodeValues(6)
                newValues(7) = nodeValues(5)
                newValues(8) = nodeValues(4)
            Case lisa8.ShapeType.QUAD9
                newValues(1) = nodeValues(3)
                newValues(2) = nodeValues(2)
                newValues(3) = nodeValues(1)
                newValues(4) = nodeValues(8)

                newValues(5) = nodeValues(7)
                newValues(6) = nodeValues(6)
                newValues(7) = nodeValues(5)
                newValues(8) = nodeValues(4)
                newValues(9) = nodeValues(9)
            Case Else
                Converted = False
        End Select
        ' Copies only when a case matched, so other shapes keep their values.
        If Converted Then Array.Copy(newValues, nodeValues, nodeValues.Length)
    End Sub

    ''' <summary>
    ''' Applies the node swap of InvertNodeValues to each row 1..UBound of a two-dimensional array
    ''' whose second index is the local node; since each swap is its own inverse, this undoes
    ''' InvertNodeValues. Row 0 and column 0 are not copied and end up 0.
    ''' </summary>
    Sub UnInvertNodeValues(ByRef nodeValues(,) As Double)
        Dim values(UBound(nodeValues, 1), UBound(nodeValues, 2)) As Double
        Dim Converted As Boolean = True
        For n1 = 1 To UBound(nodeValues, 1)
            Select Case Shape
                Case lisa8.ShapeType.TRI3
                    values(n1, 2) = nodeValues(n1, 1)
                    values(n1, 1) = nodeValues(n1, 2)
                    values(n1, 3) = nodeValues(n1, 3)
                Case lisa8.ShapeType.TRI6
                    values(n1, 3) = nodeValues(n1, 1)
                    values(n1, 2) = nodeValues(n1, 2)
                    values(n1, 1) = nodeValues(n1, 3)
                    values(n1, 6) = nodeValues(n1, 4)
                    values(n1, 5) = nodeValues(n1, 5)
                    values(n1, 4) = nodeValues(n1, 6)
                Case lisa8.ShapeType.QUAD4
                    values(n1, 2) = nodeValues(n1, 1)
                    values(n1, 1) = nodeValues(n1, 2)
                    values(n1, 4) = nodeValues(n1, 3)
                    values(n1, 3) = nodeValues(n1, 4)
                Case lisa8.ShapeType.QUAD8
                    values(n1, 3) = nodeValues(n1, 1)
                    values(n1, 2) = nodeValues(n1, 2)
                    values(n1, 1) = nodeValues(n1, 3)
                    values(n1, 8) = nodeValues(n1, 4)
                    values(n1, 7) = nodeValues(n1, 5)
                    values(n1, 6) = nodeValues(n1, 6)
                    values(n1, 5) = nodeValues(n1, 7)
                    values(n1, 4) = nodeValues(n1, 8)
                Case lisa8.ShapeType.QUAD9
                    values(n1, 3) = nodeValues(n1, 1)
                    values(n1, 2) = nodeValues(n1, 2)
                    values(n1, 1) = nodeValues(n1, 3)
                    values(n1, 8) = nodeValues(n1, 4)
                    values(n1, 7) = nodeValues(n1, 5)
                    values(n1, 6) = nodeValues(n1, 6)
                    values(n1, 5) = nodeValues(n1, 7)
                    values(n1, 4) = nodeValues(n1, 8)
                    values(n1, 9) = nodeValues(n1, 9)
                Case Else
                    Converted = False
            End Select
        Next
        ' Replaces the caller's array reference with the new array, only when the shape had a
        ' case.
        If Converted Then nodeValues = values
    End Sub

    ''' <summary>
    ''' Reports whether the node order runs clockwise in the X-Y plane, by the sign of the 2×2
    ''' Jacobian determinant at Gauss point 1. Coordinates come from the model unless 1-based x and
    ''' y arrays are supplied; only X and Y are used. A QUAD4 with nodes (0,0), (1,0), (1,1), (0,1)
    ''' gives J = [[1,0],[0,1]], determinant 1, not inverted; numbering them 2,1,4,3 gives -1.
    ''' </summary>
    Function Inverted(Optional ByVal x() As Double = Nothing, Optional ByVal y() As Double = Nothing) As Boolean
        Dim Gaussint As Integer
        Dim jacobian As Double
        ' Derivative arrays are sized EType so indices 1..EType exist; NTnotused receives dN/dT
        ' for solids, and only NR and NS enter the Jacobian.
        Dim Jacobi(2, 2), NR(Me.EType), NS(Me.EType), NTnotused(Me.EType) As Double
        Gaussint = 1
        ' Only the first Gauss point is checked, at its full-rule (non-reduced) position.
        ShapeFunctionDerivatives(GP_R(Gaussint), GP_S(Gaussint), GP_T(Gaussint), NR, NS, NTnotused)

        Array.Clear(Jacobi, 0, Jacobi.Length)
        Dim xVal As Double
        Dim yVal As Double
        For Node = 1 To Me.EType
            If x Is Nothing Then
                xVal = GetX(Node)
                yVal = GetY(Node)
            Else
                xVal = x(Node)
                yVal = y(Node)
            End If
            ' Row 1 of Jacobi holds derivatives along R and row 2 along S; column 1 is x and
            ' column 2 is y.
            Jacobi(1, 1) = Jacobi(1, 1) + NR(Node) * xVal
            Jacobi(2, 1) = Jacobi(2, 1) + NS(Node) * xVal
            Jacobi(1, 2) = Jacobi(1, 2) + NR(Node) * yVal
            Jacobi(2, 2) = Jacobi(2, 2) + NS(Node) * yVal
        Next
        ' A negative determinant means the map from parametric to physical coordinates flips
        ' orientation; zero, a collapsed element, counts as not inverted.
        jacobian = Jacobi(1, 1) * Jacobi(2, 2) - Jacobi(1, 2) * Jacobi(2, 1)
        Return (jacobian < 0)
    End Function

#End Region

#Region "Element Face Area, Element Area"

    ''' <summary>
    ''' Corner count of a face from its FaceShape; quadratic faces have the corners of their linear
    ''' forms, so Line3 gives 2 and Quad9 gives 4. The Empty triangle face 4 falls through and
    ''' returns 0.
    ''' </summary>
    Function NumFaceCornerNodes(ByVal FaceID As Integer) As Integer
        Select Case Me.FaceShape(FaceID)
            Case FaceShapeType.Point : Return 1
            Case FaceShapeType.Line2 : Return 2
            Case FaceShapeType.Line3 : Return 2
            Case FaceShapeType.Tri3 : Return 3
            Case FaceShapeType.Tri6 : Return 3
            Case FaceShapeType.Quad4 : Return 4
            Case FaceShapeType.Quad8 : Return 4
            Case FaceShapeType.Quad9 : Return 4
        End Select
    End Function

    ''' <summary>
    ''' Midside count, the number of positions FaceMidsideNode accepts for the face; Quad9 counts
    ''' its centre node as the fifth.
    ''' </summary>
    Function NumFaceMidNodes(ByVal FaceID As Integer) As Integer
        Select Case Me.FaceShape(FaceID)
            Case FaceShapeType.Point : Return 0
            Case FaceShapeType.Line2 : Return 0
            Case FaceShapeType.Line3 : Return 1
            Case FaceShapeType.Tri3 : Return 0

            Case FaceShapeType.Tri6 : Return 3
            Case FaceShapeType.Quad4 : Return 0
            Case FaceShapeType.Quad8 : Return 4
            Case FaceShapeType.Quad9 : Return 5
        End Select
    End Function

    ''' <summary>
    ''' Total face nodes, corners plus midsides, matching the filled length of the face's FaceNodes
    ''' row; ElementFaceCenter and AreaOfFace loop over this many FaceAnyNode positions.
    ''' </summary>
    Function NumFaceNodes(ByVal FaceID As Integer) As Integer
        Select Case Me.FaceShape(FaceID)
            Case FaceShapeType.Point : Return 1
            Case FaceShapeType.Line2 : Return 2
            Case FaceShapeType.Line3 : Return 3
            Case FaceShapeType.Tri3 : Return 3
            Case FaceShapeType.Tri6 : Return 6
            Case FaceShapeType.Quad4 : Return 4
            Case FaceShapeType.Quad8 : Return 8
            Case FaceShapeType.Quad9 : Return 9
        End Select
    End Function

    ''' <summary>
    ''' Maps a parametric point to global coordinates as the shape-function-weighted sum of node
    ''' coordinates; a LINE2 from x = 2 to x = 6 at R = 0.25 has N = (0.75, 0.25), so X = 1.5 + 1.5
    ''' = 3. N has 21 slots, enough for HEX20's 20 nodes.
    ''' </summary>
    Sub TransformRSTtoXYZ(ByVal R As Double, ByVal S As Double, ByVal T As Double, ByRef X As Double, ByRef Y As Double, ByRef Z As Double)
        Dim N(20) As Double
        ShapeFunctions(R, S, T, N)
        X = 0
        Y = 0
        Z = 0
        For Node = 1 To Me.EType
            X = X + N(Node) * GetX(Node)
            Y = Y + N(Node) * GetY(Node)
            Z = Z + N(Node) * GetZ(Node)
        Next
    End Sub

    ''' <summary>
    ''' Length along X only, |x2 - x1| of the two LINE2 nodes; other shapes throw.
    ''' </summary>
    Function Length1D() As Double
        Select Case Shape
            Case ShapeType.LINE2
                Return Math.Abs(GetX(2) - GetX(1))
            Case Else : Throw New Exception("E572254")
        End Select
    End Function

    ''' <summary>
    ''' Straight distance in the X-Y plane, for LINE2 only.
    ''' </summary>
    Function Length2D() As Double
        Select Case Shape
            Case ShapeType.LINE2
                Return Math.Sqrt((GetX(2) - GetX(1)) ^ 2 + (GetY(2) - GetY(1)) ^ 2)
            Case Else : Throw New Exception("E572253")
        End Select
    End Function

    ''' <summary>
    ''' Straight 3D distance between the two nodes for LINE2; shapes other than LINE2 and LINE3
    ''' throw.
    ''' </summary>
    Function Length3D() As Double
        Select Case Shape
            Case ShapeType.LINE2
                Return Math.Sqrt((GetX(2) - GetX(1)) ^ 2 + (GetY(2) - GetY(1)) ^ 2 + (GetZ(2) - GetZ(1)) ^ 2)

            ' Sum of the two chords through midside node 2: nodes (0,0,0), (3,4,0), (6,8,0) give 5
            ' + 5 = 10.
            Case ShapeType.LINE3
                Return Math.Sqrt((GetX(2) - GetX(1)) ^ 2 + (GetY(2) - GetY(1)) ^ 2 + (GetZ(2) - GetZ(1)) ^ 2) + _
                       Math.Sqrt((GetX(3) - GetX(2)) ^ 2 + (GetY(3) - GetY(2)) ^ 2 + (GetZ(3) - GetZ(2)) ^ 2)

            Case Else : Throw New Exception("E572252")
        End Select
    End Function

    ''' <summary>
    ''' Planar area from corner coordinates as half the absolute 2D cross product of two edge
    ''' vectors; quadrilaterals are split along the diagonal from node 1 to the opposite corner.
    ''' Midside nodes are not used, so curved edges count as straight. TRI3 (0,0), (1,0), (0,1)
    ''' gives (-1)(-1) - (1)(0) = 1, area 0.5.
    ''' </summary>
    Function Area2D() As Double
        Dim Area1, Area2, FirstTerm1, FirstTerm2, SecondTerm1, SecondTerm2 As Double
        Select Case Shape
            Case ShapeType.TRI3
                FirstTerm1 = GetX(1) - GetX(2)
                FirstTerm2 = GetY(1) - GetY(2)
                SecondTerm1 = GetX(2) - GetX(3)
                SecondTerm2 = GetY(2) - GetY(3)
                Return 0.5 * Math.Abs(FirstTerm1 * SecondTerm2 - SecondTerm1 * FirstTerm2)
            ' TRI6 uses corners 1, 3 and 5 only, giving the TRI3 area of those corners.
            Case ShapeType.TRI6
                FirstTerm1 = GetX(1) - GetX(3)
                FirstTerm2 = GetY(1) - GetY(3)
                SecondTerm1 = GetX(3) - GetX(5)
                SecondTerm2 = GetY(3) - GetY(5)
                Return 0.5 * Math.Abs(FirstTerm1 * SecondTerm2 - SecondTerm1 * FirstTerm2)
            Case ShapeType.QUAD4
                FirstTerm1 = GetX(1) - GetX(2)
                FirstTerm2 = GetY(1) - GetY(2)
                SecondTerm1 = GetX(2) - GetX(3)
                SecondTerm2 = GetY(2) - GetY(3)
                Area1 = 0.5 * Math.Abs(FirstTerm1 * SecondTerm2 - SecondTerm1 * FirstTerm2)
                FirstTerm1 = GetX(3) - GetX(4)
                FirstTerm2 = GetY(3) - GetY(4)
                SecondTerm1 = GetX(4) - GetX(1)
                SecondTerm2 = GetY(4) - GetY(1)
                Area2 = 0.5 * Math.Abs(FirstTerm1 * SecondTerm2 - SecondTerm1 * FirstTerm2)
                Return Area1 + Area2
            ' QUAD8 and QUAD9 use corners 1, 3, 5 and 7, split along diagonal 1-5.
            Case ShapeType.QUAD8, ShapeType.QUAD9
                FirstTerm1 = GetX(1) - GetX(3)
                FirstTerm2 = GetY(1) - GetY(3)
                SecondTerm1 = GetX(3) - GetX(5)
                SecondTerm2 = GetY(3) - GetY(5)
                Area1 = 0.5 * Math.Abs(FirstTerm1 * SecondTerm2 - SecondTerm1 * FirstTerm2)
                FirstTerm1 = GetX(5) - GetX(7)
                FirstTerm2 = GetY(5) - GetY(7)
                SecondTerm1 = GetX(7) - GetX(1)
                SecondTerm2 = GetY(7) - GetY(1)
                Area2 = 0.5 * Math.Abs(FirstTerm1 * SecondTerm2 - SecondTerm1 * FirstTerm2)
                Return Area1 + Area2
            Case Else : Throw New Exception("E697123")
        End Select
    End Function

    ''' <summary>
    ''' Area in 3D. Triangles take their projected double areas on the X-Y, Y-Z and Z-X planes as
    ''' the components of a normal, whose length halved is the area; quadrilaterals first pass their
    ''' coordinates through ElementMatrices.SH_TRANSFM with the matrix from
    ''' OrientationTransformMatrixShell and then apply the two-triangle planar rule to the
    ''' transformed X and Y only.
    ''' </summary>
    Function Area3D() As Double
        Dim Area1, Area2, FirstTermX, FirstTermY, FirstTermZ, SecondTermX, SecondTermY, SecondTermZ As Double
        Select Case Shape
            Case ShapeType.TRI3
                ' For (0,0,0), (1,0,0), (0,1,0) the X-Y term is 1 and the other two are 0, so the
                ' area is 0.5.
                FirstTermX = GetX(1) * (GetY(2) - GetY(3)) - GetX(2) * (GetY(1) - GetY(3)) + GetX(3) * (GetY(1) - GetY(2))
                FirstTermY = GetY(1) * (GetZ(2) - GetZ(3)) - GetY(2) * (GetZ(1) - GetZ(3)) + GetY(3) * (GetZ(1) - GetZ(2))
                FirstTermZ = GetZ(1) * (GetX(2) - GetX(3)) - GetZ(2) * (GetX(1) - GetX(3)) + GetZ(3) * (GetX(1) - GetX(2))
                Return 0.5 * Math.Sqrt(FirstTermX ^ 2 + FirstTermY ^ 2 + FirstTermZ ^ 2)
            Case ShapeType.QUAD4
                Dim TfromXYZpr(3, 3) As Double
                Dim Xpr(20), Ypr(20), Zpr(20) As Double
                ElementMatrices.OrientationTransformMatrixShell(Me, TfromXYZpr)
                For Node = 1 To Me.EType
                    Xpr(Node) = GetX(Node)
                    Ypr(Node) = GetY(Node)
                    Zpr(Node) = GetZ(Node)
                Next
                ElementMatrices.SH_TRANSFM(Me, Xpr, Ypr, Zpr, TfromXYZpr)
                ' The variable names are shuffled, but the product is (x1 - x2)(y2 - y3) - (x2 -
                ' x3)(y1 - y2), the same cross product as in Area2D.
                FirstTermX = Xpr(1) - Xpr(2)
                SecondTermY = Ypr(1) - Ypr(2)
                SecondTermX = Xpr(2) - Xpr(3)
                FirstTermY = Ypr(2) - Ypr(3)
                Area1 = 0.5 * Math.Abs(FirstTermX * FirstTermY - SecondTermX * SecondTermY)
                FirstTermX = Xpr(3) - Xpr(4)
                SecondTermY = Ypr(3) - Ypr(4)
                SecondTermX = Xpr(4) - Xpr(1)
                FirstTermY = Ypr(4) - Ypr(1)
                Area2 = 0.5 * Math.Abs(FirstTermX * FirstTermY - SecondTermX * SecondTermY)
                Return Area1 + Area2
            ' TRI6 uses corners 1, 3 and 5 only.
            Case ShapeType.TRI6
                FirstTermX = GetX(1) * (GetY(3) - GetY(5)) - GetX(3) * (GetY(1) - GetY(5)) + GetX(5) * (GetY(1) - GetY(3))
                FirstTermY = GetY(1) * (GetZ(3) - GetZ(5)) - GetY(3) * (GetZ(1) - GetZ(5)) + GetY(5) * (GetZ(1) - GetZ(3))
                FirstTermZ = GetZ(1) * (GetX(3) - GetX(5)) - GetZ(3) * (GetX(1) - GetX(5)) + GetZ(5) * (GetX(1) - GetX(3))
                Return 0.5 * Math.Sqrt(FirstTermX ^ 2 + FirstTermY ^ 2 + FirstTermZ ^ 2)
            Case ShapeType.QUAD8, ShapeType.QUAD9
                Dim TfromXYZpr(3, 3) As Double
                Dim Xpr(20), Ypr(20), Zpr(20) As Double
                ElementMatrices.OrientationTransformMatrixShell(Me, TfromXYZpr)
                For Node = 1 To Me.EType
                    Xpr(Node) = GetX(Node)
                    Ypr(Node) = GetY(Node)
                    Zpr(Node) = GetZ(Node)
                Next
                ElementMatrices.SH_TRANSFM(Me, Xpr, Ypr, Zpr, TfromXYZpr)
                FirstTermX = Xpr(1) - Xpr(3)
                SecondTermY = Ypr(1) - Ypr(3)
                SecondTermX = Xpr(3) - Xpr(5)
                FirstTermY = Ypr(3) - Ypr(5)
                Area1 = 0.5 * Math.Abs(FirstTermX * FirstTermY - SecondTermX * SecondTermY)
                FirstTermX = Xpr(5) - Xpr(7)
                SecondTermY = Ypr(5) - Ypr(7)
                SecondTermX = Xpr(7) - Xpr(1)
                FirstTermY = Ypr(7) - Ypr(1)
                Area2 = 0.5 * Math.Abs(FirstTermX * FirstTermY - SecondTermX * SecondTermY)

                Return Area1 + Area2
            Case Else : Throw New Exception("E697127")
        End Select
    End Function

    ''' <summary>
    ''' Volume from corner nodes by splitting the solid into tetrahedra, each measured as |det| / 6
    ''' of a 4×4 matrix whose rows are (1, x, y, z) of its corners; midside nodes are ignored, so
    ''' curved faces count as flat. A unit tetrahedron (0,0,0), (1,0,0), (0,1,0), (0,0,1) gives det
    ''' 1 and volume 1/6.
    ''' </summary>
    Function Volume3D() As Double
        Dim Temp(4, 4) As Double
        Dim Vol1, Vol2, Vol3 As Double
        Select Case Shape
            Case ShapeType.TET4, lisa8.ShapeType.TET10
                Temp(1, 1) = 1
                Temp(1, 2) = GetX(1)
                Temp(1, 3) = GetY(1)
                Temp(1, 4) = GetZ(1)
                Temp(2, 1) = 1
                Temp(2, 2) = GetX(2)
                Temp(2, 3) = GetY(2)
                Temp(2, 4) = GetZ(2)
                Temp(3, 1) = 1
                Temp(3, 2) = GetX(3)
                Temp(3, 3) = GetY(3)
                Temp(3, 4) = GetZ(3)
                Temp(4, 1) = 1
                Temp(4, 2) = GetX(4)
                Temp(4, 3) = GetY(4)
                Temp(4, 4) = GetZ(4)
                Return Math.Abs(CommonCode.Determinant4x4(Temp) / 6)

            ' Pyramid as two tetrahedra sharing base diagonal 2-4: (1, 2, 4, apex) and (2, 3, 4,
            ' apex).
            Case ShapeType.PYR5, lisa8.ShapeType.PYR13
                Temp(1, 1) = 1
                Temp(1, 2) = GetX(1)
                Temp(1, 3) = GetY(1)
                Temp(1, 4) = GetZ(1)
                Temp(2, 1) = 1
                Temp(2, 2) = GetX(2)
                Temp(2, 3) = GetY(2)
                Temp(2, 4) = GetZ(2)
                Temp(3, 1) = 1
                Temp(3, 2) = GetX(4)
                Temp(3, 3) = GetY(4)
                Temp(3, 4) = GetZ(4)
                Temp(4, 1) = 1
                Temp(4, 2) = GetX(5)
                Temp(4, 3) = GetY(5)
                Temp(4, 4) = GetZ(5)
                Vol1 = Math.Abs(CommonCode.Determinant4x4(Temp) / 6)

                Temp(1, 1) = 1
                Temp(1, 2) = GetX(2)
                Temp(1, 3) = GetY(2)
                Temp(1, 4) = GetZ(2)
                Temp(2, 1) = 1
                Temp(2, 2) = GetX(3)
                Temp(2, 3) = GetY(3)
                Temp(2, 4) = GetZ(3)
                Temp(3, 1) = 1
                Temp(3, 2) = GetX(4)
                Temp(3, 3) = GetY(4)
                Temp(3, 4) = GetZ(4)
                Temp(4, 1) = 1
                Temp(4, 2) = GetX(5)
                Temp(4, 3) = GetY(5)
                Temp(4, 4) = GetZ(5)
                Vol2 = Math.Abs(CommonCode.Determinant4x4(Temp) / 6)

                Return Vol1 + Vol2

            ' Wedge as three tetrahedra: 1-2-3-6, 4-6-5-2 and 1-4-2-6.
            Case ShapeType.WEDGE6, lisa8.ShapeType.WEDGE15
                Temp(1, 1) = 1
                Temp(1, 2) = GetX(1)
                Temp(1, 3) = GetY(1)
                Temp(1, 4) = GetZ(1)
                Temp(2, 1) = 1
                Temp(2, 2) = GetX(2)
                Temp(2, 3) = GetY(2)
                Temp(2, 4) = GetZ(2)
                Temp(3, 1) = 1
                Temp(3, 2) = GetX(3)
                Temp(3, 3) = GetY(3)
                Temp(3, 4) = GetZ(3)
                Temp(4, 1) = 1
                Temp(4, 2) = GetX(6)
                Temp(4, 3) = GetY(6)
                Temp(4, 4) = GetZ(6)
                Vol1 = Math.Abs(CommonCode.Determinant4x4(Temp) / 6)

                Temp(1, 1) = 1
                Temp(1, 2) = GetX(4)
                Temp(1, 3) = GetY(4)
                Temp(1, 4) = GetZ(4)
                Temp(2, 1) = 1
                Temp(2, 2) = GetX(6)
                Temp(2, 3) = GetY(6)
                Temp(2, 4) = GetZ(6)
                Temp(3, 1) = 1
                Temp(3, 2) = GetX(5)
                Temp(3, 3) = GetY(5)
                Temp(3, 4) = GetZ(5)
                Temp(4, 1) = 1
                Temp(4, 2) = GetX(2)
                Temp(4, 3) = GetY(2)
                Temp(4, 4) = GetZ(2)
                Vol2 = Math.Abs(CommonCode.Determinant4x4(Temp) / 6)

                Temp(1, 1) = 1
                Temp(1, 2) = GetX(1)
                Temp(1, 3) = GetY(1)
                Temp(1, 4) = GetZ(1)
                Temp(2, 1) = 1
                Temp(2, 2) = GetX(4)
                Temp(2, 3) = GetY(4)
                Temp(2, 4) = GetZ(4)
                Temp(3, 1) = 1
                Temp(3, 2) = GetX(2)
                Temp(3, 3) = GetY(2)
                Temp(3, 4) = GetZ(2)
                Temp(4, 1) = 1
                Temp(4, 2) = GetX(6)
                Temp(4, 3) = GetY(6)
                Temp(4, 4) = GetZ(6)
                Vol3 = Math.Abs(CommonCode.Determinant4x4(Temp) / 6)

                Return Vol1 + Vol2 + Vol3

            ' Hexahedron as five tetrahedra: four corner ones at node 5 (1-6-8-5), node 4
            ' (1-3-4-8), node 7 (6-3-7-8) and node 2 (1-2-3-6), plus the central 1-6-3-8. For a
            ' unit cube the corner ones give 1/6 each and the central one 1/3, total 1.
            Case ShapeType.HEX8, lisa8.ShapeType.HEX20
                Temp(1, 1) = 1
                Temp(1, 2) = GetX(1)
                Temp(1, 3) = GetY(1)
                Temp(1, 4) = GetZ(1)
                Temp(2, 1) = 1
                Temp(2, 2) = GetX(6)
                Temp(2, 3) = GetY(6)
                Temp(2, 4) = GetZ(6)
                Temp(3, 1) = 1
                Temp(3, 2) = GetX(8)
                Temp(3, 3) = GetY(8)
                Temp(3, 4) = GetZ(8)
                Temp(4, 1) = 1
                Temp(4, 2) = GetX(5)
                Temp(4, 3) = GetY(5)
                Temp(4, 4) = GetZ(5)
                Vol1 = Math.Abs(CommonCode.Determinant4x4(Temp) / 6)

                Temp(1, 1) = 1
                Temp(1, 2) = GetX(1)
                Temp(1, 3) = GetY(1)
                Temp(1, 4) = GetZ(1)
                Temp(2, 1) = 1
                Temp(2, 2) = GetX(3)
                Temp(2, 3) = GetY(3)
                Temp(2, 4) = GetZ(3)
                Temp(3, 1) = 1
                Temp(3, 2) = GetX(4)
                Temp(3, 3) = GetY(4)
                Temp(3, 4) = GetZ(4)
                Temp(4, 1) = 1
                Temp(4, 2) = GetX(8)
                Temp(4, 3) = GetY(8)
                Temp(4, 4) = GetZ(8)
                Vol2 = Math.Abs(CommonCode.Determinant4x4(Temp) / 6)

                Temp(1, 1) = 1
                Temp(1, 2) = GetX(6)
                Temp(1, 3) = GetY(6)
                Temp(1, 4) = GetZ(6)
                Temp(2, 1) = 1
                Temp(2, 2) = GetX(3)
                Temp(2, 3) = GetY(3)
                Temp(2, 4) = GetZ(3)
                Temp(3, 1) = 1
                Temp(3, 2) = GetX(7)
                Temp(3, 3) = GetY(7)
                Temp(3, 4) = GetZ(7)
                Temp(4, 1) = 1
                Temp(4, 2) = GetX(8)
                Temp(4, 3) = GetY(8)
                Temp(4, 4) = GetZ(8)
                Vol3 = Math.Abs(CommonCode.Determinant4x4(Temp) / 6)
                Dim Vol4 As Double
                Dim Vol5 As Double

                Temp(1, 1) = 1
                Temp(1, 2) = GetX(1)
                Temp(1, 3) = GetY(1)
                Temp(1, 4) = GetZ(1)
                Temp(2, 1) = 1
                Temp(2, 2) = GetX(6)
                Temp(2, 3) = GetY(6)
                Temp(2, 4) = GetZ(6)
                Temp(3, 1) = 1
                Temp(3, 2) = GetX(3)
                Temp(3, 3) = GetY(3)
                Temp(3, 4) = GetZ(3)
                Temp(4, 1) = 1
                Temp(4, 2) = GetX(8)
                Temp(4, 3) = GetY(8)
                Temp(4, 4) = GetZ(8)
                Vol4 = Math.Abs(CommonCode.Determinant4x4(Temp) / 6)

                ' Column 1 still holds the 1s written above, so only the coordinate columns are
                ' refilled for the last tetrahedron.
                Temp(1, 2) = GetX(1)
                Temp(1, 3) = GetY(1)
                Temp(1, 4) = GetZ(1)
                Temp(2, 2) = GetX(2)
                Temp(2, 3) = GetY(2)
                Temp(2, 4) = GetZ(2)
                Temp(3, 2) = GetX(3)
                Temp(3, 3) = GetY(3)
                Temp(3, 4) = GetZ(3)
                Temp(4, 2) = GetX(6)
                Temp(4, 3) = GetY(6)
                Temp(4, 4) = GetZ(6)
                Vol5 = Math.Abs(CommonCode.Determinant4x4(Temp) / 6)

                Return Vol1 + Vol2 + Vol3 + Vol4 + Vol5
            Case Else : Throw New Exception("E611034")
        End Select
    End Function

    ''' <summary>
    ''' Area of one face, got by calling ElementMatrices.RobinBoundaryGeneral with an all-zero nodal
    ''' array c and returning whatever that call leaves in area. Line elements pass their material's
    ''' CalcArea1, CalcArea2, CalcPerimeter1 and CalcPerimeter2; edge faces of planar elements pass
    ''' either 2π times the mean face-node X (axisymmetric) or the material's FirstGeometric
    ''' property; all other faces pass zeros.
    ''' </summary>
    Function AreaOfFace(faceId As Integer, isAxi As Boolean) As Double
        Dim c(EType) As Double
        Dim area As Double
        If Shape = ShapeType.LINE2 Or Shape = ShapeType.LINE3 Then
            ElementMatrices.RobinBoundaryGeneral(Me, faceId, c, 0, Material.CalcArea1, Material.CalcArea2, Material.CalcPerimeter1, Material.CalcPerimeter2, 0, 0, model.Is2D, area)
        ElseIf FaceShape(faceId) = FaceShapeType.Line2 Or FaceShape(faceId) = FaceShapeType.Line3 Then
            ' For these analysis types an edge face reports zero area without calling
            ' RobinBoundaryGeneral.
            Select Case model.AnalysisType
                Case ModelDataBase.AnalysisTypeType.NavierStokes2D, ModelDataBase.AnalysisTypeType.MagnetoStatic2D, ModelDataBase.AnalysisTypeType.NonNewtonianPressure, ModelDataBase.AnalysisTypeType.HelmholtzAcoustic2D
                    Return 0
            End Select
            If isAxi Then
                ' Mean X over all face nodes, midsides included: a Line3 face at x = 1, 2, 3 gives
                ' xAve = 2 and a factor 2π · 2 ≈ 12.57; the axisymmetric call also passes True for
                ' the 2D flag.
                Dim xAve As Double = 0
                For FaceNodeNo = 1 To NumFaceNodes(faceId)
                    xAve += GetX(FaceAnyNode(FaceNodeNo, faceId)) / NumFaceNodes(faceId)
                Next
                ElementMatrices.RobinBoundaryGeneral(Me, faceId, c, xAve * 2 * Math.PI, 0, 0, 0, 0, 0, 0, True, area)
            Else
                ElementMatrices.RobinBoundaryGeneral(Me, faceId, c, Material.Prop(MaterialProp.FirstGeometric), 0, 0, 0, 0, 0, 0, model.Is2D, area)
            End If
        Else
            ' Surfaces of solids and faces 5 and 6 of planar elements land here.
            ElementMatrices.RobinBoundaryGeneral(Me, faceId, c, 0, 0, 0, 0, 0, 0, 0, model.Is2D, area)
        End If
        Return area
    End Function

#End Region

#Region "Ghost Image in HiddenLine Views"

    ''' <summary>
    ''' Nonzero only when the display shows thick shells in hidden-line mode, where it is the
    ''' material's FirstGeometric property; otherwise the function falls off its end and returns 0.
    ''' </summary>
    Function RenderedThickness() As Double
        If model.DisplayInfo.ThickShells And model.DisplayInfo.HiddenLine Then Return Material.Prop(MaterialProp.FirstGeometric)
    End Function

#End Region

#Region "Element Face Center Location"

    ''' <summary>
    ''' Centroid estimate as the plain average of all EType node positions, midsides included,
    ''' returned as a single-precision Vector3 from Microsoft.Xna.Framework; a LINE2 from (0,0,0) to
    ''' (4,2,0) gives (2,1,0).
    ''' </summary>
    Function Midpoint() As Vector3
        Dim z As New Vector3
        For Node = 1 To EType
            z.X += CSng(GetX(Node))
            z.Y += CSng(GetY(Node))
            z.Z += CSng(GetZ(Node))
        Next
        z.X /= EType
        z.Y /= EType
        z.Z /= EType
        Return z
    End Function

    ''' <summary>
    ''' Average of the face's node positions, corners and midsides alike, written into Cx, Cy and Cz
    ''' as Single; for a QUAD4 it is the mean of all four corners on face 5, and for a line's end
    ''' face 2 it is node 1 itself.
    ''' </summary>
    Sub ElementFaceCenter(FaceID As Integer, ByRef Cx As Single, ByRef Cy As Single, ByRef Cz As Single)
        Cx = 0
        Cy = 0
        Cz = 0
        For Node = 1 To NumFaceNodes(FaceID)
            Cx = Cx + CSng(Me.GetX(Me.FaceAnyNode(Node, FaceID)))
            Cy = Cy + CSng(Me.GetY(Me.FaceAnyNode(Node, FaceID)))
            Cz = Cz + CSng(Me.GetZ(Me.FaceAnyNode(Node, FaceID)))
        Next
        Cx /= NumFaceNodes(FaceID)
        Cy /= NumFaceNodes(FaceID)
        Cz /= NumFaceNodes(FaceID)
    End Sub

#End Region

End Class
