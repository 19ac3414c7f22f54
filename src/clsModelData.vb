' Builds the load and constraint menus for the model, turns a click on one of them into a new
' selection property or per-node load, and checks the mesh before a solve. It also resets the
' model to empty, writes field results into a table, and stores solve start and end times in an
' XML element. Each menu item carries a Tag that its click handler reads back: a property's
' DefaultNameShared string, or a PointLoadType value. The named selection passed to the menu
' builder is kept in NamedSelectionForContextMenu, so the menu must be built before its items are
' clicked. Each creation path takes an undo snapshot before it changes the model and refreshes all
' views afterwards.
Option Explicit On
Option Infer On

Imports System.ComponentModel
Imports Microsoft.Xna.Framework

Partial Friend Class ModelData
    Inherits ModelDataBase

    Public Enum ElemPropID
        OrientationDefault
        OtherOrientation
        Truss
        OrientationVectorU
        OrientationVectorV
    End Enum

    ''' <summary>
    ''' Pair of flags that other ModelData code fills; nothing here reads or writes them.
    ''' </summary>
    Private Class ComponentUse
        Public Shell As Boolean
        Public Other As Boolean
    End Class

    ''' <summary>Creates the menu item for the loads menu and the context menu</summary>
    ''' <param name="EnableAll">Used in the Windows for Analysis/Model/load command to create the load buttons.
    ''' when EnableAll is true, all buttons are enabled.</param>
    ''' <param name="namedSelection">option Named selection to create a special set of loads</param>
    Public Function LoadsAndConstraintsMenu(ByVal EnableAll As Boolean, Optional ByVal namedSelection As INamedSelection = Nothing) As List(Of System.Windows.Forms.ToolStripItem)
        ' Returns a flat list: one "New ..." item for each selection property valid for the
        ' current analysis type, then a separator, then the node-load submenu when no named
        ' selection is given.
        Dim MenuItems As New List(Of ToolStripItem)
        Dim NewHandler As EventHandler

        Dim NewSelectionPropertyText = "New "
        ' If namedSelection is none of the three handled types, this keeps its default value, so
        ' every item is disabled unless EnableAll is set.
        Dim currentSelectionType As SelectionType
        If namedSelection Is Nothing Then
            currentSelectionType = Me.NamedSelections.CurrentType(Me)
        Else
            If TypeOf namedSelection Is NodeSelection Then
                currentSelectionType = SelectionType.Nodes
            ElseIf TypeOf namedSelection Is FaceSelection Then
                currentSelectionType = SelectionType.Faces
            ElseIf TypeOf namedSelection Is ElementSelection Then
                currentSelectionType = SelectionType.Elements
            End If
        End If
        ' The named selection is stored in a field because the Click handler receives only sender
        ' and EventArgs; whichever menu was built last decides which selection the handler uses.
        If namedSelection IsNot Nothing Then
            NamedSelectionForContextMenu = namedSelection
            NewHandler = AddressOf NewSelectionPropertyWithNamedSelection_Click
        Else
            NewHandler = AddressOf NewSelectionPropertyWithoutNamedSelection_Click
        End If
        Dim loadmenuitem As ToolStripMenuItem
        ' Every block below follows the same pattern. The Tag must equal the DefaultNameShared
        ' value that NewSelectionPropertyHelper matches in its Select Case; a new property type
        ' needs a block here and a Case there.
        If spFixed.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spFixed.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spFixed.DefaultNameShared
            ' AllowedSelectionTypes is masked against the current selection type with a bitwise
            ' And. If they share no bit the result is zero and CBool gives False, so the item is
            ' disabled unless EnableAll forces it on.
            loadmenuitem.Enabled = CBool(spFixed.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        If spDisplacement.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spDisplacement.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spDisplacement.DefaultNameShared
            loadmenuitem.Enabled = CBool(spDisplacement.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        If spFlexibleJoint.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spFlexibleJoint.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spFlexibleJoint.DefaultNameShared
            loadmenuitem.Enabled = CBool(spFlexibleJoint.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        If spForce.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spForce.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spForce.DefaultNameShared
            loadmenuitem.Enabled = CBool(spForce.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        If spPressure.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spPressure.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spPressure.DefaultNameShared
            loadmenuitem.Enabled = CBool(spPressure.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        If spLinePressure.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spLinePressure.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spLinePressure.DefaultNameShared
            loadmenuitem.Enabled = CBool(spLinePressure.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        If spMoment.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spMoment.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spMoment.DefaultNameShared
            loadmenuitem.Enabled = CBool(spMoment.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        If spTemperature.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spTemperature.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spTemperature.DefaultNameShared
            loadmenuitem.Enabled = CBool(spTemperature.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        If spPressureGradient.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spPressureGradient.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spPressureGradient.DefaultNameShared
            loadmenuitem.Enabled = CBool(spPressureGradient.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        If spHeatFlow.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spHeatFlow.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spHeatFlow.DefaultNameShared
            loadmenuitem.Enabled = CBool(spHeatFlow.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        If spHeatGeneration.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spHeatGeneration.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spHeatGeneration.DefaultNameShared
            loadmenuitem.Enabled = CBool(spHeatGeneration.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        If spFlowRate.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spFlowRate.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spFlowRate.DefaultNameShared
            loadmenuitem.Enabled = CBool(spFlowRate.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        If spVoltage.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spVoltage.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spVoltage.DefaultNameShared
            loadmenuitem.Enabled = CBool(spVoltage.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        If spCharge.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spCharge.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spCharge.DefaultNameShared
            loadmenuitem.Enabled = CBool(spCharge.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        If spCurrent.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spCurrent.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spCurrent.DefaultNameShared
            loadmenuitem.Enabled = CBool(spCurrent.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        If spMagneticVectorPotential.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spMagneticVectorPotential.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spMagneticVectorPotential.DefaultNameShared
            loadmenuitem.Enabled = CBool(spMagneticVectorPotential.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        If spConvection.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spConvection.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spConvection.DefaultNameShared
            loadmenuitem.Enabled = CBool(spConvection.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        If spRadiation.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spRadiation.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spRadiation.DefaultNameShared
            loadmenuitem.Enabled = CBool(spRadiation.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        If spRobin.ValidityAnalysisType(Me.AnalysisType) Then
            loadmenuitem = New ToolStripMenuItem(NewSelectionPropertyText & spRobin.DefaultNameShared, Nothing, NewHandler)
            MenuItems.Add(loadmenuitem)
            loadmenuitem.Tag = spRobin.DefaultNameShared
            loadmenuitem.Enabled = CBool(spRobin.AllowedSelectionTypes() And currentSelectionType) Or EnableAll
        End If
        MenuItems.Add(New ToolStripSeparator)
        ' Per-node loads act on the current node selection, so they are offered only from the
        ' general menu and never for a named selection.
        If namedSelection Is Nothing Then
            Dim pointsubmenu As ToolStripMenuItem
            pointsubmenu = New ToolStripMenuItem("On selected nodes", My.Resources.LoadAndConstraint)
            pointsubmenu.ImageTransparentColor = System.Drawing.Color.Fuchsia
            MenuItems.Add(pointsubmenu)
            ' With no nodes selected, the whole submenu is greyed out rather than hidden.
            pointsubmenu.Enabled = SelectedNodes(False, False).Count > 0
            pointsubmenu.DropDown.Items.Add("Edit", Nothing, AddressOf EditSelectedNodeLoads)
            ' Walks the enum range from ForceX to DeformationCouple_z, so only members declared
            ' between those two are offered. Each is listed only if ValidityNodeProp reports it as
            ' USEFUL.
            For PLT As PointLoadType = PointLoadType.ForceX To PointLoadType.DeformationCouple_z
                If ValidityNodeProp(PLT) = VALID.USEFUL Then
                    loadmenuitem = CType(pointsubmenu.DropDown.Items.Add(NewSelectionPropertyText & NodePropertyCollection.APointLoad.TypeToTypeName(PLT), Nothing, AddressOf NewNodeProperty_Click), ToolStripMenuItem)
                    ' NewNodeProperty_Click casts this Tag back to PointLoadType to decide which
                    ' node value to set.
                    loadmenuitem.Tag = PLT
                End If
            Next PLT
        End If

        Return MenuItems
    End Function

    ''' <summary>
    ''' Handler for items built with a named selection; it reads the selection stored when the menu
    ''' was built.
    ''' </summary>
    Private Sub NewSelectionPropertyWithNamedSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        NewSelectionPropertyHelper(sender, NamedSelectionForContextMenu)
    End Sub


    Private Sub NewSelectionPropertyWithoutNamedSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        NewSelectionPropertyHelper(sender, Nothing)
    End Sub

    ''' <summary>
    ''' The sender's Tag picks the concrete property class. The new property is added to the
    ''' collection before its editor opens and is deleted again if EditUI returns False. The undo
    ''' snapshot is taken before any of this, so even a cancelled edit leaves an undo entry.
    ''' </summary>
    Private Sub NewSelectionPropertyHelper(ByVal sender As System.Object, ByVal newNamedSelection As INamedSelection)
        Dim PCN As String
        PCN = CStr(CType(sender, ToolStripItem).Tag)
        CommonCode.Project.SaveForUndo()

        Dim NewLoad As ISelectionProperty
        Select Case PCN
            Case spFixed.DefaultNameShared : NewLoad = New spFixed(newNamedSelection)
            Case spDisplacement.DefaultNameShared : NewLoad = New spDisplacement(newNamedSelection)
            Case spFlexibleJoint.DefaultNameShared : NewLoad = New spFlexibleJoint(newNamedSelection)
            Case spForce.DefaultNameShared : NewLoad = New spForce(newNamedSelection)
            Case spPressure.DefaultNameShared : NewLoad = New spPressure(newNamedSelection)
            Case spLinePressure.DefaultNameShared : NewLoad = New spLinePressure(newNamedSelection)
            Case spMoment.DefaultNameShared : NewLoad = New spMoment(newNamedSelection)
            Case spTemperature.DefaultNameShared : NewLoad = New spTemperature(newNamedSelection)
            Case spPressureGradient.DefaultNameShared : NewLoad = New spPressureGradient(newNamedSelection)
            Case spHeatFlow.DefaultNameShared : NewLoad = New spHeatFlow(newNamedSelection)
            Case spHeatGeneration.DefaultNameShared : NewLoad = New spHeatGeneration(newNamedSelection)
            Case spFlowRate.DefaultNameShared : NewLoad = New spFlowRate(newNamedSelection)
            Case spVoltage.DefaultNameShared : NewLoad = New spVoltage(newNamedSelection)
            Case spCharge.DefaultNameShared : NewLoad = New spCharge(newNamedSelection)
            Case spCurrent.DefaultNameShared : NewLoad = New spCurrent(newNamedSelection)
            Case spMagneticVectorPotential.DefaultNameShared : NewLoad = New spMagneticVectorPotential(newNamedSelection)
            Case spConvection.DefaultNameShared : NewLoad = New spConvection(newNamedSelection)
            Case spRadiation.DefaultNameShared : NewLoad = New spRadiation(newNamedSelection)
            Case spRobin.DefaultNameShared : NewLoad = New spRobin(newNamedSelection)
        End Select

        ' The property is added before editing so the editor works on an object that is already
        ' part of the model.
        SelectionProperties.Add(NewLoad)
        If Not NewLoad.EditUI(Me.HasTime, Me.NamedSelections) Then SelectionProperties.Delete(NewLoad)
        CommonCode.WindowView.RefreshAll()
    End Sub

    Private Sub NewNodeProperty_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim val As String
        Dim n As Integer
        ' The value typed here is applied unchanged to every selected node; the default shown is
        ' "0".
        val = InputBox("Value at each node", , "0")
        ' An empty reply, which is also what InputBox returns on Cancel, leaves the model
        ' unchanged and takes no undo snapshot.
        If val = "" Then Exit Sub

        CommonCode.Project.SaveForUndo()
        For Each n In SelectedNodes(False, False)
            ' sender is typed Object, so reading .Tag here is late-bound.
            NodePropertyValue(n, CType(sender.Tag, PointLoadType)) = CommonCode.valdbl(val)
        Next
        CommonCode.WindowView.RefreshAll()
    End Sub


    ''' <summary>
    ''' Runs three mesh checks in order and reports through Thread.ReportProgress. Inverted or
    ''' distorted volume elements and collapsed elements are errors and make the function return
    ''' True. Overlapping elements only produce a warning and do not change the return value. Each
    ''' check stops at its first hit, so at most one message per check is reported.
    ''' </summary>
    Private Function SolverErrorPreCheck(ByVal Thread As BackgroundWorker) As Boolean

        Dim ErrorsFound, createError As Boolean
        Dim iw, jw, w, m, ElemDep, ElemOther As Integer
        Dim nodeWarning As Boolean
        Dim DQDXi(20), DQDEi(20), DQDZi(20), ac(3, 3), detj As Double
        Dim elemoverlapped, elemlist As ArrayList
        Dim alreadyOverlapped As Boolean()
        Dim onetoremove As Integer
        Dim reportstring As String
        Dim AddedFlag As Boolean
        Dim mismatchFound As Boolean

        ' === test for 3D inverted, concave or zero volume
        ErrorsFound = False
        ' ElemDep first holds the model's dimension. The Jacobian test runs only when it is 3; the
        ' overlap test later reuses the same variable as an element index.
        ElemDep = 3
        If Is2D() Or IsAxisymmetric() Then ElemDep = 2        'so it check 2D
        For ElemOther = 1 To Me.NEGESGlobal
            Dim el As ElementWrapper = Me.element(ElemOther)
            If el.IsVolume() And ElemDep = 3 Then
                createError = False
                ' At each Gauss point the Jacobian is built as derivatives times node coordinates.
                ' Row 1 uses the first natural-coordinate derivative: ac(1,1) is the sum over
                ' nodes of DQDXi times X, ac(1,2) the same sum with Y, and so on.
                For m = 1 To el.NumberOfGaussianPoints(False)
                    Call el.ShapeFunctionDerivatives(el.GP_R(m, False), el.GP_S(m, False), el.GP_T(m), DQDXi, DQDEi, DQDZi, CType(0, ShapeType))
                    ' The Jacobian is summed with +=, so it must start at zero for each Gauss
                    ' point.
                    Array.Clear(ac, 0, ac.Length)
                    For w = 1 To el.EType
                        ac(1, 1) += DQDXi(w) * el.GetX(w)
                        ac(2, 1) += DQDEi(w) * el.GetX(w)
                        ac(3, 1) += DQDZi(w) * el.GetX(w)
                        ac(1, 2) += DQDXi(w) * el.GetY(w)
                        ac(2, 2) += DQDEi(w) * el.GetY(w)
                        ac(3, 2) += DQDZi(w) * el.GetY(w)
                        ac(1, 3) += DQDXi(w) * el.GetZ(w)
                        ac(2, 3) += DQDEi(w) * el.GetZ(w)
                        ac(3, 3) += DQDZi(w) * el.GetZ(w)
                    Next
                    ' ac is passed as both input and output, so its contents after this call are
                    ' not the summed Jacobian. Only the returned determinant is used.
                    detj = CommonCode.InvertAndDet3x3(ac, ac)
                    ' A determinant at or below zero at any Gauss point flags the element.
                    ' Checking stops at the first bad point and, through the outer Exit For, at
                    ' the first bad element.
                    If detj <= 0 Then
                        createError = True
                        Exit For
                    End If
                Next m
                If createError = True Then
                    Call Thread.ReportProgress(0, "Error: Topology of element " & ElemOther & " is incorrect. It may be inverted, tangled, flattened or severely distorted")
                    ErrorsFound = True
                    Exit For
                End If
            End If
        Next ElemOther

        ' === end 3D test

        'Test if elements are 'collapsed' (a common error when softwares use 3D elements for 2D models)
        For ElemOther = 1 To Me.NEGESGlobal
            nodeWarning = False
            ' Compares every pair of local nodes once, with w below m. A single repeated global
            ' node, such as a hexahedron whose top face is merged onto its bottom, marks the
            ' element as collapsed.
            For w = 1 To Me.element(ElemOther).EType
                For m = w + 1 To Me.element(ElemOther).EType
                    If Me.element(ElemOther).Links(w) = Me.element(ElemOther).Links(m) Then
                        nodeWarning = True
                    End If
                Next m
            Next w
            If nodeWarning = True Then
                Call Thread.ReportProgress(0, "Error: Element " & ElemOther & " is collapsed. More than one local node share the same global node.")
                ErrorsFound = True
                Exit For
            End If
        Next ElemOther

        'Test if elements are overlapping each other
        alreadyOverlapped = New Boolean(NEGESGlobal) {}
        Array.Clear(alreadyOverlapped, 0, alreadyOverlapped.Length)
        elemoverlapped = New ArrayList
        For m = 1 To Me.NNGESGlobal
            ' Only elements sharing node m are compared, which avoids comparing every element
            ' against every other.
            For Each ElemDep In Me.ElementsConnectedToNode(m)
                If alreadyOverlapped(ElemDep) Then Continue For
                elemoverlapped.Clear()
                alreadyOverlapped(ElemDep) = True

                For Each ElemOther In Me.ElementsConnectedToNode(m)
                    ' Two elements count as overlapping when they have the same node count and
                    ' every node of ElemDep appears somewhere in ElemOther, in any order. For
                    ' example, elements 7 and 12 using nodes {1,2,3,4} and {3,4,1,2} match.
                    If ElemDep <> ElemOther AndAlso Me.element(ElemDep).EType = Me.element(ElemOther).EType Then
                        mismatchFound = False
                        For w = 1 To Me.element(ElemDep).EType
                            AddedFlag = False
                            For jw = 1 To Me.element(ElemDep).EType
                                If Me.element(ElemDep).Links(w) = Me.element(ElemOther).Links(jw) Then
                                    AddedFlag = True
                                    Exit For
                                End If
                            Next jw
                            If Not AddedFlag Then
                                mismatchFound = True
                                Exit For
                            End If
                        Next w
                        If Not mismatchFound Then
                            alreadyOverlapped(ElemOther) = True
                            elemoverlapped.Add(ElemOther)
                        End If
                    End If
                Next ElemOther

                ' Builds a message like "Warning: Elements 12, and 7 overlap each other" and stops
                ' after the first reference element that has any overlap partners.
                If elemoverlapped.Count > 0 Then
                    reportstring = "Warning: Elements "
                    For Each onetoremove In elemoverlapped
                        reportstring &= CStr(onetoremove) & ","
                    Next
                    reportstring &= " and " & CStr(ElemDep) & " overlap each other"
                    Call Thread.ReportProgress(0, reportstring)
                    Exit For
                End If
            Next
            ' This second check carries the early exit out of the node loop as well.
            If elemoverlapped.Count > 0 Then
                Exit For
            End If
        Next m

        Return ErrorsFound
    End Function

    ''' <summary>Find the surface tension selection property and return its magnitude</summary>
    Public Function TensionPerLength2() As Double
        ' FindByType supplies the first property of that type; only that one's Value is used.
        Dim SelProp As ISelectionProperty = Me.SelectionProperties.FindByType(GetType(spTensionPerLength))
        If SelProp Is Nothing Then
            ' The return type is Double, so Nothing here yields 0.
            Return Nothing
        Else
            Return CType(SelProp, spTensionPerLength).Value
        End If
    End Function

    ''' <summary>
    ''' Clears far more than solution results: loads, constraints, named selections, mesh,
    ''' components and materials are all reset, leaving an empty model.
    ''' </summary>
    Public Sub ClearSolution()
        Me.SolveStats = Nothing
        Me.InvalidateOutsideFaces()
        Me.DeformFactor = 0
        Me.DeformXFieldVal = FieldValueType.None
        Me.DeformYFieldVal = FieldValueType.None
        Me.DeformZFieldVal = FieldValueType.None
        Me.DeformEnabled = False
        Me._ActiveFieldValueGroup = Nothing
        Me.LoadCases = New LoadCaseCollection
        Me.Modes = New ModeCollection
        Me.FieldValues = New FieldValueCollection
        Me.TimeSteps = New TimeStepCollection
        Me.ReactionForces = New ReactionForcesClass
        Me.DeleteGravityLoad()
        Me.DeleteCentrifugalForce()
        Me.DampingRatios = New SortedList
        Me.SelectionProperties.Clear()
        Me.InitialConditions.Clear()
        Me.NodeProperties = New NodePropertyCollection
        Me.CoupledDOFs.Clear()
        ' The current named selection is cleared before the collection itself is emptied.
        Me.NamedSelections.ClearCurrent()
        Me.NamedSelections.Clear()
        Me.ClearMesh()
        ' Deleting index 1 each time lets later components shift down, so Count - 1 passes remove
        ' all but component 0. For example, Count = 4 gives three deletions and leaves one
        ' component.
        For i As Integer = 1 To Me.Components.Count - 1
            Me.DeleteComponent(1)
        Next
        ' Component 0 remains, so it is detached from the material collection that is replaced
        ' next.
        Me.Components.Material(0) = Nothing
        Me.Materials = New MaterialCollection
    End Sub
    Public Sub CopyTablesFrom(ByVal source As ModelData)
        ' The source's tables go through DeepCopy rather than sharing the source's reference.
        Me.Tables = source.Tables.DeepCopy
    End Sub

    ''' <summary>
    ''' Fills the table either per element node or per node, depending on ElementValues. It first
    ''' reserves col0 descriptive columns, lets the active field-value group write its columns, and
    ''' then writes the descriptive headers and values from the column that group returns.
    ''' </summary>
    Public Sub FillTable(ByVal table As TableData)
        Dim col, col0, index As Integer
        table.Options.InitializeNodesElements(Me)
        If table.Options.ElementValues Then
            ' The two columns are Element and Local node. Materials add one more and coordinates
            ' add X, Y and Z; with both options on, col0 is 6.
            col0 = 2
            If table.Options.ShowMaterials Then col0 += 1
            If table.Options.ShowNodeCoordinates Then col0 += 3
            col = Me.ActiveFieldValueGroup.FillTable(table, col0)
            index = col
            If table.Options.ShowMaterials Then
                table(index) = "Material"
                index += 1
            End If
            table(index) = "Element"
            index += 1
            table(index) = "Local node"
            index += 1
            If table.Options.ShowNodeCoordinates Then
                table(index) = "X"
                index += 1
                table(index) = "Y"
                index += 1
                table(index) = "Z"
            End If

            Dim row As Integer = 1
            ' The element-node list is written repeatedly while rows remain. If the list is empty,
            ' row stays 1 and the Exit Do below prevents an endless loop.
            Do While row <= table.NumberOfRows
                For Each EN_ As ElementNode In table.Options.GetElementNodes
                    Dim el As ElementWrapper = Me.element(EN_.ElemId)
                    index = col
                    If table.Options.ShowMaterials Then
                        table.StringValueAt(row, index) = el.Material.Name
                        index += 1
                    End If
                    table.ValueAt(row, index) = EN_.ElemId
                    index += 1
                    table.ValueAt(row, index) = EN_.LocalNode
                    index += 1
                    If table.Options.ShowNodeCoordinates Then
                        ' Coordinates come from the global node number that the element holds at
                        ' this local position.
                        table.ValueAt(row, index) = Me.XGlobal(el(EN_.LocalNode), False)
                        index += 1
                        table.ValueAt(row, index) = Me.YGlobal(el(EN_.LocalNode), False)
                        index += 1
                        table.ValueAt(row, index) = Me.ZGlobal(el(EN_.LocalNode), False)
                    End If
                    row += 1
                Next
                If row = 1 Then Exit Do
            Loop
        Else
            ' The one column is Node; coordinates add three more, giving 4.
            col0 = 1
            If table.Options.ShowNodeCoordinates Then col0 += 3
            col = Me.ActiveFieldValueGroup.FillTable(table, col0)
            table(col + 0) = "Node"
            If table.Options.ShowNodeCoordinates Then
                table(col + 1) = "X"
                table(col + 2) = "Y"
                table(col + 3) = "Z"
                index = 4
            Else
                index = 1
            End If

            Dim row As Integer = 1
            ' Same repeat-until-filled loop as the element branch, over the node list instead.
            Do While row <= table.NumberOfRows
                For Each nd As Integer In table.Options.GetNodes
                    table.ValueAt(row, col + 0) = nd
                    If table.Options.ShowNodeCoordinates Then
                        table.ValueAt(row, col + 1) = Me.XGlobal(nd, False)
                        table.ValueAt(row, col + 2) = Me.YGlobal(nd, False)
                        table.ValueAt(row, col + 3) = Me.ZGlobal(nd, False)
                        index = 4
                    Else
                        index = 1
                    End If
                    row += 1
                Next
                If row = 1 Then Exit Do
            Loop
        End If
    End Sub

