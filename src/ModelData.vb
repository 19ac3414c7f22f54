' Keeps per-model editor state on top of ModelDataBase: tree expansion flags, a validity grid,
' view settings and cyclic-symmetry choices, and supplies solver-facing helpers over the model's
' elements. The constructor sizes the validity grid and only then calls Reset, which restores
' defaults and refills the grid, so the array must exist before Reset runs; in post-processing
' mode the constructor then collapses several tree branches. DeepCopy builds a fresh
' non-post-processing instance, lets the base class copy its own part, then copies a subset of
' this class's fields. The shared functions translate analysis types to and from three-character
' codes and display names, and SetAnalysisTypeByCode uses that lookup to store a supported type,
' folding several variants onto related ones.
Partial Friend Class ModelData
    Inherits ModelDataBase

    Private Const NUMBERS_NODES As Short = 1
    Private Const NUMBERS_ELEMENTS As Short = 3


    ''' <summary>
    ''' Reset sets this True and DeepCopy copies it; ManagerLoadsNodeExpanded below is also set True
    ''' by Reset but is not copied by DeepCopy, and post-processing mode turns it off in the
    ''' constructor.
    ''' </summary>
    Public ManagerNodeExpanded As Boolean ' true if tree showing contents of node Nodes

    Public ManagerLoadsNodeExpanded As Boolean ' true if tree showing contents of Loads Node


    ''' <summary>
    ''' Grid indexed (row, column) starting at 1: New dimensions it to 62 by 25 and Reset fills rows
    ''' 1 to 62 and columns 1 to 25 with SimUni.SimType values, leaving row 0 and column 0 at their
    ''' default.
    ''' </summary>
    Private Validities(,) As Integer ' for moving among loads cases tree
    ''' <summary>
    ''' Reset clears this flag and DeepCopy carries it over together with ClockWiseSlaves, so the
    ''' two always travel as a pair.
    ''' </summary>
    Public ClockwiseSlavesValid As Boolean ' true when we know whether slave nodes are to be numbered
    ' in clockwise (or counterclockwise) direction for cyclic symmetry problem.
    ' true, numbering slaves clockwise.  For cyclic symmetry
    Private ClockWiseSlaves As Boolean
    Private CyclicSymmetryObject As spCyclicSymmetry

    Public FirstPolyNode As Integer ' first node of element currently being mouse clicked
    Public PrevPolyNode As Integer ' last node clicked
    ''' <summary>
    ''' Reset sets this list to Nothing and DeepCopy does not assign it, so a copy starts without
    ''' one.
    ''' </summary>
    Private OutsideFaceList As System.Collections.ArrayList ' list of element faces not interior to the model
    Private _FaceTree As Octree


    Public TreeExpanded As Boolean
    Public TreeSelected As Boolean
    ''' <summary>
    ''' Reset replaces this with a new ViewSettings built for the current mode, and DeepCopy gives
    ''' the copy its own DeepCopy of it instead of sharing the instance.
    ''' </summary>
    Public DisplayInfo As ViewSettings
    Private InitialConditionsActive As Boolean 'following added November 9, 2005
    Private ComponentsActive As Boolean
    Private NamedSelectionsActive As Boolean
    Private LoadsActive As Boolean
    Private LoadCasesActive As Boolean
    Private NamedSelectionForContextMenu As INamedSelection
    ''' <summary>
    ''' Reset sets this to -1 and DeepCopy copies the value unchanged.
    ''' </summary>
    Private _DOFsPerNode As Integer

    ''' <summary>
    ''' Restores defaults after ResetBase: both manager tree nodes expanded, Static3D analysis,
    ''' cyclic slave direction unknown, a fresh ViewSettings for the given mode, and a refilled
    ''' Validities grid. It writes into Validities without resizing it, so the array must already be
    ''' dimensioned to at least (62, 25), which New does before calling this.
    ''' </summary>
    Private Sub Reset(ByVal forPostPro As Boolean)
        ResetBase(forPostPro)
        Me.ManagerNodeExpanded = True
        Me.ManagerLoadsNodeExpanded = True
        Me.OutsideFaceList = Nothing
        Me.AnalysisType = ModelDataBase.AnalysisTypeType.Static3D
        Me.ClockwiseSlavesValid = False
        Me._DOFsPerNode = -1
        Me.TreeExpanded = True
        Me.TreeSelected = False
        Me.DisplayInfo = New ViewSettings(forPostPro)
        ' The first pass sets every cell in rows 1 to 62, columns 1 to 25 to No, then column 5 of
        ' each row to Yes; the explicit assignments below override these defaults cell by cell, so
        ' they must come after this loop.
        For i As Integer = 1 To 62
            For j As Integer = 1 To 25
                Me.Validities(i, j) = SimUni.SimType.No
            Next j
            Me.Validities(i, 5) = SimUni.SimType.Yes
        Next i
        ' Row-specific overrides follow; rows not named below, for example 2, 5 and 6, keep only
        ' the loop defaults, which is No everywhere except Yes in column 5.
        Me.Validities(1, 15) = SimUni.SimType.Yes
        Me.Validities(1, 16) = SimUni.SimType.Yes
        Me.Validities(1, 1) = SimUni.SimType.Yes
        Me.Validities(1, 11) = SimUni.SimType.NotApplicable
        Me.Validities(1, 6) = SimUni.SimType.Yes
        Me.Validities(1, 8) = SimUni.SimType.Yes
        Me.Validities(1, 10) = SimUni.SimType.Yes
        Me.Validities(1, 18) = SimUni.SimType.Yes
        Me.Validities(1, 19) = SimUni.SimType.NotApplicable
        Me.Validities(3, 15) = SimUni.SimType.NotApplicable
        Me.Validities(3, 16) = SimUni.SimType.Yes
        Me.Validities(3, 11) = SimUni.SimType.NotApplicable
        Me.Validities(3, 1) = SimUni.SimType.Yes
        Me.Validities(3, 6) = SimUni.SimType.Yes
        Me.Validities(3, 8) = SimUni.SimType.Yes
        Me.Validities(3, 10) = SimUni.SimType.Yes
        Me.Validities(3, 18) = SimUni.SimType.Yes
        Me.Validities(3, 19) = SimUni.SimType.NotApplicable
        Me.Validities(4, 11) = SimUni.SimType.Yes
        Me.Validities(4, 18) = SimUni.SimType.Yes
        Me.Validities(4, 15) = SimUni.SimType.Yes
        Me.Validities(4, 16) = SimUni.SimType.Yes
        Me.Validities(4, 17) = SimUni.SimType.Yes
        Me.Validities(4, 1) = SimUni.SimType.Yes
        Me.Validities(4, 6) = SimUni.SimType.Yes
        Me.Validities(4, 8) = SimUni.SimType.Yes
        Me.Validities(4, 10) = SimUni.SimType.Yes
        Me.Validities(4, 19) = SimUni.SimType.NotApplicable
        Me.Validities(7, 24) = SimUni.SimType.Yes
        Me.Validities(7, 3) = SimUni.SimType.Complex
        Me.Validities(7, 11) = SimUni.SimType.NotApplicable
        Me.Validities(7, 6) = SimUni.SimType.Yes
        Me.Validities(7, 7) = SimUni.SimType.Yes
        Me.Validities(7, 9) = SimUni.SimType.Yes
        Me.Validities(7, 10) = SimUni.SimType.Yes
        Me.Validities(7, 19) = SimUni.SimType.NotApplicable
        Me.Validities(8, 24) = SimUni.SimType.Yes
        Me.Validities(8, 3) = SimUni.SimType.Complex
        Me.Validities(8, 11) = SimUni.SimType.NotApplicable
        Me.Validities(8, 6) = SimUni.SimType.Yes
        Me.Validities(8, 7) = SimUni.SimType.Yes
        Me.Validities(8, 9) = SimUni.SimType.Yes
        Me.Validities(8, 10) = SimUni.SimType.Yes
        Me.Validities(8, 19) = SimUni.SimType.NotApplicable
        Me.Validities(9, 24) = SimUni.SimType.Yes
        Me.Validities(9, 3) = SimUni.SimType.Complex
        Me.Validities(9, 11) = SimUni.SimType.NotApplicable
        Me.Validities(9, 6) = SimUni.SimType.Yes
        Me.Validities(9, 7) = SimUni.SimType.Yes
        Me.Validities(9, 9) = SimUni.SimType.Yes
        Me.Validities(9, 10) = SimUni.SimType.Yes
        Me.Validities(11, 24) = SimUni.SimType.Yes
        Me.Validities(11, 3) = SimUni.SimType.Complex
        Me.Validities(11, 11) = SimUni.SimType.Yes
        Me.Validities(11, 6) = SimUni.SimType.Yes
        Me.Validities(11, 7) = SimUni.SimType.Yes
        Me.Validities(11, 9) = SimUni.SimType.Yes
        Me.Validities(11, 10) = SimUni.SimType.Yes
        Me.Validities(11, 19) = SimUni.SimType.Yes
        Me.Validities(11, 18) = SimUni.SimType.Yes
        Me.Validities(11, 15) = SimUni.SimType.Yes
        Me.Validities(11, 16) = SimUni.SimType.Yes
        Me.Validities(11, 17) = SimUni.SimType.Yes
        Me.Validities(12, 24) = SimUni.SimType.Yes
        Me.Validities(12, 3) = SimUni.SimType.Complex
        Me.Validities(12, 11) = SimUni.SimType.NotApplicable
        Me.Validities(12, 6) = SimUni.SimType.Yes
        Me.Validities(12, 7) = SimUni.SimType.Yes
        Me.Validities(12, 9) = SimUni.SimType.Yes
        Me.Validities(12, 10) = SimUni.SimType.Yes
        Me.Validities(12, 19) = SimUni.SimType.NotApplicable
        Me.Validities(15, 24) = SimUni.SimType.NotApplicable
        Me.Validities(15, 2) = SimUni.SimType.Complex
        Me.Validities(15, 22) = SimUni.SimType.Complex
        Me.Validities(15, 3) = SimUni.SimType.NotApplicable
        Me.Validities(15, 11) = SimUni.SimType.NotApplicable
        Me.Validities(15, 6) = SimUni.SimType.Yes
        Me.Validities(15, 7) = SimUni.SimType.Yes
        Me.Validities(15, 9) = SimUni.SimType.Yes
        Me.Validities(15, 10) = SimUni.SimType.Yes
        Me.Validities(15, 19) = SimUni.SimType.NotApplicable

        Me.Validities(16, 24) = SimUni.SimType.NotApplicable
        Me.Validities(16, 2) = SimUni.SimType.Complex
        Me.Validities(16, 22) = SimUni.SimType.Complex
        Me.Validities(16, 3) = SimUni.SimType.NotApplicable
        Me.Validities(16, 11) = SimUni.SimType.NotApplicable
        Me.Validities(16, 6) = SimUni.SimType.Yes
        Me.Validities(16, 7) = SimUni.SimType.Yes
        Me.Validities(16, 9) = SimUni.SimType.Yes
        Me.Validities(16, 10) = SimUni.SimType.Yes
        Me.Validities(16, 19) = SimUni.SimType.NotApplicable

        Me.Validities(17, 24) = SimUni.SimType.NotApplicable
        Me.Validities(17, 2) = SimUni.SimType.Complex
        Me.Validities(17, 22) = SimUni.SimType.Complex
        Me.Validities(17, 3) = SimUni.SimType.NotApplicable
        Me.Validities(17, 11) = SimUni.SimType.NotApplicable
        Me.Validities(17, 6) = SimUni.SimType.Yes
        Me.Validities(17, 7) = SimUni.SimType.Yes
        Me.Validities(17, 9) = SimUni.SimType.Yes
        Me.Validities(17, 10) = SimUni.SimType.Yes
        Me.Validities(17, 19) = SimUni.SimType.NotApplicable


        Me.Validities(18, 24) = SimUni.SimType.NotApplicable
        Me.Validities(18, 2) = SimUni.SimType.Complex
        Me.Validities(18, 22) = SimUni.SimType.Complex
        Me.Validities(18, 3) = SimUni.SimType.NotApplicable
        Me.Validities(18, 11) = SimUni.SimType.NotApplicable
        Me.Validities(18, 6) = SimUni.SimType.Yes
        Me.Validities(18, 7) = SimUni.SimType.Yes
        Me.Validities(18, 9) = SimUni.SimType.Yes
        Me.Validities(18, 10) = SimUni.SimType.Yes
        Me.Validities(18, 19) = SimUni.SimType.NotApplicable

        Me.Validities(20, 23) = SimUni.SimType.Yes
        Me.Validities(20, 15) = SimUni.SimType.Yes
        Me.Validities(20, 16) = SimUni.SimType.Yes
        Me.Validities(20, 2) = SimUni.SimType.Complex
        Me.Validities(20, 22) = SimUni.SimType.Complex
        Me.Validities(21, 23) = SimUni.SimType.Yes
        Me.Validities(21, 15) = SimUni.SimType.NotApplicable
        Me.Validities(21, 16) = SimUni.SimType.Yes
        Me.Validities(21, 2) = SimUni.SimType.Complex
        Me.Validities(21, 22) = SimUni.SimType.Complex
        Me.Validities(22, 23) = SimUni.SimType.Yes
        Me.Validities(22, 15) = SimUni.SimType.Yes
        Me.Validities(22, 16) = SimUni.SimType.Yes
        Me.Validities(22, 17) = SimUni.SimType.Yes
        Me.Validities(22, 2) = SimUni.SimType.Complex
        Me.Validities(22, 22) = SimUni.SimType.Complex

        Me.Validities(27, 11) = SimUni.SimType.Yes
        Me.Validities(27, 14) = SimUni.SimType.Yes
        Me.Validities(27, 6) = SimUni.SimType.Yes
        Me.Validities(27, 8) = SimUni.SimType.Yes
        Me.Validities(27, 10) = SimUni.SimType.Yes
        Me.Validities(27, 21) = SimUni.SimType.Yes
        Me.Validities(27, 20) = SimUni.SimType.Yes
        Me.Validities(28, 11) = SimUni.SimType.NotApplicable
        Me.Validities(28, 2) = SimUni.SimType.Complex
        Me.Validities(28, 14) = SimUni.SimType.Yes
        Me.Validities(28, 22) = SimUni.SimType.Complex
        Me.Validities(28, 21) = SimUni.SimType.Yes
        Me.Validities(28, 20) = SimUni.SimType.Yes
        Me.Validities(30, 6) = SimUni.SimType.Yes
        Me.Validities(30, 8) = SimUni.SimType.Yes
        Me.Validities(30, 10) = SimUni.SimType.Yes
        Me.Validities(32, 21) = SimUni.SimType.Yes
        Me.Validities(32, 20) = SimUni.SimType.Yes
        Me.Validities(36, 20) = SimUni.SimType.Yes
        Me.Validities(36, 21) = SimUni.SimType.Yes
        Me.Validities(38, 20) = SimUni.SimType.Yes
        Me.Validities(38, 21) = SimUni.SimType.Yes
        Me.Validities(44, 6) = SimUni.SimType.Yes
        Me.Validities(44, 8) = SimUni.SimType.Yes
        Me.Validities(44, 10) = SimUni.SimType.Yes
        Me.Validities(52, 6) = SimUni.SimType.Yes
        Me.Validities(52, 8) = SimUni.SimType.Yes
        Me.Validities(52, 10) = SimUni.SimType.Yes
        Me.Validities(53, 12) = SimUni.SimType.Complex
        Me.Validities(53, 6) = SimUni.SimType.Yes
        Me.Validities(53, 8) = SimUni.SimType.Yes
        Me.Validities(53, 10) = SimUni.SimType.Yes
        Me.Validities(54, 12) = SimUni.SimType.Complex
        Me.Validities(54, 6) = SimUni.SimType.Yes
        Me.Validities(54, 8) = SimUni.SimType.Yes
        Me.Validities(54, 10) = SimUni.SimType.Yes
        Me.Validities(56, 13) = SimUni.SimType.Complex
        Me.Validities(56, 6) = SimUni.SimType.Yes
        Me.Validities(56, 8) = SimUni.SimType.Yes
        Me.Validities(56, 10) = SimUni.SimType.Yes
        Me.Validities(58, 24) = SimUni.SimType.Yes
        Me.Validities(58, 3) = SimUni.SimType.Complex
        Me.Validities(58, 6) = SimUni.SimType.Yes
        Me.Validities(58, 7) = SimUni.SimType.Yes
        Me.Validities(58, 9) = SimUni.SimType.Yes
        Me.Validities(58, 10) = SimUni.SimType.Yes
        Me.Validities(60, 24) = SimUni.SimType.Yes
        Me.Validities(60, 3) = SimUni.SimType.Complex
        Me.Validities(60, 6) = SimUni.SimType.Yes
        Me.Validities(60, 7) = SimUni.SimType.Yes
        Me.Validities(60, 9) = SimUni.SimType.Yes
        Me.Validities(60, 10) = SimUni.SimType.Yes
        Me.Validities(61, 3) = SimUni.SimType.Complex
        ' Rows 61 and 62 are the only rows that turn column 5 back to No, undoing the default the
        ' loop gave every row.
        Me.Validities(61, 5) = SimUni.SimType.No
        Me.Validities(61, 25) = SimUni.SimType.Complex
        Me.Validities(61, 6) = SimUni.SimType.Yes
        Me.Validities(61, 7) = SimUni.SimType.Yes
        Me.Validities(61, 9) = SimUni.SimType.Yes
        Me.Validities(61, 10) = SimUni.SimType.Yes

        Me.Validities(62, 15) = SimUni.SimType.Yes
        Me.Validities(62, 16) = SimUni.SimType.Yes
        Me.Validities(62, 17) = SimUni.SimType.Yes
        Me.Validities(62, 18) = SimUni.SimType.Yes
        Me.Validities(62, 3) = SimUni.SimType.Complex
        Me.Validities(62, 5) = SimUni.SimType.No
        Me.Validities(62, 25) = SimUni.SimType.Complex
        Me.Validities(62, 6) = SimUni.SimType.Yes
        Me.Validities(62, 7) = SimUni.SimType.Yes
        Me.Validities(62, 9) = SimUni.SimType.Yes
        Me.Validities(62, 10) = SimUni.SimType.Yes
    End Sub
    Public Sub New(ByVal forPostPro As Boolean)
        ' Validities has to be dimensioned before Reset, which indexes it up to (62, 25); VB
        ' bounds are inclusive, so this also creates an unused row 0 and column 0.
        ReDim Me.Validities(62, 25)


        Me.Reset(forPostPro)
        ' Reset always leaves ManagerLoadsNodeExpanded True, so post-processing mode overrides it
        ' afterwards, and passes False to StoreExpandedState on the components, materials and
        ' named-selection branches.
        If forPostPro Then
            Me.Components.StoreExpandedState(False)
            Me.Materials.StoreExpandedState(False)
            Me.NamedSelections.StoreExpandedState(False)
            Me.ManagerLoadsNodeExpanded = False
        End If
    End Sub

    ''' <summary>
    ''' Starts from New(False), so the copy gets a freshly reset Validities grid and
    ''' non-post-processing defaults for everything not assigned below, such as
    ''' ManagerLoadsNodeExpanded and OutsideFaceList. DeepCopyBase fills the base-class part;
    ''' DisplayInfo is duplicated through its own DeepCopy, while the remaining fields are Boolean
    ''' or Integer values copied directly.
    ''' </summary>
    Public Function DeepCopy() As ModelData
        Dim NewModelData As ModelData = New ModelData(False)
        Me.DeepCopyBase(NewModelData)
        NewModelData.ManagerNodeExpanded = Me.ManagerNodeExpanded
        NewModelData.ClockwiseSlavesValid = Me.ClockwiseSlavesValid
        NewModelData.ClockWiseSlaves = Me.ClockWiseSlaves

        NewModelData._DOFsPerNode = _DOFsPerNode
        NewModelData.DisplayInfo = Me.DisplayInfo.DeepCopy()

        NewModelData.FirstPolyNode = Me.FirstPolyNode
        NewModelData.PrevPolyNode = Me.PrevPolyNode


        NewModelData.TreeExpanded = Me.TreeExpanded
        NewModelData.TreeSelected = Me.TreeSelected

        Return NewModelData
    End Function
