''' <summary>
''' Holds an ordered list of selection properties, each bound to named selections, and passes every
''' collection-wide operation (applying loads and constraints, rendering, building manager tree
''' nodes, saving) to each item in list order. Add keeps at most one item per runtime type for
''' properties that report IsUnique. Add, Delete and Clear raise a refresh flag that
''' ManagerTreeNodes clears. ReadLimlFile first builds items from typed child elements, then, for
''' format 7, runs a fixed sequence of ReadV7 helpers that group flat per-node, per-element and
''' per-face records into new named selections with one property per group. All readers share one
''' XPath cursor, and each must return it to the parent element before the next one runs.
''' </summary>
Friend Class SelectionPropertyCollection
    ''' <summary>
    ''' Element names for face and edge load records. ReadV7FaceLoads and ReadV7TimeStepLoads both
    ''' use them, so the static and time-stepped readers always look for the same elements.
    ''' </summary>
    Private Const Name_ForcePerAreaGlobal As String = "areaforce"
    Private Const Name_ForcePerAreaLocal As String = "areaforcelocal"
    Private Const Name_ForcePerLengthGlobal As String = "lineforce"
    Private Const Name_ForcePerLengthLocal As String = "lineforcelocal"
    Private Const Name_TrapezoidalForcePerLengthLocal As String = "linearlineforcelocal"

    ''' <summary>
    ''' Value of one node's three force or moment components, used only while ReadV7NodeLoads groups
    ''' nodes that carry identical components. Instances are replaced rather than edited as each
    ''' component is read, so Nodes and Used only matter during the grouping pass that follows.
    ''' </summary>
    Private Class Triple
        Private _value1 As Double
        Private _value2 As Double
        Private _value3 As Double
        ''' <summary>
        ''' Filled only on the first node of each group of equal triples, and that node includes
        ''' itself. Every later member keeps an empty list, which is how the force-building loop
        ''' tells group leaders apart.
        ''' </summary>
        Public Nodes As List(Of Integer)
        ''' <summary>
        ''' Marks a triple already claimed by a group, so that the grouping pass places each node in
        ''' exactly one group.
        ''' </summary>
        Public Used As Boolean

        Public Sub New(ByVal value1 As Double, ByVal value2 As Double, ByVal value3 As Double)
            _value1 = value1
            _value2 = value2
            _value3 = value3
            Nodes = New List(Of Integer)
            Used = False
        End Sub

        ''' <summary>
        ''' Compares the three components with exact Double equality, so 0.1 and 0.10000000000000001
        ''' would form separate groups. The members of obj are reached by late binding, so obj is
        ''' expected to expose Value1, Value2 and Value3.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing Then Return False
            ' The non-short-circuit And evaluates all three comparisons every time. A Nothing
            ' argument was already handled above.
            Return (obj.Value1 = Value1) And (obj.Value2 = Value2) And (obj.Value3 = Value3)
        End Function

        Public ReadOnly Property Value1() As Double
            Get
                Return _value1
            End Get
        End Property

        Public ReadOnly Property Value2() As Double
            Get
                Return _value2
            End Get
        End Property

        Public ReadOnly Property Value3() As Double
            Get
                Return _value3
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A single change flag kept in a structure. Because it is a value type, DeepCopy's assignment
    ''' gives the copy an independent flag.
    ''' </summary>
    Private Structure ViewNotificationType
        Public Manager As Boolean
    End Structure

    ''' <summary>
    ''' Order matters: Apply*, WriteLimlFile, Render and ManagerTreeNodes visit items in insertion
    ''' order, and FindByType returns the first match.
    ''' </summary>
    Private Items As List(Of ISelectionProperty)
    ''' <summary>
    ''' The item drawn as highlighted by Render. Delete and Clear reset it so that it never refers
    ''' to a removed item through those paths.
    ''' </summary>
    Private ActiveProperty As ISelectionProperty
    ''' <summary>
    ''' Manager is True whenever the manager tree may be out of date. Add, Delete and Clear set it,
    ''' and ManagerTreeNodes clears it once it has rebuilt the nodes.
    ''' </summary>
    Private ViewChanges As ViewNotificationType
    ''' <summary>
    ''' Exposed through ContainsInitialConditions. Only the second constructor and DeepCopy set it,
    ''' so a collection built with New() reports False.
    ''' </summary>
    Private _isInitialConditions As Boolean


    'Instantiation
    Public Sub New()
        ' Starting with Manager = True makes the first DoesItNeedToRefreshManager call report
        ' True, so the tree gets built at least once.
        Items = New List(Of ISelectionProperty)
        ViewChanges.Manager = True
    End Sub

    Public Sub New(ByVal isInitialConditions As Boolean)
        Items = New List(Of ISelectionProperty)
        ViewChanges.Manager = True
        ' Same setup as the parameterless constructor, plus the initial-conditions flag.
        _isInitialConditions = isInitialConditions
    End Sub

    ''' <summary>
    ''' Builds a copy whose items are each DeepCopy'd and added straight to Items, bypassing Add's
    ''' uniqueness check, so the copy holds the same number of items in the same order.
    ''' ActiveProperty is not carried over, so the copy starts with nothing highlighted.
    ''' </summary>
    Public Function DeepCopy() As SelectionPropertyCollection
        Dim newSPC As New SelectionPropertyCollection
        For Each sp As ISelectionProperty In Items
            newSPC.Items.Add(sp.DeepCopy())
        Next
        ' Struct assignment copies the flag's value. Later refreshes on either collection do not
        ' affect the other.
        newSPC.ViewChanges = ViewChanges
        newSPC._isInitialConditions = _isInitialConditions
        Return newSPC
    End Function

    ''' <summary>
    ''' Appends deep copies of the incoming items through Add. Any unique-type item whose type
    ''' already exists here is dropped, and the existing one is kept. The incoming collection's list
    ''' is only read.
    ''' </summary>
    Public Sub MergeFrom(ByVal incomingSelectionProperties As SelectionPropertyCollection)
        For Each sp As ISelectionProperty In incomingSelectionProperties.Items
            ' DeepCopy returns a temporary, so Add's ByRef replacement with an existing duplicate
            ' has no visible effect here.
            Add(sp.DeepCopy())
        Next
    End Sub

    ''' <summary>
    ''' True when any item asks for a refresh or when the collection's own list changed since the
    ''' last ManagerTreeNodes call. Every item is polled even after one has answered True.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean
        Dim returnValue As Boolean
        For Each p As ISelectionProperty In Items
            If p.DoesItNeedToRefreshManager Then returnValue = True
        Next
        Return returnValue Or ViewChanges.Manager
    End Function

    ''' <summary>
    ''' Builds one tree node per item. When namedSelection is given, only items reporting
    ''' HasNamedSelection for it are included. Each node is produced by the item itself, with this
    ''' collection passed in as its owner. Calling this marks the collection's own view as current.
    ''' </summary>
    Public Function ManagerTreeNodes(ByVal model As ModelData, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, Optional ByVal isInitialConditions As Boolean = False, Optional ByVal namedSelection As INamedSelection = Nothing) As List(Of Windows.Forms.TreeNode)
        Dim arrayList As New List(Of Windows.Forms.TreeNode)
        For Each selectionProperty As ISelectionProperty In Items
            ' Or evaluates both sides, so HasNamedSelection also runs, with Nothing, when no
            ' filter is given. The result is ignored in that case because the left side is already
            ' True.
            If (namedSelection Is Nothing) Or selectionProperty.HasNamedSelection(namedSelection) Then
                Dim newTreeNode As Windows.Forms.TreeNode = selectionProperty.ManagerTreeNode(Me, allowTimeDependence, namedSelections, model)
                ' Nodes whose item set no icon (-1) get image 9 for both the normal and the
                ' selected state, so every node in the tree shows an icon.
                If newTreeNode.ImageIndex = -1 Then
                    newTreeNode.ImageIndex = 9
                    newTreeNode.SelectedImageIndex = 9
                End If
                arrayList.Add(newTreeNode)
            End If
        Next
        ' Clearing the flag here pairs with DoesItNeedToRefreshManager. It stays False until the
        ' next Add, Delete or Clear.
        ViewChanges.Manager = False
        Return arrayList
    End Function

    ''' <summary>
    ''' Removes the item and clears the highlight if that item was the highlighted one. Removing an
    ''' item that is not in the list changes nothing in Items but still raises the refresh flag.
    ''' </summary>
    Public Sub Delete(ByVal selectionProperty As ISelectionProperty)
        If Me.ActiveProperty Is selectionProperty Then Me.ActiveProperty = Nothing
        Items.Remove(selectionProperty)
        Me.ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Empties the list and drops the highlight together, so Render never receives a stale active
    ''' item.
    ''' </summary>
    Public Sub Clear()
        ActiveProperty = Nothing
        Items.Clear()
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' For an IsUnique property, the new item is rejected when any existing item has exactly the
    ''' same runtime type. In that case newSP is reassigned to the existing item and False is
    ''' returned. Otherwise the item is appended, the refresh flag is raised and True is returned.
    ''' Callers that pass a variable, such as ReadLimlFile's SPP, see that reassignment. Callers
    ''' that pass a New expression do not.
    ''' </summary>
    Public Function Add(ByRef newSP As ISelectionProperty) As Boolean
        If newSP.IsUnique Then
            Dim duplicate As Boolean = False
            For Each oldsp As ISelectionProperty In Items
                ' GetType Is compares exact types, so a subclass instance does not count as a
                ' duplicate of its base type.
                If oldsp.GetType Is newSP.GetType Then
                    duplicate = True
                    ' The loop does not stop at the first match, so if several items of the type
                    ' already existed, newSP ends up as the last one.
                    newSP = oldsp
                End If
            Next
            If Not duplicate Then
                Items.Add(newSP)
                Me.ViewChanges.Manager = True
                Return True
            End If
        Else
            Items.Add(newSP)
            Me.ViewChanges.Manager = True
            Return True
        End If
        ' Reached only on the duplicate path. The list and the refresh flag are left untouched.
        Return False
    End Function

    Public Function IsEmpty() As Boolean
        Return Items.Count = 0
    End Function

    ''' <summary>
    ''' Writes every item in list order. In format v7, convection items also write their v7-specific
    ''' block before their common output. For v7, the loads and constraints of the items that allow
    ''' it are then turned into an equation set and written after all items. convertTemperatures is
    ''' only passed on to the v7 writers.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, model As ModelData, ByVal fileFormatVersion As LimlFormatVersion, ByVal inALoadCase As Boolean, convertTemperatures As Boolean)
        'write selection properties, which for LimlFile v6 is everything
        For Each selectionProperty As ISelectionProperty In Items
            ' Only spConvection needs this extra v7 call. All items, convection included, still go
            ' through the common WriteLimlFile call below.
            If fileFormatVersion = LimlFormatVersion.v7 AndAlso TypeOf selectionProperty Is spConvection Then
                DirectCast(selectionProperty, spConvection).WriteLimlFileV7(Writer, convertTemperatures)
            End If
            selectionProperty.WriteLimlFile(Writer, fileFormatVersion)
        Next selectionProperty

        If fileFormatVersion = LimlFormatVersion.v7 Then
            ' The constructor flag is True only for the three static analysis types (2D, 3D,
            ' axisymmetric). Every other analysis type passes False.
            Dim eqns As New SolvableLoadCollection(model.AnalysisType = ModelDataBase.AnalysisTypeType.Static2D Or model.AnalysisType = ModelDataBase.AnalysisTypeType.Static3D Or model.AnalysisType = ModelDataBase.AnalysisTypeType.StaticAxi)
            For Each selectionProperty As ISelectionProperty In Items
                If selectionProperty.CanWriteLimlLoads Then
                    ' Loads are applied as load case 1 with no nodal temperatures, and constraints
                    ' follow for the same item, so each eligible item contributes both to the
                    ' equations that are written.
                    selectionProperty.ApplyLoads(model, eqns, 1, Nothing)
                    selectionProperty.ApplyConstraints(model, eqns)
                End If
            Next
            ' Written only after every eligible item has contributed, so the output reflects the
            ' combined equation set.
            eqns.WriteLimlFileV7(Writer, inALoadCase, convertTemperatures)
        End If
    End Sub

    ''' <summary>
    ''' Parses the current element in two passes. The first turns each typed child element into a
    ''' property through its own constructor and adds it through Add, so uniqueness rules apply to
    ''' file contents too. For format 7, the helpers then read the flat record elements under the
    ''' same parent. The cyclic-symmetry item found in the first pass, if any, is handed to
    ''' ReadV7CyclicNodes so that the node sets read later can be attached to it.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal timeStepSize As Double, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData, ByVal convertTemperatures As Boolean, ByVal fileFormatVersion As Integer)
        Dim cyclicSelectionProperty As spCyclicSymmetry = Nothing
        ' MoveToFirstChild fails on an element with no children, in which case the first pass is
        ' skipped and the cursor stays on the parent.
        If xpiter.Current.MoveToFirstChild() Then
            Dim SPP As ISelectionProperty
            Do
                SPP = Nothing
                ' Child names are matched against each type's TypeName in order. A name matching
                ' none leaves SPP as Nothing and the element is skipped without error.
                If xpiter.Current.Name = spForce.TypeName Then
                    SPP = New spForce(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spFixed.TypeName Then
                    SPP = New spFixed(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spDisplacement.TypeName Then
                    SPP = New spDisplacement(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spFlexibleJoint.TypeName Then
                    SPP = New spFlexibleJoint(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spPressure.TypeName Then
                    SPP = New spPressure(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spMoment.TypeName Then
                    SPP = New spMoment(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spLinePressure.TypeName Then
                    SPP = New spLinePressure(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spTemperature.TypeName Then
                    SPP = New spTemperature(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spThermalStrain.TypeName Then
                    SPP = New spThermalStrain(xpiter)
                ElseIf xpiter.Current.Name = spPressureGradient.TypeName Then
                    SPP = New spPressureGradient(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spHeatFlow.TypeName Then
                    SPP = New spHeatFlow(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spHeatGeneration.TypeName Then
                    SPP = New spHeatGeneration(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spFlowRate.TypeName Then
                    SPP = New spFlowRate(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spVoltage.TypeName Then
                    SPP = New spVoltage(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spCharge.TypeName Then
                    SPP = New spCharge(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spCurrent.TypeName Then
                    SPP = New spCurrent(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spMagneticVectorPotential.TypeName Then
                    SPP = New spMagneticVectorPotential(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spConvection.TypeName Then
                    SPP = New spConvection(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spRadiation.TypeName Then
                    SPP = New spRadiation(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spRobin.TypeName Then
                    SPP = New spRobin(xpiter, namedSelections)
                ElseIf xpiter.Current.Name = spCyclicSymmetry.TypeName Then
                    SPP = New spCyclicSymmetry(xpiter, namedSelections)
                    ' Kept aside so that ReadV7CyclicNodes can assign the master and slave node
                    ' selections after this loop.
                    cyclicSelectionProperty = DirectCast(SPP, spCyclicSymmetry)
                ElseIf xpiter.Current.Name = spStressStiffening.TypeName Then
                    ' Built without reading the element. Its presence alone sets stress
                    ' stiffening.
                    SPP = New spStressStiffening
                ElseIf xpiter.Current.Name = spTensionPerLength.TypeName Then
                    SPP = New spTensionPerLength(xpiter)
                End If
                ' Because SPP is passed ByRef, a rejected duplicate replaces SPP with the existing
                ' item. SPP is reset at the start of each pass, so this does not leak into the
                ' next element.
                If Not (SPP Is Nothing) Then Add(SPP) 'returns true if the item was added
            Loop While xpiter.Current.MoveToNext(Xml.XPath.XPathNodeType.Element)
            ' Returns the cursor to the parent element. Every ReadV7 helper below starts from
            ' there and searches its direct children.
            xpiter.Current.MoveToParent()
        End If

        ' The order fixes the order of Items, and for unique types the first item added wins. For
        ' example, ReadV7ThermalStrainRefTemp runs before the time-step and node readers, so its
        ' thermal-strain item is the one kept if that type is unique.
        If fileFormatVersion = 7 Then
            ReadV7FlexibleJoints(xpiter, namedSelections)
            ReadV7ThermalStrainRefTemp(xpiter)
            ReadV7TensionPerLength(xpiter)
            ReadV7TimeStepLoads(xpiter, timeStepSize, namedSelections, model, convertTemperatures)
            ReadV7NodeLoads(xpiter, namedSelections)
            ReadV7ElementLoads(xpiter, namedSelections, model)
            ReadV7FaceLoads(xpiter, namedSelections, convertTemperatures)
            ' Receives Nothing when the file had no cyclic symmetry element. The node selections
            ' are then still created but left unattached.
            ReadV7CyclicNodes(xpiter, namedSelections, model, cyclicSelectionProperty)
            ReadV7StressStiffening(xpiter)
        End If
    End Sub

    ''' <summary>
    ''' Walks every elem inside every elset. For each end of an element with at least one released
    ''' rotation, it creates an unnamed face selection holding that element face and a flexible
    ''' joint carrying the three release flags. An element with no releases adds nothing.
    ''' </summary>
    Private Sub ReadV7FlexibleJoints(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        If xpiter.Current.MoveToChild("elset", "") Then
            Do
                If xpiter.Current.MoveToChild("elem", "") Then
                    Do
                        ' valint turns the eid attribute into the element number shared by both
                        ' ends below. GetAttribute returns an empty string when the attribute is
                        ' missing.
                        Dim eId As Integer = valint(xpiter.Current.GetAttribute("eid", ""))

                        'face 1
                        Dim releaseRotU As Boolean = xpiter.Current.GetAttribute("releaserotu1", "").Trim.ToLower = BoolToWord(True)
                        Dim releaseRotV As Boolean = xpiter.Current.GetAttribute("releaserotv1", "").Trim.ToLower = BoolToWord(True)
                        Dim releaseRotW As Boolean = xpiter.Current.GetAttribute("releaserotw1", "").Trim.ToLower = BoolToWord(True)

                        ' The attributes are trimmed and lowercased before being compared with
                        ' BoolToWord(True). A missing attribute reads as an empty string, which
                        ' counts as not released. The set ending in 1 is stored on face id 2 of
                        ' the element.
                        If releaseRotU Or releaseRotV Or releaseRotW Then
                            Dim ns = namedSelections.AddFaceSelection("", 0)
                            ' One fresh selection per element end, so two ends of the same
                            ' element, or ends with different flags, never share a joint property.
                            namedSelections.AddFace(ns, New AFace(eId, 2))
                            Add(New spFlexibleJoint(ns, releaseRotU, releaseRotV, releaseRotW))
                        End If

                        'face 2
                        releaseRotU = xpiter.Current.GetAttribute("releaserotu2", "").Trim.ToLower = BoolToWord(True)
                        releaseRotV = xpiter.Current.GetAttribute("releaserotv2", "").Trim.ToLower = BoolToWord(True)
                        releaseRotW = xpiter.Current.GetAttribute("releaserotw2", "").Trim.ToLower = BoolToWord(True)

                        If releaseRotU Or releaseRotV Or releaseRotW Then
                            Dim ns = namedSelections.AddFaceSelection("", 0)
                            ' The attributes ending in 2 go to face id 3, mirroring the face id 2
                            ' used for the first set.
                            namedSelections.AddFace(ns, New AFace(eId, 3))
                            Add(New spFlexibleJoint(ns, releaseRotU, releaseRotV, releaseRotW))
                        End If
                    Loop While xpiter.Current.MoveToNext("elem", "")
                    ' Steps back from the last elem to its elset so that MoveToNext can find the
                    ' next elset sibling.
                    xpiter.Current.MoveToParent()
                End If
            Loop While xpiter.Current.MoveToNext("elset", "")
            ' Restores the cursor to the collection element for the next helper.
            xpiter.Current.MoveToParent()
        End If
    End Sub

    ''' <summary>
    ''' Adds a stress-stiffening property when the analysis child's stressstiffening attribute reads
    ''' as true through WordToBool. The first-pass element and this attribute can both request it,
    ''' and Add's uniqueness rule decides whether both are kept.
    ''' </summary>
    Private Sub ReadV7StressStiffening(ByVal xpiter As Xml.XPath.XPathNodeIterator)
        If xpiter.Current.MoveToChild("analysis", "") Then
            If WordToBool(xpiter.Current.GetAttribute("stressstiffening", "")) Then
                Add(New spStressStiffening)
            End If
            xpiter.Current.MoveToParent()
        End If
    End Sub

    ''' <summary>
    ''' Collects node ids from every cyclicmaster and every cyclicslave element. Each non-empty list
    ''' becomes a named node selection, and the selections are attached to the cyclic-symmetry
    ''' property when one was read. Node ids are kept in file order, including any repeats.
    ''' </summary>
    Private Sub ReadV7CyclicNodes(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData, ByVal selectionProperty As spCyclicSymmetry)
        Dim dicMasterNodes As New List(Of Integer)
        Dim dicSlaveNodes As New List(Of Integer)
        Dim nodeId As Integer

        If xpiter.Current.MoveToChild("cyclicmaster", "") Then
            Do
                ' The lists named dic* are plain lists. A nid that appears twice is added twice.
                nodeId = valint(xpiter.Current.GetAttribute("nid", ""))
                dicMasterNodes.Add(nodeId)
            Loop While xpiter.Current.MoveToNext("cyclicmaster", "")
            xpiter.Current.MoveToParent()
        End If

        If xpiter.Current.MoveToChild("cyclicslave", "") Then
            Do
                nodeId = valint(xpiter.Current.GetAttribute("nid", ""))
                dicSlaveNodes.Add(nodeId)
            Loop While xpiter.Current.MoveToNext("cyclicslave", "")
            xpiter.Current.MoveToParent()
        End If

        ' No selection is created for an empty side, so a file with only master nodes leaves
        ' SlaveNamedSelection as it was.
        If dicMasterNodes.Count > 0 Then
            Dim masterNS = namedSelections.AddNodeSelection("Symmetry Face A")
            For Each value As Integer In dicMasterNodes
                model.NamedSelections.AddNode(masterNS, value)
            Next
            ' Assigned only after all nodes have been added to the selection.
            If Not selectionProperty Is Nothing Then selectionProperty.MasterNamedSelection = masterNS
        End If

        If dicSlaveNodes.Count > 0 Then
            Dim slaveNS = namedSelections.AddNodeSelection("Symmetry Face B")
            For Each value As Integer In dicSlaveNodes
                model.NamedSelections.AddNode(slaveNS, value)
            Next
            If Not selectionProperty Is Nothing Then selectionProperty.SlaveNamedSelection = slaveNS
        End If
    End Sub

    ''' <summary>
    ''' Reads one element kind at a time (convection, radiation, robin, then force-per-length and
    ''' force-per-area in global and local forms, then the linear local line force). Face records
    ''' with the same values are collected into groups of TemporaryFaceLoad. After an element kind
    ''' is fully read, each group gets a named selection from CreateNamedSelection and one property.
    ''' The variables are reused across kinds, but each kind starts a new list.
    ''' </summary>
    Private Sub ReadV7FaceLoads(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal convertTemperatures As Boolean)
        Dim ElementId, faceId As Integer
        Dim FoundPreviousEntry As Boolean
        Dim temporaryFaceLoads As List(Of TemporaryFaceLoad)
        Dim value1, value2, value3 As Double

        'convection
        If xpiter.Current.MoveToChild("convection", "") Then
            temporaryFaceLoads = New List(Of TemporaryFaceLoad)
            Do
                ElementId = valint(xpiter.Current.GetAttribute("eid", ""))
                faceId = valint(xpiter.Current.GetAttribute("faceid", ""))
                value1 = valdbl(xpiter.Current.GetAttribute("ambienttemp", ""))
                ' With convertTemperatures the ambient temperature is shifted by 273.15 (Celsius
                ' to kelvin). A value of 20 is stored as 293.15 and is compared and grouped in
                ' that form.
                If convertTemperatures Then value1 += 273.15
                value2 = valdbl(xpiter.Current.GetAttribute("coefficient", ""))

                ' A nested coefficient element is reported through FileReadError and otherwise
                ' ignored. The coefficient attribute read above is still used for the load.
                If xpiter.Current.MoveToChild("coefficient", "") Then
                    FileReadError("Temperature dependent convection coefficients are no longer supported and will be removed from the loaded model.")
                    xpiter.Current.MoveToParent()
                End If

                'check for duplicate face
                FoundPreviousEntry = False
                ' FoundPreviousEntry is passed to CompareAdd on every existing group. If none of
                ' them sets it, the face starts its own group below. Two faces with ambient 20 and
                ' coefficient 5 can therefore end up in one spConvection rather than two.
                For Each force As TemporaryFaceLoad In temporaryFaceLoads
                    force.CompareAdd(value1, value2, 0, New AFace(ElementId, faceId), FoundPreviousEntry)
                Next

                'if no previous entry exists for this face, then create a new one
                If Not FoundPreviousEntry Then
                    ' The third value is 0 for two-value loads, so only the first two take part in
                    ' grouping.
                    temporaryFaceLoads.Add(New TemporaryFaceLoad(value1, value2, 0, New AFace(ElementId, faceId)))
                End If

            Loop While xpiter.Current.MoveToNext("convection", "")
            xpiter.Current.MoveToParent()

            'create selection properties
            For Each force As TemporaryFaceLoad In temporaryFaceLoads
                ' Each group's selection is created only after all records are read, so a group's
                ' face list is complete before the property is built.
                Dim ns As INamedSelection = force.CreateNamedSelection(Me, namedSelections)
                Add(New spConvection(force.Value1, force.Value2, ns))
            Next
        End If

        'radiation
        If xpiter.Current.MoveToChild("radiation", "") Then
            temporaryFaceLoads = New List(Of TemporaryFaceLoad)
            Do
                ElementId = valint(xpiter.Current.GetAttribute("eid", ""))
                faceId = valint(xpiter.Current.GetAttribute("faceid", ""))
                value1 = valdbl(xpiter.Current.GetAttribute("ambienttemp", ""))
                ' The radiation ambient temperature gets the same 273.15 shift as convection.
                ' Emissivity is not shifted.
                If convertTemperatures Then value1 += 273.15
                value2 = valdbl(xpiter.Current.GetAttribute("emissivity", ""))

                'check for duplicate face
                FoundPreviousEntry = False
                For Each force As TemporaryFaceLoad In temporaryFaceLoads
                    force.CompareAdd(value1, value2, 0, New AFace(ElementId, faceId), FoundPreviousEntry)
                Next

                'if no previous entry exists for this face, then create a new one
                If Not FoundPreviousEntry Then
                    temporaryFaceLoads.Add(New TemporaryFaceLoad(value1, value2, 0, New AFace(ElementId, faceId)))
                End If
            Loop While xpiter.Current.MoveToNext("radiation", "")
            xpiter.Current.MoveToParent()

            'create selection properties
            For Each force As TemporaryFaceLoad In temporaryFaceLoads
                Dim ns As INamedSelection = force.CreateNamedSelection(Me, namedSelections)
                Add(New spRadiation(force.Value1, force.Value2, ns))
            Next
        End If

        'robin
        If xpiter.Current.MoveToChild("robin", "") Then
            temporaryFaceLoads = New List(Of TemporaryFaceLoad)
            Do
                ElementId = valint(xpiter.Current.GetAttribute("eid", ""))
                faceId = valint(xpiter.Current.GetAttribute("faceid", ""))
                ' Robin records carry two plain coefficients with no temperature shift.
                value1 = valdbl(xpiter.Current.GetAttribute("c0", ""))
                value2 = valdbl(xpiter.Current.GetAttribute("c1", ""))

                'check for duplicate face
                FoundPreviousEntry = False
                For Each force As TemporaryFaceLoad In temporaryFaceLoads
                    force.CompareAdd(value1, value2, 0, New AFace(ElementId, faceId), FoundPreviousEntry)
                Next

                'if no previous entry exists for this face, then create a new one
                If Not FoundPreviousEntry Then
                    temporaryFaceLoads.Add(New TemporaryFaceLoad(value1, value2, 0, New AFace(ElementId, faceId)))
                End If
            Loop While xpiter.Current.MoveToNext("robin", "")
            xpiter.Current.MoveToParent()

            'create selection properties
            For Each force As TemporaryFaceLoad In temporaryFaceLoads
                Dim ns As INamedSelection = force.CreateNamedSelection(Me, namedSelections)
                Add(New spRobin(force.Value1, force.Value2, ns))
            Next
        End If

        'line force
        If xpiter.Current.MoveToChild(Name_ForcePerLengthGlobal, "") Then
            temporaryFaceLoads = New List(Of TemporaryFaceLoad)
            Do
                ElementId = valint(xpiter.Current.GetAttribute("eid", ""))
                faceId = valint(xpiter.Current.GetAttribute("faceid", ""))
                ' Global line force records carry three components, all of which take part in
                ' grouping.
                value1 = valdbl(xpiter.Current.GetAttribute("x", ""))
                value2 = valdbl(xpiter.Current.GetAttribute("y", ""))
                value3 = valdbl(xpiter.Current.GetAttribute("z", ""))

                'check for duplicate face
                FoundPreviousEntry = False
                For Each force As TemporaryFaceLoad In temporaryFaceLoads
                    force.CompareAdd(value1, value2, value3, New AFace(ElementId, faceId), FoundPreviousEntry)
                Next

                'if no previous entry exists for this face, then create a new one
                If Not FoundPreviousEntry Then
                    temporaryFaceLoads.Add(New TemporaryFaceLoad(value1, value2, value3, New AFace(ElementId, faceId)))
                End If
            Loop While xpiter.Current.MoveToNext(Name_ForcePerLengthGlobal, "")
            xpiter.Current.MoveToParent()

            'create selection properties
            For Each force As TemporaryFaceLoad In temporaryFaceLoads
                Dim ns As INamedSelection = force.CreateNamedSelection(Me, namedSelections)
                ' The final False marks this force as given in global coordinates. The local
                ' reader below passes True.
                Add(New spLinePressure(force.Value1, force.Value2, force.Value3, ns, False))
            Next
        End If

        'area force (global)
        If xpiter.Current.MoveToChild(Name_ForcePerAreaGlobal, "") Then
            temporaryFaceLoads = New List(Of TemporaryFaceLoad)
            Do
                ElementId = valint(xpiter.Current.GetAttribute("eid", ""))
                faceId = valint(xpiter.Current.GetAttribute("faceid", ""))
                value1 = valdbl(xpiter.Current.GetAttribute("x", ""))
                value2 = valdbl(xpiter.Current.GetAttribute("y", ""))
                value3 = valdbl(xpiter.Current.GetAttribute("z", ""))

                'check for duplicate face
                FoundPreviousEntry = False
                For Each force As TemporaryFaceLoad In temporaryFaceLoads
                    force.CompareAdd(value1, value2, value3, New AFace(ElementId, faceId), FoundPreviousEntry)
                Next

                'if no previous entry exists for this face, then create a new one
                If Not FoundPreviousEntry Then
                    temporaryFaceLoads.Add(New TemporaryFaceLoad(value1, value2, value3, New AFace(ElementId, faceId)))
                End If
            Loop While xpiter.Current.MoveToNext(Name_ForcePerAreaGlobal, "")
            xpiter.Current.MoveToParent()

            'create selection properties
            For Each force As TemporaryFaceLoad In temporaryFaceLoads
                Dim ns As INamedSelection = force.CreateNamedSelection(Me, namedSelections)
                ' Global area force becomes a three-component spPressure.
                Add(New spPressure(force.Value1, force.Value2, force.Value3, ns))
            Next
        End If

        'area force (local)
        If xpiter.Current.MoveToChild(Name_ForcePerAreaLocal, "") Then
            temporaryFaceLoads = New List(Of TemporaryFaceLoad)
            Do
                ElementId = valint(xpiter.Current.GetAttribute("eid", ""))
                faceId = valint(xpiter.Current.GetAttribute("faceid", ""))
                ' Only z is read for the local area force, so grouping compares that single value.
                value1 = valdbl(xpiter.Current.GetAttribute("z", ""))

                'check for duplicate face
                FoundPreviousEntry = False
                For Each force As TemporaryFaceLoad In temporaryFaceLoads
                    force.CompareAdd(value1, 0, 0, New AFace(ElementId, faceId), FoundPreviousEntry)
                Next

                'if no previous entry exists for this face, then create a new one
                If Not FoundPreviousEntry Then
                    temporaryFaceLoads.Add(New TemporaryFaceLoad(value1, 0, 0, New AFace(ElementId, faceId)))
                End If
            Loop While xpiter.Current.MoveToNext(Name_ForcePerAreaLocal, "")
            xpiter.Current.MoveToParent()

            'create selection properties
            For Each force As TemporaryFaceLoad In temporaryFaceLoads
                Dim ns As INamedSelection = force.CreateNamedSelection(Me, namedSelections)
                ' The sign is flipped: a local z of -100 becomes spPressure(100).
                Add(New spPressure(-force.Value1, ns))
            Next
        End If

        'line force (local)
        If xpiter.Current.MoveToChild(Name_ForcePerLengthLocal, "") Then
            temporaryFaceLoads = New List(Of TemporaryFaceLoad)
            Do
                ElementId = valint(xpiter.Current.GetAttribute("eid", ""))
                faceId = valint(xpiter.Current.GetAttribute("faceid", ""))
                value1 = valdbl(xpiter.Current.GetAttribute("x", ""))
                value2 = valdbl(xpiter.Current.GetAttribute("y", ""))
                value3 = valdbl(xpiter.Current.GetAttribute("z", ""))

                'check for duplicate face
                FoundPreviousEntry = False
                For Each force As TemporaryFaceLoad In temporaryFaceLoads
                    force.CompareAdd(value1, value2, value3, New AFace(ElementId, faceId), FoundPreviousEntry)
                Next

                'if no previous entry exists for this face, then create a new one
                If Not FoundPreviousEntry Then
                    temporaryFaceLoads.Add(New TemporaryFaceLoad(value1, value2, value3, New AFace(ElementId, faceId)))
                End If
            Loop While xpiter.Current.MoveToNext(Name_ForcePerLengthLocal, "")
            xpiter.Current.MoveToParent()

            'create selection properties
            For Each force As TemporaryFaceLoad In temporaryFaceLoads
                Dim ns As INamedSelection = force.CreateNamedSelection(Me, namedSelections)
                ' Same as the global line force except for the True local-coordinates flag.
                Add(New spLinePressure(force.Value1, force.Value2, force.Value3, ns, True))
            Next
        End If

        'linear line force (local)
        If xpiter.Current.MoveToChild(Name_TrapezoidalForcePerLengthLocal, "") Then
            temporaryFaceLoads = New List(Of TemporaryFaceLoad)
            Do
                ElementId = valint(xpiter.Current.GetAttribute("eid", ""))
                faceId = valint(xpiter.Current.GetAttribute("faceid", ""))
                ' w1 and w2 are the two end intensities of the distribution. They are grouped as a
                ' pair, so the same intensities on different faces share one check below.
                value1 = valdbl(xpiter.Current.GetAttribute("w1", ""))
                value2 = valdbl(xpiter.Current.GetAttribute("w2", ""))

                'check for duplicate face
                FoundPreviousEntry = False
                For Each force As TemporaryFaceLoad In temporaryFaceLoads
                    force.CompareAdd(value1, value2, 0, New AFace(ElementId, faceId), FoundPreviousEntry)
                Next

                'if no previous entry exists for this face, then create a new one
                If Not FoundPreviousEntry Then
                    temporaryFaceLoads.Add(New TemporaryFaceLoad(value1, value2, 0, New AFace(ElementId, faceId)))
                End If
            Loop While xpiter.Current.MoveToNext(Name_TrapezoidalForcePerLengthLocal, "")
            xpiter.Current.MoveToParent()

            'create selection properties
            For Each force As TemporaryFaceLoad In temporaryFaceLoads
                ' Only uniform distributions survive. w1 = w2 = 3 becomes spLinePressure(0, 3, 0,
                ' ns, True), with the intensity in the second component. w1 = 2, w2 = 5 is
                ' reported and produces no selection and no property.
                If force.Value1 = force.Value2 Then
                    Dim ns As INamedSelection = force.CreateNamedSelection(Me, namedSelections)
                    Add(New spLinePressure(0, force.Value1, 0, ns, True))
                Else
                    FileReadError("Linear Force per Length in Local Coordinates (linearlineforcelocal) with a non-rectangular force distribution is no longer supported. " & vbNewLine & vbNewLine & "The loads with w1=" & force.Value1 & ", w2=" & force.Value2 & " will be removed.")
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Handles scalar node records one element kind at a time. Nodes are grouped by exact load
    ''' value in a shared dictionary that is cleared between kinds, and each distinct value gets an
    ''' unnamed node selection and one property. Forces and moments are read per component into
    ''' per-node Triples. Equal force triples are then grouped, while moments stay one property per
    ''' node.
    ''' </summary>
    Private Sub ReadV7NodeLoads(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        ' Keys are exact Doubles, so 1.0 and 1.0000001 form separate groups.
        Dim dic As New Dictionary(Of Double, List(Of Integer))
        dic.Clear()
        If xpiter.Current.MoveToChild("displx", "") Then
            Dim namedSelection As INamedSelection
            Dim nodeId As Integer
            Dim loadValue As Double
            Do
                nodeId = valint(xpiter.Current.GetAttribute("nid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                ' Creates the list the first time a value is seen. Later nodes with the same value
                ' join it.
                If Not dic.ContainsKey(loadValue) Then dic(loadValue) = New List(Of Integer)
                dic(loadValue).Add(nodeId)
            Loop While xpiter.Current.MoveToNext("displx", "")
            xpiter.Current.MoveToParent()

            'create a spDisplacement for each group
            For Each value As Double In dic.Keys
                namedSelection = namedSelections.AddNodeSelection("")
                For Each nodeid2 As Integer In dic(value)
                    namedSelections.AddNode(namedSelection, nodeid2)
                Next
                ' The second argument picks the axis: 1 for displx, 2 for disply, 3 for displz. A
                ' displacement is a value per node, so it is not scaled by the group size.
                Add(New spDisplacement(value, 1, namedSelection))
            Next
        End If
        ' Cleared before the next kind so that values from one kind never mix into another kind's
        ' groups.
        dic.Clear()

        If xpiter.Current.MoveToChild("disply", "") Then
            Dim namedSelection As INamedSelection
            Dim nodeId As Integer
            Dim loadValue As Double
            Do
                nodeId = valint(xpiter.Current.GetAttribute("nid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                If Not dic.ContainsKey(loadValue) Then dic(loadValue) = New List(Of Integer)
                dic(loadValue).Add(nodeId)
            Loop While xpiter.Current.MoveToNext("disply", "")
            xpiter.Current.MoveToParent()

            'create a spDisplacement for each group
            For Each value As Double In dic.Keys
                namedSelection = namedSelections.AddNodeSelection("")
                For Each nodeid2 As Integer In dic(value)
                    namedSelections.AddNode(namedSelection, nodeid2)
                Next
                Add(New spDisplacement(value, 2, namedSelection))
            Next
        End If
        dic.Clear()

        If xpiter.Current.MoveToChild("displz", "") Then
            Dim namedSelection As INamedSelection
            Dim nodeId As Integer
            Dim loadValue As Double
            Do
                nodeId = valint(xpiter.Current.GetAttribute("nid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                If Not dic.ContainsKey(loadValue) Then dic(loadValue) = New List(Of Integer)
                dic(loadValue).Add(nodeId)
            Loop While xpiter.Current.MoveToNext("displz", "")
            xpiter.Current.MoveToParent()

            'create a spDisplacement for each group
            For Each value As Double In dic.Keys
                namedSelection = namedSelections.AddNodeSelection("")
                For Each nodeid2 As Integer In dic(value)
                    namedSelections.AddNode(namedSelection, nodeid2)
                Next
                Add(New spDisplacement(value, 3, namedSelection))
            Next
        End If
        dic.Clear()

        If xpiter.Current.MoveToChild("flowrate", "") Then
            Dim namedSelection As INamedSelection
            Dim nodeId As Integer
            Dim loadValue As Double
            Do
                nodeId = valint(xpiter.Current.GetAttribute("nid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                If Not dic.ContainsKey(loadValue) Then dic(loadValue) = New List(Of Integer)
                dic(loadValue).Add(nodeId)
            Loop While xpiter.Current.MoveToNext("flowrate", "")
            xpiter.Current.MoveToParent()

            'create a spFlowrate for each group
            For Each value As Double In dic.Keys
                namedSelection = namedSelections.AddNodeSelection("")
                For Each nodeid2 As Integer In dic(value)
                    namedSelections.AddNode(namedSelection, nodeid2)
                Next
                ' The value per node is multiplied by the node count to give a total. Three nodes
                ' each at 0.5 become spFlowRate(1.5) on a three-node selection.
                Add(New spFlowRate(value * dic(value).Count, namedSelection)) 'require loadValue * nid. counts to specify total force
            Next
        End If
        dic.Clear()

        If xpiter.Current.MoveToChild("electricpotential", "") Then
            Dim namedSelection As INamedSelection
            Dim nodeId As Integer
            Dim loadValue As Double
            Do
                nodeId = valint(xpiter.Current.GetAttribute("nid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                If Not dic.ContainsKey(loadValue) Then dic(loadValue) = New List(Of Integer)
                dic(loadValue).Add(nodeId)
            Loop While xpiter.Current.MoveToNext("electricpotential", "")
            xpiter.Current.MoveToParent()

            'create a spVoltage for each group
            For Each value As Double In dic.Keys
                namedSelection = namedSelections.AddNodeSelection("")
                For Each nodeid2 As Integer In dic(value)
                    namedSelections.AddNode(namedSelection, nodeid2)
                Next
                ' Potentials are values per node, so the value is not multiplied by the node
                ' count. The magnetic potential below is handled the same way.
                Add(New spVoltage(value, namedSelection))
            Next
        End If
        dic.Clear()

        If xpiter.Current.MoveToChild("magneticpotential", "") Then
            Dim namedSelection As INamedSelection
            Dim nodeId As Integer
            Dim loadValue As Double
            Do
                nodeId = valint(xpiter.Current.GetAttribute("nid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                If Not dic.ContainsKey(loadValue) Then dic(loadValue) = New List(Of Integer)
                dic(loadValue).Add(nodeId)
            Loop While xpiter.Current.MoveToNext("magneticpotential", "")
            xpiter.Current.MoveToParent()

            'create a spMagneticVectorPotential for each group
            For Each value As Double In dic.Keys
                namedSelection = namedSelections.AddNodeSelection("")
                For Each nodeid2 As Integer In dic(value)
                    namedSelections.AddNode(namedSelection, nodeid2)
                Next
                Add(New spMagneticVectorPotential(value, namedSelection))
            Next
        End If
        dic.Clear()

        If xpiter.Current.MoveToChild("current", "") Then
            Dim namedSelection As INamedSelection
            Dim nodeId As Integer
            Dim loadValue As Double
            Do
                nodeId = valint(xpiter.Current.GetAttribute("nid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                If Not dic.ContainsKey(loadValue) Then dic(loadValue) = New List(Of Integer)
                dic(loadValue).Add(nodeId)
            Loop While xpiter.Current.MoveToNext("current", "")
            xpiter.Current.MoveToParent()

            'create a spCurrent for each group
            For Each value As Double In dic.Keys
                namedSelection = namedSelections.AddNodeSelection("")
                For Each nodeid2 As Integer In dic(value)
                    namedSelections.AddNode(namedSelection, nodeid2)
                Next
                ' Current is turned into a total in the same way as flow rate: value times node
                ' count.
                Add(New spCurrent(value * dic(value).Count, namedSelection)) 'require loadValue * nid. counts to specify total force
            Next
        End If
        dic.Clear()

        If xpiter.Current.MoveToChild("charge", "") Then
            Dim namedSelection As INamedSelection
            Dim nodeId As Integer
            Dim loadValue As Double
            Do
                nodeId = valint(xpiter.Current.GetAttribute("nid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                If Not dic.ContainsKey(loadValue) Then dic(loadValue) = New List(Of Integer)
                dic(loadValue).Add(nodeId)
            Loop While xpiter.Current.MoveToNext("charge", "")
            xpiter.Current.MoveToParent()

            'create a spCharge for each group
            For Each value As Double In dic.Keys
                namedSelection = namedSelections.AddNodeSelection("")
                For Each nodeid2 As Integer In dic(value)
                    namedSelections.AddNode(namedSelection, nodeid2)
                Next
                ' Charge is also the value per node times the group size.
                Add(New spCharge(value * dic(value).Count, namedSelection)) 'require loadValue * nid. counts to specify total force
            Next
        End If
        dic.Clear()

        If xpiter.Current.MoveToChild("heatflux", "") Then
            Dim namedSelection As INamedSelection
            Dim nodeId As Integer
            Dim loadValue As Double
            Do
                nodeId = valint(xpiter.Current.GetAttribute("nid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                If Not dic.ContainsKey(loadValue) Then dic(loadValue) = New List(Of Integer)
                dic(loadValue).Add(nodeId)
            Loop While xpiter.Current.MoveToNext("heatflux", "")
            xpiter.Current.MoveToParent()

            'create a spHeatFlow for each group
            For Each value As Double In dic.Keys
                namedSelection = namedSelections.AddNodeSelection("")
                For Each nodeid2 As Integer In dic(value)
                    namedSelections.AddNode(namedSelection, nodeid2)
                Next
                ' Heat flux per node is totalled the same way: four nodes at 2 give spHeatFlow(8).
                Add(New spHeatFlow(value * dic(value).Count, namedSelection)) 'require loadValue * nid. counts to specify total force
            Next
        End If

        'find common forces (xyz) combinations
        Dim triples As New Dictionary(Of Integer, Triple)
        ' This dictionary is not used for forces or moments. Those are accumulated in the triples
        ' dictionaries instead.
        dic.Clear()
        If xpiter.Current.MoveToChild("forcex", "") Then
            Dim nodeId As Integer
            Dim loadValue As Double
            Do
                nodeId = valint(xpiter.Current.GetAttribute("nid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                ' A node first seen in any component starts at (0, 0, 0), so a node given only
                ' forcex = 10 ends up as (10, 0, 0).
                If Not triples.ContainsKey(nodeId) Then triples(nodeId) = New Triple(0, 0, 0)
                ' Triple has no setters, so each component update builds a new Triple that copies
                ' the other two values.
                triples(nodeId) = New Triple(loadValue, triples(nodeId).Value2, triples(nodeId).Value3)
            Loop While xpiter.Current.MoveToNext("forcex", "")
            xpiter.Current.MoveToParent()
        End If

        If xpiter.Current.MoveToChild("forcey", "") Then
            Dim nodeId As Integer
            Dim loadValue As Double
            Do
                nodeId = valint(xpiter.Current.GetAttribute("nid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                If Not triples.ContainsKey(nodeId) Then triples(nodeId) = New Triple(0, 0, 0)
                triples(nodeId) = New Triple(triples(nodeId).Value1, loadValue, triples(nodeId).Value3)
            Loop While xpiter.Current.MoveToNext("forcey", "")
            xpiter.Current.MoveToParent()
        End If

        If xpiter.Current.MoveToChild("forcez", "") Then
            Dim nodeId As Integer
            Dim loadValue As Double
            Do
                nodeId = valint(xpiter.Current.GetAttribute("nid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                If Not triples.ContainsKey(nodeId) Then triples(nodeId) = New Triple(0, 0, 0)
                triples(nodeId) = New Triple(triples(nodeId).Value1, triples(nodeId).Value2, loadValue)
            Loop While xpiter.Current.MoveToNext("forcez", "")
            xpiter.Current.MoveToParent()
        End If

        'collect similar triples
        For Each nodeId As Integer In triples.Keys
            ' The outer node claims every still-unused node with an equal triple, itself included
            ' on its first visit. With node 5 = (1,0,0), node 7 = (1,0,0) and node 9 = (0,2,0),
            ' node 5 collects {5, 7}, node 7 collects nothing because it is already used, and node
            ' 9 collects {9}.
            For Each nodeId2 As Integer In triples.Keys
                If Not triples(nodeId2).Used Then
                    If triples(nodeId).Equals(triples(nodeId2)) Then
                        triples(nodeId).Nodes.Add(nodeId2)
                        triples(nodeId2).Used = True
                    End If
                End If
            Next
            ' Marks the outer node even when an earlier group already claimed it, so it cannot be
            ' collected again.
            triples(nodeId).Used = True
        Next

        'create spForce objects
        Dim namedSelection2 As INamedSelection
        For Each forceTriple As Triple In triples.Values
            ' Only group leaders have nodes, so each group yields exactly one force.
            If forceTriple.Nodes.Count > 0 Then
                namedSelection2 = namedSelections.AddNodeSelection("")
                For Each nodeId As Integer In forceTriple.Nodes
                    namedSelections.AddNode(namedSelection2, nodeId)
                Next
                ' Each component is scaled by the group size to give the total force. In the
                ' example above, {5, 7} becomes spForce(2, 0, 0).
                Add(New spForce(forceTriple.Value1 * forceTriple.Nodes.Count, forceTriple.Value2 * forceTriple.Nodes.Count, forceTriple.Value3 * forceTriple.Nodes.Count, namedSelection2))
            End If
        Next

        'find common moment (xyz) combinations
        Dim triples2 As New Dictionary(Of Integer, Triple)
        dic.Clear()
        If xpiter.Current.MoveToChild("momx", "") Then
            Dim nodeId As Integer
            Dim loadValue As Double
            Do
                nodeId = valint(xpiter.Current.GetAttribute("nid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                If Not triples2.ContainsKey(nodeId) Then triples2(nodeId) = New Triple(0, 0, 0)
                triples2(nodeId) = New Triple(loadValue, triples2(nodeId).Value2, triples2(nodeId).Value3)
            Loop While xpiter.Current.MoveToNext("momx", "")
            xpiter.Current.MoveToParent()
        End If

        If xpiter.Current.MoveToChild("momy", "") Then
            Dim nodeId As Integer
            Dim loadValue As Double
            Do
                nodeId = valint(xpiter.Current.GetAttribute("nid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                If Not triples2.ContainsKey(nodeId) Then triples2(nodeId) = New Triple(0, 0, 0)
                triples2(nodeId) = New Triple(triples2(nodeId).Value1, loadValue, triples2(nodeId).Value3)
            Loop While xpiter.Current.MoveToNext("momy", "")
            xpiter.Current.MoveToParent()
        End If

        If xpiter.Current.MoveToChild("momz", "") Then
            Dim nodeId As Integer
            Dim loadValue As Double
            Do
                nodeId = valint(xpiter.Current.GetAttribute("nid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                If Not triples2.ContainsKey(nodeId) Then triples2(nodeId) = New Triple(0, 0, 0)
                triples2(nodeId) = New Triple(triples2(nodeId).Value1, triples2(nodeId).Value2, loadValue)
            Loop While xpiter.Current.MoveToNext("momz", "")
            xpiter.Current.MoveToParent()
        End If

        Dim momentSelection As INamedSelection
        ' Moments are not grouped. Every node with any moment component gets its own selection and
        ' an unscaled spMoment.
        For Each nodeid As Integer In triples2.Keys
            momentSelection = namedSelections.AddNodeSelection("")
            namedSelections.AddNode(momentSelection, nodeid)
            Add(New spMoment(triples2(nodeid).Value1, triples2(nodeid).Value2, triples2(nodeid).Value3, momentSelection))
        Next
    End Sub

    ''' <summary>
    ''' Groups element records by exact value, one element kind at a time, in the same way as
    ''' ReadV7NodeLoads. Density-type loads are turned into totals using the element volume or face
    ''' area from the model, so the elements must already exist in model before this runs.
    ''' </summary>
    Private Sub ReadV7ElementLoads(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData)
        Dim dic As New Dictionary(Of Double, List(Of Integer))
        dic.Clear()
        If xpiter.Current.MoveToChild("pressuregradient", "") Then
            Dim namedSelection As INamedSelection
            Dim elementId As Integer
            Dim loadValue As Double
            Do
                elementId = valint(xpiter.Current.GetAttribute("eid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                If Not dic.ContainsKey(loadValue) Then dic(loadValue) = New List(Of Integer)
                dic(loadValue).Add(elementId)
            Loop While xpiter.Current.MoveToNext("pressuregradient", "")
            xpiter.Current.MoveToParent()

            'create a spPressureGradient for each group
            For Each value As Double In dic.Keys
                namedSelection = namedSelections.AddElementSelection("")
                For Each elementid2 As Integer In dic(value)
                    namedSelections.AddElement(namedSelection, elementid2)
                Next
                ' The gradient's sign is flipped: a file value of 4 becomes
                ' spPressureGradient(-4).
                Add(New spPressureGradient(-value, namedSelection))
            Next
        End If
        dic.Clear()

        If xpiter.Current.MoveToChild("flowratedensity", "") Then
            Dim namedSelection As INamedSelection
            Dim elementId As Integer
            Dim loadValue, totalVolume As Double
            Do
                elementId = valint(xpiter.Current.GetAttribute("eid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                If Not dic.ContainsKey(loadValue) Then dic(loadValue) = New List(Of Integer)
                dic(loadValue).Add(elementId)
            Loop While xpiter.Current.MoveToNext("flowratedensity", "")
            xpiter.Current.MoveToParent()

            'create a spFlowRate for each group
            For Each value As Double In dic.Keys
                namedSelection = namedSelections.AddElementSelection("")
                ' The volume is summed per group. Elements of volume 0.2 and 0.3 at density 4 give
                ' spFlowRate(2.0).
                totalVolume = 0
                For Each elementid2 As Integer In dic(value)
                    totalVolume += model.ElementVolume(elementid2)
                    namedSelections.AddElement(namedSelection, elementid2)
                Next
                'require loadValue * volume to specify total flowrate
                Add(New spFlowRate(value * totalVolume, namedSelection))
            Next
        End If
        dic.Clear()

        If xpiter.Current.MoveToChild("heatsource", "") Then
            Dim namedSelection As INamedSelection
            Dim elementId As Integer
            Dim loadValue As Double
            Do
                elementId = valint(xpiter.Current.GetAttribute("eid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                If Not dic.ContainsKey(loadValue) Then dic(loadValue) = New List(Of Integer)
                dic(loadValue).Add(elementId)
            Loop While xpiter.Current.MoveToNext("heatsource", "")
            xpiter.Current.MoveToParent()

            'create a spHeatGeneration for each group
            For Each value As Double In dic.Keys
                namedSelection = namedSelections.AddElementSelection("")
                For Each elementid2 As Integer In dic(value)
                    namedSelections.AddElement(namedSelection, elementid2)
                Next
                ' Heat source is passed per element without any volume scaling.
                Add(New spHeatGeneration(value, namedSelection))
            Next
        End If
        dic.Clear()

        If xpiter.Current.MoveToChild("currentdensity", "") Then
            Dim namedSelection As INamedSelection
            Dim elementId As Integer
            Dim loadValue, totalArea As Double
            Do
                elementId = valint(xpiter.Current.GetAttribute("eid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                If Not dic.ContainsKey(loadValue) Then dic(loadValue) = New List(Of Integer)
                dic(loadValue).Add(elementId)
            Loop While xpiter.Current.MoveToNext("currentdensity", "")
            xpiter.Current.MoveToParent()

            'create a spCurrent for each group
            For Each value As Double In dic.Keys
                ' Current density goes onto a face selection, face id 6 of each element, rather
                ' than onto an element selection.
                namedSelection = namedSelections.AddFaceSelection("", 0)
                totalArea = 0
                For Each elementid2 As Integer In dic(value)
                    ' Each element adds the area of its face 6. The total area times the density
                    ' gives the current passed to spCurrent.
                    totalArea += model.Element(elementid2).AreaOfFace(6, False)
                    namedSelections.AddFace(namedSelection, New AFace(elementid2, 6))
                Next
                'require loadValue * area to specify total current
                Add(New spCurrent(value * totalArea, namedSelection))
            Next
        End If
        dic.Clear()

        If xpiter.Current.MoveToChild("chargedensity", "") Then
            Dim namedSelection As INamedSelection
            Dim elementId As Integer
            Dim loadValue, totalVolume As Double
            Do
                elementId = valint(xpiter.Current.GetAttribute("eid", ""))
                loadValue = valdbl(xpiter.Current.GetAttribute("value", ""))
                If Not dic.ContainsKey(loadValue) Then dic(loadValue) = New List(Of Integer)
                dic(loadValue).Add(elementId)
            Loop While xpiter.Current.MoveToNext("chargedensity", "")
            xpiter.Current.MoveToParent()

            'create a spCharge for each group
            For Each value As Double In dic.Keys
                namedSelection = namedSelections.AddElementSelection("")
                totalVolume = 0
                For Each elementid2 As Integer In dic(value)
                    ' Charge density is scaled by total volume in the same way as flow-rate
                    ' density.
                    totalVolume += model.ElementVolume(elementid2)
                    namedSelections.AddElement(namedSelection, elementid2)
                Next
                'require loadValue * volume to specify total charge
                Add(New spCharge(value * totalVolume, namedSelection))
            Next
        End If
        dic.Clear()
    End Sub

    ''' <summary>
    ''' Adds a thermal-strain property from up to three sources, in this order: the physics t0
    ''' reference temperature, each loadcase that has a temperaturets child, and a top-level
    ''' temperaturets element. Each of the last two adds one with reference 0. If spThermalStrain is
    ''' unique, Add keeps the first one, so a t0 value takes precedence.
    ''' </summary>
    Private Sub ReadV7ThermalStrainRefTemp(ByVal xpiter As Xml.XPath.XPathNodeIterator)
        Dim refTemp As Double

        If xpiter.Current.MoveToChild("physics", "") Then
            ' An absent t0 reads as an empty string and adds nothing, which keeps it distinct from
            ' an explicit t0 of 0.
            If xpiter.Current.GetAttribute("t0", "") <> "" Then
                refTemp = valdbl(xpiter.Current.GetAttribute("t0", ""))
                Add(New spThermalStrain(refTemp))
            End If
            xpiter.Current.MoveToParent()
        End If

        ' Every loadcase is checked, but at most one property is added per loadcase, and Add may
        ' reject it as a duplicate.
        If xpiter.Current.MoveToChild("loadcase", "") Then
            Do
                If xpiter.Current.MoveToChild("temperaturets", "") Then
                    Add(New spThermalStrain(0))
                    xpiter.Current.MoveToParent()
                End If
            Loop While xpiter.Current.MoveToNext("loadcase", "")
            xpiter.Current.MoveToParent()
        End If

        ' A temperaturets directly under the current element is handled like one inside a
        ' loadcase.
        If xpiter.Current.MoveToChild("temperaturets", "") Then
            Add(New spThermalStrain(0))
            xpiter.Current.MoveToParent()
        End If

    End Sub

    ''' <summary>
    ''' Adds a tension-per-length property only when the physics element has a non-empty
    ''' tensionperlength attribute.
    ''' </summary>
    Private Sub ReadV7TensionPerLength(ByVal xpiter As Xml.XPath.XPathNodeIterator)
        If xpiter.Current.MoveToChild("physics", "") Then
            If xpiter.Current.GetAttribute("tensionperlength", "") <> "" Then
                Add(New spTensionPerLength(valdbl(xpiter.Current.GetAttribute("tensionperlength", ""))))
            End If
            xpiter.Current.MoveToParent()
        End If
    End Sub

    ''' <summary>
    ''' Collects every time-stepped record into one TimeStepLoads. Node loads and temperatures are
    ''' keyed by node and face loads by element face, each with a step number. Convert then turns
    ''' the whole set into properties on this collection. Only TimeStepLoads knows how the step
    ''' numbers map to times, via timeStepSize.
    ''' </summary>
    Private Sub ReadV7TimeStepLoads(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal timeStepSize As Double, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData, ByVal convertTemperatures As Boolean)
        Dim nodeId, elementId, faceId As Integer
        Dim tslds As New TimeStepLoads
        Dim loadValue, value1, value2, value3 As Double

        'loop over timesteps
        'grab the node loads
        If xpiter.Current.MoveToChild("timestep", "") Then
            Do
                ' File step ids are offset by 1, so a timestep with id="0" is stored as step 1.
                Dim timeStepId As Integer = CommonCode.valint(xpiter.Current.GetAttribute("id", "")) + 1

                'translate the pointLoadType
                For loadType As PointLoadType = PointLoadType.ForceX To CType(46, PointLoadType)
                    ' Each point-load type from ForceX through value 46 is looked up by its
                    ' element name, and all records of that name are read before moving on to the
                    ' next type.
                    If xpiter.Current.MoveToChild(NodePropertyCollection.APointLoad.TypeToTypeName(loadType), "") Then
                        Do
                            nodeId = CommonCode.valint(xpiter.Current.GetAttribute("nid", ""))
                            loadValue = CommonCode.valdbl(xpiter.Current.GetAttribute("value", ""))
                            Select Case loadType
                                Case PointLoadType.ForceX, PointLoadType.ForceY, PointLoadType.ForceZ
                                    ' A force on the first step (file id 0) is also stored at step
                                    ' 0, so a force of 5 at id 0 lands at steps 0 and 1.
                                    tslds.Add(nodeId, loadType, timeStepId, loadValue)
                                    'all initial condition values are the same forever, unless specified at a subsequent time
                                    If timeStepId = 1 Then tslds.Add(nodeId, loadType, 0, loadValue)
                                Case PointLoadType.MomX, PointLoadType.MomY, PointLoadType.MomZ
                                    tslds.Add(nodeId, loadType, timeStepId, loadValue)
                                    'all initial condition values are the same forever, unless specified at a subsequent time
                                    If timeStepId = 1 Then tslds.Add(nodeId, loadType, 0, loadValue)
                                ' These records are reported one by one through FileReadError and
                                ' are not stored. Types that match none of the cases are read and
                                ' dropped silently.
                                Case PointLoadType.DisplX, PointLoadType.DisplY, PointLoadType.DisplZ, PointLoadType.VelX, PointLoadType.VelY, PointLoadType.VelZ, PointLoadType.AccX, PointLoadType.AccY, PointLoadType.AccZ
                                    FileReadError("Displacement, velocity and acceleration initial conditions are not allowed on indiviual nodes and will be ignored. Node " & nodeId & ", " & NodePropertyCollection.APointLoad.TypeToTypeName(loadType))
                            End Select

                        Loop While xpiter.Current.MoveToNext(NodePropertyCollection.APointLoad.TypeToTypeName(loadType), "")
                        xpiter.Current.MoveToParent()
                    End If
                Next

                'temperatures
                If xpiter.Current.MoveToChild("temperature", "") Then
                    Do
                        nodeId = CommonCode.valint(xpiter.Current.GetAttribute("nid", ""))
                        loadValue = CommonCode.valdbl(xpiter.Current.GetAttribute("value", ""))
                        If convertTemperatures Then loadValue += 273.15
                        ' Temperatures use timeStepId - 1, which is the file id itself, and are
                        ' not duplicated into step 0. With convertTemperatures they get the same
                        ' 273.15 shift as the face loads.
                        tslds.Add(nodeId, PointLoadType.Temperature, timeStepId - 1, loadValue)
                    Loop While xpiter.Current.MoveToNext("temperature", "")
                    xpiter.Current.MoveToParent()
                End If


                'element loads
                If xpiter.Current.MoveToChild(Name_ForcePerAreaLocal, "") Then
                    Do
                        elementId = CommonCode.valint(xpiter.Current.GetAttribute("eid", ""))
                        faceId = CommonCode.valint(xpiter.Current.GetAttribute("faceid", ""))
                        loadValue = valdbl(xpiter.Current.GetAttribute("z", ""))
                        ' Local area force keeps only z, in the first slot, and is duplicated into
                        ' step 0 on the first step just like point forces.
                        tslds.Add(New AFace(elementId, faceId), FaceThingType.ForcePerAreaLocal, timeStepId, loadValue, 0, 0)
                        'all initial condition values are the same forever, unless specified at a subsequent time
                        If timeStepId = 1 Then tslds.Add(New AFace(elementId, faceId), FaceThingType.ForcePerAreaLocal, 0, loadValue, 0, 0)
                    Loop While xpiter.Current.MoveToNext(Name_ForcePerAreaLocal, "")
                    xpiter.Current.MoveToParent()
                End If

                'element loads
                If xpiter.Current.MoveToChild(Name_ForcePerAreaGlobal, "") Then
                    Do
                        elementId = CommonCode.valint(xpiter.Current.GetAttribute("eid", ""))
                        faceId = CommonCode.valint(xpiter.Current.GetAttribute("faceid", ""))
                        value1 = valdbl(xpiter.Current.GetAttribute("x", ""))
                        value2 = valdbl(xpiter.Current.GetAttribute("y", ""))
                        value3 = valdbl(xpiter.Current.GetAttribute("z", ""))
                        ' Global area and global line forces keep all three components, with the
                        ' same step-0 duplication.
                        tslds.Add(New AFace(elementId, faceId), FaceThingType.ForcePerAreaGlobal, timeStepId, value1, value2, value3)
                        'all initial condition values are the same forever, unless specified at a subsequent time
                        If timeStepId = 1 Then tslds.Add(New AFace(elementId, faceId), FaceThingType.ForcePerAreaGlobal, 0, value1, value2, value3)
                    Loop While xpiter.Current.MoveToNext(Name_ForcePerAreaGlobal, "")
                    xpiter.Current.MoveToParent()
                End If

                'element loads
                If xpiter.Current.MoveToChild(Name_ForcePerLengthGlobal, "") Then
                    Do
                        elementId = CommonCode.valint(xpiter.Current.GetAttribute("eid", ""))
                        faceId = CommonCode.valint(xpiter.Current.GetAttribute("faceid", ""))
                        value1 = valdbl(xpiter.Current.GetAttribute("x", ""))
                        value2 = valdbl(xpiter.Current.GetAttribute("y", ""))
                        value3 = valdbl(xpiter.Current.GetAttribute("z", ""))
                        tslds.Add(New AFace(elementId, faceId), FaceThingType.ForcePerLengthGlobal, timeStepId, value1, value2, value3)
                        'all initial condition values are the same forever, unless specified at a subsequent time
                        If timeStepId = 1 Then tslds.Add(New AFace(elementId, faceId), FaceThingType.ForcePerLengthGlobal, 0, value1, value2, value3)
                    Loop While xpiter.Current.MoveToNext(Name_ForcePerLengthGlobal, "")
                    xpiter.Current.MoveToParent()
                End If

            Loop While xpiter.Current.MoveToNext("timestep", "")
            xpiter.Current.MoveToParent()
        End If

        'pick up other things
        If model.AnalysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D Then
            ' Only for 3D transient thermal analysis, top-level temperature records outside any
            ' timestep are stored with step -100 for Convert to interpret.
            If xpiter.Current.MoveToChild("temperature", "") Then
                Do
                    nodeId = CommonCode.valint(xpiter.Current.GetAttribute("nid", ""))
                    loadValue = CommonCode.valdbl(xpiter.Current.GetAttribute("value", ""))
                    If convertTemperatures Then loadValue += 273.15
                    tslds.Add(nodeId, PointLoadType.Temperature, -100, loadValue)
                Loop While xpiter.Current.MoveToNext("temperature", "")
                xpiter.Current.MoveToParent()
            End If
        End If

        ' Runs once after every record has been gathered, so each property is built from the
        ' complete time history.
        tslds.Convert(Me, timeStepSize, namedSelections, model, convertTemperatures)
    End Sub

    ''' <summary>
    ''' Delegates to every item in list order. The other Apply* methods below follow the same
    ''' pattern.
    ''' </summary>
    Public Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable)
        For Each selectionProperty In Items
            selectionProperty.ApplyConstraints(model, equations)
        Next
    End Sub

    ''' <summary>
    ''' The same per-item delegation, passing an explicit time.
    ''' </summary>
    Public Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double)
        For Each selectionProperty In Items
            selectionProperty.ApplyConstraintsAtTime(model, equations, time)
        Next
    End Sub

    ''' <summary>
    ''' nodalTemperatures defaults to Nothing and is passed unchanged to each item.
    ''' </summary>
    Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, Optional ByVal nodalTemperatures As Double() = Nothing)
        For Each selectionProperty In Items
            selectionProperty.ApplyLoads(model, equations, loadCaseId, nodalTemperatures)
        Next
    End Sub

    ''' <summary>
    ''' A time-based counterpart of ApplyLoads. Here nodalTemperatures is required, although it may
    ''' still be Nothing.
    ''' </summary>
    Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures As Double())
        For Each selectionProperty In Items
            selectionProperty.ApplyLoadsAtTime(model, equations, time, nodalTemperatures)
        Next
    End Sub

    ''' <summary>
    ''' Clears all six rotation-release flags on every element from 1 to NEGESGlobal, then lets each
    ''' flexible joint set its own releases. Without the reset, a deleted or edited joint would
    ''' leave its old releases on the elements.
    ''' </summary>
    Public Sub ApplyReleasedDof(ByVal model As ModelData)
        For i As Integer = 1 To model.NEGESGlobal
            With model.Element(i)
                .ReleaseRotUNode1 = False
                .ReleaseRotVNode1 = False
                .ReleaseRotWNode1 = False
                .ReleaseRotUNode2 = False
                .ReleaseRotVNode2 = False
                .ReleaseRotWNode2 = False
            End With
        Next
        ' TypeOf also matches subclasses of spFlexibleJoint.
        For Each selectionProperty In Items
            If TypeOf selectionProperty Is spFlexibleJoint Then CType(selectionProperty, spFlexibleJoint).ApplyReleasedDof(model)
        Next
    End Sub

    ''' <summary>
    ''' Stops at the first radiation item. TypeOf counts subclasses as well.
    ''' </summary>
    Public Function HasRadiations() As Boolean
        For Each selectionProperty In Items
            If TypeOf selectionProperty Is spRadiation Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Every item is told about the deletion, so each can update its own references to that
    ''' selection.
    ''' </summary>
    Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection)
        For Each selectionProperty In Items
            selectionProperty.NamedSelectionWasDeleted(deletedNamedSelection)
        Next
    End Sub

    ''' <summary>
    ''' Returns the first item whose runtime type is exactly spType, or Nothing. Unlike TypeOf, a
    ''' subclass does not match.
    ''' </summary>
    Public Function FindByType(ByVal spType As Type) As ISelectionProperty
        For Each selectionProperty In Items
            If selectionProperty.GetType Is spType Then Return selectionProperty
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Stops at the first item that asks to render.
    ''' </summary>
    Public Function DoesItNeedToRenderGraphics() As Boolean
        For Each selectionProperty In Items
            If selectionProperty.DoesItNeedToRenderGraphics Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Each item renders with the given time, and an item is drawn as active only when it is
    ''' ActiveProperty and the collection itself is active. When no time is given, the optional
    ''' default is forwarded unchanged.
    ''' </summary>
    Public Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal isActive As Boolean, Optional ByVal time As Double = 1.0633823966279327E+37)
        For Each selectionProperty In Items
            ' And evaluates both sides. An item that is ActiveProperty loses its highlight
            ' whenever isActive is False.
            selectionProperty.Render(Display, model, xnaDevice, effect, time, selectionProperty Is Me.ActiveProperty And isActive)
        Next
    End Sub

    ''' <summary>
    ''' The item is stored as given, without checking that it belongs to Items. Delete or Clear
    ''' reset it.
    ''' </summary>
    Public Sub Activate(ByVal selectionProperty As ISelectionProperty)
        ActiveProperty = selectionProperty
    End Sub

    ''' <summary>
    ''' Reports the flag set by the two-argument constructor or copied by DeepCopy.
    ''' </summary>
    Public ReadOnly Property ContainsInitialConditions() As Boolean
        Get
            Return _isInitialConditions
        End Get
    End Property

End Class
