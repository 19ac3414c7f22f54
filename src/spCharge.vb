' Represents an electric charge placed on a named selection and spreads its total value over that
' selection when the equations are assembled. ApplyLoads tries elements first and divides the
' charge by their total volume. If that volume is zero it uses faces, through a Robin term scaled
' by total face area. If both are zero it splits the charge evenly over nodes. EditUI raises a
' manager-refresh flag, DoesItNeedToRefreshManager reports it, and ManagerTreeNode clears it once
' the node is rebuilt.
Option Explicit On

Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics

Friend Class spCharge
    Implements ISelectionProperty


    Public Structure ViewNotificationType
        Dim Manager As Boolean    'Update the manager control on the main form
    End Structure
    ''' <summary>
    ''' Raised by EditUI after an accepted edit and cleared by ManagerTreeNode; the main form reads
    ''' it through DoesItNeedToRefreshManager.
    ''' </summary>
    Private ViewChanges As ViewNotificationType
    ''' <summary>
    ''' Total charge for the whole selection; ApplyLoads reads only its time-independent value, and
    ''' ApplyLoadsAtTime applies nothing.
    ''' </summary>
    Private ScalarValue As LoadScalar
    Private NamedSelection As INamedSelection
    ''' <summary>
    ''' Remembered tree expansion, restored each time ManagerTreeNode rebuilds the node.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean

    Public Sub New(ByVal namedSelection As INamedSelection)
        'Default constructor.  Supplies default values.
        ScalarValue = New LoadScalar
        Me.NamedSelection = namedSelection
    End Sub

    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        'Read values from the input disk file
        Dim nsName As String = xpiter.Current.GetAttribute("selection", "")
        ' The stored name is resolved against the supplied collection, and the charge keeps
        ' whatever object GetByName returns for it.
        NamedSelection = namedSelections.GetByName(nsName)
        ScalarValue = New LoadScalar(xpiter, "value")
    End Sub

    Public Sub New(ByVal value As Double, ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        ScalarValue = New LoadScalar(value)
    End Sub

    Public Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable) Implements ISelectionProperty.ApplyConstraints
        'no operations required here
    End Sub
    Public Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double) Implements ISelectionProperty.ApplyConstraintsAtTime
        'no operations required here
    End Sub

    Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double) Implements ISelectionProperty.ApplyLoads
        'Apply the load to the supplied equations, for the given model.
        'If forface, then we'll apply it as either a robin boundary condition or as a body load with MacNeal's technique
        'We'll try body load first, then face.
        Dim totalVolume As Double = 0
        ' Volume is summed in its own pass because each element receives the charge divided by the
        ' total, giving a uniform density: a charge of 6 over elements of volume 2 and 1 puts 2
        ' per unit volume on both.
        For Each elemId As Integer In model.NamedSelections.ElementsInSelection(model, False, False, NamedSelection)
            totalVolume += model.ElementVolume(elemId)
        Next
        ' Elements of no volume in all, such as line elements, leave the charge to the face pass.
        If totalVolume <> 0 Then
            For Each elemId As Integer In model.NamedSelections.ElementsInSelection(model, False, False, NamedSelection)
                ElementMatrices.Apply1DofBodyLoad(model, equations, PointLoadType.PointCharge, ScalarValue.getValueTimeless / totalVolume, elemId)
            Next
        End If
        ' Stays zero when the element pass ran, which keeps the node pass below from running.
        Dim perMeter As Double = 0
        If totalVolume = 0 Then
            For Each af As AFace In model.NamedSelections.FacesInSelection(NamedSelection)
                ' Face areas are summed for the same reason as volumes. A charge of 6 over faces
                ' totalling area 4 gives a Robin source of -1.5 on every face, and the coefficient
                ' argument is 0 so only the source part is applied.
                perMeter += model.element(af.ElemID).AreaOfFace(af.FaceID, False)
            Next
            For Each af As AFace In model.NamedSelections.FacesInSelection(NamedSelection)
                ElementMatrices.ApplyRobinBoundary(model, equations, PointLoadType.PointCharge, model.element(af.ElemID), model.element(af.ElemID).Material, 0, -ScalarValue.getValueTimeless / perMeter, af.FaceID)
            Next
        End If
        ' Last resort for selections with neither volume nor face area, such as bare nodes. The
        ' charge is split equally, so 6 over 3 nodes puts 2 on each.
        If perMeter = 0 And totalVolume = 0 Then
            ' Nodes are counted before any load is applied because each share needs the total;
            ' with no nodes the loading loop never runs, so the division is not reached.
            Dim count As Integer = 0
            For Each nodeId As Integer In model.NamedSelections.NodesInSelection(model, False, False, NamedSelection)
                count += 1
            Next
            For Each nodeId As Integer In model.NamedSelections.NodesInSelection(model, False, False, NamedSelection)
                equations.ApplyLoad(nodeId, PointLoadType.PointCharge, ScalarValue.getValueTimeless / count, loadCaseId)
            Next
        End If
    End Sub

    Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures() As Double) Implements ISelectionProperty.ApplyLoadsAtTime
        'no operations required here
    End Sub

    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        ' Built with no selection and then filled field by field. The copy carries the refresh
        ' flag and the expansion state, a deep copy of the value, and whatever CopyOfMe returns
        ' for the selection.
        Dim retval As New spCharge(Nothing)
        retval.ViewChanges = ViewChanges
        retval.ScalarValue = ScalarValue.DeepCopy
        If Not NamedSelection Is Nothing Then retval.NamedSelection = NamedSelection.CopyOfMe
        retval.ManagerNodeExpanded = ManagerNodeExpanded
        Return retval
    End Function

    Public ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
        Get
            Return DefaultNameShared()
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "charge"
        End Get
    End Property

    ''' <summary>
    ''' Element name used by WriteLimlFile; the tree and the editor title use DefaultName instead.
    ''' </summary>
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "electriccharge"
        End Get
    End Property

    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function

    ''' <summary>
    ''' Shows the editor filled with the current selection and value. Only an OK result replaces
    ''' them and raises the refresh flag; a cancel leaves the object unchanged and returns False.
    ''' </summary>
    Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI
        Using editBox As New frmSelectionPropertyEditor
        editBox.Text = DefaultName
        namedSelections.PopulateComboBox(editBox.cboNS, NamedSelection, spCharge.AllowedSelectionTypes)
        editBox.SetLoadComponents(Me.ScalarValue.UiEditControls(allowTimeDependence, False, ""), allowTimeDependence)
        If editBox.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            ' The combo box holds NamedSelectionProvider items, and GetIt yields the selection
            ' object that HasNamedSelection later compares by reference.
            NamedSelection = CType(editBox.cboNS.SelectedItem, NamedSelectionProvider).GetIt
            Me.ScalarValue = New LoadScalar(editBox.LoadControls)
            Return True
        End If
        End Using
        Return False
    End Function

    Public Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return False
    End Function

    ''' <summary>
    ''' Rebuilds the tree node with the selection as a child when one is set, and lets
    ''' SelectionPropertyTypeErrorCheck mark it against the allowed selection types and the model's
    ''' analysis type. Clearing the flag here means each accepted edit asks for one refresh.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As TreeNode Implements ISelectionProperty.ManagerTreeNode
        Dim retval As ManagerCustomTreeNode = New ManagerCustomTreeNode(DefaultName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))
        If Not NamedSelection Is Nothing Then retval.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections))
        SelectionPropertyTypeErrorCheck(retval, spCharge.AllowedSelectionTypes, NamedSelection, spCharge.ValidityAnalysisType(model.AnalysisType))
        If ManagerNodeExpanded Then retval.Expand()
        ViewChanges.Manager = False
        Return retval
    End Function

    Public ReadOnly Property NsName() As String
        Get
            ' An unset selection is written as an empty selection attribute.
            If NamedSelection Is Nothing Then Return ""
            Return NamedSelection.Name
        End Get
    End Property

    Public Sub ShowGraph() Implements ISelectionProperty.ShowGraph
        'no operations
    End Sub

    Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
        ' Only the v8 format is written; any other version produces no output for this charge.
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            Writer.WriteAttributeString("selection", "", Me.NsName)
            Me.ScalarValue.WriteLimlFile(Writer, "value")
            Writer.WriteEndElement()
        End If
    End Sub

    Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
        'if the named selection was deleted, then set the member variable to Nothing
        If NamedSelection Is deletedNamedSelection Then NamedSelection = Nothing
    End Sub

    Public Function HasNamedSelection(ByVal namedSelection As INamedSelection) As Boolean Implements ISelectionProperty.HasNamedSelection
        Return namedSelection Is Me.NamedSelection
    End Function

    ''' <summary>
    ''' Nodes, faces and elements are all accepted, matching the three passes in ApplyLoads.
    ''' </summary>
    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Nodes Or SelectionType.Faces Or SelectionType.Elements
    End Function

    Public Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
        Return True
    End Function

    Public Sub Render(ByRef Display As ViewSettings, model As ModelData, ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect, time As Double, ByVal isActive As Boolean) Implements ISelectionProperty.Render
        'Create a set of spheres to represent the positive point loads
        If Not Display.ShowLoads Then Exit Sub  'The loading is flagged as not displayed
        ' A sphere buffer is requested from VertexBufferSpheres for the selection on every call.
        RenderAVertexBuffer(xnaDevice, effect, CommonCode.VertexBufferSpheres(Display, model, xnaDevice, Me.NamedSelection), PrimitiveType.TriangleList, False)
    End Sub

    Public ReadOnly Property CanWriteLimlLoads() As Boolean Implements ISelectionProperty.CanWriteLimlLoads
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' True only for the 2D and 3D electrostatic analysis types; ManagerTreeNode passes the result
    ''' to the error check.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        Return analysisType = ModelDataBase.AnalysisTypeType.ElectroStatic2D Or analysisType = ModelDataBase.AnalysisTypeType.ElectroStatic3D
    End Function

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements ISelectionProperty.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub
End Class