#Region "Methods used by solver"

    ''' <summary>
    ''' Packs element connectivity into a rectangular array for the solver: row i is element i,
    ''' column 0 holds its EType, and columns 1 to EType hold node IDs read through the element's
    ''' default indexer, so EType is used as the node count. Row 0 and columns past EType stay 0.
    ''' Example: an element with EType 4 and nodes 10, 11, 15, 14 becomes the row 4, 10, 11, 15, 14,
    ''' 0, and so on up to column 40.
    ''' </summary>
    Public Function ElementListForSolver() As Integer(,)

        ' VB array bounds are inclusive, giving rows 0 to NEGESGlobal and columns 0 to 40.
        Dim ElementList(NEGESGlobal, 40) As Integer
        ' Elements are read by index 1 through NEGESGlobal, so element numbering is expected to
        ' run densely from 1.
        For i As Integer = 1 To NEGESGlobal
            ElementList(i, 0) = Me.element(i).EType
            For j As Integer = 1 To Me.element(i).EType
                ElementList(i, j) = Me.element(i)(j)
            Next j
        Next
        Return ElementList
    End Function

    ' set element links after element dialog box is closed succesfuly

    Public Sub SetLinksWithList(ByVal elemID As Integer, ByVal ListOfLinks As String)


        ' Parses node IDs separated by spaces and/or commas and stores them, in order, as the
        ' element's nodes. Only entries whose valint value is positive count; the first EType of
        ' them are stored and the rest ignored, while node slots beyond the number of entries keep
        ' their previous values. Example: with EType 3, "5 8,12 20" becomes "5,8,12,20"; 5, 8 and
        ' 12 fill slots 1 to 3, and 20 is counted but dropped.
        Dim Namounts As Integer

        Dim temp() As String

        ' Mid$ used as a statement overwrites one character in place (1-based, hence i1 + 1),
        ' turning every space into a comma so Split needs only one separator; the length never
        ' changes, so the loop bound stays valid.
        For i1 As Integer = 0 To Len(ListOfLinks) - 1
            If ListOfLinks.Chars(i1) = " " Then Mid$(ListOfLinks, i1 + 1, 1) = ","
        Next

        temp = Split(ListOfLinks, ",")
        Namounts = 0
        For i1 As Integer = 0 To UBound(temp)
            If valint(temp(i1)) > 0 Then
                Namounts = Namounts + 1
                ' Namounts keeps counting past EType, but only the first EType positive entries
                ' are written.
                If Namounts <= Me.element(elemID).EType Then
                    Me.ElementNode(elemID, Namounts) = valint(temp(i1))
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' The match is stricter than one shared node: candidates come from the elements touching
    ''' theFace's first node, and a face is returned only if it contains every node of theFace.
    ''' theFace itself is skipped, and a candidate may hold extra nodes beyond theFace's. Example:
    ''' for a quad face with nodes 4, 9, 12, 7, a neighbouring element's face listing 7, 12, 9, 4 is
    ''' returned, while faces that share only 4 and 9 are not.
    ''' </summary>
    Public Function AdjacentFaces(ByVal theFace As AFace) As System.Collections.Generic.List(Of AFace)


        ' adjacent faces are faces sharing a common node

        Dim NodeIDs As New System.Collections.Generic.List(Of Integer)
        ' Collects theFace's node IDs: FaceAnyNode gives an index into the element for each
        ' position on the face, and the element indexer turns that into a node ID. The list needs
        ' at least one entry, since NodeIDs(0) seeds the search below.
        For i As Integer = 1 To Me.element(theFace.ElemID).NumFaceNodes(theFace.FaceID)
            NodeIDs.Add(Me.element(theFace.ElemID)(Me.element(theFace.ElemID).FaceAnyNode(i, theFace.FaceID)))
        Next

        'first, find all the element faces connected to the first node
        Dim CandidateElementIDs As New Dictionary(Of Integer, Integer)
        ' Any face holding all of theFace's nodes must hold the first one, so the elements
        ' touching that node are the only ones worth scanning; using the IDs as dictionary keys
        ' drops repeated element IDs.
        For Each ElementID As Integer In ElementsConnectedToNode(NodeIDs(0))
            CandidateElementIDs(ElementID) = 0 ' order is not important and um this is a good way
        Next
        Dim ListOfFaces As New System.Collections.Generic.List(Of AFace)
        ' Every face of every candidate element is tested, including the other faces of theFace's
        ' own element, which pass only if they hold all of its nodes.
        For Each ElementID As Integer In CandidateElementIDs.Keys
            Dim ElementWrapper As ElementWrapper = Me.element(ElementID)

            For Each FaceID As Integer In ElementWrapper.FaceIDs
                Dim Candidate As New AFace(ElementID, FaceID)
                'make sure the candidate we have is not the face that we passed in
                If theFace.Equals(Candidate) Then
                    Continue For
                End If
                ' A candidate stays a match until one of theFace's nodes is missing from it; that
                ' node's search then ends the outer loop early.
                Dim FoundFace As Boolean = True
                For Each NodeID As Integer In NodeIDs
                    Dim FoundNode As Boolean = False
                    For FaceNodeIndex As Integer = 1 To ElementWrapper.NumFaceNodes(FaceID)
                        If ElementWrapper(ElementWrapper.FaceAnyNode(FaceNodeIndex, FaceID)) = NodeID Then
                            FoundNode = True
                            Exit For
                        End If
                    Next
                    If Not FoundNode Then
                        FoundFace = False
                        Exit For
                    End If
                Next
                ' A new AFace is added rather than Candidate, with the same element and face IDs.
                If FoundFace = True Then
                    ListOfFaces.Add(New AFace(ElementID, FaceID))
                End If
            Next
        Next
        Return ListOfFaces

    End Function
