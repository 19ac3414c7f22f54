' Answers geometric and bookkeeping questions about the model's mesh for the rest of ModelData:
' node coordinates, bounding boxes, exposed element faces, area sums, and labels that depend on
' the analysis type. Node coordinates are read through the default indexer Me(node, False) for X,
' together with YGlobal and ZGlobal, and node and element IDs run from 1 to NNGESGlobal and
' NEGESGlobal. OutsideFaces keeps its result in the shared OutsideFaceList field until
' InvalidateOutsideFaces clears it. MergeFrom merges another model's collections in a fixed order.
' CompareSolution turns result differences between two models into a text report.
Option Strict On
Partial Class ModelData
    Inherits ModelDataBase

    Private Sub CrossProductNodes(ByVal Node1a As Integer, ByVal Node1b As Integer, _
    ByVal Node2a As Integer, ByVal Node2b As Integer, _
    ByRef ResultX As Double, ByRef ResultY As Double, ByRef ResultZ As Double)
        ' Builds the edge vector from node a to node b for each pair and returns their cross
        ' product through the ByRef outputs. Swapping the two pairs flips the sign of the result,
        ' and so does swapping a and b within one pair.
        Dim Dir1X As Double = Me(Node1b, False) - Me(Node1a, False)
        Dim Dir1Y As Double = YGlobal(Node1b, False) - YGlobal(Node1a, False)
        Dim Dir1Z As Double = ZGlobal(Node1b, False) - ZGlobal(Node1a, False)
        Dim Dir2X As Double = Me(Node2b, False) - Me(Node2a, False)
        Dim Dir2Y As Double = YGlobal(Node2b, False) - YGlobal(Node2a, False)
        Dim Dir2Z As Double = ZGlobal(Node2b, False) - ZGlobal(Node2a, False)
        CommonCode.CrossProduct(Dir1X, Dir1Y, Dir1Z, Dir2X, Dir2Y, Dir2Z, ResultX, ResultY, ResultZ)
    End Sub

    Public Function ConvertDOFToFieldValue(ByVal DOFNo As Integer) As FieldValueType
        ' Maps a 1-based degree-of-freedom number to its field value for the current analysis
        ' type. A DOF number outside the listed range for a supported type matches no If, so the
        ' function ends without a Return and yields the enum's default value. Any other analysis
        ' type throws.
        Select Case AnalysisType
            Case AnalysisTypeType.Static2D, AnalysisTypeType.StaticAxi
                If DOFNo = 1 Then Return FieldValueType.DisplacementX
                If DOFNo = 2 Then Return FieldValueType.DisplacementY
                If DOFNo = 3 Then Return FieldValueType.RotationZ
            Case AnalysisTypeType.Static3D
                If DOFNo = 1 Then Return FieldValueType.DisplacementX
                If DOFNo = 2 Then Return FieldValueType.DisplacementY
                If DOFNo = 3 Then Return FieldValueType.DisplacementZ
                If DOFNo = 4 Then Return FieldValueType.RotationX
                If DOFNo = 5 Then Return FieldValueType.RotationY
                If DOFNo = 6 Then Return FieldValueType.RotationZ
            Case Else : Throw New System.Exception("E234523")
        End Select
    End Function
    Public Function IsMidSide(ByVal NodeID As Integer) As Boolean
        ' Uses only the first element connected to the node. The node is mid-side exactly when its
        ' slot in that element is not a corner slot. If the node has no connected element, the (0)
        ' index fails before the loop runs.
        Dim Connections As ArrayList = ElementsConnectedToNode(NodeID)
        Dim ElemID As Integer = CInt(ElementsConnectedToNode(NodeID)(0))
        ' Scans slots 1 to EType of that element. Finding no slot that holds NodeID falls through
        ' to the exception below.
        For i As Integer = 1 To element(ElemID).EType
            If element(ElemID)(i) = NodeID Then Return Not (element(ElemID).IsCorner(i))
        Next i
        Throw New System.Exception("E298134")
    End Function

    Public Function HasRadiations() As Boolean
        ' Radiation counts only for the two 3D thermal analysis types, and even then only when the
        ' selection properties define radiation.
        Return (AnalysisType = AnalysisTypeType.ThermalSteady3D Or AnalysisType = AnalysisTypeType.ThermalTransient3D) _
        AndAlso SelectionProperties.HasRadiations
    End Function

    Public Function DecideEigenSolver() As EigenMatrixSolverType
        ' Modal types always use the direct solver, and buckling and MaxCode always use the
        ' iterative one. The user's EigenMatrixSolver setting applies only to other analysis
        ' types, with UNSPECIFIED resolved to ITERATIVE.
        Select Case AnalysisType
            Case AnalysisTypeType.ModalBeam2D, AnalysisTypeType.Modal2D, AnalysisTypeType.Modal3D3, AnalysisTypeType.Modal3D6
                Return EigenMatrixSolverType.DIRECT
            Case AnalysisTypeType.BucklingBeam2D, AnalysisTypeType.MaxCode
                Return EigenMatrixSolverType.ITERATIVE
        End Select
        If Me.EigenMatrixSolver = EigenMatrixSolverType.UNSPECIFIED Then
            Return EigenMatrixSolverType.ITERATIVE
        Else : Return Me.EigenMatrixSolver
        End If
    End Function


    Public Sub MergeFrom(ByVal incomingModel As ModelData, ByVal geometryIdMap As Dictionary(Of Integer, Integer))

        ' The counts are read before MergeMesh runs, so the node properties, coupled DOFs,
        ' selections, load cases and initial conditions are merged using the totals the existing
        ' model had before the incoming mesh was added.
        Dim OldNNGESGlobal As Integer = NNGESGlobal
        Dim OldNEGESGlobal As Integer = NEGESGlobal

        'Me == existing model
        'incomingModel == new model that will be added to existing model
        With incomingModel
            Me.Materials.MergeFrom(.Materials)
            ' Components must be merged before the mesh, because MergeMesh needs the geometry ID
            ' update map that this merge returns.
            Dim geometryIdUpdateMap As Dictionary(Of Integer, Integer) = Me.Components.MergeFrom(.Components, geometryIdMap)
            MeshTools.MergeMesh(Me, incomingModel, geometryIdUpdateMap)

            Me.NodeProperties.MergeFrom(.NodeProperties, OldNNGESGlobal)
            Me.CoupledDOFs.MergeFrom(.CoupledDOFs, OldNNGESGlobal)
            Me.NamedSelections.MergeFrom(.NamedSelections, OldNNGESGlobal, OldNEGESGlobal, geometryIdMap)
            Me.SelectionProperties.MergeFrom(.SelectionProperties)
            Me.LoadCases.MergeFrom(.LoadCases, OldNNGESGlobal)

            Me.InitialConditions.MergeFrom(.InitialConditions, OldNNGESGlobal)

            ' Gravity and centrifugal force are taken from the incoming model only when the
            ' existing model has none, so an existing setting wins. DeepCopy keeps the two models
            ' from sharing one object.
            If incomingModel.Gravity IsNot Nothing And Me.Gravity Is Nothing Then Me.Gravity = incomingModel.Gravity.DeepCopy
            If incomingModel.CentrifugalForce IsNot Nothing And Me.CentrifugalForce Is Nothing Then Me.CentrifugalForce = incomingModel.CentrifugalForce.DeepCopy

        End With

    End Sub

    Public Sub EditNodeCoordinates_Click()
        ' The undo snapshot is taken before any coordinate changes, and the views are refreshed
        ' afterwards so the moved nodes are redrawn.
        CommonCode.Project.SaveForUndo()
        EditNodeCoordinates(SelectedNodes(False, False))
        CommonCode.WindowView.RefreshAll()
    End Sub
    Public Sub EditNodeCoordinates(ByVal nodes As List(Of Integer))
        ' An empty node list does nothing and opens no dialog.
        If nodes.Count > 0 Then
            'Find out if the X's, Y's and Z's are different. Use them only if the selected nodes share the same values.
            Dim DifferentX As Boolean = False
            Dim DifferentY As Boolean = False
            Dim DifferentZ As Boolean = False
            For Each nodeID As Integer In nodes
                ' Every node is compared with the first selected node. One mismatch on an axis is
                ' enough to leave that axis's field blank in the dialog.
                If Me(nodeID, False) <> Me(nodes(0), False) Then DifferentX = True
                If YGlobal(nodeID, False) <> YGlobal(nodes(0), False) Then DifferentY = True
                If ZGlobal(nodeID, False) <> ZGlobal(nodes(0), False) Then DifferentZ = True
            Next nodeID
            Dim StartValueForXCoord As String
            If DifferentX Then StartValueForXCoord = "" Else StartValueForXCoord = CStr(Me(nodes(0), False))
            Dim StartValueForYCoord As String
            If DifferentY Then StartValueForYCoord = "" Else StartValueForYCoord = CStr(YGlobal(nodes(0), False))
            Dim StartValueForZCoord As String
            If DifferentZ Then StartValueForZCoord = "" Else StartValueForZCoord = CStr(ZGlobal(nodes(0), False))

            Dim result(2) As Double
            Dim result2 As String()

            ' Example: two nodes at X=1 and X=2 that share Y=0 open with X blank and Y "0". If the
            ' user then leaves X blank and enters 5 for Y, only Y changes, to 5 on both nodes.
            result2 = CommonCode.CustomInputBox("Node Coordinates", Nothing, "X", StartValueForXCoord, "Y", StartValueForYCoord, "Z", StartValueForZCoord)
            Dim isX As Boolean
            Dim isY As Boolean
            Dim isZ As Boolean
            ' A Nothing result leaves every coordinate unchanged. Otherwise each axis is applied
            ' on its own: a field that does not parse as a Double under the current culture, such
            ' as a blank one, leaves that coordinate as it was.
            If result2 IsNot Nothing Then
                isX = Double.TryParse(result2(0), result(0))
                isY = Double.TryParse(result2(1), result(1))
                isZ = Double.TryParse(result2(2), result(2))
                For Each NodeID As Integer In nodes
                    If isX Then Me(NodeID, False) = result(0)
                    If isY Then YGlobal(NodeID, False) = result(1)
                    If isZ Then ZGlobal(NodeID, False) = result(2)
                Next NodeID

            End If
        End If

    End Sub

    Public Function ShapeMeaning(ByVal ShapeID As ShapeType) As String
        ' Labels an element shape for the current analysis type. The same shape can get different
        ' labels: LINE2 is "beam/truss" in Static2D, "truss" in Modal2D, "fin" in the thermal
        ' types and "resistor" in DCCurrent3D. Any combination of analysis type and shape not
        ' listed here falls out of both Select blocks to the empty string at the end.
        Select Case AnalysisType
            Case AnalysisTypeType.Static2D
                Select Case ShapeID
                    Case ShapeType.LINE2 : Return "beam/truss"
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                        Return "plane"
                End Select
            Case AnalysisTypeType.StaticAxi
                Select Case ShapeID
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                        Return "solid"
                End Select
            Case AnalysisTypeType.Static3D
                Select Case ShapeID
                    Case ShapeType.LINE2 : Return "beam/truss"
                    Case ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                        Return "shell"
                    Case ShapeType.TET4, ShapeType.TET10, ShapeType.PYR5, ShapeType.PYR13, _
                    ShapeType.WEDGE6, ShapeType.WEDGE15, ShapeType.HEX8, ShapeType.HEX20
                        Return "solid"
                End Select
            Case AnalysisTypeType.EigenBeam2D
                Select Case ShapeID
                    Case ShapeType.LINE2 : Return "beam"
                End Select
            Case AnalysisTypeType.Eigen2D
                Select Case ShapeID
                    Case ShapeType.LINE2 : Return "truss"
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8
                        Return "plane"
                End Select
            Case AnalysisTypeType.HelmholtzMembrane
                Select Case ShapeID
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8
                        Return "membrane"
                End Select
            Case AnalysisTypeType.Eigen3D3
                Select Case ShapeID
                    Case ShapeType.LINE2 : Return "truss"
                    Case ShapeType.TET4, ShapeType.TET10, ShapeType.PYR5, ShapeType.PYR13, _
                    ShapeType.WEDGE6, ShapeType.WEDGE15, ShapeType.HEX8, ShapeType.HEX20
                        Return "solid"
                End Select
            Case AnalysisTypeType.Eigen3D6
                Select Case ShapeID
                    Case ShapeType.LINE2 : Return "beam"
                    Case ShapeType.QUAD8 : Return "shell"
                End Select
            Case AnalysisTypeType.ModalBeam2D
                Select Case ShapeID
                    Case ShapeType.LINE2 : Return "beam"
                End Select
            Case AnalysisTypeType.Modal2D
                Select Case ShapeID
                    Case ShapeType.LINE2 : Return "truss"
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8
                        Return "plane"
                End Select
            Case AnalysisTypeType.Modal3D3
                Select Case ShapeID
                    Case ShapeType.LINE2 : Return "truss"
                    Case ShapeType.TET4, ShapeType.TET10, ShapeType.PYR5, ShapeType.PYR13, _
                    ShapeType.WEDGE6, ShapeType.WEDGE15, ShapeType.HEX8, ShapeType.HEX20
                        Return "solid"
                End Select
            Case AnalysisTypeType.Modal3D6
                Select Case ShapeID
                    Case ShapeType.LINE2 : Return "beam"
                End Select
            Case AnalysisTypeType.DynResp2D
                Select Case ShapeID
                    Case ShapeType.LINE2 : Return "truss"
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                        Return "plane"
                End Select
            Case AnalysisTypeType.DynRespAxi
                Select Case ShapeID
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                        Return "solid"
                End Select
            Case AnalysisTypeType.DynResp3D
                Select Case ShapeID
                    Case ShapeType.LINE2 : Return "truss"
                    Case ShapeType.TET4, ShapeType.HEX8 : Return "solid"
                End Select
            Case AnalysisTypeType.ThermalSteady3D
                Select Case ShapeID
                    Case ShapeType.LINE2, ShapeType.LINE3 : Return "fin"
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                        Return "shell"
                    Case ShapeType.TET4, ShapeType.TET10, ShapeType.PYR5, ShapeType.PYR13, _
                    ShapeType.WEDGE6, ShapeType.WEDGE15, ShapeType.HEX8, ShapeType.HEX20
                        Return "solid"
                End Select
            Case AnalysisTypeType.ThermalTransient3D
                Select Case ShapeID
                    Case ShapeType.LINE2, ShapeType.LINE3 : Return "fin"
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                        Return "shell"
                    Case ShapeType.TET4, ShapeType.WEDGE6, ShapeType.HEX8
                        Return "solid"
                End Select
            Case AnalysisTypeType.PotentialFlow2D
                Select Case ShapeID
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8
                        Return "plane"
                End Select
            Case AnalysisTypeType.NonNewtonianVelocity
                Select Case ShapeID
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8
                        Return "conduit section"
                End Select
            Case AnalysisTypeType.NavierStokes2D
                Select Case ShapeID
                    Case ShapeType.TRI6, ShapeType.QUAD8 : Return "plane"
                End Select
            Case AnalysisTypeType.NavierStokesAxi
                Select Case ShapeID
                    Case ShapeType.TRI6, ShapeType.QUAD8 : Return "volume"
                End Select
            Case AnalysisTypeType.PotentialFlow3D
                Select Case ShapeID
                    Case ShapeType.HEX8 : Return "volume"
                End Select
            Case AnalysisTypeType.DCCurrent3D
                Select Case ShapeID
                    Case ShapeType.LINE2 : Return "resistor"
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.QUAD9
                        Return "shell"
                    Case ShapeType.TET4, ShapeType.TET10, ShapeType.PYR5, ShapeType.PYR13, _
                    ShapeType.WEDGE6, ShapeType.WEDGE15, ShapeType.HEX8, ShapeType.HEX20
                        Return "conductor"
                End Select
            Case AnalysisTypeType.ElectroStatic2D
                Select Case ShapeID
                    Case ShapeType.TRI3, ShapeType.QUAD4 : Return "plane"
                End Select
            Case AnalysisTypeType.ElectroStatic3D
                Select Case ShapeID
                    Case ShapeType.TET4, ShapeType.TET10, ShapeType.PYR5, ShapeType.PYR13, ShapeType.WEDGE6, _
                    ShapeType.WEDGE15, ShapeType.HEX8, ShapeType.HEX20
                        Return "volume"
                End Select
            Case AnalysisTypeType.MagnetoStatic2D
                Select Case ShapeID
                    Case ShapeType.TRI3, ShapeType.QUAD4 : Return "plane"
                End Select
            Case AnalysisTypeType.HelmholtzAcoustic2D
                Select Case ShapeID
                    Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8 : Return "plane"
                End Select
            Case AnalysisTypeType.HelmholtzAcoustic3D
                Select Case ShapeID
                    Case ShapeType.TET4, ShapeType.WEDGE6, ShapeType.HEX8 : Return "volume"
                End Select
            Case AnalysisTypeType.BucklingBeam2D
                Select Case ShapeID
                    Case ShapeType.LINE2 : Return "beam"
                End Select
            Case AnalysisTypeType.MaxCode
                Select Case ShapeID
                    Case ShapeType.LINE2 : Return "truss"
                    Case ShapeType.TET4, ShapeType.TET10, ShapeType.PYR5, ShapeType.PYR13, _
                     ShapeType.WEDGE6, ShapeType.WEDGE15, ShapeType.HEX8, ShapeType.HEX20
                        Return "solid"
                End Select
        End Select
        ' An empty string means that this shape has no listed meaning under the current analysis
        ' type.
        Return ""
    End Function

    Public Sub BoundingBox(ByRef X1 As Double, ByRef Y1 As Double, ByRef Z1 As Double, _
    ByRef X2 As Double, ByRef Y2 As Double, ByRef Z2 As Double, ByVal includeInvisible As Boolean)
        ' The box covers only visible nodes unless includeInvisible is True. A model with no nodes
        ' returns a zero-size box at the origin.
        If NNGESGlobal >= 1 Then
            ' The starting values are huge sentinels, so that the first node counted replaces each
            ' one. If nodes exist but none of them is counted, the outputs stay at the sentinels,
            ' with each minimum larger than its maximum.
            X1 = 1.23E+202 : Y1 = 1.23E+202
            Z1 = 1.23E+202
            X2 = -1.23E+202 : Y2 = -1.23E+202
            Z2 = -1.23E+202
            For i As Integer = 1 To NNGESGlobal
                ' Node IDs are 1-based and run up to NNGESGlobal.
                If NodeVisible(i) Or includeInvisible = True Then
                    If Me(i, False) < X1 Then X1 = Me(i, False)
                    If YGlobal(i, False) < Y1 Then Y1 = YGlobal(i, False)
                    If ZGlobal(i, False) < Z1 Then Z1 = ZGlobal(i, False)
                    If Me(i, False) > X2 Then X2 = Me(i, False)
                    If YGlobal(i, False) > Y2 Then Y2 = YGlobal(i, False)
                    If ZGlobal(i, False) > Z2 Then Z2 = ZGlobal(i, False)
                End If
            Next i
        Else
            X1 = 0 : Y1 = 0 : Z1 = 0 : X2 = 0 : Y2 = 0 : Z2 = 0
        End If
    End Sub
    Private Sub RotationCenter(ByRef X As Double, ByRef Y As Double, ByRef Z As Double)
        ' Takes the centre of the box around the visible nodes. Example: X from -2 to 6 gives X =
        ' 2. With no visible nodes, the opposite sentinels cancel and give 0.
        Dim x1, y1, z1, x2, y2, z2 As Double
        BoundingBox(x1, y1, z1, x2, y2, z2, False)
        X = (x1 + x2) / 2 : Y = (y1 + y2) / 2 : Z = (z1 + z2) / 2
    End Sub

    Public Sub InvalidateOutsideFaces()
        ' Clearing the cache makes the next OutsideFaces call rebuild it. This must be called
        ' after element visibility or the mesh changes, or OutsideFaces will keep returning faces
        ' for the old state.
        OutsideFaceList = Nothing
    End Sub
    Public Function OutsideFaces() As ArrayList
        ' The cached list is built on first use from the currently visible elements, and later
        ' calls return that same list.
        If OutsideFaceList Is Nothing Then
            Dim VisibleElemIDs As New List(Of Integer)
            For r As Integer = 1 To NEGESGlobal
                If element(r).Visible() Then VisibleElemIDs.Add(r)
            Next r
            OutsideFaceList = FindOutSideFaces(VisibleElemIDs)
        End If
        Return OutsideFaceList
    End Function
    Public Function FindOutSideFaces(ByVal elementList As List(Of Integer)) As ArrayList
        ' This local list shadows the OutsideFaceList field, so calling this method directly never
        ' touches the cache held for OutsideFaces.
        Dim OutsideFaceList As New ArrayList

        'Determine boundary faces of the remaining elements
        Dim Matched As Boolean
        Dim Matched2 As Boolean
        Dim nd As Integer
        Dim dir As Boolean
        Dim PresentElemAttachedToNode() As ArrayList
        ' Holds, for each node, the elements from elementList that use it. Index 0 is unused
        ' because node IDs start at 1. Elements outside the list are ignored, so a face shared
        ' only with a hidden element counts as outside.
        ReDim PresentElemAttachedToNode(NNGESGlobal)
        For i As Integer = 1 To NNGESGlobal
            PresentElemAttachedToNode(i) = New ArrayList
        Next i
        For Each r As Integer In elementList
            For i As Integer = 1 To element(r).EType
                PresentElemAttachedToNode(element(r)(i)).Add(r)
            Next i
        Next r
        For Each r As Integer In elementList
            With element(r)
                ' Only volume elements are checked for shared faces. Every face of any other
                ' element is reported as outside.
                If .IsVolume Then
                    Dim WthdnLastNode As Integer
                    For Each FaceID As Integer In .FaceIDs
                        Matched = False
                        ' A face is shared when some other element L, found through the face's
                        ' first corner node, also uses every remaining corner node of that face.
                        ' Mid-side nodes are not compared. Example: two HEX8 elements sharing one
                        ' face give 10 outside faces instead of 12.
                        For Each L As Integer In PresentElemAttachedToNode(element(r)(.FaceCornerNode(1, FaceID)))
                            If L <> r Then
                                Matched2 = True
                                WthdnLastNode = .NumFaceCornerNodes(FaceID)
                                'Match whether each of the remaining nodes of the
                                'withdrawn element face lies in the generated element
                                For FaceNode As Integer = 2 To WthdnLastNode
                                    dir = False
                                    nd = element(r)(.FaceCornerNode(FaceNode, FaceID))
                                    For Each m As Integer In PresentElemAttachedToNode(nd)
                                        If m = L Then
                                            dir = True
                                            Exit For
                                        End If
                                    Next m
                                    ' The face fails to match L as soon as one of its corner nodes
                                    ' is not used by L. The loop then moves on to the next
                                    ' candidate element.
                                    If dir Then
                                    Else
                                        Matched2 = False : Exit For
                                    End If
                                Next FaceNode
                                If Matched2 Then Matched = True : Exit For
                            End If
                        Next L
                        ' A face that no other listed element shares is recorded as an AFace
                        ' holding the element ID and face ID.
                        If Matched Then
                        Else
                            OutsideFaceList.Add(New AFace(r, FaceID))
                        End If
                    Next FaceID
                Else
                    For Each FaceID As Integer In element(r).FaceIDs
                        OutsideFaceList.Add(New AFace(r, FaceID))
                    Next FaceID
                End If
            End With
        Next r
        Return OutsideFaceList
    End Function


    Public Function CompareSolution(ByVal TrialModel As ModelData, ByRef CorrectMatch As Boolean) As String
        Dim msg As New System.Text.StringBuilder
        ' Each result set's comparer prefixes its lines with this newline-plus-tab string. Because
        ' CorrectMatch depends only on the message being empty, each comparer must append nothing
        ' when its results match.
        Dim lineMessageBegin As String = vbCrLf + vbTab
        msg.Append(FieldValues.CompareSolution(TrialModel.FieldValues, lineMessageBegin, False))

        msg.Append(ReactionForces.CompareSolution(TrialModel.ReactionForces, NNGESGlobal, lineMessageBegin))

        msg.Append(LoadCases.CompareSolution(TrialModel.LoadCases, NNGESGlobal, lineMessageBegin))
        msg.Append(Modes.CompareSolution(TrialModel.Modes, lineMessageBegin))
        msg.Append(TimeSteps.CompareSolution(TrialModel.TimeSteps, NNGESGlobal, lineMessageBegin))
        If Me.SolveStats IsNot Nothing Then
            ' The label is padded to 50 characters so the solving-time verdict lines up with the
            ' other report lines.
            lineMessageBegin = (lineMessageBegin + "Solving time").PadRight(50)
            If TrialModel.SolveStats IsNot Nothing Then
                ' DateDiff counts whole seconds, so sub-second runs compare as 0. Any trial that
                ' reaches 1s is then flagged, because 1 > 0 * 1.5.
                Dim secondsCurrent As Long = DateDiff(DateInterval.Second, Me.SolveStats.StartTime, Me.SolveStats.EndTime)
                Dim secondsTrial As Long = DateDiff(DateInterval.Second, TrialModel.SolveStats.StartTime, TrialModel.SolveStats.EndTime)
                ' Timing is reported only when it grows by more than half. Example: current 10s
                ' and trial 16s is flagged, since 16 > 15, but a trial of exactly 15s is not.
                ' Timing is checked only when this model has solve statistics, and a trial without
                ' them is reported as "Absent".
                If secondsTrial > secondsCurrent * 1.5 Then
                    msg.Append(lineMessageBegin + "Slower. ")
                    msg.Append("Was " + CStr(secondsCurrent) + "s, is now " + CStr(secondsTrial) + "s")
                End If
            Else
                msg.Append(lineMessageBegin + "Absent")
            End If
        End If
        ' Any appended text, a timing note included, makes the match fail. Only an empty report
        ' gives "  OK" and sets CorrectMatch to True.
        If msg.Length = 0 Then
            msg.Append("  OK") : CorrectMatch = True
        Else
            CorrectMatch = False
        End If
        Return msg.ToString
    End Function

    Private Function AreaUnder(ByVal ElemID As Integer, ByRef Node1 As Integer, ByRef Node2 As Integer) As Double
        ' Uses only the X and Y coordinates, so the result is the area in the x-y plane.
        Dim x1 As Double = Me(element(ElemID)(Node1), False)
        Dim y1 As Double = YGlobal(element(ElemID)(Node1), False)
        Dim x2 As Double = Me(element(ElemID)(Node2), False)
        Dim y2 As Double = YGlobal(element(ElemID)(Node2), False)
        ' Signed trapezoid area between the edge and the x axis, equal to (x2-x1)*(y1+y2)/2. It is
        ' negative when the edge runs toward smaller X.
        AreaUnder = (x2 - x1) * y2 + (y1 - y2) * (x2 - x1) / 2.0#
    End Function


    Private Function AreaOfTriangle(ByVal ElemID As Integer, _
     ByRef Node1 As Integer, ByRef Node2 As Integer, ByRef Node3 As Integer) As Double
        ' Sums the three trapezoids along the path 1→3→2→1, giving the shoelace area. Example:
        ' nodes (0,0), (1,0), (0,1) give 0 + 0.5 + 0 = 0.5. The result is positive when nodes 1,
        ' 2, 3 run counterclockwise, and negative when they run clockwise.
        AreaOfTriangle = AreaUnder(ElemID, Node1, Node3) + AreaUnder(ElemID, Node3, Node2) + _
         AreaUnder(ElemID, Node2, Node1)
    End Function


End Class
