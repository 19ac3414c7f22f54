''' <summary>
''' Holds a fixed magnetic potential value bound to a named selection and turns it into solver
''' constraints, an editor dialog, a manager tree entry, an XML element and a drawn marker. The
''' value is kept as a LoadScalar whose z component is the only one read, written or edited.
''' ApplyConstraints pins each node of the selection to that timeless value, while the time-based
''' and load entry points do nothing. EditUI and ManagerTreeNode share the ViewChanges flag: a
''' confirmed edit raises it so the manager is rebuilt, and building the tree node lowers it again.
''' </summary>
Friend Class spMagneticVectorPotential
    Implements ISelectionProperty

#Region " Variables "
    Private ViewChanges As ViewNotificationType
    Private ScalarValue As LoadScalar 'this value is not time-dependent. only the value of z is settable.
    Private NamedSelection As INamedSelection
#End Region

#Region " Constructors "
    Public Sub New(ByVal namedSelection As INamedSelection)
        ScalarValue = New LoadScalar
        Me.NamedSelection = namedSelection
    End Sub
    ''' <summary>
    ''' Rebuilds the property from its XML element: the selection attribute is resolved by name
    ''' against the collection, and the LoadScalar reads its value from the z component, the same
    ''' names WriteLimlFile emits.
    ''' </summary>
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim nsName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(nsName)
        ScalarValue = New LoadScalar(xpiter, "z")
    End Sub
    Public Sub New(ByVal value As Double, ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        ScalarValue = New LoadScalar(value)
    End Sub
#End Region

#Region " Solve Set-Up "
    ''' <summary>
    ''' Every node returned by NodesInSelection for the selection receives one constraint call with
    ''' the same timeless value, so a selection yielding five nodes produces five calls.
    ''' </summary>
    Public Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable) Implements ISelectionProperty.ApplyConstraints
        Dim node2 As Integer
        For Each node1 As Integer In model.NamedSelections.NodesInSelection(model, False, True, NamedSelection)
            node2 = node1
            equations.ApplyConstraint(node2, PointLoadType.MagneticPotential, ScalarValue.getValueTimeless)
        Next
    End Sub
    ''' <summary>
    ''' Nothing is applied on the time-stepping path, so in the solve set-up shown here the value
    ''' only takes effect through ApplyConstraints.
    ''' </summary>
    Public Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double) Implements ISelectionProperty.ApplyConstraintsAtTime
    End Sub
    ''' <summary>
    ''' As a constraint rather than a load, it adds no load terms in either load pass.
    ''' </summary>
    Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double) Implements ISelectionProperty.ApplyLoads
    End Sub
    Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures() As Double) Implements ISelectionProperty.ApplyLoadsAtTime
    End Sub
#End Region

