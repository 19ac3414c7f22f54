' Attaches a surface pressure to a face selection and links the model's selection-property
' machinery to two pressure representations behind IPressure: a normal magnitude (PressureNormal)
' or global X/Y/Z components (PressureXYZ). Solver calls, graphing and rendering are forwarded to
' the current IPressure together with the stored selection. After construction, EditUI switches
' the representation: its radio-button handlers rebuild the dialog's editors for the chosen kind,
' and on OK a new IPressure is built from those editors. A successful edit raises the Manager flag
' in ViewChanges, and ManagerTreeNode clears it after rebuilding the tree node, which is how
' DoesItNeedToRefreshManager reports pending changes.
Imports System.Xml.XPath


Friend Class spPressure
    Implements ISelectionProperty

    ''' <summary>
    ''' A single flag recording that the manager tree view is stale; DeepCopy carries it over
    ''' together with the rest of the state.
    ''' </summary>
    Friend Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure

    Private ViewChanges As ViewNotificationType
    Private Pressure As IPressure
    Private NamedSelection As INamedSelection
    ''' <summary>
    ''' Expansion state of this property's tree node, set through StoreExpandedState and applied
    ''' again whenever ManagerTreeNode builds a fresh node.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean

    Sub New(ByVal namedSelection As INamedSelection)
        ' New properties default to a normal pressure built by the parameterless PressureNormal
        ' constructor.
        Pressure = New PressureNormal
        Me.NamedSelection = namedSelection
    End Sub

    Sub New(ByVal xpiter As XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        ' The selection is resolved by name against the collection passed in, so that collection
        ' must already hold the named selections before this property is read.
        Dim nsName As String = xpiter.Current.GetAttribute("selection", "")

        NamedSelection = namedSelections.GetByName(nsName)

        'the load value may be specified by either the "normal" or "x" sub-parameter

        If xpiter.Current.MoveToChild("normal", "") Then
            ' MoveToChild moves the navigator only when the child exists, so it is moved back to
            ' the property element before the pressure object reads from it. When "normal" is
            ' absent the navigator has not moved, and the "x" test starts from the same element. A
            ' "normal" child wins if both children are present.
            xpiter.Current.MoveToParent()
            Pressure = New PressureNormal(xpiter)
        ElseIf xpiter.Current.MoveToChild("x", "") Then
            xpiter.Current.MoveToParent()
            Pressure = New PressureXYZ(xpiter)
        End If
    End Sub

    Sub New(ByVal timeStepList As System.Collections.Generic.Dictionary(Of Integer, Double), _
        ByVal timeStepSize As Double, ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        Pressure = New PressureNormal(timeStepList, timeStepSize)
    End Sub
    Sub New(ByVal timeStepListX As System.Collections.Generic.Dictionary(Of Integer, Double), _
        ByVal timeStepListY As System.Collections.Generic.Dictionary(Of Integer, Double), _
        ByVal timeStepListZ As System.Collections.Generic.Dictionary(Of Integer, Double), _
        ByVal timeStepSize As Double, ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        Pressure = New PressureXYZ(timeStepListX, timeStepListY, timeStepListZ, timeStepSize)
    End Sub

    Sub New(ByVal pressureX As Double, ByVal pressureY As Double, ByVal pressureZ As Double, _
        ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        Pressure = New PressureXYZ(pressureX, pressureY, pressureZ)
    End Sub
    Sub New(ByVal pressureValue As Double, ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        Pressure = New PressureNormal(pressureValue)
    End Sub

    Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        ' The copy is created with no selection and a default pressure, and then every field is
        ' overwritten. The selection is copied through CopyOfMe only when one exists, so a copy of
        ' a property without a selection also has none.
        Dim copy As New spPressure(CType(Nothing, INamedSelection))
        copy.ViewChanges = ViewChanges
        copy.Pressure = Pressure.DeepCopy
        If NamedSelection IsNot Nothing Then copy.NamedSelection = NamedSelection.CopyOfMe
        copy.ManagerNodeExpanded = ManagerNodeExpanded
        Return copy
    End Function

    Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
        ' Only the v8 format is written; for any other format version this property emits nothing.
        ' The element carries the selection name, or an empty string when no selection is set, and
        ' the pressure object writes its value inside the element.
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            Writer.WriteAttributeString("selection", "", NsName)

            Pressure.WriteLimlFile(Writer)

            Writer.WriteEndElement()
        End If
    End Sub

    Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, _
              ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double) Implements ISelectionProperty.ApplyLoads
        ' The stored selection is passed down because the pressure objects keep no selection of
        ' their own.
        Pressure.ApplyLoads(model, equations, loadCaseId, nodalTemperatures, NamedSelection)
    End Sub

    Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, _
        ByVal time As Double, ByVal nodalTemperatures() As Double) _
        Implements ISelectionProperty.ApplyLoadsAtTime
        Pressure.ApplyLoadsAtTime(model, equations, time, NamedSelection)
    End Sub

    ''' <summary>
    ''' Pressure adds no constraints, so both constraint hooks have empty bodies.
    ''' </summary>
    Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable) Implements ISelectionProperty.ApplyConstraints
    End Sub

    Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double) _
        Implements ISelectionProperty.ApplyConstraintsAtTime
    End Sub

    Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, _
        ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, _
        ByVal model As ModelData) As TreeNode Implements ISelectionProperty.ManagerTreeNode
        Dim newNode As New ManagerCustomTreeNode(DefaultName, _
            New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))
        If NamedSelection IsNot Nothing Then
            newNode.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections))
        End If
        ' The node is passed on together with the allowed face selection type, the current
        ' selection and the result of ValidityAnalysisType for the model's analysis type.
        CommonCode.SelectionPropertyTypeErrorCheck(newNode, AllowedSelectionTypes(), NamedSelection, _
                                                   ValidityAnalysisType(model.AnalysisType))
        If ManagerNodeExpanded Then newNode.Expand()

        ' Building the node consumes the pending refresh request raised by EditUI, so
        ' DoesItNeedToRefreshManager reports False until the next successful edit.
        ViewChanges.Manager = False
        Return newNode
    End Function

    Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function

    ReadOnly Property NsName() As String
        Get
            If NamedSelection Is Nothing Then
                Return ""
            Else
                Return NamedSelection.Name
            End If
        End Get
    End Property

    ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
        Get
            Return DefaultNameShared
        End Get
    End Property

    Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "pressure"
        End Get
    End Property

    Shared ReadOnly Property TypeName() As String
        Get
            Return "surfacepressure"
        End Get
    End Property

    Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean _
        Implements ISelectionProperty.EditUI
        Using Dialog As New frmSelectionPropertyEditor
        Dialog.Text = DefaultName
        ' The combo box is filled from the named-selection collection, limited to the allowed face
        ' type, with the current selection passed in.
        namedSelections.PopulateComboBox(Dialog.cboNS, NamedSelection, AllowedSelectionTypes)

        Dialog.rdoSubType1.Text = "Normal"
        Dialog.rdoSubType2.Text = "X, Y, Z"

        Dialog.rdoSubType1.Visible = True
        Dialog.rdoSubType2.Visible = True

        ' The radio button matching the current pressure kind is checked before the handlers are
        ' attached, so this initial state does not trigger a rebuild of the editors.
        If TypeOf Pressure Is PressureNormal Then
            Dialog.rdoSubType1.Checked = True
        ElseIf TypeOf Pressure Is PressureXYZ Then
            Dialog.rdoSubType2.Checked = True
        End If

        AddHandler Dialog.rdoSubType1.CheckedChanged, AddressOf rdoNormal_CheckedChanged
        AddHandler Dialog.rdoSubType2.CheckedChanged, AddressOf rdoXYZ_CheckedChanged

        ' The editors first show the existing pressure's values; switching radio buttons replaces
        ' them with defaults for the other kind.
        Dialog.SetLoadComponents(Pressure.UiEditControls(allowTimeDependence), allowTimeDependence)

        If Dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ViewChanges.Manager = True

            NamedSelection = CType(Dialog.cboNS.SelectedItem, NamedSelectionProvider).GetIt

            ' A new pressure object is built from the dialog's editors rather than updating the
            ' old one. If neither radio button were checked, the old pressure would remain.
            If Dialog.rdoSubType1.Checked = True Then
                Pressure = New PressureNormal(Dialog.LoadControls)
            End If
            If Dialog.rdoSubType2.Checked = True Then
                Pressure = New PressureXYZ(Dialog.LoadControls)
            End If

            Return True
        End If
        Return False
        End Using
    End Function

    Private Sub rdoNormal_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' CheckedChanged fires for the button being cleared as well as for the one being set, so
        ' only the newly checked button rebuilds the editors. The button's direct parent is cast
        ' to the editor form, so the button must sit directly on that form.
        If CType(sender, RadioButton).Checked Then
            ' A fresh default PressureNormal supplies the editor controls, so values typed for the
            ' other kind are not carried over.
            Dim newPressure As New PressureNormal
            Dim seProp As frmSelectionPropertyEditor = _
                    CType(CType(sender, System.Windows.Forms.RadioButton).Parent, frmSelectionPropertyEditor)
            seProp.SetLoadComponents(newPressure.UiEditControls(seProp.AllowTimeDependence), seProp.AllowTimeDependence)
        End If
    End Sub
    Private Sub rdoXYZ_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        If CType(sender, RadioButton).Checked Then
            Dim newPressure As New PressureXYZ
            Dim seProp As frmSelectionPropertyEditor = _
                    CType(CType(sender, System.Windows.Forms.RadioButton).Parent, frmSelectionPropertyEditor)
            seProp.SetLoadComponents(newPressure.UiEditControls(seProp.AllowTimeDependence), seProp.AllowTimeDependence)
        End If
    End Sub

    Sub ShowGraph() Implements ISelectionProperty.ShowGraph
        Pressure.ShowGraph(DefaultName)
    End Sub

    Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return False
    End Function

    Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
        ' References are compared, not names, so only the exact deleted object clears the
        ' selection. The property itself remains, now without a selection.
        If NamedSelection Is deletedNamedSelection Then NamedSelection = Nothing
    End Sub

    Function HasNamedSelection(ByVal namedSelection As INamedSelection) As Boolean Implements ISelectionProperty.HasNamedSelection
        Return (namedSelection Is Me.NamedSelection)
    End Function

    Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function

    Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
        Return True
    End Function

    Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, _
                ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, _
                ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, _
                ByVal time As Double, ByVal isActive As Boolean) Implements ISelectionProperty.Render
        ' Nothing is drawn without a selection or when the view hides loads; the time is passed
        ' through so that time-dependent values set the arrow direction.
        If NamedSelection IsNot Nothing AndAlso Display.ShowLoads Then _
            Pressure.Render(Display, model, xnaDevice, effect, NamedSelection, time)
    End Sub

    ReadOnly Property CanWriteLimlLoads() As Boolean Implements ISelectionProperty.CanWriteLimlLoads
        Get
            Return True
        End Get
    End Property

    Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        ' True when the analysis type equals any one of the listed values; every other analysis
        ' type fails this check in ManagerTreeNode.
        Return analysisType = ModelDataBase.AnalysisTypeType.Static2D Or _
                    analysisType = ModelDataBase.AnalysisTypeType.Static3D Or _
                    analysisType = ModelDataBase.AnalysisTypeType.StaticAxi Or _
                    analysisType = ModelDataBase.AnalysisTypeType.Modal2D Or _
                    analysisType = ModelDataBase.AnalysisTypeType.ModalBeam2D Or _
                    analysisType = ModelDataBase.AnalysisTypeType.Modal3D3 Or _
                    analysisType = ModelDataBase.AnalysisTypeType.Modal3D6 Or _
                    analysisType = ModelDataBase.AnalysisTypeType.Eigen3D3 Or _
                    analysisType = ModelDataBase.AnalysisTypeType.DynResp2D Or _
                    analysisType = ModelDataBase.AnalysisTypeType.DynResp3D Or _
                    analysisType = ModelDataBase.AnalysisTypeType.DynRespAxi Or _
                    analysisType = ModelDataBase.AnalysisTypeType.BucklingBeam2D Or _
                    analysisType = ModelDataBase.AnalysisTypeType.MaxCode
    End Function

    Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements ISelectionProperty.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub
End Class
