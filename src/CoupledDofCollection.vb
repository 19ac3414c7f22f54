''' <summary>
''' Stores master/slave degree-of-freedom coupling pairs in a 1-based array that grows as needed,
''' with NumberOfPairs marking the last live entry. Pairs are identified by slave node plus slave
''' DOF: AddSafe, Delete(key) and the editing rows all match on that pair, while Add accepts
''' anything. Add, AddSafe, Clear and Delete set a Manager dirty flag, and ManagerTreeNodes clears
''' it, so a view can poll DoesItNeedToRefreshManager. Pairs come in from the dialog (AddUI), from
''' XML "couple" elements (ReadLimlFile) or from another collection (MergeFrom), and go out through
''' WriteLimlFile and GetEditingRows.
''' </summary>
Friend Class CoupledDofCollection
    ''' <summary>
    ''' One pair record; its four fields are written together by Add and read through the indexed
    ''' properties.
    ''' </summary>
    Private Structure ACoupledDOF
        Dim MasterNode As Integer
        Dim SlaveNode As Integer
        Dim MasterDOF As PointLoadType
        Dim SlaveDOF As PointLoadType
    End Structure
    ''' <summary>
    ''' View dirty flags; Manager is the only one, set on changes and cleared by ManagerTreeNodes.
    ''' </summary>
    Private Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure
    ''' <summary>
    ''' Entries 1 to NumberOfPairs are live and index 0 is never used; entries past NumberOfPairs
    ''' are leftovers from Delete or Clear.
    ''' </summary>
    Private AllCoupledDOF() As ACoupledDOF
    Private NumberOfPairs As Integer
    Private ViewChanges As ViewNotificationType

    Public Sub New()
        NumberOfPairs = 0
        ' An upper bound of 10 gives room for ten pairs at indices 1 to 10 before the first
        ' resize.
        ReDim AllCoupledDOF(10)
    End Sub
    Public Sub Add(MasterN As Integer, SlaveN As Integer, MasterD As PointLoadType, SlaveD As PointLoadType)
        ViewChanges.Manager = True
        NumberOfPairs += 1
        ' Capacity doubles from the new count: adding the 11th pair finds 11 > 10 and resizes to
        ' bound 22, room for 22 pairs.
        If NumberOfPairs > UBound(AllCoupledDOF) Then
            ReDim Preserve AllCoupledDOF(NumberOfPairs * 2)
        End If
        ' Writes go through the indexed properties into the new last slot; MasterNode is the
        ' default property.
        MasterNode(NumberOfPairs) = MasterN
        SlaveNode(NumberOfPairs) = SlaveN
        MasterDOF(NumberOfPairs) = MasterD
        SlaveDOF(NumberOfPairs) = SlaveD
    End Sub
    ''' <summary>
    ''' Skips the add when a live pair already has the same slave node and slave DOF, so a slave DOF
    ''' is held by at most one pair; the master side is not compared. The dirty flag is set even
    ''' when nothing is added.
    ''' </summary>
    Public Sub AddSafe(MasterN As Integer, SlaveN As Integer, MasterD As PointLoadType, SlaveD As PointLoadType)
        ViewChanges.Manager = True
        Dim exists As Boolean
        For i As Integer = 1 To Count()
            If AllCoupledDOF(i).SlaveNode = SlaveN And AllCoupledDOF(i).SlaveDOF = SlaveD Then
                exists = True
            End If
        Next
        If Not exists Then
            Add(MasterN, SlaveN, MasterD, SlaveD)
        End If
    End Sub
    Public Sub RemoveNode(nodeID As Integer)
        ' Walks backwards because Delete moves the last entry into the freed slot; that moved
        ' entry has already been checked, so none is skipped. With three pairs, removing at 2
        ' moves entry 3, which was tested at i = 3.
        For i As Integer = Count() To 1 Step -1
            If AllCoupledDOF(i).MasterNode = nodeID Or AllCoupledDOF(i).SlaveNode = nodeID Then
                Delete(i)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Renumbers either end of a pair that refers to oldNodeID, both ends if both match; the dirty
    ''' flag is left as it is.
    ''' </summary>
    Public Sub ChangeNodeID(oldNodeID As Integer, newNodeID As Integer)
        For i As Integer = Count() To 1 Step -1
            If AllCoupledDOF(i).MasterNode = oldNodeID Then
                AllCoupledDOF(i).MasterNode = newNodeID
            End If
            If AllCoupledDOF(i).SlaveNode = oldNodeID Then
                AllCoupledDOF(i).SlaveNode = newNodeID
            End If
        Next
    End Sub
    ''' <summary>
    ''' Only resets the count; old entries stay in the array until later adds overwrite them.
    ''' </summary>
    Public Sub Clear()
        ViewChanges.Manager = True
        NumberOfPairs = 0
    End Sub
    ''' <summary>
    ''' Removes in constant time by copying the last live entry into Index, so pair order is not
    ''' kept; deleting the last entry copies it onto itself. Index must lie in 1 to NumberOfPairs.
    ''' </summary>
    Private Sub Delete(Index As Integer)
        ViewChanges.Manager = True
        AllCoupledDOF(Index) = AllCoupledDOF(NumberOfPairs)
        NumberOfPairs -= 1
    End Sub
    ''' <summary>
    ''' Removes only the first pair whose slave node and slave DOF match the key; with no match
    ''' nothing changes.
    ''' </summary>
    Public Sub Delete(key As CoupledDofKey)
        For i As Integer = 1 To Count()
            If AllCoupledDOF(i).SlaveNode = key.SlaveNode And AllCoupledDOF(i).SlaveDOF = key.SlaveDOF Then
                Delete(i)
                Exit Sub
            End If
        Next
    End Sub
    Public Function Count() As Integer
        Return NumberOfPairs
    End Function
    ''' <summary>
    ''' Default property, so collection(i) reads the master node of pair i. Indices are 1-based and
    ''' not checked against Count: past Count they reach leftover entries, and past the array bound
    ''' they throw IndexOutOfRangeException.
    ''' </summary>
    Default Public Property MasterNode(Index As Integer) As Integer
        Get
            Return AllCoupledDOF(Index).MasterNode
        End Get
        Set(value As Integer)
            AllCoupledDOF(Index).MasterNode = value
        End Set
    End Property
    Public Property SlaveNode(Index As Integer) As Integer
        Get
            Return AllCoupledDOF(Index).SlaveNode
        End Get
        Set(value As Integer)
            AllCoupledDOF(Index).SlaveNode = value
        End Set
    End Property
    Public Property MasterDOF(Index As Integer) As PointLoadType
        Get
            Return AllCoupledDOF(Index).MasterDOF
        End Get
        Set(value As PointLoadType)
            AllCoupledDOF(Index).MasterDOF = value
        End Set
    End Property
    Public Property SlaveDOF(Index As Integer) As PointLoadType
        Get
            Return AllCoupledDOF(Index).SlaveDOF
        End Get
        Set(value As PointLoadType)
            AllCoupledDOF(Index).SlaveDOF = value
        End Set
    End Property
    ''' <summary>
    ''' Clone copies the array element by element, and because ACoupledDOF holds only value fields,
    ''' the copy shares no pair data with the original. The dirty flag is not copied, so it starts
    ''' False.
    ''' </summary>
    Public Function DeepCopy() As CoupledDofCollection
        Dim copy As New CoupledDofCollection()
        copy.AllCoupledDOF = CType(AllCoupledDOF.Clone(), ACoupledDOF())
        copy.NumberOfPairs = NumberOfPairs
        Return copy
    End Function
    ''' <summary>
    ''' Appends every incoming pair with both node numbers shifted by nodeOffset, so pair 3→7 with
    ''' offset 100 becomes 103→107. It goes through Add, so it does not check for duplicates against
    ''' existing pairs.
    ''' </summary>
    Public Sub MergeFrom(incomingCoupledDofs As CoupledDofCollection, nodeOffset As Integer)
        For i As Integer = 1 To incomingCoupledDofs.Count()
            With incomingCoupledDofs.AllCoupledDOF(i)
                Add(.MasterNode + nodeOffset, .SlaveNode + nodeOffset, .MasterDOF, .SlaveDOF)
            End With
        Next
    End Sub

    'TreeView Commands
    'Manager
    Public Function DoesItNeedToRefreshManager() As Boolean
        Return ViewChanges.Manager
    End Function
    ''' <summary>
    ''' Returns one node labelled with the pair count, or an empty list when there are no pairs.
    ''' Building it clears the Manager flag, so DoesItNeedToRefreshManager returns False until the
    ''' next change.
    ''' </summary>
    Public Function ManagerTreeNodes(model As ModelData) As List(Of TreeNode)
        Dim rv As New List(Of TreeNode)
        If Count() > 0 Then
            rv.Add(New ManagerCustomTreeNode("Coupled DOF <" & Count() & " pairs>", New CoupledDofOperations(Me, model)))
        End If
        ViewChanges.Manager = False
        Return rv
    End Function
    ''' <summary>
    ''' selectedNodes must not repeat an ID, because Dictionary.Add throws on a duplicate key. Each
    ''' row is keyed by slave node and slave DOF so that its Delete reaches the matching pair.
    ''' </summary>
    Public Function GetEditingRows(nodes As IEnumerable(Of Integer), selectedNodes As IEnumerable(Of Integer)) As List(Of IEditListRow)
        Dim rv As New List(Of IEditListRow)
        Dim dict As New Dictionary(Of Integer, Integer)
        For Each NodeID As Integer In selectedNodes
            dict.Add(NodeID, 0)
        Next
        Dim row As CoupledDofEditingRow
        ' Nothing means list every pair; otherwise only pairs whose master or slave node appears
        ' in nodes are listed.
        If nodes Is Nothing Then
            For i As Integer = 1 To Count()
                Dim newKey As CoupledDofKey = New CoupledDofKey(AllCoupledDOF(i).SlaveNode, AllCoupledDOF(i).SlaveDOF)
                row = New CoupledDofEditingRow(Me, newKey)
                row.Text = AllCoupledDOF(i).MasterNode
                row.SubItems.Add(NodePropertyCollection.APointLoad.TypeToTypeName(AllCoupledDOF(i).MasterDOF))
                row.SubItems.Add(AllCoupledDOF(i).SlaveNode)
                row.SubItems.Add(NodePropertyCollection.APointLoad.TypeToTypeName(AllCoupledDOF(i).SlaveDOF))
                ' A row is preselected when either of its nodes is among selectedNodes.
                If dict.ContainsKey(AllCoupledDOF(i).MasterNode) OrElse dict.ContainsKey(AllCoupledDOF(i).SlaveNode) Then
                    row.Selected = True
                End If
                rv.Add(row)
            Next
        Else
            For i As Integer = 1 To Count()
                For Each NodeID As Integer In nodes
                    If AllCoupledDOF(i).MasterNode = NodeID OrElse AllCoupledDOF(i).SlaveNode = NodeID Then
                        Dim newKey As CoupledDofKey = New CoupledDofKey(AllCoupledDOF(i).SlaveNode, AllCoupledDOF(i).SlaveDOF)
                        row = New CoupledDofEditingRow(Me, newKey)
                        row.Text = AllCoupledDOF(i).MasterNode
                        row.SubItems.Add(NodePropertyCollection.APointLoad.TypeToTypeName(AllCoupledDOF(i).MasterDOF))
                        row.SubItems.Add(AllCoupledDOF(i).SlaveNode)
                        row.SubItems.Add(NodePropertyCollection.APointLoad.TypeToTypeName(AllCoupledDOF(i).SlaveDOF))
                        If dict.ContainsKey(AllCoupledDOF(i).MasterNode) OrElse dict.ContainsKey(AllCoupledDOF(i).SlaveNode) Then
                            row.Selected = True
                        End If
                        rv.Add(row)
                        ' Stops scanning nodes after the first match, so a pair is listed once
                        ' even when both its nodes are in nodes.
                        Exit For
                    End If
                Next
            Next
        End If
        Return rv
    End Function

    'File
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter)
        For i As Integer = 1 To Count()
            Writer.WriteStartElement("couple")
            Writer.WriteAttributeString("nidmaster", AllCoupledDOF(i).MasterNode)
            Writer.WriteAttributeString("dofmaster", NodePropertyCollection.APointLoad.TypeToTypeName(AllCoupledDOF(i).MasterDOF))
            Writer.WriteAttributeString("nidslave", AllCoupledDOF(i).SlaveNode)
            Writer.WriteAttributeString("dofslave", NodePropertyCollection.APointLoad.TypeToTypeName(AllCoupledDOF(i).SlaveDOF))
            Writer.WriteEndElement()
        Next
    End Sub
    Public Sub ReadLimlFile(xpiter As System.Xml.XPath.XPathNodeIterator)
        ' Moves the shared navigator onto the first couple child, and MoveToParent afterwards
        ' returns it to where the caller left it. Without couple children the navigator does not
        ' move.
        If xpiter.Current.MoveToChild("couple", "") Then
            Do
                Dim restrain As Integer = CommonCode.valint(xpiter.Current.GetAttribute("nidmaster", ""))
                Dim dofRestrain As PointLoadType = CommonCode.DOFType(xpiter.Current.GetAttribute("dofmaster", ""))
                Dim coupled As Integer = CommonCode.valint(xpiter.Current.GetAttribute("nidslave", ""))
                Dim dofCouple As PointLoadType = CommonCode.DOFType(xpiter.Current.GetAttribute("dofslave", ""))
                ' AddSafe drops any later element that reuses a slave node and DOF, so the first
                ' one in the file wins.
                AddSafe(restrain, coupled, dofRestrain, dofCouple)
            Loop While xpiter.Current.MoveToNext("couple", "")
            xpiter.Current.MoveToParent()
        End If
    End Sub

    'DialogBox
    Public Sub AddUI(model As ModelData)
        Using dlg As New frmCoupledDOFEdit
        dlg.StartUp(model)
        Dim rv As DialogResult = dlg.ShowDialog()
        If rv = DialogResult.OK Then
            Dim nMaster As Integer = CommonCode.valint(dlg.txtNodeM.Text)
            Dim dofMaster As PointLoadType = CommonCode.DOFType(dlg.cboDOFM.Text)
            Dim slaves As ArrayList = CommonCode.ParseCompactList(dlg.txtNodeS.Text)
            Dim DofSlave As PointLoadType = CommonCode.DOFType(dlg.cboDOFS.Text)
            Dim DofAll As PointLoadType
            ' The master must lie in 1 to NNGESGlobal or nothing is added; slaves outside that
            ' range are skipped one by one.
            If nMaster > 0 And nMaster <= model.NNGESGlobal Then
                For Each nodeSlave As Integer In slaves
                    If nodeSlave > 0 And nodeSlave <= model.NNGESGlobal Then
                        ' With all pairs checked, it couples each enum value from ForceX up to 46
                        ' that the model reports as USEFUL, using the same DOF on both sides.
                        ' Otherwise the chosen master and slave DOFs are used.
                        If dlg.chkAllPairs.Checked Then
                            DofAll = PointLoadType.ForceX
                            Do
                                If model.ValidityCoupledDOF(DofAll) = VALID.USEFUL Then
                                    AddSafe(nMaster, nodeSlave, DofAll, DofAll)
                                End If
                                DofAll += 1
                            Loop While DofAll <= 46
                        Else
                            AddSafe(nMaster, nodeSlave, dofMaster, DofSlave)
                        End If
                    End If
                Next
            End If
        End If
        End Using
    End Sub
    ''' <summary>
    ''' Returns True for the seven analysis types listed and False for any other.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        Return analysisType = ModelDataBase.AnalysisTypeType.Static2D _
            Or analysisType = ModelDataBase.AnalysisTypeType.Static3D _
            Or analysisType = ModelDataBase.AnalysisTypeType.ThermalSteady3D _
            Or analysisType = ModelDataBase.AnalysisTypeType.DCCurrent3D _
            Or analysisType = ModelDataBase.AnalysisTypeType.ElectroStatic2D _
            Or analysisType = ModelDataBase.AnalysisTypeType.ElectroStatic3D _
            Or analysisType = ModelDataBase.AnalysisTypeType.MagnetoStatic2D
    End Function
End Class