End Class


Public Class OrigNodeProps
    Public Quadratic As Boolean
    Public NumberOfNewNodes As Integer
    Public FirstNewNode As Integer
End Class


''' <summary>Stores time a solve started and when it ended</summary>
Friend Class SolveStatsClass
    Public StartTime As Date
    Public EndTime As Date

    ''' <summary>
    ''' Date is a value type, so copying both fields gives a copy independent of this instance.
    ''' </summary>
    Public Function DeepCopy() As SolveStatsClass
        Dim sc As New SolveStatsClass
        sc.StartTime = StartTime
        sc.EndTime = EndTime
        Return sc
    End Function

    ''' <summary>
    ''' Looks for a "stats" child with no namespace under the navigator's current node. If it is
    ''' missing, the method returns Nothing and the navigator stays where it was.
    ''' </summary>
    Public Shared Function ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator) As SolveStatsClass

        If xpiter.Current.MoveToChild("stats","") Then
            Dim stats As New SolveStatsClass
            ' Parsing uses the exact format that WriteLimlFile writes, with the current culture
            ' because the provider is Nothing. A missing or unparsable attribute falls back to
            ' Date.MinValue instead of failing the read.
            If DateTime.TryParseExact(xpiter.Current.GetAttribute("start",""), "yyyy-MM-ddTHH:mm:ss.FF", Nothing, Globalization.DateTimeStyles.None, stats.StartTime) = False Then stats.StartTime = Date.MinValue
            If DateTime.TryParseExact(xpiter.Current.GetAttribute("end",""), "yyyy-MM-ddTHH:mm:ss.FF", Nothing, Globalization.DateTimeStyles.None, stats.EndTime) = False Then stats.EndTime = Date.MinValue
            ' Moves back to the parent so the caller's iterator is left on the node it started
            ' from.
            xpiter.Current.MoveToParent()
            Return stats
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Writes start and end in the format ReadLimlFile parses; "FF" keeps up to two
    ''' fractional-second digits and drops trailing zeros.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement("stats")
        Writer.WriteAttributeString("start", Me.StartTime.ToString("yyyy-MM-ddTHH:mm:ss.FF"))
        Writer.WriteAttributeString("end", Me.EndTime.ToString("yyyy-MM-ddTHH:mm:ss.FF"))
        ' The duration in seconds is written for readers of the file only; ReadLimlFile does not
        ' read it back.
        Writer.WriteAttributeString("duration", Me.EndTime.Subtract(Me.StartTime).TotalSeconds.ToString("########.##"))
        Writer.WriteEndElement()
    End Sub

End Class
