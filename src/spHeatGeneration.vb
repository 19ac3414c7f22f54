' Represents a uniform internal heat generation load on an element named selection, for 3D steady
' and transient thermal analyses. It holds a LoadScalar value and the selection. ApplyLoads and
' ApplyLoadsAtTime spread that value over every element in the selection as a one-DOF body
' heat-flux load. EditUI and the XML constructor replace the selection and the value, and
' WriteLimlFile writes the element and attribute that the XML constructor reads back.
' ViewChanges.Manager marks an edit until ManagerTreeNode rebuilds the tree node.
Imports System.Xml, System.Xml.XPath, Microsoft.Xna.Framework, Microsoft.Xna.Framework.Graphics

Class spHeatGeneration
    Implements ISelectionProperty

#Region " Data "
    ''' <summary>
    ''' EditUI sets this flag to True after a successful edit and ManagerTreeNode clears it.
    ''' DoesItNeedToRefreshManager reports it, so the manager tree is rebuilt only after an edit.
    ''' </summary>
    Structure ViewNotificationType
        Public Manager As Boolean
    End Structure
    Private ViewChanges As ViewNotificationType

    Private ScalarValue As LoadScalar
    Private NamedSelection As INamedSelection
    ''' <summary>
    ''' Set by StoreExpandedState so that a rebuilt tree node reopens in the same state. DeepCopy
    ''' carries it over.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean
#End Region

#Region " Properties "
    Public ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
        Get
            Return DefaultNameShared()
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "internal heat generation"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "heatgeneration"
        End Get
    End Property
    ''' <summary>
    ''' Written as the selection attribute by WriteLimlFile. It is an empty string when no selection
    ''' is attached, for example after NamedSelectionWasDeleted.
    ''' </summary>
    Public ReadOnly Property NsName() As String
        Get
            If NamedSelection Is Nothing Then Return ""
            Return NamedSelection.Name
        End Get
    End Property
#End Region

#Region " Constructors "
    Public Sub New(ByVal namedSelection As INamedSelection)
        ScalarValue = New LoadScalar
        Me.NamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' Reads an element written by WriteLimlFile: the selection attribute is looked up by name in
    ''' the collection, and LoadScalar parses the value child.
    ''' </summary>
    Public Sub New(ByVal xpiter As XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim nsName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(nsName)
        ScalarValue = New LoadScalar(xpiter, "value")
    End Sub

    Public Sub New(ByVal value As Double, ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        ScalarValue = New LoadScalar(value)
    End Sub
#End Region

#Region " Solver "
    Public Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable) Implements ISelectionProperty.ApplyConstraints
    End Sub

    Public Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double) Implements ISelectionProperty.ApplyConstraintsAtTime
    End Sub

    Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoads
        ' Every element in the selection gets the same time-independent scalar as a one-DOF body
        ' load of heat-flux type.
        For Each Element As Integer In model.NamedSelections.ElementsInSelection(model, False, False, NamedSelection)
            ElementMatrices.Apply1DofBodyLoad(model, equations, PointLoadType.HeatFlux, ScalarValue.getValueTimeless, Element)
        Next
    End Sub

    Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoadsAtTime
        For Each Element As Integer In model.NamedSelections.ElementsInSelection(model, False, False, NamedSelection)
            ' Uses the same element loop as ApplyLoads, but the scalar is evaluated at the given
            ' time, so a time-dependent value changes the load at each step.
            ElementMatrices.Apply1DofBodyLoad(model, equations, PointLoadType.HeatFlux, ScalarValue.getValueAtTime(time), Element)
        Next
    End Sub

#End Region

#Region " Misc "
    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        ' Starts from a default instance and then overwrites every field. The scalar is
        ' deep-copied, and the selection is copied through CopyOfMe only when one is set;
        ' otherwise it stays Nothing.
        Dim newThing As New spHeatGeneration(Nothing)
        newThing.ViewChanges = ViewChanges
        newThing.ScalarValue = ScalarValue.DeepCopy()
        If NamedSelection IsNot Nothing Then newThing.NamedSelection = NamedSelection.CopyOfMe
        newThing.ManagerNodeExpanded = ManagerNodeExpanded
        Return newThing
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function

    Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI
        Using mapdlg As New frmSelectionPropertyEditor
        mapdlg.Text = DefaultName()
        ' Fills the combo box with the current selection preselected, offering only element-type
        ' selections.
        namedSelections.PopulateComboBox(mapdlg.cboNS, NamedSelection, AllowedSelectionTypes)

        'Load Controls
        mapdlg.SetLoadComponents(ScalarValue.UiEditControls(allowTimeDependence, False, ""), allowTimeDependence)

        ' On OK, the selection and the value are rebuilt from the dialog and the manager is
        ' flagged for refresh. On cancel nothing changes and False is returned; returning from
        ' inside Using still disposes the dialog.
        If mapdlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            NamedSelection = DirectCast(mapdlg.cboNS.SelectedItem, NamedSelectionProvider).GetIt
            ScalarValue = New LoadScalar(mapdlg.LoadControls)
            Return True
        End If
        Return False
        End Using
    End Function

    Public Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return False
    End Function

    Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode Implements ISelectionProperty.ManagerTreeNode
        Dim TN As New ManagerCustomTreeNode(DefaultName(), New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))
        If NamedSelection IsNot Nothing Then TN.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections))
        ' Marks the node when the selection is not of element type or the model's analysis type is
        ' not one that ValidityAnalysisType accepts.
        CommonCode.SelectionPropertyTypeErrorCheck(TN, AllowedSelectionTypes(), NamedSelection, ValidityAnalysisType(model.AnalysisType))
        If ManagerNodeExpanded Then TN.Expand()

        ' Clearing the flag here pairs with EditUI setting it, so the next refresh check reports
        ' False until another edit.
        ViewChanges.Manager = False
        Return TN
    End Function

    Public Sub ShowGraph() Implements ISelectionProperty.ShowGraph
        ' Plots the scalar over time starting at 0, with no upper bound.
        ScalarValue.ShowGraph(DefaultName(), 0, Double.PositiveInfinity)
    End Sub

    Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
        ' Only the v8 format is written; for any other version this property produces no output.
        If fileFormatVersion <> LimlFormatVersion.v8 Then Exit Sub
        Writer.WriteStartElement(TypeName)
        Writer.WriteAttributeString("selection", "", NsName)
        ScalarValue.WriteLimlFile(Writer, "value")
        Writer.WriteEndElement()
    End Sub
#End Region

#Region " Named Selection Management "
    Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
        ' The comparison is by reference, so only the exact deleted object detaches this load.
        If NamedSelection Is deletedNamedSelection Then NamedSelection = Nothing
    End Sub

    Public Function HasNamedSelection(ByVal namedSelection As INamedSelection) As Boolean Implements ISelectionProperty.HasNamedSelection
        Return namedSelection Is Me.NamedSelection
    End Function
#End Region

#Region " Graphics "
    Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Elements
    End Function

    Public Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
        Return True
    End Function

    Public Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect, ByVal time As Double, ByVal isActive As Boolean) Implements ISelectionProperty.Render
        If Display.ShowLoads Then Direct3D.RenderAVertexBuffer(xnaDevice, effect, CommonCode.VertexBufferSpheres(Display, model, xnaDevice, NamedSelection), PrimitiveType.TriangleList, False)
    End Sub
#End Region

#Region " Validity Checks "
    Public ReadOnly Property CanWriteLimlLoads() As Boolean Implements ISelectionProperty.CanWriteLimlLoads
        Get
            Return True
        End Get
    End Property

    Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        ' True only for ThermalSteady3D and ThermalTransient3D; for any other analysis type,
        ' ManagerTreeNode flags the node.
        Return analysisType = ModelDataBase.AnalysisTypeType.ThermalSteady3D Or analysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D
    End Function
#End Region

#Region " Ui "
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements ISelectionProperty.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub
#End Region

End Class
