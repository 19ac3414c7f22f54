' Holds the mesh, materials, loads, constraints and result collections of a finite-element model,
' and keeps them consistent as the mesh is edited. Nodes and elements live in 1-based arrays with
' spare capacity. Each node keeps a list of the elements that link to it, and ElementNode,
' OverwriteElement and the delete methods update these back-references together with the element
' links. Deleting a node or element moves the last one into the freed slot and renumbers it in
' every dependent collection, so IDs change across deletes. Most setters raise flags on
' ViewChanges so the views know what to redraw, and coordinate getters can return positions
' shifted by the active result group when deformation display is on.
Option Explicit On

Friend MustInherit Class ModelDataBase
    ''' <summary>
    ''' Per-node record of coordinates, display flags and the IDs of elements that link to this
    ''' node; ElementNode adds the element ID once per link, so an element linking the node twice
    ''' appears twice.
    ''' </summary>
    Protected Class NodeRecord
        Public Clipped As Boolean
        Public OnAxis As Boolean
        Public X, Y, Z As Double
        Public Elements As New List(Of Integer)


        ''' <summary>
        ''' Copies each element ID into a new list, so the copy's back-references can change without
        ''' touching this record.
        ''' </summary>
        Public Function DeepCopy() As NodeRecord
            Dim Result As New NodeRecord()
            Result.Clipped = Clipped
            Result.OnAxis = OnAxis
            Result.X = X
            Result.Y = Y
            Result.Z = Z
            For Each e As Integer In Elements
                Result.Elements.Add(e)
            Next
            Return Result
        End Function
    End Class

    Public ViewChanges As ViewInvalidation                           ' To control which view components redraw themselves
    Public SolveStats As SolveStatsClass                             ' Stores statistics for solve in UI

    Public Enum AnalysisTypeType                               ' Type of analysis to be done
        ' MaxCode needs to be set to the maximum value in the enumeration
        MaxCode = 62
        ''' <summary>
        ''' Codes are explicit, non-contiguous and listed out of numeric order; since MaxCode equals
        ''' Buckling3D3 (62), a value of 62 matches both names in comparisons and Select Case.
        ''' </summary>
        ANALYSIS_UNKNOWN = 0
        Static2D = 1
        StaticAxi = 3
        Static3D = 4
        EigenBeam2D = 7
        Eigen2D = 8
        HelmholtzMembrane = 9
        Eigen3D3 = 11
        Eigen3D6 = 12
        ModalBeam2D = 15
        Modal2D = 16
        Modal3D3 = 17
        Modal3D6 = 18
        DynResp2D = 20
        DynRespAxi = 21
        DynResp3D = 22
        ThermalSteady3D = 27
        ThermalTransient3D = 28
        PotentialFlow2D = 30
        NonNewtonianVelocity = 32
        NavierStokes2D = 36
        NavierStokesAxi = 38
        PotentialFlow3D = 44
        DCCurrent3D = 52
        ElectroStatic2D = 53
        ElectroStatic3D = 54
        MagnetoStatic2D = 56
        HelmholtzAcoustic2D = 58
        HelmholtzAcoustic3D = 60
        BucklingBeam2D = 61
        Buckling3D3 = 62

        Lubrication = 29
        HelmholtzSlosh = 40
        DCCurrent2D = 50
        ThermalSteady2D = 23
        ThermalTransient2D = 24
        ThermalSteadyAxi = 25
        ThermalTransientAxi = 26

        MagnetoStaticAxi = 57
        DCCurrentAxi = 51
        ElectroStaticAxi = 55
        PotentialFlowAxi = 42
        StreamFunction2D = 31
        PipeNetwork = 45

        EigenBar = 5
        EigenBeam = 6
        ModalBar = 13
        ModalBeam = 14
        DynResp1D = 19
        StaticPlate2D = 2
        HelmholtzMembraneGrad = 10
        NonNewtonianPressure = 33
        NavierStokesStreamFunctionVorticity = 35
        NavierStokes8Node2D = 37
        NavierStokes8NodeAxi = 39
        HelmholtzSloshGrad = 41
        Porous2D = 34
        PorousAxi = 43
        Porous3D = 46
        HelmholtzEM2D = 47
        HelmholtzEM2DGrad = 48
        HelmholtzEM3D = 49
        HelmholtzAcoustic2DGrad = 59
    End Enum

    Public NumberOfModes As Integer
    Public Out_NumberOfTimeSteps As Integer
    Public PermittivityOfFreeSpace As Double                        ' Only used for 53-54 (Electrostatics)
    Public PermeabilityOfFreeSpace As Double                        ' Only used for 56 (Magnetostatics)
    Public StefanBoltzmann As Double                                ' Only used for thermal analysis cases
    Public GPF_RELAX As Double
    Public GPF_TOL As Double
    Public CentralDifference As Boolean
    Public EigenMatrixSolver As EigenMatrixSolverType
    Public EigenShiftPoint As Double
    Public Out_gp As Boolean
    Public Out_reaction As Boolean
    Public Out_solutionfile As String
    Public Out_stiffnessfile As String
    Public Out_massfile As String
    Public Out_loadvectorfile As String
    Public Out_DOFreorderfile As String
    Public Out_SquareMatrixStiffness As Boolean
    Public Out_SquareMatrixMass As Boolean

    ''' <summary>
    ''' Gravity components read as zero while no gravity load exists, so callers need no null check;
    ''' GPS_gravY and GPS_gravZ follow the same rule.
    ''' </summary>
    Public ReadOnly Property GPS_gravX() As Double
        Get
            If Gravity IsNot Nothing Then
                Return Gravity.ForcePerMassX
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property GPS_gravY() As Double
        Get
            If Gravity IsNot Nothing Then
                Return Gravity.ForcePerMassY
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property GPS_gravZ() As Double
        Get
            If Gravity IsNot Nothing Then
                Return Gravity.ForcePerMassZ
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Creates the gravity load only when none exists and returns True in that case; an existing
    ''' load is left in place and False is returned.
    ''' </summary>
    Public Function NewGravity() As Boolean
        If Gravity Is Nothing Then
            Gravity = New GravityLoad()
            ViewChanges.Manager = True
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' True whenever the selection properties hold at least one spStressStiffening entry; there is
    ''' no separate stored flag.
    ''' </summary>
    Public ReadOnly Property StressStiffening() As Boolean
        Get
            Return SelectionProperties.FindByType(GetType(spStressStiffening)) IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Reads as zero with no centrifugal load; CentrifugalAxis likewise gives 0 in that case.
    ''' </summary>
    Public ReadOnly Property AngularVelocity() As Double
        Get
            If CentrifugalForce IsNot Nothing Then
                Return CentrifugalForce.AngularVelocity
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property CentrifugalAxis() As Integer
        Get
            If CentrifugalForce IsNot Nothing Then
                Return CentrifugalForce.Axis
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Mirrors NewGravity: creates a centrifugal load only when none exists and reports whether it
    ''' did.
    ''' </summary>
    Public Function NewCentrifugalForce() As Boolean
        If CentrifugalForce Is Nothing Then
            CentrifugalForce = New CentrifugalLoad()
            ViewChanges.Manager = True
            Return True
        End If
        Return False
    End Function

    Private Node() As NodeRecord     ' Node coordinates and clipped state for all mesh nodes.  (General mesh nodes, not element level nodes)
    Private _NNGESGlobal As Integer           ' Number of nodes in all elements.  We typically keep around a few extra nodes after deleting one so to avoid a huge array of nodes that all start as null beyond NNGESGlobal and to gracefully handle cases where NNGESGlobal is 0 (meaning not yet meshed), Node(0) is allocated as a null node
    ''' <summary>
    ''' Element storage, 1-based with index 0 unused; the array is usually larger than NEGESGlobal
    ''' and grows by doubling in AddElement, so only indices 1 to NEGESGlobal hold live elements.
    ''' </summary>
    Private _element() As ElementImplementation
    Private _NEGESGlobal As Integer           ' Number of actual elements in mesh
    Public Materials As MaterialCollection    ' All defined materials
    Public Components As ComponentCollection  ' The materials used in the mesh.  There can only be one mesh element per component
    Public NamedSelections As NamedSelectionCollection
    Public SelectionProperties As SelectionPropertyCollection ' Loads, constraints, initial conditions that apply to named selections, elements, or geometry
    Protected NodeProperties As NodePropertyCollection        ' Loads, constraints, initial conditions that apply to nodes (must be derived from NamedSelectionBase)

    Public Gravity As GravityLoad                             ' Classes for main acceleration forces
    Public CentrifugalForce As CentrifugalLoad

    Public InitialConditions As InitialConditionsCollection    ' A collection of initial conditions at named selections
    Public LoadCases As LoadCaseCollection
    Public Modes As ModeCollection
    Public FieldValues As FieldValueCollection
    Public ReactionForces As ReactionForcesClass

    Public CoupledDOFs As CoupledDofCollection               ' Coupled degrees of freedom defined in the solution
    ''' <summary>
    ''' Keyed by mode number; the entry under key 0 is the fallback for modes without their own
    ''' entry, as read by ModalDampingRatio.
    ''' </summary>
    Protected DampingRatios As SortedList                    ' Damping ratio used for any/all time variant mode
    Public TimeSteps As TimeStepCollection
    ''' <summary>
    ''' Field value types that displace X, Y and Z when deformation is shown; a value of 0 or less
    ''' leaves that axis undisplaced in SuperDeform.
    ''' </summary>
    Private _DeformXFieldVal As FieldValueType
    Private _DeformYFieldVal As FieldValueType
    Private _DeformZFieldVal As FieldValueType
    Private _DeformFactor As Double
    Private _DeformEnabled As Boolean
    Protected Tables As TableCollection                 ' Collection of XY curves for UI display
    Protected _ActiveFieldValueGroup As IFieldValueGroup   ' This reference points to TimeSteps, Modes, LoadCases, or FieldValues depending on which collection should be queried for the desired ActiveFieldValue
    Private _IsSolution As Boolean         ' This model has completed a solution

    ''' <summary>
    ''' Sets nothing; fields stay Nothing or zero until ResetBase or DeepCopyBase fills them.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns the model to an empty state: raises every redraw flag, replaces all collections with
    ''' new empty ones and clears solver and output settings. forPostPro marks the model as a
    ''' solution and adds one table.
    ''' </summary>
    Protected Sub ResetBase(ByVal forPostPro As Boolean)
        _IsSolution = forPostPro
        ViewChanges.HeavyGraphics = True
        ViewChanges.MeshInterior = True
        ViewChanges.LightGraphics = True
        ViewChanges.Manager = True
        ' Only slot 0 exists, so AddNode grows the array on the first node; the element array gets
        ' indices 0 to 10000, matching the 1-based scheme.
        ReDim Node(0)
        ReDim _element(10000)

        DeformFactor = 0
        DeformXFieldVal = 0
        DeformYFieldVal = 0
        DeformZFieldVal = 0
        DeformEnabled = False

        Materials = New MaterialCollection
        Components = New ComponentCollection(True)
        LoadCases = New LoadCaseCollection
        Modes = New ModeCollection
        FieldValues = New FieldValueCollection
        ReactionForces = New ReactionForcesClass
        TimeSteps = New TimeStepCollection
        SolveStats = Nothing
        Tables = New TableCollection
        NamedSelections = New NamedSelectionCollection

        Out_gp = False
        Out_reaction = True
        Out_solutionfile = ""
        Out_stiffnessfile = ""
        Out_massfile = ""
        Out_loadvectorfile = ""
        Out_DOFreorderfile = ""
        Out_SquareMatrixStiffness = False
        Out_SquareMatrixMass = False
        Out_NumberOfTimeSteps = 0


        NodeProperties = New NodePropertyCollection()
        SelectionProperties = New SelectionPropertyCollection()
        InitialConditions = New InitialConditionsCollection
        NumberOfModes = 0
        _NNGESGlobal = 0
        _NEGESGlobal = 0
        CoupledDOFs = New CoupledDofCollection
        DampingRatios = New SortedList
        PermeabilityOfFreeSpace = 0.0
        PermittivityOfFreeSpace = 0.0
        Gravity = Nothing
        CentrifugalForce = Nothing
        GPF_RELAX = 0.0
        GPF_TOL = 0.0
        CentralDifference = False
        EigenMatrixSolver = EigenMatrixSolverType.UNSPECIFIED
        EigenShiftPoint = 0.0
        ' Cleared so ActiveFieldValueGroup chooses its group again from the new, empty
        ' collections.
        _ActiveFieldValueGroup = Nothing
        If forPostPro Then
            Tables.Add()
        End If
    End Sub

    ' Makes a deep copy of the portion of the model defined by data stored in this base class
    Protected Sub DeepCopyBase(ByRef Result As ModelDataBase)
        ' Result is filled in place, and each collection is replaced by its own DeepCopy result.
        ' ViewChanges and the cached active field value group are not assigned, so Result keeps
        ' what it already had there.
        Result._IsSolution = _IsSolution
        Result.NumberOfModes = NumberOfModes
        Result.Out_gp = Out_gp
        Result.Out_reaction = Out_reaction
        Result.Out_solutionfile = Out_solutionfile
        Result.Out_stiffnessfile = Out_stiffnessfile
        Result.Out_massfile = Out_massfile
        Result.Out_loadvectorfile = Out_loadvectorfile
        Result.Out_DOFreorderfile = Out_DOFreorderfile
        Result.Out_SquareMatrixStiffness = Out_SquareMatrixStiffness
        Result.Out_SquareMatrixMass = Out_SquareMatrixMass
        Result.Out_NumberOfTimeSteps = Out_NumberOfTimeSteps
        Result._AnalysisType = _AnalysisType
        Result.NamedSelections = NamedSelections.DeepCopy
        Result.Materials = Materials.DeepCopy
        Result.Components = Components.DeepCopy()
        Result.NodeProperties = NodeProperties.DeepCopy()
        Result.SelectionProperties = SelectionProperties.DeepCopy()
        Result.InitialConditions = InitialConditions.DeepCopy()
        Result._NNGESGlobal = _NNGESGlobal
        Result._NEGESGlobal = _NEGESGlobal
        Result.LoadCases = LoadCases.DeepCopy
        Result.Modes = Modes.DeepCopy
        Result.FieldValues = FieldValues.DeepCopy
        Result.ReactionForces = ReactionForces.DeepCopy
        Result.TimeSteps = TimeSteps.DeepCopy
        Result.Tables = Tables.DeepCopy

        ' Gravity, centrifugal load and solve statistics are copied only when present; a Result
        ' that already held a gravity load keeps it when this model has none.
        If Gravity IsNot Nothing Then
            Result.Gravity = Gravity.DeepCopy()
        End If
        If CentrifugalForce IsNot Nothing Then
            Result.CentrifugalForce = CentrifugalForce.DeepCopy()
        End If
        If SolveStats IsNot Nothing Then
            Result.SolveStats = SolveStats.DeepCopy()
        End If
        ' The element copy is sized exactly to the element count with slot 0 empty; AddElement
        ' grows it by doubling later as usual.
        ReDim Result._element(NEGESGlobal)
        For e As Integer = 1 To NEGESGlobal
            Result._element(e) = _element(e).DeepCopy()
        Next
        Result.CoupledDOFs = CoupledDOFs.DeepCopy
        Result.DampingRatios = DirectCast(DampingRatios.Clone(), SortedList)
        Result.PermittivityOfFreeSpace = PermittivityOfFreeSpace
        Result.PermeabilityOfFreeSpace = PermeabilityOfFreeSpace
        Result.StefanBoltzmann = StefanBoltzmann
        ' Node is likewise sized to NNGESGlobal with Node(0) left as Nothing, and each NodeRecord
        ' brings its own copy of its element list.
        ReDim Result.Node(NNGESGlobal)
        For N As Integer = 1 To NNGESGlobal
            Result.Node(N) = Node(N).DeepCopy
        Next
        Result.DeformXFieldVal = DeformXFieldVal
        Result.DeformYFieldVal = DeformYFieldVal
        Result.DeformZFieldVal = DeformZFieldVal
        Result.DeformFactor = DeformFactor
        Result.DeformEnabled = DeformEnabled
        Result.GPF_RELAX = GPF_RELAX
        Result.GPF_TOL = GPF_TOL
        Result.CentralDifference = CentralDifference
        Result.EigenMatrixSolver = EigenMatrixSolver
        Result.EigenShiftPoint = EigenShiftPoint
    End Sub

    Private _AnalysisType As AnalysisTypeType
    ''' <summary>
    ''' The setter flags the manager view for redraw only when the value actually differs.
    ''' </summary>
    Public Property AnalysisType() As AnalysisTypeType
        Get
            Return _AnalysisType
        End Get
        Set(ByVal Value As AnalysisTypeType)
            If _AnalysisType <> Value Then ViewChanges.Manager = True
            _AnalysisType = Value
        End Set
    End Property

    Public ReadOnly Property NNGESGlobal() As Integer
        Get
            Return _NNGESGlobal
        End Get
    End Property

    ''' <summary>
    ''' Appends a node whose ID is NNGESGlobal after the call. When the array is full it grows to
    ''' twice the new count: with 2 nodes in an array of upper bound 2, adding a third resizes to
    ''' upper bound 6. The coordinates go through the XGlobal, YGlobal and ZGlobal setters, which
    ''' also raise the MeshInterior and Manager flags.
    ''' </summary>
    Public Sub AddNode(Optional ByVal X As Double = 0, Optional ByVal Y As Double = 0, Optional ByVal Z As Double = 0)
        ViewChanges.MeshInterior = True
        _NNGESGlobal = _NNGESGlobal + 1
        If UBound(Node) < _NNGESGlobal Then
            ReDim Preserve Node(_NNGESGlobal * 2)
        End If
        Node(_NNGESGlobal) = New NodeRecord()
        XGlobal(NNGESGlobal) = X
        YGlobal(NNGESGlobal) = Y
        ZGlobal(NNGESGlobal) = Z
    End Sub

    ''' <summary>
    ''' Removes a node by first deleting every element that links to it, then moving the last node
    ''' into its slot so IDs stay 1 to NNGESGlobal. IDs outside that range are ignored, and
    ''' afterwards the former last node is known everywhere as NodeNumber.
    ''' </summary>
    Public Sub DeleteNode(ByVal NodeNumber As Integer)
        If NodeNumber <= 0 Or NodeNumber > NNGESGlobal Then Return
        ViewChanges.MeshInterior = True
        ' Each DeleteElement call drops that element from this node's list, so the loop ends once
        ' no element references the node.
        While Node(NodeNumber).Elements.Count > 0
            DeleteElement(Node(NodeNumber).Elements(0))
        End While
        ' Moves the last node's record, element list included, into the freed slot, then points
        ' those elements' links at the new ID. Links are written straight to _element because the
        ' back-references already moved with the record, and going through ElementNode would alter
        ' them.
        Node(NodeNumber) = Node(_NNGESGlobal)
        For Each NE As Integer In Node(_NNGESGlobal).Elements
            For J As Integer = 1 To element(NE).EType
                If element(NE)(J) = _NNGESGlobal Then
                    _element(NE)(J) = NodeNumber
                End If
            Next
        Next
        Node(_NNGESGlobal) = Nothing
        ' Each dependent collection first forgets the deleted node and only then renames the last
        ' node to its ID; the opposite order would drop the moved node's data. When NodeNumber is
        ' the last node, the rename maps the ID to itself.
        CoupledDOFs.RemoveNode(NodeNumber)
        CoupledDOFs.ChangeNodeID(_NNGESGlobal, NodeNumber)
        NodeProperties.DeleteNode(NodeNumber)
        NodeProperties.ReNumber(_NNGESGlobal, NodeNumber)
        LoadCases.DeleteNode(NodeNumber)
        LoadCases.ReNumber(_NNGESGlobal, NodeNumber)
        InitialConditions.DeleteNode(NodeNumber)
        InitialConditions.ReNumber(_NNGESGlobal, NodeNumber)
        NamedSelections.RemoveNode(NodeNumber)
        NamedSelections.ChangeNodeID(_NNGESGlobal, NodeNumber)

        _NNGESGlobal = _NNGESGlobal - 1
    End Sub

    ''' <summary>
    ''' A node is in use when at least one element links to it; nodeID must be a live node because
    ''' Node(nodeID) is indexed without a range check.
    ''' </summary>
    Public Function NodeInUse(ByVal nodeID As Integer) As Boolean
        Return Node(nodeID).Elements.Count > 0
    End Function

    ''' <summary>
    ''' Returns a separate ArrayList of the node's element IDs, so later edits to the node's own
    ''' list do not change the returned one.
    ''' </summary>
    Public Function ElementsConnectedToNode(ByVal nodeID As Integer) As ArrayList
        Dim result As New ArrayList
        For Each elemID As Integer In Node(nodeID).Elements
            result.Add(elemID)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Default indexed property. With DeformEnabled set, or deformed passed as True, the getter
    ''' returns the displayed position from SuperDeform; otherwise it returns the stored coordinate.
    ''' The setter always writes the stored coordinate and flags mesh and manager redraws. YGlobal
    ''' and ZGlobal follow the same pattern for axes 2 and 3.
    ''' </summary>
    Default Public Property XGlobal(ByVal NodeID As Integer, Optional ByVal deformed As Boolean = False) As Double
        Get
            If DeformEnabled Or deformed Then
                Return SuperDeform(NodeID, 1)
            Else
                Return Node(NodeID).X
            End If
        End Get
        Set(ByVal value As Double)
            ViewChanges.MeshInterior = True
            ViewChanges.Manager = True
            Node(NodeID).X = value
        End Set
    End Property

    Public Property YGlobal(ByVal NodeID As Integer, Optional ByVal deformed As Boolean = False) As Double
        Get
            If DeformEnabled Or deformed Then
                Return SuperDeform(NodeID, 2)
            Else
                Return Node(NodeID).Y
            End If
        End Get
        Set(ByVal value As Double)
            ViewChanges.MeshInterior = True
            ViewChanges.Manager = True
            Node(NodeID).Y = value
        End Set
    End Property

    Public Property ZGlobal(ByVal NodeID As Integer, Optional ByVal deformed As Boolean = False) As Double
        Get
            If DeformEnabled Or deformed Then
                Return SuperDeform(NodeID, 3)
            Else
                Return Node(NodeID).Z
            End If
        End Get
        Set(ByVal value As Double)
            ViewChanges.MeshInterior = True
            ViewChanges.Manager = True
            Node(NodeID).Z = value
        End Set
    End Property

    ''' <summary>
    ''' Computes one node's displayed coordinate on one axis (1 = X, 2 = Y, 3 = Z). It starts from
    ''' the stored value, pulls the node toward its elements' centres when cracks are shown open,
    ''' then adds the scaled result displacement for that axis.
    ''' </summary>
    Private Function SuperDeform(ByVal nodeId As Integer, ByVal axis As Integer) As Double
        Dim result As Double
        Select Case axis
            Case 1
                result = Node(nodeId).X
            Case 2
                result = Node(nodeId).Y
            Case 3
                result = Node(nodeId).Z
        End Select

        ' Each connected element contributes half the gap between its nodes' mean coordinate and
        ' this node, and the contributions are averaged over elements. Example: a node at X = 0 in
        ' one 4-node element with X values 0, 2, 2, 0 has a mean of 1, so it moves by (1 - 0) / 2
        ' = 0.5. The means use undeformed coordinates.
        If CommonCode.UIState.OpenCracks Then
            ' This is a patch that will disappear with the superdeformations implementation
            Dim consideredElements As Integer = 0
            Dim totalDisp As Double = 0.0
            For Each elementIndex As Integer In Node(nodeId).Elements
                Dim nNodes As Integer = element(elementIndex).EType
                Dim elementAverage As Double = 0.0
                For nodeIndex As Integer = 1 To nNodes
                    Select Case axis
                        Case 1
                            elementAverage += Node(_element(elementIndex)(nodeIndex)).X / nNodes
                        Case 2
                            elementAverage += Node(_element(elementIndex)(nodeIndex)).Y / nNodes
                        Case 3
                            elementAverage += Node(_element(elementIndex)(nodeIndex)).Z / nNodes
                    End Select
                Next
                totalDisp += (elementAverage - result) / 2 'These crosshair nodes are included twice, so the average seems twice as far from Me as it actually is.
                consideredElements += 1
            Next
            ' A node with no elements keeps its coordinate instead of being divided by a zero
            ' count.
            If consideredElements > 0 Then
                result += totalDisp / consideredElements
            End If
        End If

        ' A deform field type of 0 or below leaves the axis undisplaced.
        Select Case axis
            Case 1
                If DeformXFieldVal > 0 Then
                    result = Deform(nodeId, _DeformXFieldVal, result, DeformFactor)
                End If
            Case 2
                If DeformYFieldVal > 0 Then
                    result = Deform(nodeId, _DeformYFieldVal, result, DeformFactor)
                End If
            Case 3
                If DeformZFieldVal > 0 Then
                    result = Deform(nodeId, _DeformZFieldVal, result, DeformFactor)
                End If
        End Select
        Return result
    End Function

    ''' <summary>
    ''' A node is visible when it is not clipped and either belongs to no element or belongs to at
    ''' least one element that is unclipped and whose component is visible. In every other case the
    ''' function falls through and returns the default False.
    ''' </summary>
    Public Function NodeVisible(ByVal NodeID As Integer) As Boolean
        Dim hasVisibleElements As Boolean
        If Not NodeClipped(NodeID) Then
            If Node(NodeID).Elements.Count = 0 Then
                hasVisibleElements = True
            Else
                For Each NE As Integer In Node(NodeID).Elements
                    If Not element(NE).Clipped And Components.Visible(element(NE).ComponentId) Then hasVisibleElements = True : Exit For
                Next
            End If
            If hasVisibleElements Then Return True
        End If
    End Function

    ''' <summary>
    ''' Only an actual change of the clipped state raises the MeshInterior flag.
    ''' </summary>
    Public Property NodeClipped(ByVal NodeID As Integer) As Boolean
        Get
            Return Node(NodeID).Clipped
        End Get
        Set(ByVal value As Boolean)
            If Node(NodeID).Clipped <> value Then ViewChanges.MeshInterior = True
            Node(NodeID).Clipped = value
        End Set
    End Property

    Public Property NodeOnAxis(ByVal NodeID As Integer) As Boolean
        Get
            Return Node(NodeID).OnAxis
        End Get
        Set(ByVal Value As Boolean)
            Node(NodeID).OnAxis = Value
        End Set
    End Property

    ''' <summary>
    ''' Selection state is stored in NamedSelections, indexed by node ID; the getter passes any ID
    ''' through, while the setter ignores IDs outside 1 to NNGESGlobal.
    ''' </summary>
    Public Property NodeSelected(ByVal NodeID As Integer) As Boolean
        Get
            Return NamedSelections(NodeID)
        End Get
        Set(ByVal value As Boolean)
            If ((NodeID <= NNGESGlobal) And (NodeID >= 1)) Then
                NamedSelections(NodeID) = value
            End If
        End Set
    End Property

    Public ReadOnly Property NEGESGlobal() As Integer
        Get
            Return _NEGESGlobal
        End Get
    End Property

    ''' <summary>
    ''' Each call builds a new ElementWrapper from the stored element, this model and the ID; the ID
    ''' is not range checked here.
    ''' </summary>
    Public ReadOnly Property element(ByVal ElemID As Integer) As ElementWrapper
        Get
            Return New ElementWrapper(Me, _element(ElemID), ElemID)
        End Get
    End Property

    ''' <summary>
    ''' Appends an empty element whose ID is NEGESGlobal after the call, doubling the array when it
    ''' is full; for example, a count of 10001 in upper bound 10000 grows the array to 20002.
    ''' </summary>
    Public Sub AddElement()
        ViewChanges.MeshInterior = True
        ViewChanges.Manager = True
        _NEGESGlobal = _NEGESGlobal + 1
        If UBound(_element) < NEGESGlobal Then
            ReDim Preserve _element(NEGESGlobal * 2)
        End If
        _element(NEGESGlobal) = New ElementImplementation
    End Sub

    ''' <summary>
    ''' Links is 0-based while local nodes are 1-based, so Links(0) becomes local node 1, and the
    ''' shape's EType sets how many links are read. Each link goes through ElementNode, so node
    ''' element lists are updated and out-of-range node IDs are skipped.
    ''' </summary>
    Public Sub AddElement(ByVal Shape As ShapeType, ByVal ParamArray Links() As Integer)
        AddElement()
        _element(NEGESGlobal).Shape = Shape
        If Links IsNot Nothing Then
            For N As Integer = 1 To element(NEGESGlobal).EType
                ElementNode(NEGESGlobal, N) = Links(N - 1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The new element takes its shape and links from ElementNumber and joins the same named
    ''' selections as the source.
    ''' </summary>
    Public Sub AddDuplicateElement(ByVal ElementNumber As Integer)
        AddElement()
        OverwriteElement(NEGESGlobal, element(ElementNumber))
        NamedSelections.IfHasElementThenAddElement(ElementNumber, NEGESGlobal)
        NamedSelections.IfHasElementThenAddElementCurrent(ElementNumber, NEGESGlobal)
    End Sub

    ''' <summary>
    ''' Replaces element ElemID with a copy of newElement. The old links are detached from their
    ''' nodes first, because the copy replaces them and their node IDs would be lost. Each new link
    ''' is then set through ElementNode, so the back-references point at ElemID; EType in the second
    ''' loop comes from the new shape.
    ''' </summary>
    Public Sub OverwriteElement(ByVal ElemID As Integer, ByVal newElement As ElementWrapper)
        ViewChanges.MeshInterior = True
        ViewChanges.Manager = True
        Dim Orig As ElementWrapper = element(ElemID)
        For i As Integer = 1 To Orig.EType
            If Orig(i) > 0 Then Node(Orig(i)).Elements.Remove(ElemID)
        Next
        _element(ElemID) = newElement.GetCopyWithoutLinks()
        For i As Integer = 1 To element(ElemID).EType
            ElementNode(ElemID, i) = newElement(i)
        Next
    End Sub

    ''' <summary>
    ''' Deletes a set of element IDs and, with deleteNodes, also every node whose elements are all
    ''' in that set; nodes with no elements at all are not collected. Flags are indexed by element
    ''' ID, so every ID must lie between 0 and NEGESGlobal, and a repeated ID just sets the same
    ''' flag.
    ''' </summary>
    Public Sub DeleteElements(ByVal elementsToDelete As IEnumerable(Of Integer), Optional ByVal deleteNodes As Boolean = False)
        Dim flags(NEGESGlobal) As Boolean
        For Each e As Integer In elementsToDelete
            flags(e) = True
        Next

        Dim nodesToDelete As List(Of Integer) = Nothing
        If deleteNodes Then
            nodesToDelete = New List(Of Integer)
            ' Orphan nodes are chosen before any deletion, while IDs still match the caller's
            ' numbering.
            For n As Integer = 1 To NNGESGlobal
                If Node(n).Elements.Count > 0 Then
                    Dim possibleNodeToDelete As Boolean = True
                    For Each elementNumber As Integer In Node(n).Elements
                        If Not flags(elementNumber) Then possibleNodeToDelete = False
                    Next
                    If possibleNodeToDelete Then nodesToDelete.Add(n)
                End If
            Next
        End If

        ' Goes from the highest ID down because DeleteElement moves the last element into the
        ' freed slot. Every flagged ID above e is already gone, so the element moved into e is
        ' either e itself or one that is kept, and the remaining flags stay valid.
        For e As Integer = NEGESGlobal To 1 Step -1
            If flags(e) Then DeleteElement(e)
        Next

        If deleteNodes Then
            ' Nodes are removed in descending order for the same reason. With 7 nodes and {3, 7}
            ' to delete, removing 7 first leaves node 6 to move into slot 3; ascending order would
            ' move node 7 into slot 3 and then reject 7 as out of range. These nodes have no
            ' elements left by now.
            nodesToDelete.Sort()
            nodesToDelete.Reverse()
            For Each n As Integer In nodesToDelete
                DeleteNode(n)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Removes one element by moving the last element into its slot. The last element's links are
    ''' detached first; if Elem is not last, OverwriteElement then detaches Elem's own links and
    ''' reattaches the moved links under the ID Elem. Named selections drop Elem and rename the last
    ''' ID to Elem before the count shrinks.
    ''' </summary>
    Public Sub DeleteElement(ByVal Elem As Integer)
        If Elem < 1 Then Exit Sub
        If Elem > NEGESGlobal Then Exit Sub
        ViewChanges.MeshInterior = True
        ViewChanges.Manager = True
        Dim E As ElementWrapper = element(NEGESGlobal)
        For I As Integer = 1 To E.EType
            If E(I) > 0 Then Node(E(I)).Elements.Remove(NEGESGlobal)
        Next
        If Elem <> NEGESGlobal Then
            OverwriteElement(Elem, element(NEGESGlobal))
        End If
        NamedSelections.RemoveElement(Elem)
        NamedSelections.ChangeEID(NEGESGlobal, Elem)
        _NEGESGlobal = NEGESGlobal - 1
    End Sub

    ''' <summary>
    ''' The setter keeps back-references in step by removing the element ID from the previously
    ''' linked node's list, if there was one, and adding it to the new node's list. Values outside 1
    ''' to NNGESGlobal are ignored, so a link cannot be cleared to 0 here. Setting the same node
    ''' again removes and re-adds the ID, leaving the list contents unchanged.
    ''' </summary>
    Public Property ElementNode(ByVal elemID As Integer, ByVal localNode As Integer) As Integer
        Get
            Return _element(elemID)(localNode)
        End Get
        Set(ByVal value As Integer)
            If value > 0 And value <= NNGESGlobal Then
                If _element(elemID)(localNode) <> value Then
                    ViewChanges.MeshInterior = True
                End If
                If _element(elemID)(localNode) > 0 Then
                    Node(_element(elemID)(localNode)).Elements.Remove(elemID)
                End If
                Node(value).Elements.Add(elemID)
                _element(elemID)(localNode) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' A new shape can change EType, the number of links. When it shrinks, say from 8 to 4, links 5
    ''' to 8 are dropped from their nodes' element lists, but the link values stay in the stored
    ''' element. Growing the shape detaches nothing.
    ''' </summary>
    Public Property ElementShape(ByVal elemID As Integer) As ShapeType
        Get
            Return _element(elemID).Shape
        End Get
        Set(ByVal value As ShapeType)
            If _element(elemID).Shape <> value Then
                ViewChanges.MeshInterior = True
                Dim ETY1 As Integer = element(elemID).EType
                _element(elemID).Shape = value
                Dim ETY2 As Integer = element(elemID).EType
                For j As Integer = ETY2 + 1 To ETY1
                    If _element(elemID)(j) > 0 Then
                        Node(_element(elemID)(j)).Elements.Remove(elemID)
                    End If
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Empties the mesh: dependent collections first forget each element and node by ID, then the
    ''' arrays get the same empty layout ResetBase uses. Materials, components and selection
    ''' properties are not touched.
    ''' </summary>
    Public Sub ClearMesh()
        For I As Integer = 1 To NEGESGlobal
            NamedSelections.RemoveElement(I)
        Next
        CoupledDOFs.Clear()
        For I As Integer = 1 To NNGESGlobal
            NodeProperties.DeleteNode(I)
            LoadCases.DeleteNode(I)
            InitialConditions.DeleteNode(I)
            NamedSelections.RemoveNode(I)
        Next
        _NNGESGlobal = 0
        _NEGESGlobal = 0
        ReDim Node(0)
        ReDim _element(10000)
        ViewChanges.MeshInterior = True
        ViewChanges.Manager = True
    End Sub

    Public Sub AddMaterial()
        Materials.Add("")
    End Sub

    ''' <summary>
    ''' Number of load steps used by ApplyLoads. For the three static types it is the load case
    ''' count but never below 1, so 0 cases give 1 and 3 cases give 3; every other analysis type
    ''' uses 1.
    ''' </summary>
    Public ReadOnly Property NSTEPGlobal() As Integer
        Get
            Select Case AnalysisType
                Case ModelDataBase.AnalysisTypeType.Static2D, ModelDataBase.AnalysisTypeType.Static3D, ModelDataBase.AnalysisTypeType.StaticAxi
                    Return Math.Max(LoadCases.Count, 1) ' Take this out when loadcases stop being special
                Case Else
                    Return 1
            End Select
        End Get
    End Property

    ''' <summary>
    ''' The material is removed from the components before it is deleted from Materials.
    ''' </summary>
    Public Sub DeleteMaterial(ByVal material As MaterialProperties)
        ViewChanges.LightGraphics = True
        ViewChanges.Manager = True
        Components.RemoveMaterial(material)
        Materials.Delete(material)
    End Sub

    ''' <summary>
    ''' Creates a shell material of the given thickness and a new component using it, then moves
    ''' each listed element into that component.
    ''' </summary>
    Public Sub CreateShellMaterial(ByVal thickness As Double, ByVal elements As IEnumerable(Of Integer))
        Dim sm As MaterialProperties = Materials.CreateShellMaterial(thickness)
        Dim componentID As Integer = Components.Add("")
        Components.Material(componentID) = sm
        For Each e As Integer In elements
            element(e).ComponentId = componentID
        Next
    End Sub

    Public Property NodePropertyValue(ByVal NID As Integer, ByVal Type As PointLoadType) As Double
        Get
            Return NodeProperties(NID, Type)
        End Get
        Set(ByVal value As Double)
            ViewChanges.LightGraphics = True
            NodeProperties(NID, Type) = value
        End Set
    End Property

    Public Function GetFirstNodeProperty() As NodePropertyCollection.APointLoad
        Return NodeProperties.GetFirst()
    End Function

    Public Function GetNextNodeProperty() As NodePropertyCollection.APointLoad
        Return NodeProperties.GetNext()
    End Function

    Public Sub DeleteNodeProperty(ByVal NodeID As Integer, ByVal PropType As PointLoadType)
        ViewChanges.LightGraphics = True
        NodeProperties.Delete(NodeID, PropType)
    End Sub

    ''' <summary>
    ''' Clears the node's point properties and its load case entries; initial conditions and named
    ''' selections for the node are left as they are.
    ''' </summary>
    Public Sub DeleteNodeProperties(ByVal NodeID As Integer)
        ViewChanges.LightGraphics = True
        NodeProperties.DeleteNode(NodeID)
        LoadCases.DeleteNode(NodeID)
    End Sub

    Public Function NodePropertiesDeepCopy() As NodePropertyCollection
        Return NodeProperties.DeepCopy()
    End Function

    ''' <summary>
    ''' An empty lcName checks the model's own node properties; any other name checks that load
    ''' case.
    ''' </summary>
    Public Function NodePropertyExists(ByVal NID As Integer, ByVal Type As PointLoadType, Optional ByVal lcName As String = "") As Boolean
        If lcName = "" Then
            Return NodeProperties.Exists(NID, Type)
        Else
            Return LoadCases.NodePropertyExists(lcName, NID, Type)
        End If
    End Function

    ''' <summary>
    ''' The argument order changes here: CoupledDOFs.Add takes both node IDs before both DOF types.
    ''' </summary>
    Public Sub AddCoupledDOF(ByVal MasterN As Integer, ByVal MasterD As PointLoadType, ByVal SlaveN As Integer, ByVal SlaveD As PointLoadType)
        ViewChanges.LightGraphics = True
        CoupledDOFs.Add(MasterN, SlaveN, MasterD, SlaveD)
    End Sub

    Public Function CoupledCount() As Integer
        Return CoupledDOFs.Count
    End Function

    ''' <summary>
    ''' The CoupledDOFs default indexer reads and writes the master node of entry Index; the slave
    ''' node and the DOF types use named members.
    ''' </summary>
    Public Property CoupledMasterNodeByIndex(ByVal Index As Integer) As Integer
        Get
            Return CoupledDOFs(Index)
        End Get
        Set(ByVal value As Integer)
            ViewChanges.LightGraphics = True
            CoupledDOFs(Index) = value
        End Set
    End Property

    Public Property CoupledSlaveNodeByIndex(ByVal Index As Integer) As Integer
        Get
            Return CoupledDOFs.SlaveNode(Index)
        End Get
        Set(ByVal Value As Integer)
            ViewChanges.LightGraphics = True
            CoupledDOFs.SlaveNode(Index) = Value
        End Set
    End Property

    Public Property CoupledMasterDOFByIndex(ByVal Index As Integer) As PointLoadType
        Get
            Return CoupledDOFs.MasterDOF(Index)
        End Get
        Set(ByVal value As PointLoadType)
            ViewChanges.LightGraphics = True
            CoupledDOFs.MasterDOF(Index) = value
        End Set
    End Property

    Public Property CoupledSlaveDOFByIndex(ByVal Index As Integer) As PointLoadType
        Get
            Return CoupledDOFs.SlaveDOF(Index)
        End Get
        Set(ByVal Value As PointLoadType)
            ViewChanges.LightGraphics = True
            CoupledDOFs.SlaveDOF(Index) = Value
        End Set
    End Property

    Public Function CoupledDeepCopy() As CoupledDofCollection
        Return CoupledDOFs.DeepCopy()
    End Function

    ''' <summary>
    ''' Node-level constraints are applied before selection-based ones.
    ''' </summary>
    Public Sub ApplyConstraints(ByVal equations As ISolvable)
        NodeProperties.ApplyConstraints(equations)
        SelectionProperties.ApplyConstraints(Me, equations)
    End Sub

    ''' <summary>
    ''' Initial conditions are applied only when time is exactly 0; at every time, node constraints
    ''' and time-dependent selection constraints follow.
    ''' </summary>
    Public Sub ApplyConstraintsAtTime(ByVal equations As ISolvable, ByVal time As Double)
        If time = 0 Then
            InitialConditions.ApplyConstraints(Me, equations)
        End If
        NodeProperties.ApplyConstraints(equations)
        SelectionProperties.ApplyConstraintsAtTime(Me, equations, time)
    End Sub

    ''' <summary>
    ''' Node and selection loads are applied once per load step from 1 to NSTEPGlobal, with the step
    ''' number passed through, and the load cases then add their own loads once. A static model with
    ''' 3 load cases therefore makes three passes of each.
    ''' </summary>
    Public Sub ApplyLoads(ByVal equations As ISolvable, ByVal nodalTemperatures() As Double)
        For LC As Integer = 1 To NSTEPGlobal
            NodeProperties.ApplyLoads(equations, LC)
            SelectionProperties.ApplyLoads(Me, equations, LC, nodalTemperatures)
        Next LC
        LoadCases.ApplyLoads(equations, Me)
    End Sub

    ''' <summary>
    ''' Time-dependent loading applies node loads as step 1 only, then selection loads evaluated at
    ''' the given time.
    ''' </summary>
    Public Sub ApplyLoadsAtTime(ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures() As Double)
        NodeProperties.ApplyLoads(equations, 1)
        SelectionProperties.ApplyLoadsAtTime(Me, equations, time, nodalTemperatures)
    End Sub

    ''' <summary>
    ''' After removal, AngularVelocity and CentrifugalAxis read 0.
    ''' </summary>
    Public Sub DeleteCentrifugalForce()
        ViewChanges.Manager = True
        CentrifugalForce = Nothing
    End Sub

    Public Sub DeleteGravityLoad()
        ViewChanges.Manager = True
        Gravity = Nothing
    End Sub

    ''' <summary>
    ''' Deletes the selection, then notifies each collection that holds per-selection data.
    ''' </summary>
    Public Sub DeleteNamedSelection(ByVal namedSelection As INamedSelection)
        NamedSelections.Delete(namedSelection)
        SelectionProperties.NamedSelectionWasDeleted(namedSelection)
        LoadCases.NamedSelectionWasDeleted(namedSelection)
        InitialConditions.NamedSelectionWasDeleted(namedSelection)
    End Sub

    ''' <summary>
    ''' Saves an undo point before creating a named selection from the current selection, then
    ''' refreshes all views.
    ''' </summary>
    Public Sub CreateFromCurrent_Click()
        CommonCode.Project.SaveForUndo()
        NamedSelections.CreateFromCurrent("")
        CommonCode.WindowView.RefreshAll()
    End Sub

    ''' <summary>
    ''' Deletes every element of the component together with nodes used only by those elements.
    ''' Elements of component Count - 1 are then relabelled to componentId before Components.Delete
    ''' runs; with 5 components, deleting 2 moves elements of component 4 to 2. IDs below 1 are
    ''' ignored, so component 0 is never deleted here.
    ''' </summary>
    Public Sub DeleteComponent(ByVal componentId As Integer)
        If componentId < 1 Then
            Return
        End If
        ViewChanges.LightGraphics = True
        ViewChanges.Manager = True
        Dim elemsToDelete As New List(Of Integer)
        For e As Integer = 1 To NEGESGlobal
            If element(e).ComponentId = componentId Then
                elemsToDelete.Add(e)
            End If
        Next
        DeleteElements(elemsToDelete, True)
        For e As Integer = 1 To NEGESGlobal
            If element(e).ComponentId = Components.Count - 1 Then
                element(e).ComponentId = componentId
            End If
        Next
        Components.Delete(componentId)
    End Sub

    ''' <summary>
    ''' Writes the component straight to the stored element and flags heavy-graphics and manager
    ''' redraws.
    ''' </summary>
    Public Sub SetElementComponent(ByVal elemId As Integer, ByVal componentId As Integer)
        ViewChanges.Manager = True
        ViewChanges.HeavyGraphics = True
        _element(elemId).ComponentId = componentId
    End Sub

    ''' <summary>
    ''' Returns the mode's own ratio, or the entry under key 0 as a default. With 0 -&gt; 0.02 and 3
    ''' -&gt; 0.05, mode 3 gives 0.05 and mode 2 gives 0.02. SortedList returns Nothing for a
    ''' missing key and CDbl turns that into 0, so with no default set, unknown modes read 0.
    ''' </summary>
    Public Property ModalDampingRatio(ByVal ModeNo As Integer) As Double
        Get
            If DampingRatios.ContainsKey(ModeNo) Then
                Return CDbl(DampingRatios(ModeNo))
            Else
                Return CDbl(DampingRatios(0))
            End If
        End Get
        Set(ByVal value As Double)
            ViewChanges.LightGraphics = True
            DampingRatios(ModeNo) = value
        End Set
    End Property

    ''' <summary>
    ''' Delegates to TimeSteps; TimeStepSize below does the same.
    ''' </summary>
    Public Property NumberOfTimeSteps() As Integer
        Get
            Return TimeSteps.NumberOfTimeSteps
        End Get
        Set(ByVal value As Integer)
            TimeSteps.NumberOfTimeSteps = value
        End Set
    End Property

    Public Property TimeStepSize() As Double
        Get
            Return TimeSteps.TimeStepSize
        End Get
        Set(ByVal value As Double)
            TimeSteps.TimeStepSize = value
        End Set
    End Property

    Public Property IsSolution() As Boolean
        Get
            Return _IsSolution
        End Get
        Set(ByVal Value As Boolean)
            _IsSolution = Value
        End Set
    End Property

    ''' <summary>
    ''' Deletes the first component linked to geomId, if any, then every named selection tied to
    ''' that geometry. Because DeleteComponent ignores IDs below 1, a match at index 0 deletes no
    ''' component.
    ''' </summary>
    Public Sub RemoveGeometry(ByVal geomId As Integer)
        For I As Integer = 0 To Components.Count - 1
            If Components.LinkedGeomId(I) = geomId Then
                DeleteComponent(I)
                Exit For
            End If
        Next
        NamedSelections.DeleteByGeomId(geomId, Me)
    End Sub

    ''' <summary>
    ''' Collects the active group's field value types as dictionary keys, so each type is returned
    ''' once even if the group lists it more than once.
    ''' </summary>
    Public Function FieldValueTypes() As IEnumerable(Of FieldValueType)
        Dim Result As New Dictionary(Of FieldValueType, Integer)
        For Each fvt As FieldValueType In ActiveFieldValueGroup.FieldValueTypes()
            Result(fvt) = 0
        Next
        Return Result.Keys
    End Function

    ''' <summary>
    ''' Changing the X deform field flags a heavy redraw only on a real change; Y and Z follow the
    ''' same rule.
    ''' </summary>
    Public Property DeformXFieldVal() As FieldValueType
        Get
            Return _DeformXFieldVal
        End Get
        Set(ByVal value As FieldValueType)
            If _DeformXFieldVal <> value Then ViewChanges.HeavyGraphics = True
            _DeformXFieldVal = value
        End Set
    End Property

    Public Property DeformYFieldVal() As FieldValueType
        Get
            Return _DeformYFieldVal
        End Get
        Set(ByVal value As FieldValueType)
            If _DeformYFieldVal <> value Then ViewChanges.HeavyGraphics = True
            _DeformYFieldVal = value
        End Set
    End Property

    Public Property DeformZFieldVal() As FieldValueType
        Get
            Return _DeformZFieldVal
        End Get
        Set(ByVal value As FieldValueType)
            If _DeformZFieldVal <> value Then ViewChanges.HeavyGraphics = True
            _DeformZFieldVal = value
        End Set
    End Property

    ''' <summary>
    ''' Every assignment flags a heavy redraw, even if the factor is unchanged.
    ''' </summary>
    Public Property DeformFactor() As Double
        Get
            Return _DeformFactor
        End Get
        Set(ByVal UserValue As Double)
            ViewChanges.HeavyGraphics = True
            _DeformFactor = UserValue
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other deform settings, toggling this raises no redraw flag; the coordinate
    ''' getters read it on every call.
    ''' </summary>
    Public Property DeformEnabled() As Boolean
        Get
            Return _DeformEnabled
        End Get
        Set(ByVal UserValue As Boolean)
            _DeformEnabled = UserValue
        End Set
    End Property

    ''' <summary>
    ''' Adds the active group's nodal value, scaled by factor, to the coordinate; ordinate 10, value
    ''' 0.002 and factor 500 give 11. One specific value returned by the group is replaced by 0, so
    ''' that node is not displaced on this axis.
    ''' </summary>
    Private Function Deform(ByVal nodeId As Integer, ByVal fieldValue As FieldValueType, ByVal ordinate As Double, ByVal factor As Double) As Double

        Dim deformationValue As Double = ActiveFieldValueGroup.ActiveNodeValue(fieldValue, nodeId)
        If deformationValue = 1.0633823966279327E+37 Then
            deformationValue = 0
        End If
        Return ordinate + deformationValue * factor
    End Function

    ''' <summary>
    ''' Clears element-level results in all four result groups, whichever one is active.
    ''' </summary>
    Public Sub DeleteAllElementFieldValues()
        FieldValues.DeleteElementValues()
        Modes.DeleteElementValues()
        LoadCases.DeleteElementValues()
        TimeSteps.DeleteElementValues()
        ViewChanges.HeavyGraphics = True
    End Sub

    ''' <summary>
    ''' Chosen lazily on first use: TimeSteps, then Modes, then LoadCases, each only if it has
    ''' entries, otherwise FieldValues. The choice is cached and kept even if another group later
    ''' gains entries, until ResetBase clears it.
    ''' </summary>
    Public ReadOnly Property ActiveFieldValueGroup() As IFieldValueGroup
        Get
            If _ActiveFieldValueGroup Is Nothing Then
                If TimeSteps.Count > 0 Then
                    _ActiveFieldValueGroup = TimeSteps
                ElseIf Modes.Count > 0 Then
                    _ActiveFieldValueGroup = Modes
                ElseIf LoadCases.Count > 0 Then
                    _ActiveFieldValueGroup = LoadCases
                Else
                    _ActiveFieldValueGroup = FieldValues
                End If
            End If
            Return _ActiveFieldValueGroup
        End Get
    End Property

    ''' <summary>
    ''' Reads from the active group, unlike NodeFieldValue below.
    ''' </summary>
    Public ReadOnly Property ActiveNodeFieldValue(ByVal fieldValue As FieldValueType, ByVal nodeId As Integer) As Double
        Get
            Return ActiveFieldValueGroup.ActiveNodeValue(fieldValue, nodeId)
        End Get
    End Property

    Public ReadOnly Property ActiveElementFieldValue(ByVal fieldValue As FieldValueType, ByVal elemId As Integer, ByVal localNode As Integer) As Double
        Get
            Return ActiveFieldValueGroup.ActiveElementValue(fieldValue, elemId, localNode)
        End Get
    End Property

    Public Function ActiveFieldValueType() As FieldValueType
        Return ActiveFieldValueGroup.ActiveFieldValueType
    End Function

    ''' <summary>
    ''' Reads and writes FieldValues directly, whatever group is active.
    ''' </summary>
    Public Property NodeFieldValue(ByVal fieldValue As FieldValueType, ByVal NodeID As Integer) As Double
        Get
            Return FieldValues(fieldValue, NodeID)
        End Get
        Set(ByVal Value As Double)
            FieldValues(fieldValue, NodeID) = Value
        End Set
    End Property

End Class