#Region " ISelectionProperty Members "
    ''' <summary>
    ''' The copy gets its own LoadScalar and a copy of the selection from CopyOfMe, plus the pending
    ''' manager flag and expansion state; a missing selection stays Nothing.
    ''' </summary>
    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        Dim ans As New spMagneticVectorPotential(DirectCast(Nothing, INamedSelection))
        ans.ViewChanges = ViewChanges
        ans.ScalarValue = Me.ScalarValue.DeepCopy
        If Not Me.NamedSelection Is Nothing Then ans.NamedSelection = Me.NamedSelection.CopyOfMe
        ans.ManagerNodeExpanded = ManagerNodeExpanded
        Return ans
    End Function
    Public ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
        Get
            Return DefaultNameShared()
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "magnetic vector potential"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "magneticvectorpotential"
        End Get
    End Property
    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function
    ''' <summary>
    ''' Fills the shared editor with the selection combo, limited to face or node selections, and a
    ''' single Z control; only on OK are the selection and value replaced and the manager flagged
    ''' for rebuild, while Cancel leaves every field untouched.
    ''' </summary>
    Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI
        Using ans As New frmSelectionPropertyEditor
        ans.Text = DefaultName()
        namedSelections.PopulateComboBox(ans.cboNS, Me.NamedSelection, AllowedSelectionTypes())
        ans.SetLoadComponents(ScalarValue.UiEditControls(allowTimeDependence, False, "Z"), allowTimeDependence)
        If ans.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            NamedSelection = DirectCast(ans.cboNS.SelectedItem, NamedSelectionProvider).GetIt
            ScalarValue = New LoadScalar(ans.LoadControls)
            Return True
        Else
            Return False
        End If
        End Using
    End Function
    Public Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return False
    End Function
    ''' <summary>
    ''' Adds the selection as a child when present, lets SelectionPropertyTypeErrorCheck flag a
    ''' wrong selection type or an analysis other than 2D magnetostatics, then clears the refresh
    ''' flag that EditUI set.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode Implements ISelectionProperty.ManagerTreeNode
        Dim nameNode As New ManagerCustomTreeNode(DefaultName(), New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))
        If NamedSelection IsNot Nothing Then nameNode.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections))

        SelectionPropertyTypeErrorCheck(nameNode, AllowedSelectionTypes(), NamedSelection, ValidityAnalysisType(model.AnalysisType))
        If Me.ManagerNodeExpanded Then nameNode.Expand()

        Me.ViewChanges.Manager = False
        Return nameNode
    End Function
    Public ReadOnly Property NsName() As String
        Get
            If NamedSelection Is Nothing Then Return "" Else Return NamedSelection.Name
        End Get
    End Property
    Public Sub ShowGraph() Implements ISelectionProperty.ShowGraph
    End Sub
    ''' <summary>
    ''' Only the v8 format gets an element; for any other version nothing is written, so the
    ''' property is absent from such files.
    ''' </summary>
    Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
        If fileFormatVersion <> LimlFormatVersion.v8 Then Exit Sub
        Writer.WriteStartElement(TypeName)
        ' Holds the selection name, or an empty string when no selection is set, and is the name
        ' the XML constructor looks up.
        Writer.WriteAttributeString("selection", "", NsName)
        ScalarValue.WriteLimlFile(Writer, "z")
        Writer.WriteEndElement()
    End Sub
    Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
        ' Compared by reference, so only the exact deleted object clears the link; another
        ' selection object with the same name leaves it intact.
        If DirectCast(NamedSelection, Object) Is deletedNamedSelection Then NamedSelection = Nothing
    End Sub
    Public Function HasNamedSelection(ByVal namedSelection As INamedSelection) As Boolean Implements ISelectionProperty.HasNamedSelection
        Return DirectCast(namedSelection, Object) Is Me.NamedSelection
    End Function
    ''' <summary>
    ''' Bit flags combined with Or, so both face and node selections pass the type check and appear
    ''' in the editor combo.
    ''' </summary>
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces Or SelectionType.Nodes
    End Function
    Public Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
        Return True
    End Function
    ''' <summary>
    ''' Draws only when loads are shown; lighting is turned off for the line list and set to True
    ''' afterwards, whatever its state was before the call.
    ''' </summary>
    Public Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal time As Double, ByVal isActive As Boolean) Implements ISelectionProperty.Render
        If Display.ShowLoads Then
            effect.LightingEnabled = False
            RenderAVertexBuffer(xnaDevice, effect, VertexBufferCircles(Display, model, xnaDevice, NamedSelection), Microsoft.Xna.Framework.Graphics.PrimitiveType.LineList, False)
            effect.LightingEnabled = True
        End If
    End Sub
    Public ReadOnly Property CanWriteLimlLoads() As Boolean Implements ISelectionProperty.CanWriteLimlLoads
        Get
            Return True
        End Get
    End Property
    Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        Return analysisType = ModelDataBase.AnalysisTypeType.MagnetoStatic2D
    End Function
#End Region

#Region " Manager Tree Node Expansion "
    ''' <summary>
    ''' Kept from the tree control through StoreExpandedState so a rebuilt manager node reopens as
    ''' the user left it.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements ISelectionProperty.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub
#End Region

    ''' <summary>
    ''' Refresh flags read by the caller; Manager is the only one, raised by EditUI and cleared by
    ''' ManagerTreeNode.
    ''' </summary>
    Public Structure ViewNotificationType
        Public Manager As Boolean
    End Structure
End Class
