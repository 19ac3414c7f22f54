' Classifies the model's analysis type as 2D, axisymmetric or 3D, and handles cyclic symmetry
' through one spCyclicSymmetry selection property. That property is cached in CyclicSymmetryObject
' by CyclicSymmetryInitialiseForSolver or CyclicTransformAngles. The pair, axis, master-count and
' "Fast" queries read that cache, so one of those two must run first. HasCyclicSymmetry and
' NumberOfCyclicSegments look the property up afresh instead. The slave direction is cached in
' ClockWiseSlaves behind the ClockwiseSlavesValid flag.
Imports System
Imports System.Math

Partial Friend Class ModelData
    Inherits ModelDataBase

    Public Function Is2D() As Boolean
        Select Case AnalysisType
            Case AnalysisTypeType.Static2D, AnalysisTypeType.EigenBeam2D, AnalysisTypeType.ModalBeam2D, AnalysisTypeType.HelmholtzAcoustic2D, AnalysisTypeType.NavierStokes2D, AnalysisTypeType.Eigen2D, AnalysisTypeType.Modal2D, AnalysisTypeType.DynResp2D, AnalysisTypeType.PotentialFlow2D, AnalysisTypeType.NonNewtonianVelocity, AnalysisTypeType.ElectroStatic2D, AnalysisTypeType.MagnetoStatic2D, AnalysisTypeType.HelmholtzMembrane, AnalysisTypeType.BucklingBeam2D
                Is2D = True
            Case Else
                Is2D = False
        End Select
    End Function

    Public Function IsAxisymmetric() As Boolean
        Select Case AnalysisType
            Case AnalysisTypeType.StaticAxi, AnalysisTypeType.DynRespAxi, AnalysisTypeType.NavierStokesAxi
                Return True
        End Select
        Return False
    End Function

    Public Function Is3D() As Boolean
        ' Any analysis type not listed as 2D or axisymmetric counts as 3D.
        Is3D = Not (Is2D() Or IsAxisymmetric())
    End Function

    Public Sub CyclicSymmetryInitialiseForSolver(Optional ByRef NewCoupledDOFs As CoupledDofCollection = Nothing, Optional ByRef NewNodeProps As NodePropertyCollection = Nothing)
        ' Refreshes the cache. With no cyclic property, the cache becomes Nothing and the pair and
        ' constraint generation is skipped.
        CyclicSymmetryObject = CType(SelectionProperties.FindByType(GetType(spCyclicSymmetry)), spCyclicSymmetry)
        If CyclicSymmetryObject Is Nothing = False Then
            CyclicSymmetryObject.GenerateCyclicSymmetryNodePairs(Me)
            CyclicSymmetryObject.GenerateCyclicSymmetryConstraints(Me, NewCoupledDOFs, NewNodeProps)
        End If
    End Sub

    ''' <summary>
    ''' The code below uses MS as 0 or 1 for the two nodes of a pair, and PairNo runs from 1 to
    ''' NumberOfMasters.
    ''' </summary>
    Public ReadOnly Property CyclicSymmetryNodes(ByVal MS As Integer, ByVal PairNo As Integer) As Integer
        Get
            Return CyclicSymmetryObject(MS, PairNo)
        End Get
    End Property

    Public Function AreCyclicSymmetrySlavesClockwise() As Boolean
        Dim angle As Double
        Dim RotPointLoadType As PointLoadType

        ' Axis 1, 2 or 3 selects the X, Y or Z rotation transform property. Any other axis leaves
        ' the default value.
        Select Case CyclicSymmetryObject.Axis
            Case 1
                RotPointLoadType = PointLoadType.TransformRX
            Case 2
                RotPointLoadType = PointLoadType.TransformRY
            Case 3
                RotPointLoadType = PointLoadType.TransformRZ
        End Select

        ' Returns the cached answer; the axis mapping above still runs first.
        If ClockwiseSlavesValid Then
            Return ClockWiseSlaves
        End If

        If HasCyclicSymmetry Then
            ' Only the first pair whose two nodes differ decides the result. If every pair shares
            ' one node, angle stays 0 and the result is counterclockwise.
            For PairNo As Integer = 1 To CyclicSymmetryObject.NumberOfMasters
                If CyclicSymmetryNodes(0, PairNo) <> CyclicSymmetryNodes(1, PairNo) Then
                    angle = NodePropertyValue(CyclicSymmetryNodes(1, PairNo), RotPointLoadType) - NodePropertyValue(CyclicSymmetryNodes(0, PairNo), RotPointLoadType)
                    ' Wraps the difference into -180..180. For example, 350 minus 10 gives 340,
                    ' which becomes -20 and so means clockwise.
                    If angle > 180 Then angle = angle - 360
                    If angle < -180 Then
                        angle = 360 + angle
                    End If
                    Exit For
                End If
            Next PairNo
        Else
            ' Calling this without a cyclic symmetry property is treated as an error.
            Debug.Assert(False)
            Throw New Exception("E657110")
        End If

        If angle < 0 Then
            ClockWiseSlaves = True
        Else
            ClockWiseSlaves = False
        End If

        ClockwiseSlavesValid = True
        Return ClockWiseSlaves
    End Function



    Public Sub BuildUnconnectedStructureFromCyclicSymmetry(ByVal NumSegments As Integer)
        Dim OrigNumNodes As Integer
        Dim OrigNumElements As Integer
        Dim SegmentNum As Integer
        Dim NodeNo As Integer
        Dim xAngle As Double
        Dim yAngle As Double
        Dim zAngle As Double
        Dim ElemNo As Integer
        Dim ElemNodeNo As Integer
        Dim New_element_node(20) As Integer

        ' Counts are captured first because NNGESGlobal and NEGESGlobal grow as copies are added.
        OrigNumNodes = NNGESGlobal
        OrigNumElements = NEGESGlobal
        ' Segment 0 is the existing mesh, so only segments 1 to NumSegments-1 are added. The angle
        ' divides by the cached segment count, not by the argument. With 6 segments, segment 2 is
        ' rotated 120 degrees; the other two angles stay 0.
        For SegmentNum = 1 To (NumSegments - 1)
            Select Case CyclicSymmetryObject.Axis
                Case 1
                    xAngle = 360 * SegmentNum / CyclicSymmetryObject.NumSegments
                Case 2
                    yAngle = 360 * SegmentNum / CyclicSymmetryObject.NumSegments
                Case 3
                    zAngle = 360 * SegmentNum / CyclicSymmetryObject.NumSegments
            End Select

            'Make new node positions by replicating and rotating segment 0 nodes to the new location
            For NodeNo = 1 To OrigNumNodes
                MeshTools.CopyNode(Me, NodeNo, False)
                ' The copy just made is the highest-numbered node, and it is rotated about the
                ' origin.
                MeshTools.RotateNode(Me, NNGESGlobal, xAngle, yAngle, zAngle, 0, 0, 0)
            Next NodeNo

            'Make a new element for each segment 0 element, connected to the corresponding nodes of the new segment
            For ElemNo = 1 To OrigNumElements
                For ElemNodeNo = 1 To element(ElemNo).EType
                    ' Nodes are copied in order, so node n of segment s has the number n +
                    ' OrigNumNodes*s. With 100 original nodes, node 7 in segment 2 becomes 207.
                    ' EType serves as the node count, which the array caps at 20.
                    New_element_node(ElemNodeNo) = element(ElemNo)(ElemNodeNo) + OrigNumNodes * SegmentNum
                Next ElemNodeNo
                ' The duplicate is appended as element NEGESGlobal, and its connectivity is then
                ' overwritten with the shifted node numbers.
                AddDuplicateElement(ElemNo)
                For ElemNodeNo = 1 To element(ElemNo).EType
                    ElementNode(NEGESGlobal, ElemNodeNo) = New_element_node(ElemNodeNo)
                Next ElemNodeNo
            Next ElemNo

        Next SegmentNum

    End Sub


    Public Function HasCyclicSymmetry() As Boolean
        Return CBool(Not SelectionProperties.FindByType(GetType(spCyclicSymmetry)) Is Nothing)
    End Function

    Public Function NumberOfCyclicMasters() As Integer
        Return CyclicSymmetryObject.NumberOfMasters
    End Function

    Public Function NumberOfCyclicSegments() As Integer
        Dim s As spCyclicSymmetry = CType(Me.SelectionProperties.FindByType(GetType(spCyclicSymmetry)), spCyclicSymmetry)
        Return s.NumSegments
    End Function

    Public Function NumberOfCyclicSegmentsFast() As Integer
        Return CyclicSymmetryObject.NumSegments
    End Function

    Public Function CyclicAxisFast() As Integer
        Return CyclicSymmetryObject.Axis
    End Function

    Public ReadOnly Property CyclicNumOutputSegments() As Integer
        Get
            If HasCyclicSymmetry() Then
                ' An output count of 0 means all segments are output. Without cyclic symmetry, the
                ' result is 1.
                If CyclicSymmetryObject.NumOutputSegments = 0 Then
                    Return CyclicSymmetryObject.NumSegments
                Else
                    Return CyclicSymmetryObject.NumOutputSegments
                End If
            End If
            Return 1
        End Get
    End Property

    Public Sub CyclicTransformAngles(ByVal angles(,) As Double)
        ' Also refreshes the cache, like the solver initialisation.
        CyclicSymmetryObject = CType(SelectionProperties.FindByType(GetType(spCyclicSymmetry)), spCyclicSymmetry)
        If CyclicSymmetryObject Is Nothing = False Then
            CyclicSymmetryObject.NodeTransformAngles(angles, Me)
        End If
    End Sub

End Class
