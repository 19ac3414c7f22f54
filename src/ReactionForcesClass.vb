''' <summary>
''' Stores reaction values per node and load type in a NodePropertyCollection, reached through the
''' default Value property. It also acts as a manager-tree node whose Sum menu item opens
''' frmReactionForces on that collection. The values are written inside a "reactions" element only
''' when there are any, and read back from that child when present, after which the navigator
''' returns to the parent. CompareSolution first finds MaxVal, the largest absolute force or moment
''' component over nodes 1 to numberOfNodes, and passes it to CommonCode.CompValues. For each of the
''' six components with a nonzero worst error, it appends that node, the percent error, and the old
''' and new values.
''' </summary>
Friend Class ReactionForcesClass
    Implements IManagerNodeOperations

    Dim ReactionForces As New NodePropertyCollection
    Public Function DeepCopy() As ReactionForcesClass
        Dim cpy As New ReactionForcesClass
        cpy.ReactionForces = Me.ReactionForces.DeepCopy()
        Return cpy
    End Function
    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter)
        If ReactionForces.Count() > 0 Then
            Writer.WriteStartElement("reactions")
            ReactionForces.WriteLimlFile(Writer, True, LimlFormatVersion.v8, False, False, False)
            Writer.WriteEndElement()
        End If
    End Sub
    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator)
        If xpiter.Current.MoveToChild("reactions", "") Then
            ReactionForces.ReadLimlFile(xpiter, False, False, False, 8)
            xpiter.Current.MoveToParent()
        End If
    End Sub
    Default Public Property Value(ByVal nodeID As Integer, ByVal Type As PointLoadType) As Double
        Get
            Return ReactionForces(nodeID, Type)
        End Get
        Set(ByVal value As Double)
            ReactionForces(nodeID, Type) = value
        End Set
    End Property
    Public Function IsEmpty() As Boolean
        Return ReactionForces.Count() = 0
    End Function
    Public Function ManagerTreeNode() As Windows.Forms.TreeNode
        Dim RefCoordNode As New ManagerCustomTreeNode("Reaction Forces", Me)
        RefCoordNode.ImageIndex = 4
        RefCoordNode.SelectedImageIndex = 4
        Return RefCoordNode
    End Function
    Public Function GetMenu() As Windows.Forms.ContextMenuStrip Implements Lisa8.IManagerNodeOperations.GetMenu
        Dim temp As New ContextMenuStrip
        temp.Items.Add("Sum", Nothing, AddressOf Sum_Click)
        ManagerCustomTreeNode.SetLastMenuItemToDefault(temp)
        Return temp
    End Function
    Private Sub Sum_Click()
        frmReactionForces.SetupForm(ReactionForces)
        frmReactionForces.ShowDialog()
    End Sub
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements Lisa8.IManagerNodeOperations.StoreExpandedState
    End Sub
    Public Sub Activate() Implements Lisa8.IManagerNodeOperations.Activate
    End Sub
    Public Function CompareSolution(ByVal trialReactionForces As ReactionForcesClass, _
                                    ByVal numberOfNodes As Integer, ByVal leadingText As String) As String
        Dim err As Double, CompString As String, MaxNode As Integer, MaxVal As Double
        Dim testSet As New List(Of PointLoadType)
        testSet.Add(PointLoadType.ForceX)
        testSet.Add(PointLoadType.ForceY)
        testSet.Add(PointLoadType.ForceZ)
        testSet.Add(PointLoadType.MomX)
        testSet.Add(PointLoadType.MomY)
        testSet.Add(PointLoadType.MomZ)
        For n As Integer = 1 To numberOfNodes
            For Each t As PointLoadType In testSet
                MaxVal = Math.Max(MaxVal, Math.Abs(ReactionForces(n, t)))
            Next
        Next
        For Each t As PointLoadType In testSet
            CompString = leadingText + _
                NodePropertyCollection.APointLoad.TypeToTypeName(t) & " "
            CompString = CompString.PadRight(50)
            err = 0
            For n As Integer = 1 To numberOfNodes
                Dim testErr As Double = CommonCode.CompValues( _
                    ReactionForces(n, t), _
                    trialReactionForces.Value(n, t), _
                    MaxVal)
                If testErr > err Then
                    err = testErr
                    MaxNode = n
                End If
            Next
            If err > 0 Then
                CompareSolution = CompareSolution & CompString

                CompareSolution = CompareSolution & _
                    Math.Round(err * 100, 4) & "% error at node " _
                    & MaxNode

                CompareSolution = CompareSolution & " was " & _
                    ResultToText(ReactionForces(MaxNode, t))
                CompareSolution = CompareSolution & ", is now " & _
                    ResultToText(trialReactionForces.Value(MaxNode, t))
            End If
        Next
        Return CompareSolution
    End Function
End Class
