' Describes a cyclic symmetry condition between a master node selection and a slave node
' selection, one segment of a full turn apart about the X, Y or Z axis.
' GenerateCyclicSymmetryNodePairs must run first: it matches each master node to a slave node and
' stores the pairs in _CyclicSymmetryNodes, which the default indexer exposes.
' GenerateCyclicSymmetryConstraints then reads those pairs to add rotation node properties and
' coupled degrees of freedom, either to the model or to collections the caller supplies.
' NodeTransformAngles gives the same angles in radians. The remaining members handle editing,
' copying, LIML output and the manager tree, and ViewChanges.Manager flags when the tree must be
' rebuilt.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics

Friend Class spCyclicSymmetry : Implements ISelectionProperty
    ''' <summary>
    ''' Working record for one master node during pairing. It holds the node's coordinates and
    ''' OnAxisSlave, which is the matching node number when the same node is also a slave and 0
    ''' otherwise. Slave0 is the slave chosen in the positive-rotation pass and Slave1 the one
    ''' chosen in the negative-rotation pass.
    ''' </summary>
    Public Structure MasterNodeDetails
        Dim X As Double
        Dim Y As Double
        Dim Z As Double
        Dim OnAxisSlave As Integer
        Dim Slave0 As Integer
        Dim Slave1 As Integer
    End Structure
    ''' <summary>
    ''' Working record for one slave node: its coordinates after rotation by one segment, and
    ''' whether it shares a node number with a master, which keeps it out of nearest-node matching.
    ''' </summary>
    Public Structure SlaveNodeDetails
        Dim slaveX As Double
        Dim slaveY As Double
        Dim slaveZ As Double
        Dim IsSlaveOnAxis As Boolean
    End Structure
    Public Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure
    ''' <summary>
    ''' Manager is set when EditUI accepts changes and cleared when ManagerTreeNode rebuilds the
    ''' node; DoesItNeedToRefreshManager reports it.
    ''' </summary>
    Dim ViewChanges As ViewNotificationType
    ''' <summary>
    ''' NumSegments is the number of equal segments in a full turn, so one segment spans
    ''' 2π/NumSegments radians. Axis is 1, 2 or 3 for X, Y or Z, following the dialog's radio
    ''' buttons. A NumOutputSegments of 0 is shown as All and is not written to the file.
    ''' </summary>
    Public NumSegments As Integer
    Public Axis As Integer
    Public NumOutputSegments As Integer
    Private _MasterNamedSelection As INamedSelection
    Private _SlaveNamedSelection As INamedSelection
    ''' <summary>
    ''' Pair table filled by GenerateCyclicSymmetryNodePairs: row 0 holds master node numbers and
    ''' row 1 the matched slave node numbers, in columns 1 to the master count, with column 0
    ''' unused. It stays Nothing until pairing succeeds.
    ''' </summary>
    Private _CyclicSymmetryNodes(,) As Integer
    Private ManagerNodeExpanded As Boolean
    ''' <summary>
    ''' Defaults are one segment, the Z axis and all segments output.
    ''' </summary>
    Public Sub New()
        NumSegments = 1
        Axis = 3
        NumOutputSegments = 0
    End Sub
    ''' <summary>
    ''' Rebuilds the property from a LIML element, using the attribute names that WriteLimlFile
    ''' writes for the v8 format, and looks up selections by name in namedSelections. The pair table
    ''' is not read back, so GenerateCyclicSymmetryNodePairs must run again before constraints are
    ''' generated.
    ''' </summary>
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim NSName As String
        NSName = xpiter.Current.GetAttribute("selectionmaster", "")
        _MasterNamedSelection = namedSelections.GetByName(NSName)
        NSName = xpiter.Current.GetAttribute("selectionslave", "")
        _SlaveNamedSelection = namedSelections.GetByName(NSName)
        Axis = CommonCode.valint(xpiter.Current.GetAttribute("axis", ""))
        NumSegments = CommonCode.valint(xpiter.Current.GetAttribute("segments", ""))
        NumOutputSegments = CommonCode.valint(xpiter.Current.GetAttribute("segmentsoutput", ""))
    End Sub
    ''' <summary>
    ''' These setters assign the selections without going through EditUI, so they do not set the
    ''' refresh flag.
    ''' </summary>
    Public WriteOnly Property MasterNamedSelection() As INamedSelection
        Set(ByVal value As INamedSelection)
            _MasterNamedSelection = value
        End Set
    End Property
    Public WriteOnly Property SlaveNamedSelection() As INamedSelection
        Set(ByVal value As INamedSelection)
            _SlaveNamedSelection = value
        End Set
    End Property
    ''' <summary>
    ''' Shows the dialog filled with the current settings and copies its values back only on OK,
    ''' returning True then and False on cancel. Only node selections are offered, through
    ''' AllowedSelectionTypes.
    ''' </summary>
    Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI
        Using UI As New frmCyclicSymmetry
        namedSelections.PopulateComboBox(UI.cboNsMaster, _MasterNamedSelection, spCyclicSymmetry.AllowedSelectionTypes)
        namedSelections.PopulateComboBox(UI.cboNsSlave, _SlaveNamedSelection, spCyclicSymmetry.AllowedSelectionTypes)
        ' An Axis value outside 1 to 3 leaves no radio button checked; on OK with none checked,
        ' the old Axis is kept.
        Select Case Axis
            Case 1
                UI.rdoX.Checked = True
            Case 2
                UI.rdoY.Checked = True
            Case 3
                UI.rdoZ.Checked = True
        End Select
        UI.txtNumSegments.Text = CStr(NumSegments)
        If NumOutputSegments = 0 Then
            UI.txtOutputSegments.Text = "All"
        Else
            UI.txtOutputSegments.Text = CStr(NumOutputSegments)
        End If
        If UI.ShowDialog() = DialogResult.OK Then
            ' Setting this flag makes DoesItNeedToRefreshManager ask for the tree node to be
            ' rebuilt with the new selections.
            ViewChanges.Manager = True
            _MasterNamedSelection = CType(UI.cboNsMaster.SelectedItem, NamedSelectionProvider).GetIt()
            _SlaveNamedSelection = CType(UI.cboNsSlave.SelectedItem, NamedSelectionProvider).GetIt()
            If UI.rdoX.Checked Then
                Axis = 1
            ElseIf UI.rdoY.Checked Then
                Axis = 2
            ElseIf UI.rdoZ.Checked Then
                Axis = 3
            End If
            ' A zero segment count keeps the previous value; no other range check is made here.
            Dim segments As Integer = CommonCode.valint(UI.txtNumSegments.Text)
            If segments <> 0 Then NumSegments = segments
            NumOutputSegments = CommonCode.valint(UI.txtOutputSegments.Text)
            Return True
        End If
        End Using
        Return False
    End Function
    ''' <summary>
    ''' Copies the settings, the expanded state, the refresh flag and the pair table. The pair table
    ''' is cloned, so regenerating pairs on the copy leaves this instance's pairs unchanged. Named
    ''' selections are copied through CopyOfMe rather than shared.
    ''' </summary>
    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        Dim newProp As New spCyclicSymmetry
        newProp.NumSegments = NumSegments
        newProp.Axis = Axis
        newProp.NumOutputSegments = Me.NumOutputSegments
        newProp.ViewChanges = Me.ViewChanges
        If Not (Me._MasterNamedSelection Is Nothing) Then newProp._MasterNamedSelection = Me._MasterNamedSelection.CopyOfMe
        If Not (Me._SlaveNamedSelection Is Nothing) Then newProp._SlaveNamedSelection = Me._SlaveNamedSelection.CopyOfMe
        If Not (Me._CyclicSymmetryNodes Is Nothing) Then newProp._CyclicSymmetryNodes = DirectCast(Me._CyclicSymmetryNodes.Clone, Integer(,))
        newProp.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return newProp
    End Function
    ''' <summary>
    ''' The v8 format writes a single element that refers to the master and slave selections by
    ''' name. The v7 format writes each master node and then each slave node as its own element with
    ''' a nid attribute, followed by the settings element, and carries no selection names. Any other
    ''' format writes nothing. segmentsoutput is written only when it is positive, so the All
    ''' setting is recorded by the attribute's absence.
    ''' </summary>
    Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            Writer.WriteAttributeString("axis", CStr(Axis))
            Writer.WriteAttributeString("segments", CStr(NumSegments))
            If NumOutputSegments > 0 Then
                Writer.WriteAttributeString("segmentsoutput", CStr(NumOutputSegments))
            End If
            Writer.WriteAttributeString("selectionmaster", "", NsNameMaster)
            Writer.WriteAttributeString("selectionslave", "", NsNameSlave)
            Writer.WriteEndElement()
        ElseIf fileFormatVersion = LimlFormatVersion.v7 Then
            Dim NodeNo, SlaveNodeNo As Integer
            For Each NodeNo In Masters()
                Writer.WriteStartElement("cyclicmaster")
                Writer.WriteAttributeString("nid", "", CStr(NodeNo))
                Writer.WriteEndElement()
            Next
            For Each SlaveNodeNo In Slaves()
                Writer.WriteStartElement("cyclicslave")
                Writer.WriteAttributeString("nid", "", CStr(SlaveNodeNo))
                Writer.WriteEndElement()
            Next
            Writer.WriteStartElement(TypeName)
            Writer.WriteAttributeString("axis", CStr(Axis))
            Writer.WriteAttributeString("segments", CStr(NumSegments))
            If NumOutputSegments > 0 Then
                Writer.WriteAttributeString("segmentsoutput", CStr(NumOutputSegments))
            End If
            Writer.WriteEndElement()
        End If
    End Sub
    ''' <summary>
    ''' Builds the manager tree entry with one child node per assigned selection. The master
    ''' selection is type-checked with a constant True, and the slave selection with
    ''' ValidityAnalysisType for the model's analysis type. Building the node clears the refresh
    ''' flag and restores the stored expanded state.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode Implements ISelectionProperty.ManagerTreeNode
        Dim ns As New ManagerCustomTreeNode(Me.DefaultName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))
        If Not (Me._MasterNamedSelection Is Nothing) Then
            ns.Nodes.Add(Me._MasterNamedSelection.ManagerTreeNode(model, namedSelections))
        End If
        If Not (Me._SlaveNamedSelection Is Nothing) Then
            ns.Nodes.Add(Me._SlaveNamedSelection.ManagerTreeNode(model, namedSelections))
        End If
        CommonCode.SelectionPropertyTypeErrorCheck(ns, AllowedSelectionTypes, Me._MasterNamedSelection, True)
        CommonCode.SelectionPropertyTypeErrorCheck(ns, AllowedSelectionTypes, Me._SlaveNamedSelection, ValidityAnalysisType(model.AnalysisType))
        If ManagerNodeExpanded Then ns.Expand()
        Me.ViewChanges.Manager = False
        Return ns
    End Function
    ''' <summary>
    ''' These names feed the v8 output; a selection that is not set gives a blank name.
    ''' </summary>
    Public ReadOnly Property NsNameMaster() As String
        Get
            If Not (Me._MasterNamedSelection Is Nothing) Then Return Me._MasterNamedSelection.Name
            Return ""
        End Get
    End Property
    Public ReadOnly Property NsNameSlave() As String
        Get
            If Not (Me._SlaveNamedSelection Is Nothing) Then Return Me._SlaveNamedSelection.Name
            Return ""
        End Get
    End Property
    Public Sub ShowGraph() Implements ISelectionProperty.ShowGraph
    End Sub
    ''' <summary>
    ''' Compares by reference, so only the exact instance held is cleared. A cleared selection then
    ''' yields an empty node list from Masters or Slaves.
    ''' </summary>
    Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
        If Me._MasterNamedSelection Is deletedNamedSelection Then Me._MasterNamedSelection = Nothing
        If Me._SlaveNamedSelection Is deletedNamedSelection Then Me._SlaveNamedSelection = Nothing
    End Sub
    Public ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
        Get
            Return DefaultNameShared()
        End Get
    End Property
    ''' <summary>
    ''' DefaultNameShared is the label shown in the manager tree; TypeName is the LIML element name
    ''' that WriteLimlFile uses.
    ''' </summary>
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "cyclic symmetry"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "cyclicsymmetry"
        End Get
    End Property
    Public Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return True
    End Function
    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return Me.ViewChanges.Manager
    End Function
    ''' <summary>
    ''' This property applies no loads or constraints through these interface methods; cyclic
    ''' coupling is added by GenerateCyclicSymmetryConstraints.
    ''' </summary>
    Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures() As Double) Implements ISelectionProperty.ApplyLoadsAtTime
    End Sub
    Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double) Implements ISelectionProperty.ApplyLoads
    End Sub
    Public Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable) Implements ISelectionProperty.ApplyConstraints
    End Sub
    Public Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double) Implements ISelectionProperty.ApplyConstraintsAtTime
    End Sub
    Public Function HasNamedSelection(ByVal namedSelection As INamedSelection) As Boolean Implements ISelectionProperty.HasNamedSelection
        ' Uses Or rather than OrElse, so both references are compared; a match on either one
        ' counts as the selection being in use.
        Return namedSelection Is Me._MasterNamedSelection Or namedSelection Is Me._SlaveNamedSelection
    End Function
    ''' <summary>
    ''' Pairs each master node with a slave node. Every slave is rotated one segment about Axis,
    ''' first in the positive direction and then in the negative, and after each rotation the
    ''' nearest slave that is not on the axis is taken. The master and slave selections must have
    ''' the same node count; otherwise the sub returns and leaves the existing pair table untouched.
    ''' </summary>
    Public Sub GenerateCyclicSymmetryNodePairs(ByVal model As ModelData)
        Dim Masters() As MasterNodeDetails
        Dim Slaves() As SlaveNodeDetails
        Dim Masters_ As List(Of Integer) = Me.Masters
        Dim MasterNo As Integer
        Dim SlaveNo As Integer
        Dim Slaves_ As List(Of Integer) = Me.Slaves
        Dim MasterNodeNo As Integer
        Dim slaveNodeNo As Integer
        Dim tempdeviation As Double
        Dim tempdist0, tempdist1 As Double
        Dim tempslave As Integer
        Dim NumberOfMasters1 As Integer
        If Me.NumberOfMasters() <> Me.NumberOfSlaves() Then GoTo ExitSub1
        NumberOfMasters1 = NumberOfMasters()
        ' Arrays are sized to the master count with index 0 unused, so master k in selection order
        ' sits at index k in Masters and in column k of the pair table.
        ReDim Me._CyclicSymmetryNodes(1, NumberOfMasters1)
        ReDim Masters(NumberOfMasters1)
        ReDim Slaves(NumberOfMasters1)
        MasterNo = 0
        ' A node number present in both selections lies on the axis. The master records that node
        ' as its own partner, and the slave is flagged so the nearest-node search never picks it.
        For Each MasterNodeNo In Masters_
            MasterNo = MasterNo + 1
            SlaveNo = 0
            For Each slaveNodeNo In Slaves_
                SlaveNo = SlaveNo + 1
                If MasterNodeNo = slaveNodeNo Then
                    Masters(MasterNo).OnAxisSlave = slaveNodeNo
                    Slaves(SlaveNo).IsSlaveOnAxis = True
                End If
            Next
        Next
        Dim Terations As Integer = 0
        Dim theta As Double
        Dim rad As Double
        Dim slaveN As Integer
        ' There are two passes: Terations 0 rotates slaves by +2π/NumSegments and Terations 1 by
        ' −2π/NumSegments. Coordinates are reloaded from the model at the start of each pass, so
        ' the second rotation starts from the original positions rather than from the first pass's
        ' result.
        Do
            MasterNo = 0
            For Each MasterNodeNo In Masters_
                MasterNo = MasterNo + 1
                Masters(MasterNo).X = model(MasterNodeNo)
                Masters(MasterNo).Y = model.YGlobal(MasterNodeNo)
                Masters(MasterNo).Z = model.ZGlobal(MasterNodeNo)
            Next
            SlaveNo = 0
            For Each slaveNodeNo In Slaves_
                SlaveNo = SlaveNo + 1
                Slaves(SlaveNo).slaveX = model(slaveNodeNo)
                Slaves(SlaveNo).slaveY = model.YGlobal(slaveNodeNo)
                Slaves(SlaveNo).slaveZ = model.ZGlobal(slaveNodeNo)
            Next
            ' Each slave's angle about the axis comes from asin, with the branch chosen by the
            ' sign of the first in-plane coordinate so the full circle is covered; the angle is
            ' then shifted by one segment and converted back to coordinates. For Axis 3 and
            ' NumSegments 4, a slave at X 1, Y 0 has radius 1 and angle 0, so pass 0 moves it to
            ' (0, 1) and pass 1 to (0, −1). A slave at zero radius stays where it is.
            For slaveN = 1 To NumberOfMasters1
                Select Case Axis
                    ' Axis X: rotation in the Y-Z plane, with the angle measured from +Y toward
                    ' +Z.
                    Case 1
                        rad = Math.Sqrt(Slaves(slaveN).slaveY ^ 2 + Slaves(slaveN).slaveZ ^ 2)
                        If CommonCode.NonZero(rad) Then 'rotate from 1st coordinate
                            If Slaves(slaveN).slaveY > 0 Then
                                theta = Math.Asin(Slaves(slaveN).slaveZ / rad)
                            Else 'slaveY<=0
                                theta = Math.PI - Math.Asin(Slaves(slaveN).slaveZ / rad)
                            End If
                        Else
                            theta = 0
                            rad = 0
                        End If
                        If Terations = 0 Then
                            theta = theta + 2 * Math.PI / NumSegments
                        Else
                            theta = theta - 2 * Math.PI / NumSegments
                        End If
                        Slaves(slaveN).slaveY = rad * Math.Cos(theta)
                        Slaves(slaveN).slaveZ = rad * Math.Sin(theta)
                    ' Axis Y: rotation in the Z-X plane, with Z as the first coordinate and X as
                    ' the second.
                    Case 2
                        rad = Math.Sqrt(Slaves(slaveN).slaveZ ^ 2 + Slaves(slaveN).slaveX ^ 2)
                        If CommonCode.NonZero(rad) Then 'rotate from 1st coordinate
                            If Slaves(slaveN).slaveZ > 0 Then
                                theta = Math.Asin(Slaves(slaveN).slaveX / rad)
                            Else
                                theta = Math.PI - Math.Asin(Slaves(slaveN).slaveX / rad)
                            End If
                        Else
                            theta = 0
                            rad = 0
                        End If
                        If Terations = 0 Then
                            theta = theta + 2 * Math.PI / NumSegments
                        Else
                            theta = theta - 2 * Math.PI / NumSegments
                        End If
                        Slaves(slaveN).slaveZ = rad * Math.Cos(theta)
                        Slaves(slaveN).slaveX = rad * Math.Sin(theta)
                    ' Axis Z: rotation in the X-Y plane, with the angle measured from +X toward
                    ' +Y.
                    Case 3
                        rad = Math.Sqrt(Slaves(slaveN).slaveX ^ 2 + Slaves(slaveN).slaveY ^ 2)
                        If CommonCode.NonZero(rad) Then 'rotate from 1st coordinate
                            If Slaves(slaveN).slaveX > 0 Then
                                theta = Math.Asin(Slaves(slaveN).slaveY / rad)
                            Else
                                theta = Math.PI - Math.Asin(Slaves(slaveN).slaveY / rad)
                            End If
                        Else
                            theta = 0
                            rad = 0
                        End If
                        If Terations = 0 Then
                            theta = theta + 2 * Math.PI / NumSegments
                        Else
                            theta = theta - 2 * Math.PI / NumSegments
                        End If
                        Slaves(slaveN).slaveX = rad * Math.Cos(theta)
                        Slaves(slaveN).slaveY = rad * Math.Sin(theta)
                End Select
            Next
            ' Row 0 of the pair table is filled in selection order on both passes, so it holds the
            ' same master numbers either way.
            MasterNo = 0
            For Each MasterNodeNo In Masters_
                MasterNo = MasterNo + 1
                Me._CyclicSymmetryNodes(0, MasterNo) = MasterNodeNo
                If Masters(MasterNo).OnAxisSlave = 0 Then
                    ' The search starts from a very large squared distance, and the closest
                    ' non-axis slave by squared Euclidean distance wins; on a tie the earlier
                    ' slave is kept. If every slave is on the axis, tempslave stays 0 and that
                    ' master is paired with node 0.
                    tempdeviation = 1.0E+200
                    tempslave = 0
                    SlaveNo = 0
                    For Each slaveNodeNo In Slaves_
                        SlaveNo = SlaveNo + 1
                        With Slaves(SlaveNo)
                            If Not .IsSlaveOnAxis Then
                                If (Masters(MasterNo).X - .slaveX) ^ 2 + (Masters(MasterNo).Y - .slaveY) ^ 2 + (Masters(MasterNo).Z - .slaveZ) ^ 2 < tempdeviation Then
                                    tempdeviation = (Masters(MasterNo).X - .slaveX) ^ 2 + (Masters(MasterNo).Y - .slaveY) ^ 2 + (Masters(MasterNo).Z - .slaveZ) ^ 2
                                    tempslave = slaveNodeNo
                                End If
                            End If
                        End With
                    Next
                    If Terations = 0 Then
                        Masters(MasterNo).Slave0 = tempslave
                        tempdist0 = tempdeviation
                    Else
                        Masters(MasterNo).Slave1 = tempslave
                        tempdist1 = tempdeviation
                    End If
                Else
                    ' On-axis masters pair with themselves in both passes, which
                    ' GenerateCyclicSymmetryConstraints later detects as a master equal to its
                    ' slave.
                    Masters(MasterNo).Slave0 = Masters(MasterNo).OnAxisSlave
                    Masters(MasterNo).Slave1 = Masters(MasterNo).OnAxisSlave
                End If
            Next
            Terations = Terations + 1
        Loop Until Terations = 2
        ' The pass whose recorded squared distance is smaller supplies row 1 of the pair table;
        ' when the distances are equal, the negative-rotation pass is used.
        If tempdist0 < tempdist1 Then
            For MasterNo = 1 To NumberOfMasters1
                Me._CyclicSymmetryNodes(1, MasterNo) = Masters(MasterNo).Slave0
            Next
        Else
            For MasterNo = 1 To NumberOfMasters1
                Me._CyclicSymmetryNodes(1, MasterNo) = Masters(MasterNo).Slave1
            Next
        End If