#End Region
    ''' <summary>
    ''' Each listed type gets a distinct three-character code, which AnalysisTypeByCode relies on
    ''' for its reverse lookup; for example Static3D gives "S30" and MaxCode gives "B30".
    ''' </summary>
    Public Shared Function AnalysisTypeCode(ByVal AnType As [AnalysisTypeType]) As String
        Select Case AnType
            Case AnalysisTypeType.Static2D
                Return "S20"
            Case AnalysisTypeType.StaticPlate2D
                Return "S21"
            Case AnalysisTypeType.StaticAxi
                Return "SA0"
            Case AnalysisTypeType.Static3D
                Return "S30"
            Case AnalysisTypeType.EigenBar
                Return "V10"
            Case AnalysisTypeType.EigenBeam
                Return "V11"
            Case AnalysisTypeType.Eigen2D
                Return "V20"
            Case AnalysisTypeType.EigenBeam2D
                Return "V21"
            Case AnalysisTypeType.HelmholtzMembrane
                Return "V22"
            Case AnalysisTypeType.HelmholtzMembraneGrad
                Return "V23"
            Case AnalysisTypeType.Eigen3D3
                Return "V30"
            Case AnalysisTypeType.Eigen3D6
                Return "V31"
            Case AnalysisTypeType.ModalBar
                Return "M10"
            Case AnalysisTypeType.ModalBeam
                Return "M11"
            Case AnalysisTypeType.Modal2D
                Return "M20"
            Case AnalysisTypeType.ModalBeam2D
                Return "M21"
            Case AnalysisTypeType.Modal3D3
                Return "M30"
            Case AnalysisTypeType.Modal3D6
                Return "M31"
            Case AnalysisTypeType.DynResp1D
                Return "D10"
            Case AnalysisTypeType.DynResp2D
                Return "D20"
            Case AnalysisTypeType.DynRespAxi
                Return "DA0"
            Case AnalysisTypeType.DynResp3D
                Return "D30"
            Case AnalysisTypeType.ThermalSteady2D
                Return "T20"
            Case AnalysisTypeType.ThermalTransient2D
                Return "T21"
            Case AnalysisTypeType.ThermalSteadyAxi
                Return "TA0"
            Case AnalysisTypeType.ThermalTransientAxi
                Return "TA1"
            Case AnalysisTypeType.ThermalSteady3D
                Return "T30"
            Case AnalysisTypeType.ThermalTransient3D
                Return "T31"
            Case AnalysisTypeType.Lubrication
                Return "F10"
            Case AnalysisTypeType.PotentialFlow2D
                Return "F20"
            Case AnalysisTypeType.StreamFunction2D
                Return "F21"
            Case AnalysisTypeType.NonNewtonianVelocity
                Return "F22"
            Case AnalysisTypeType.NonNewtonianPressure
                Return "F23"
            Case AnalysisTypeType.Porous2D
                Return "F24"
            Case AnalysisTypeType.HelmholtzSlosh
                Return "F26"
            Case AnalysisTypeType.HelmholtzSloshGrad
                Return "F27"
            Case AnalysisTypeType.PotentialFlowAxi
                Return "FA0"
            Case AnalysisTypeType.PorousAxi
                Return "FA4"
            Case AnalysisTypeType.PotentialFlow3D
                Return "F30"

            Case AnalysisTypeType.PipeNetwork
                Return "F31"
            Case AnalysisTypeType.Porous3D
                Return "F34"
            Case AnalysisTypeType.NavierStokes2D
                Return "N20"
            Case AnalysisTypeType.NavierStokes8Node2D
                Return "N21"
            Case AnalysisTypeType.NavierStokesStreamFunctionVorticity
                Return "N23"
            Case AnalysisTypeType.NavierStokesAxi
                Return "NA0"
            Case AnalysisTypeType.NavierStokes8NodeAxi
                Return "NA1"
            Case AnalysisTypeType.DCCurrent2D
                Return "E20"
            Case AnalysisTypeType.DCCurrentAxi
                Return "EA0"
            Case AnalysisTypeType.DCCurrent3D
                Return "E30"
            Case AnalysisTypeType.HelmholtzEM2D
                Return "E21"
            Case AnalysisTypeType.HelmholtzEM2DGrad
                Return "E22"
            Case AnalysisTypeType.HelmholtzEM3D
                Return "E31"
            Case AnalysisTypeType.ElectroStatic2D
                Return "E23"
            Case AnalysisTypeType.ElectroStatic3D
                Return "E33"
            Case AnalysisTypeType.ElectroStaticAxi
                Return "EA3"
            Case AnalysisTypeType.MagnetoStatic2D
                Return "E24"
            Case AnalysisTypeType.MagnetoStaticAxi
                Return "EA4"
            Case AnalysisTypeType.HelmholtzAcoustic2D
                Return "A20"
            Case AnalysisTypeType.HelmholtzAcoustic2DGrad
                Return "A21"
            Case AnalysisTypeType.HelmholtzAcoustic3D
                Return "A30"
            Case AnalysisTypeType.BucklingBeam2D
                Return "B21"
            Case AnalysisTypeType.MaxCode
                Return "B30"
            ' Any value without a case ends here; AnalysisTypeByCode calls this for each value it
            ' scans, so a value in its range with no case makes that scan throw before later codes
            ' are reached.
            Case Else
                Throw New Exception("E527395")
        End Select
    End Function
    ''' <summary>
    ''' Gives display names for the named types, returns "(invalid)" for the long list in the
    ''' second-to-last case, and throws for anything else. Every type SetAnalysisTypeByCode can
    ''' store has a real name here, because the types it remaps or rejects are exactly the ones
    ''' marked "(invalid)".
    ''' </summary>
    Public Shared Function AnalysisTypeName(ByVal AnalysisTypeID As ModelDataBase.AnalysisTypeType) As String
        Select Case AnalysisTypeID
            Case AnalysisTypeType.DynResp2D
                Return "Dynamic Response 2D"
            Case AnalysisTypeType.DynResp3D
                Return "Dynamic Response 3D"
            Case AnalysisTypeType.DynRespAxi
                Return "Dynamic Response Axisymmetric"
            Case AnalysisTypeType.Eigen2D
                Return "Modal Vibration 2D Plane and Truss"
            Case AnalysisTypeType.EigenBeam2D
                Return "Modal Vibration 2D Beam"
            Case AnalysisTypeType.Eigen3D3
                Return "Modal Vibration 3D Solid and Truss"
            Case AnalysisTypeType.Eigen3D6
                Return "Modal Vibration 3D Shell and Beam"
            Case AnalysisTypeType.Modal2D
                Return "Modal Response 2D Plane and Truss"
            Case AnalysisTypeType.ModalBeam2D
                Return "Modal Response 2D Beam"
            Case AnalysisTypeType.Modal3D3
                Return "Modal Response 3D Solid and Truss"
            Case AnalysisTypeType.Modal3D6
                Return "Modal Response 3D Beam"
            Case AnalysisTypeType.DCCurrent3D
                Return "DC Current Flow"
            Case AnalysisTypeType.ElectroStatic2D
                Return "Electrostatic 2D"
            Case AnalysisTypeType.ElectroStatic3D
                Return "Electrostatic 3D"
            Case AnalysisTypeType.MagnetoStatic2D
                Return "Magnetostatic 2D"
            Case AnalysisTypeType.HelmholtzAcoustic2D
                Return "Acoustic Cavity Modes 2D"
            Case AnalysisTypeType.HelmholtzAcoustic3D
                Return "Acoustic Cavity Modes 3D"
            Case AnalysisTypeType.HelmholtzMembrane
                Return "Modal Vibration 2D Transverse Vibration of Membrane"
            Case AnalysisTypeType.NavierStokes2D
                Return "Fluid Navier-Stokes Equations 2D"
            Case AnalysisTypeType.NavierStokesAxi
                Return "Fluid Navier-Stokes Equations Axisymmetric"
            Case AnalysisTypeType.NonNewtonianVelocity
                Return "Fluid Non-Newtonian, Conduit Cross-Section"
            Case AnalysisTypeType.PotentialFlow2D
                Return "Fluid Potential Flow 2D"
            Case AnalysisTypeType.PotentialFlow3D
                Return "Fluid Potential Flow 3D"
            Case AnalysisTypeType.Static2D
                Return "Static 2D"
            Case AnalysisTypeType.Static3D
                Return "Static 3D"
            Case AnalysisTypeType.StaticAxi
                Return "Static Axisymmetric"
            Case AnalysisTypeType.ThermalSteady3D
                Return "Thermal Steady State"
            Case AnalysisTypeType.ThermalTransient3D
                Return "Thermal Transient"
            Case AnalysisTypeType.BucklingBeam2D
                Return "Buckling 2D Beam"
            Case AnalysisTypeType.MaxCode
                Return "Buckling 3D Solid and Truss"
            ' These 32 types each have a code in AnalysisTypeCode, so they can still be found by
            ' code, but SetAnalysisTypeByCode never stores any of them.
            Case AnalysisTypeType.Lubrication, AnalysisTypeType.HelmholtzSlosh, AnalysisTypeType.DynResp1D, AnalysisTypeType.EigenBar, AnalysisTypeType.EigenBeam, AnalysisTypeType.ModalBar, AnalysisTypeType.ModalBeam, AnalysisTypeType.DCCurrentAxi, AnalysisTypeType.ElectroStaticAxi, AnalysisTypeType.MagnetoStaticAxi, AnalysisTypeType.HelmholtzAcoustic2DGrad, AnalysisTypeType.HelmholtzEM2D, AnalysisTypeType.HelmholtzEM2DGrad, AnalysisTypeType.HelmholtzEM3D, AnalysisTypeType.HelmholtzMembraneGrad, AnalysisTypeType.HelmholtzSloshGrad, AnalysisTypeType.NavierStokes8Node2D, AnalysisTypeType.NavierStokesStreamFunctionVorticity, AnalysisTypeType.NavierStokes8NodeAxi, AnalysisTypeType.NonNewtonianPressure, AnalysisTypeType.PipeNetwork, AnalysisTypeType.Porous2D, AnalysisTypeType.Porous3D, AnalysisTypeType.PorousAxi, AnalysisTypeType.StreamFunction2D, AnalysisTypeType.PotentialFlowAxi, AnalysisTypeType.StaticPlate2D, AnalysisTypeType.ThermalSteady2D, AnalysisTypeType.ThermalSteadyAxi, AnalysisTypeType.ThermalTransient2D, AnalysisTypeType.ThermalTransientAxi, AnalysisTypeType.DCCurrent2D
                Return "(invalid)"
            Case Else
                Throw New Exception("E123135")
        End Select
    End Function

    ' get AnalysisType, code by AnalysisTypeLabel

    Public Shared Function AnalysisTypeByCode(ByVal code As String) As AnalysisTypeType

        ' Reverse lookup by linear scan over the enum range, comparing against the upper-cased
        ' input, so matching ignores case; for example "s30" becomes "S30" and returns Static3D.
        ' Since the codes are distinct, the first match is the only one.
        For i As AnalysisTypeType = AnalysisTypeType.Static2D To AnalysisTypeType.MaxCode
            If AnalysisTypeCode(i) = UCase(code) Then
                Return i

            End If
        Next
        ' No match returns the enum value 0, which SetAnalysisTypeByCode treats as unknown through
        ' its greater-than-zero test.
        Return CType(0, AnalysisTypeType)
    End Function
    ' sets AnalysisType

    Public Function SetAnalysisTypeByCode(ByVal Code As String) As Boolean
        ' True means the code mapped to a usable type, possibly a related one, which is now
        ' stored. False has two meanings: an unknown code leaves AnalysisType unchanged, while a
        ' recognised but unsupported code resets it to Static3D. Example: "S21" finds
        ' StaticPlate2D, stores Static3D and returns True; "F10" finds Lubrication, stores
        ' Static3D and returns False.
        Dim NewAnalysisType As ModelDataBase.AnalysisTypeType = AnalysisTypeByCode(Code)

        If NewAnalysisType > 0 Then
            ' special cases
            Select Case NewAnalysisType
                ' Variants marked "(invalid)" in AnalysisTypeName are folded onto a related named
                ' type; Porous2D and Porous3D both land on ThermalTransient3D, and StaticPlate2D
                ' on Static3D.
                Case AnalysisTypeType.HelmholtzAcoustic2DGrad
                    NewAnalysisType = AnalysisTypeType.HelmholtzAcoustic2D
                Case AnalysisTypeType.HelmholtzMembraneGrad
                    NewAnalysisType = AnalysisTypeType.HelmholtzMembrane
                Case AnalysisTypeType.NavierStokes8Node2D
                    NewAnalysisType = AnalysisTypeType.NavierStokes2D
                Case AnalysisTypeType.NavierStokes8NodeAxi
                    NewAnalysisType = AnalysisTypeType.NavierStokesAxi
                Case AnalysisTypeType.StaticPlate2D
                    NewAnalysisType = AnalysisTypeType.Static3D
                Case AnalysisTypeType.Porous2D
                    NewAnalysisType = AnalysisTypeType.ThermalTransient3D
                Case AnalysisTypeType.Porous3D
                    NewAnalysisType = AnalysisTypeType.ThermalTransient3D
                Case AnalysisTypeType.DynResp1D
                    NewAnalysisType = AnalysisTypeType.DynResp2D
                Case AnalysisTypeType.EigenBar
                    NewAnalysisType = AnalysisTypeType.Eigen2D
                Case AnalysisTypeType.ModalBar
                    NewAnalysisType = AnalysisTypeType.Modal2D
                Case AnalysisTypeType.EigenBeam
                    NewAnalysisType = AnalysisTypeType.EigenBeam2D
                Case AnalysisTypeType.ModalBeam
                    NewAnalysisType = AnalysisTypeType.ModalBeam2D
                Case AnalysisTypeType.ThermalSteady2D
                    NewAnalysisType = AnalysisTypeType.ThermalSteady3D
                Case AnalysisTypeType.ThermalTransient2D
                    NewAnalysisType = AnalysisTypeType.ThermalTransient3D
                Case AnalysisTypeType.DCCurrent2D
                    NewAnalysisType = AnalysisTypeType.DCCurrent3D
                ' These codes are recognised but have no replacement, so the model falls back to
                ' Static3D and the caller is told the code was not accepted.
                Case AnalysisTypeType.DCCurrentAxi, AnalysisTypeType.ElectroStaticAxi, AnalysisTypeType.MagnetoStaticAxi, AnalysisTypeType.HelmholtzEM2D, AnalysisTypeType.HelmholtzEM2DGrad, AnalysisTypeType.HelmholtzEM3D, AnalysisTypeType.HelmholtzSlosh, AnalysisTypeType.HelmholtzSloshGrad, AnalysisTypeType.Lubrication, AnalysisTypeType.NavierStokesStreamFunctionVorticity, AnalysisTypeType.NonNewtonianPressure, AnalysisTypeType.PipeNetwork, AnalysisTypeType.PorousAxi, AnalysisTypeType.PotentialFlowAxi, AnalysisTypeType.StreamFunction2D, AnalysisTypeType.ThermalSteadyAxi, AnalysisTypeType.ThermalTransientAxi
                    Me.AnalysisType = AnalysisTypeType.Static3D
                    Return False
            End Select
            ' Reached both for types accepted as they are and for the variants remapped above.
            Me.AnalysisType = NewAnalysisType
            Return True
        Else
            ' An unknown code gets here without touching AnalysisType, unlike the unsupported
            ' codes handled above.
            Return False
        End If

    End Function
End Class
