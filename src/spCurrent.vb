' Represents an electric current placed on a named selection of nodes or faces and distributes its
' total over the selection during assembly. ApplyLoads divides the current by the total area of
' the selected faces. In a 2D magnetostatic model the result becomes a body load on elements whose
' face 5 or 6 is selected, signed by the face normal. In other analyses it becomes a Robin term on
' each face, and when the area is zero the current is split evenly over nodes. EditUI raises a
' refresh flag and ManagerTreeNode clears it.
Imports Microsoft.Xna.Framework

Friend Class spCurrent
    Implements ISelectionProperty

    Public Structure ViewNotificationType
        Dim Manager As Boolean    'Update the manager control on the main form
    End Structure
    ''' <summary>
    ''' Raised by EditUI after an accepted edit, reported by DoesItNeedToRefreshManager and cleared
    ''' by ManagerTreeNode.
    ''' </summary>
    Private ViewChanges As ViewNotificationType

    ''' <summary>
    ''' Total current for the selection; ApplyLoads reads only its timeless value, and
    ''' ApplyLoadsAtTime applies nothing.
    ''' </summary>
    Private ScalarValue As LoadScalar
    Private NamedSelection As INamedSelection
    Private ManagerNodeExpanded As Boolean

    Public Sub New(ByVal namedSelection As INamedSelection)
        'Default constructor.  Supplies default values.
        ScalarValue = New LoadScalar
        Me.NamedSelection = namedSelection
    End Sub
    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        'Read values from the input disk file
        Dim nsName As String = xpiter.Current.GetAttribute("selection", "")
        ' The stored name is resolved against the supplied collection, keeping whatever object
        ' GetByName returns.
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
        'Apply the load to the supplied equations, for the given model
        'Sum the surface area of each Face in the selection.
        Dim totalArea As Double = 0
        ' Area is summed over every selected face, including any the 2D branch below skips, and
        ' becomes the divisor for the current density.
        For Each af As AFace In model.NamedSelections.FacesInSelection(NamedSelection)
            totalArea += model.element(af.ElemID).AreaOfFace(af.FaceID, False)
        Next
        Dim fNx, fNy, fNz As Double
        For Each af As AFace In model.NamedSelections.FacesInSelection(NamedSelection)
            ' The analysis type is checked per face, and only MagnetoStatic2D takes the body-load
            ' route.
            If model.AnalysisType = ModelDataBase.AnalysisTypeType.MagnetoStatic2D Then
                'For 2D Magnetence, we take the 2D faces.
                If model.Is2D And (af.FaceID = 5 Or af.FaceID = 6) Then
                    model.FaceNormal(af.ElemID, af.FaceID, fNx, fNy, fNz)
                    ' The sign of the normal's z component sets the direction. A current of 4 over
                    ' total area 2 gives -2 for a positive z, +2 for a negative z, and 0 when z is
                    ' exactly 0.
                    ElementMatrices.Apply1DofBodyLoad(model, equations, PointLoadType.Current, -Math.Sign(fNz) * ScalarValue.getValueTimeless / totalArea, af.ElemID)
                End If
            Else
                'lets use robin boundary first and then try body load
                ElementMatrices.ApplyRobinBoundary(model, equations, PointLoadType.Current, model.element(af.ElemID), model.element(af.ElemID).Material,
                                                    0, -ScalarValue.getValueTimeless / totalArea, af.FaceID)
            End If
        Next

        ' Runs only when the faces gave no area, as with a selection of nodes. The current is then
        ' split equally, so 6 over 3 nodes puts 2 on each.
        If totalArea = 0 Then
            ' Nodes are counted before loading because each share needs the total; with no nodes
            ' the loading loop never runs.
            Dim count As Integer = 0
            For Each nodeId As Integer In model.NamedSelections.NodesInSelection(model, False, False, NamedSelection)
                count += 1
            Next
            For Each nodeId As Integer In model.NamedSelections.NodesInSelection(model, False, False, NamedSelection)
                equations.ApplyLoad(nodeId, PointLoadType.Current, ScalarValue.getValueTimeless() / count, loadCaseId)
            Next
        End If
    End Sub

    Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures() As Double) Implements ISelectionProperty.ApplyLoadsAtTime
        'no operations required here
    End Sub

    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        ' Built with no selection and then filled field by field. The value is deep copied, and
        ' the selection is whatever CopyOfMe returns.
        Dim retval As New spCurrent(Nothing)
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
            Return "current"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "electriccurrent"
        End Get
    End Property

    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function

    ''' <summary>
    ''' Only an OK result replaces the selection and value and raises the refresh flag; a cancel
    ''' returns False and changes nothing.
    ''' </summary>
    Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI
        Using editBox As New frmSelectionPropertyEditor
        editBox.Text = DefaultName
        namedSelections.PopulateComboBox(editBox.cboNS, NamedSelection, spCurrent.AllowedSelectionTypes)
        editBox.SetLoadComponents(ScalarValue.UiEditControls(allowTimeDependence, False, ""), allowTimeDependence)
        If editBox.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ViewChanges.Manager = True
            NamedSelection = CType(editBox.cboNS.SelectedItem, NamedSelectionProvider).GetIt
            ScalarValue = New LoadScalar(editBox.LoadControls)
            Return True
        End If
        End Using
        Return False
    End Function

    Public Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return False
    End Function

    Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As TreeNode Implements ISelectionProperty.ManagerTreeNode
        ' Rebuilds the tree node with the selection as a child when one is set.
        ' SelectionPropertyTypeErrorCheck checks it against nodes and faces and the analysis type,
        ' then the refresh flag is cleared.
        Dim retval As ManagerCustomTreeNode = New ManagerCustomTreeNode(DefaultName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))
        If Not NamedSelection Is Nothing Then retval.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections))
        SelectionPropertyTypeErrorCheck(retval, spCurrent.AllowedSelectionTypes, NamedSelection, spCurrent.ValidityAnalysisType(model.AnalysisType))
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
        ' Only the v8 format is written; any other version produces nothing for this current.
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

    Public Shared Function AllowedSelectionTypes() As SelectionType
        ' Nodes and faces only. Elements are not selectable, although the 2D branch loads the
        ' elements it reaches through their faces.
        Return SelectionType.Nodes Or SelectionType.Faces
    End Function

    Public Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
        Return True
    End Function

    Public Sub Render(ByRef Display As ViewSettings, model As ModelData, ByVal xnaDevice As Graphics.GraphicsDevice, ByRef effect As Graphics.BasicEffect, time As Double, ByVal isActive As Boolean) Implements ISelectionProperty.Render
        'Create a set of spheres to represent the positive point loads
        If Not Display.ShowLoads Then Exit Sub  'The loading is flagged as not displayed
        ' A sphere buffer is requested from VertexBufferSpheres for the selection each time Render
        ' runs.
        RenderAVertexBuffer(xnaDevice, effect, CommonCode.VertexBufferSpheres(Display, model, xnaDevice, Me.NamedSelection), Graphics.PrimitiveType.TriangleList, False)
    End Sub

    Public ReadOnly Property CanWriteLimlLoads() As Boolean Implements ISelectionProperty.CanWriteLimlLoads
        Get
            Return True
        End Get
    End Property

    Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        ' True for DCCurrent3D and MagnetoStatic2D; the latter is also the type ApplyLoads handles
        ' through body loads.
        Return analysisType = ModelDataBase.AnalysisTypeType.DCCurrent3D Or analysisType = ModelDataBase.AnalysisTypeType.MagnetoStatic2D
    End Function

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements ISelectionProperty.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub
End Class