ExitSub1:
    End Sub
    ''' <summary>
    ''' Default indexer over the pair table: MS 0 gives the master and MS 1 the slave of pair
    ''' PairNo. It throws E223423 before any successful pairing and E131231 when PairNo is beyond
    ''' the last column; MS is not range-checked here.
    ''' </summary>
    Default Public ReadOnly Property CyclicSymmetryNodes(ByVal MS As Integer, ByVal PairNo As Integer) As Integer
        Get
            If Me._CyclicSymmetryNodes Is Nothing Then Throw New System.Exception("E223423")
            If PairNo <= UBound(Me._CyclicSymmetryNodes, 2) Then Return Me._CyclicSymmetryNodes(MS, PairNo)
            Throw New System.Exception("E131231")
        End Get
    End Property
    ''' <summary>
    ''' Returns the master selection's node numbers in enumeration order, which fixes each master's
    ''' pair index. A selection that is not set, or that is not a NodeSelection, yields an empty
    ''' list.
    ''' </summary>
    Private Function Masters() As List(Of Integer)
        If Me._MasterNamedSelection Is Nothing OrElse Not TypeOf (Me._MasterNamedSelection) Is NodeSelection Then Return New List(Of Integer)
        Dim masterList As New List(Of Integer)
        For Each NodeNo As Integer In Me._MasterNamedSelection
            masterList.Add(NodeNo)
        Next
        Return masterList
    End Function
    ''' <summary>
    ''' Same as Masters but for the slave selection; its order decides which slave wins on equal
    ''' distances.
    ''' </summary>
    Private Function Slaves() As List(Of Integer)
        If Me._SlaveNamedSelection Is Nothing OrElse Not TypeOf (Me._SlaveNamedSelection) Is NodeSelection Then Return New List(Of Integer)
        Dim slaveList As New List(Of Integer)
        For Each NodeNo As Integer In Me._SlaveNamedSelection
            slaveList.Add(NodeNo)
        Next
        Return slaveList
    End Function
    ''' <summary>
    ''' Recomputed from the selection on every call, so it can differ from the size of the pair
    ''' table if the selection changed after pairing.
    ''' </summary>
    Public Function NumberOfMasters() As Integer
        Return Me.Masters.Count
    End Function
    Private Function NumberOfSlaves() As Integer
        Return Me.Slaves.Count
    End Function
    ''' <summary>
    ''' Sends the coupling to the model when no collection is given, and otherwise into the
    ''' collection. The two targets take their arguments in different orders: node, dof, node, dof
    ''' for the model and node, node, dof, dof for the collection.
    ''' </summary>
    Private Sub CyclicAddCoupledDOF(ByVal NewCoupleDOFs As CoupledDofCollection, ByVal MasterN As Integer, ByVal MasterD As PointLoadType, ByVal SlaveN As Integer, ByVal SlaveD As PointLoadType, ByVal model As ModelData)
        If NewCoupleDOFs Is Nothing Then
            model.AddCoupledDOF(MasterN, MasterD, SlaveN, SlaveD)
        Else
            NewCoupleDOFs.Add(MasterN, SlaveN, MasterD, SlaveD)
        End If
    End Sub
    ''' <summary>
    ''' Writes a node property to the model when no collection is given, and otherwise into the
    ''' collection.
    ''' </summary>
    Private Sub CyclicAddNodeProp(ByVal NewNodeProps As NodePropertyCollection, ByVal NID As Integer, ByVal type As PointLoadType, ByVal value As Double, ByVal model As ModelData)
        If NewNodeProps Is Nothing Then
            model.NodePropertyValue(NID, type) = value
        Else
            NewNodeProps(NID, type) = value
        End If
    End Sub
    ''' <summary>
    ''' Turns the pair table into constraints, so GenerateCyclicSymmetryNodePairs must have
    ''' succeeded first or the indexer throws. The loop bound is the current master count. When
    ''' NewCoupledDOFs or NewNodeProps is supplied, couplings and properties go there, but
    ''' NodeOnAxis and ClockwiseSlavesValid are still set on the model.
    ''' </summary>
    Public Sub GenerateCyclicSymmetryConstraints(ByVal model As ModelData, Optional ByRef NewCoupledDOFs As CoupledDofCollection = Nothing, Optional ByRef NewNodeProps As NodePropertyCollection = Nothing)
        Dim DistFromCS As Double
        Dim i As Integer
        Dim MSN As Integer
        Dim AxisAngle As Double
        For i = 1 To NumberOfMasters()
            If CyclicSymmetryNodes(0, i) = CyclicSymmetryNodes(1, i) Then
                'Do not couple...
                'Create it as a property that will be used
                'when setting the inverses...
                model.NodeOnAxis(CyclicSymmetryNodes(0, i)) = True
            Else
                ' Thermal analyses couple only the temperature of master and slave. Every other
                ' analysis type also rotates nodal directions before coupling displacements.
                Select Case model.AnalysisType
                    Case ModelDataBase.AnalysisTypeType.ThermalSteady3D, _
                     ModelDataBase.AnalysisTypeType.ThermalTransient3D
                        If CyclicSymmetryNodes(0, i) = CyclicSymmetryNodes(1, i) Then GoTo line2
                        CyclicAddCoupledDOF(NewCoupledDOFs, CyclicSymmetryNodes(0, i), PointLoadType.Temperature, CyclicSymmetryNodes(1, i), PointLoadType.Temperature, model)
                    Case Else
                        ' Both nodes of the pair get a rotation property holding their angle about
                        ' the axis in degrees, from 0 to 360. For Axis 3, a node at X 0, Y −2 has
                        ' distance 2 and acos(0) gives 90, which the negative Y turns into 270. A
                        ' node at zero distance from the axis gets no property.
                        For MSN = 0 To 1
                            Select Case Axis
                                Case 1
                                    DistFromCS = Math.Sqrt(model.ZGlobal(CyclicSymmetryNodes(MSN, i)) ^ 2 + model.YGlobal(CyclicSymmetryNodes(MSN, i)) ^ 2)
                                    If CommonCode.NonZero(DistFromCS) Then
                                    AxisAngle = 180 / Math.PI * Math.Acos(model.YGlobal(CyclicSymmetryNodes(MSN, i)) / DistFromCS)
                                    If model.ZGlobal(CyclicSymmetryNodes(MSN, i)) < 0 Then AxisAngle = 360 - AxisAngle
                                    CyclicAddNodeProp(NewNodeProps, CyclicSymmetryNodes(MSN, i), PointLoadType.TransformRX, AxisAngle, model)
                                    End If
                                Case 2
                                    DistFromCS = Math.Sqrt(model(CyclicSymmetryNodes(MSN, i)) ^ 2 + model.ZGlobal(CyclicSymmetryNodes(MSN, i)) ^ 2)
                                    If CommonCode.NonZero(DistFromCS) Then
                                    AxisAngle = 180 / Math.PI * Math.Acos(model.ZGlobal(CyclicSymmetryNodes(MSN, i)) / DistFromCS)
                                    If model(CyclicSymmetryNodes(MSN, i)) < 0 Then AxisAngle = 360 - AxisAngle
                                    CyclicAddNodeProp(NewNodeProps, CyclicSymmetryNodes(MSN, i), PointLoadType.TransformRY, AxisAngle, model)
                                    End If
                                Case 3
                                    DistFromCS = Math.Sqrt(model.YGlobal(CyclicSymmetryNodes(MSN, i)) ^ 2 + model(CyclicSymmetryNodes(MSN, i)) ^ 2)
                                    If CommonCode.NonZero(DistFromCS) Then
                                    AxisAngle = 180 / Math.PI * Math.Acos(model(CyclicSymmetryNodes(MSN, i)) / DistFromCS)
                                    If model.YGlobal(CyclicSymmetryNodes(MSN, i)) < 0 Then AxisAngle = 360 - AxisAngle
                                    CyclicAddNodeProp(NewNodeProps, CyclicSymmetryNodes(MSN, i), PointLoadType.TransformRZ, AxisAngle, model)
                                    End If
                            End Select
                        Next
                        ' X and Y displacements are always coupled, and Z only when the model has
                        ' at least three DOFs per node; ClockwiseSlavesValid is cleared after each
                        ' such pair.
                        CyclicAddCoupledDOF(NewCoupledDOFs, CyclicSymmetryNodes(0, i), PointLoadType.DisplX, CyclicSymmetryNodes(1, i), PointLoadType.DisplX, model)
                        CyclicAddCoupledDOF(NewCoupledDOFs, CyclicSymmetryNodes(0, i), PointLoadType.DisplY, CyclicSymmetryNodes(1, i), PointLoadType.DisplY, model)
                        If model.GetDOFsPerNode() >= 3 Then CyclicAddCoupledDOF(NewCoupledDOFs, CyclicSymmetryNodes(0, i), PointLoadType.DisplZ, CyclicSymmetryNodes(1, i), PointLoadType.DisplZ, model)
                        model.ClockwiseSlavesValid = False
                End Select
            End If
line2:
        Next
    End Sub
    ''' <summary>
    ''' Writes each master and slave node's angle about Axis into angles(node, Axis), using the same
    ''' measure as GenerateCyclicSymmetryConstraints but in radians from 0 to 2π. For Axis 1, a node
    ''' at Y 0, Z −3 gives acos(0) = π/2, which becomes 2π − π/2 = 3π/2. It reads the selections
    ''' directly, so it does not need the pair table. Entries for nodes on the axis, and for other
    ''' columns, are left unchanged. angles must be indexable by every node number and by Axis.
    ''' </summary>
    Public Sub NodeTransformAngles(ByVal angles(,) As Double, ByVal model As ModelData)
        Dim nodeList As New List(Of Integer)
        nodeList.AddRange(Masters)
        nodeList.AddRange(Slaves)
        For Each nodeNo As Integer In nodeList
            Select Case Axis
                Case 1
                    Dim DistFromCS As Double = Math.Sqrt(model.ZGlobal(nodeNo) ^ 2 + model.YGlobal(nodeNo) ^ 2)
                    If CommonCode.NonZero(DistFromCS) Then
                        If model.ZGlobal(nodeNo) < 0 Then
                            angles(nodeNo, Axis) = 2 * Math.PI - Math.Acos(model.YGlobal(nodeNo) / DistFromCS)
                        Else
                            angles(nodeNo, Axis) = Math.Acos(model.YGlobal(nodeNo) / DistFromCS)
                        End If
                    End If
                Case 2
                    Dim DistFromCS As Double = Math.Sqrt(model(nodeNo) ^ 2 + model.ZGlobal(nodeNo) ^ 2)
                    If CommonCode.NonZero(DistFromCS) Then
                        If model(nodeNo) < 0 Then
                            angles(nodeNo, Axis) = 2 * Math.PI - Math.Acos(model.ZGlobal(nodeNo) / DistFromCS)
                        Else
                            angles(nodeNo, Axis) = Math.Acos(model.ZGlobal(nodeNo) / DistFromCS)
                        End If
                    End If
                Case 3
                    Dim DistFromCS As Double = Math.Sqrt(model.YGlobal(nodeNo) ^ 2 + model(nodeNo) ^ 2)
                    If CommonCode.NonZero(DistFromCS) Then
                        If model.YGlobal(nodeNo) < 0 Then
                            angles(nodeNo, Axis) = 2 * Math.PI - Math.Acos(model(nodeNo) / DistFromCS)
                        Else
                            angles(nodeNo, Axis) = Math.Acos(model(nodeNo) / DistFromCS)
                        End If
                    End If
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Only node selections are accepted: EditUI uses this to filter the selection lists, and
    ''' ManagerTreeNode uses it to flag selections of the wrong type.
    ''' </summary>
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Nodes
    End Function
    Public Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectable.DoesItNeedToRenderGraphics
    End Function
    Public Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect, ByVal time As Double, ByVal isActive As Boolean) Implements ISelectable.Render
        ' Do nothing (no graphics)
    End Sub
    Public ReadOnly Property CanWriteLimlLoads() As Boolean Implements ISelectionProperty.CanWriteLimlLoads
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' True only for Static3D, Eigen3D3 and ThermalSteady3D; ManagerTreeNode passes this result
    ''' when checking the slave selection.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        Return analysisType = ModelDataBase.AnalysisTypeType.Static3D Or analysisType = ModelDataBase.AnalysisTypeType.Eigen3D3 Or analysisType = ModelDataBase.AnalysisTypeType.ThermalSteady3D
    End Function
    ''' <summary>
    ''' Records the tree node's expanded state so ManagerTreeNode can restore it when it rebuilds
    ''' the node.
    ''' </summary>
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements ISelectionProperty.StoreExpandedState
        Me.ManagerNodeExpanded = isExpanded
    End Sub
End Class
