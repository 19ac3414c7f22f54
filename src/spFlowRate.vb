''' <summary>
''' Applies a scalar flow rate over a named selection of elements, faces or nodes in potential-flow
''' analyses, and provides its editor, tree node, .liml output and sphere rendering. The value is a
''' LoadScalar: the constructors create it, the v8 file stores it under the "value" key, and a
''' confirmed edit rebuilds it from the editor's load controls. ApplyLoads takes the first form that
''' applies: a volume-weighted body load over elements, then a Robin flux over faces, then an even
''' split over nodes. Only a confirmed edit raises ViewChanges.Manager, and ManagerTreeNode clears
''' it.
''' </summary>
Friend Class spFlowRate
    Implements ISelectionProperty


#Region " State "

    Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure
    Private ViewChanges As ViewNotificationType


    ''' <summary>
    ''' ApplyLoads uses only the time-independent value, through getValueTimeless.
    ''' </summary>
    Private ScalarValue As LoadScalar
    Private NamedSelection As INamedSelection
    Private ManagerNodeExpanded As Boolean


#End Region


#Region " Define Selection Property "

    ''' <summary>
    ''' The default LoadScalar keeps ScalarValue from being Nothing; unlike the flexible joint, none
    ''' of these constructors raises the refresh flag.
    ''' </summary>
    Sub New(ByVal namedSelection As INamedSelection)
        Me.ScalarValue = New LoadScalar
        Me.NamedSelection = namedSelection
    End Sub

#End Region


#Region " Load Limlfile "

    'Load without UI
    Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim ns As String = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(ns)
        ' Reads the value stored under the "value" key, the same key WriteLimlFile uses.
        Me.ScalarValue = New LoadScalar(xpiter, "value")
    End Sub

#End Region


#Region " Constructor "

    Sub New(ByVal value As Double, ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        Me.ScalarValue = New LoadScalar(value)
    End Sub

#End Region


#Region " Apply Loads and Constraints "

    Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable) Implements ISelectionProperty.ApplyConstraints
        'Nothing here
    End Sub

    Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double) Implements ISelectionProperty.ApplyConstraintsAtTime
        'Nothing here
    End Sub

    ''' <summary>
    ''' Only one branch applies. If the selected elements have a total volume V, each element gets
    ''' the value divided by V; for example, value 6 over volumes 1, 2 and 3 gives 1 in every
    ''' element call. The selection is enumerated again for each pass rather than stored.
    ''' </summary>
    Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoads


        Dim TotalVolume As Double = 0
        For Each elem As Integer In model.NamedSelections.ElementsInSelection(model, False, False, NamedSelection)
            TotalVolume += model.ElementVolume(elem)
        Next

        'Distribute load equally into all elements
        For Each elem As Integer In model.NamedSelections.ElementsInSelection(model, False, False, NamedSelection)
            ElementMatrices.Apply1DofBodyLoad(model, equations, PointLoadType.FlowRate, Me.ScalarValue.getValueTimeless / TotalVolume, elem)
        Next

        'Add Robin boundary conditions to exterior faces
        Dim TotalArea As Double = 0
        ' Faces are used only when the selection gave no volume, as with a face or node selection.
        If TotalVolume = 0 Then
            For Each Aface As AFace In model.NamedSelections.FacesInSelection(NamedSelection)
                TotalArea += model.element(Aface.ElemID).AreaOfFace(Aface.FaceID, model.IsAxisymmetric)
            Next
        End If
        If TotalVolume = 0 Then
            For Each Aface As AFace In model.NamedSelections.FacesInSelection(NamedSelection)
                ' The Robin call gets a first coefficient of zero and the negated value divided by
                ' the total area; for example, value 10 over an area of 5 passes -2 for every
                ' face.
                ElementMatrices.ApplyRobinBoundary(model, equations, PointLoadType.FlowRate, model.element(Aface.ElemID), model.element(Aface.ElemID).Material, 0, -Me.ScalarValue.getValueTimeless / TotalArea, Aface.FaceID)
            Next
        End If

        ' Nodes are used only when neither volume nor area was found; the first loop just counts
        ' them, so value 6 over 3 nodes gives 2 each. This is the only branch that passes
        ' loadCaseId.
        If TotalArea = 0 And TotalVolume = 0 Then
            'It it's specified as a node load point, split that equally into all selected nodes
            Dim cnt As Integer = 0
            For Each node As Integer In model.NamedSelections.NodesInSelection(model, False, False, NamedSelection)
                cnt += 1
            Next
            For Each node As Integer In model.NamedSelections.NodesInSelection(model, False, False, NamedSelection)
                equations.ApplyLoad(node, PointLoadType.FlowRate, Me.ScalarValue.getValueTimeless / cnt, loadCaseId)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Does nothing; ApplyLoads applies the value without a time.
    ''' </summary>
    Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoadsAtTime
        'Nothing here
    End Sub

#End Region


#Region " Deep Copy and Compare "

    ''' <summary>
    ''' ScalarValue is replaced by its own DeepCopy and the selection by CopyOfMe; a missing
    ''' selection stays Nothing.
    ''' </summary>
    Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        Dim spCopy As New spFlowRate(Nothing)
        spCopy.ViewChanges = Me.ViewChanges

        spCopy.ScalarValue = Me.ScalarValue.DeepCopy

        If Me.NamedSelection IsNot Nothing Then spCopy.NamedSelection = Me.NamedSelection.CopyOfMe

        spCopy.ManagerNodeExpanded = Me.ManagerNodeExpanded


        Return spCopy
    End Function

#End Region


#Region " Tree Node Population "

    ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
        Get
            Return spFlowRate.DefaultNameShared
        End Get
    End Property

    Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "flow rate"
        End Get
    End Property

    ''' <summary>
    ''' Element name written by WriteLimlFile.
    ''' </summary>
    Shared ReadOnly Property TypeName() As String
        Get
            Return "inflowrate"
        End Get
    End Property


    Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function

    ''' <summary>
    ''' Attaches the selection's node, checks the selection type and analysis type, restores the
    ''' expansion state and clears the refresh flag.
    ''' </summary>
    Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode Implements ISelectionProperty.ManagerTreeNode
        Dim ManagerNode As New ManagerCustomTreeNode(DefaultName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))
        If Me.NamedSelection IsNot Nothing Then
            ManagerNode.Nodes.Add(Me.NamedSelection.ManagerTreeNode(model, namedSelections))
        End If
        CommonCode.SelectionPropertyTypeErrorCheck(ManagerNode, AllowedSelectionTypes, Me.NamedSelection, ValidityAnalysisType(model.AnalysisType))
        If Me.ManagerNodeExpanded Then ManagerNode.Expand()
        ViewChanges.Manager = False
        Return ManagerNode
    End Function

#End Region


#Region " Edit User Inteface "

    ''' <summary>
    ''' Lists selections of any of the three allowed types and hosts the LoadScalar's own editing
    ''' controls. On OK the selection is replaced, a new LoadScalar is built from the edited
    ''' controls and True is returned; on Cancel nothing changes.
    ''' </summary>
    Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI

        'UI Editor
        Using eUIForce As New frmSelectionPropertyEditor

        eUIForce.Text = DefaultName

        'Pick the appropriate named selection
        namedSelections.PopulateComboBox(eUIForce.cboNS, Me.NamedSelection, spFlowRate.AllowedSelectionTypes)

        'Pass the stress analyZed definition off to the UIGroupator for loads
        eUIForce.SetLoadComponents(Me.ScalarValue.UiEditControls(allowTimeDependence, False, ""), allowTimeDependence)

        If eUIForce.ShowDialog = DialogResult.OK Then
            ViewChanges.Manager = True
            Me.NamedSelection = CType(eUIForce.cboNS.SelectedItem, NamedSelectionProvider).GetIt
            Me.ScalarValue = New LoadScalar(eUIForce.LoadControls)
            Return True
        Else
            Return False
        End If
        End Using

    End Function

#End Region


#Region " .liml File Output "

    ReadOnly Property NsName() As String
        Get
            If NamedSelection Is Nothing Then
                Return ""
            Else
                Return NamedSelection.Name
            End If
        End Get
    End Property

    ''' <summary>
    ''' Writes only in v8; the value goes under the "value" key that the XPath constructor reads.
    ''' </summary>
    Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            Writer.WriteAttributeString("selection", "", Me.NsName)
            Me.ScalarValue.WriteLimlFile(Writer, "value")
            Writer.WriteEndElement()
        End If
    End Sub

#End Region


#Region " Show Graph "
    Sub ShowGraph() Implements ISelectionProperty.ShowGraph
        'Nothing here
    End Sub
#End Region


#Region " Named Selections "
    Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return False
    End Function

    ''' <summary>
    ''' Compares by reference: only this exact selection object is cleared.
    ''' </summary>
    Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
        If NamedSelection Is deletedNamedSelection Then
            Me.NamedSelection = Nothing
        End If
    End Sub

    Function HasNamedSelection(ByVal namedSelection As INamedSelection) As Boolean Implements ISelectionProperty.HasNamedSelection
        Return namedSelection Is Me.NamedSelection
    End Function
    ''' <summary>
    ''' The three types correspond to the three branches in ApplyLoads.
    ''' </summary>
    Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Nodes Or SelectionType.Faces Or SelectionType.Elements
    End Function


#End Region


#Region " Graphics "

    Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
        Return True
    End Function

    Sub Render(ByRef Display As ViewSettings, _
               ByVal model As ModelData, _
               ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, _
               ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, _
               ByVal time As Double, _
               ByVal isActive As Boolean) _
               Implements ISelectionProperty.Render

        ' Spheres are drawn over the selection whenever load display is on.
        If Display.ShowLoads Then
            Direct3D.RenderAVertexBuffer(xnaDevice, effect, _
            CommonCode.VertexBufferSpheres(Display, model, xnaDevice, NamedSelection), _
            Microsoft.Xna.Framework.Graphics.PrimitiveType.TriangleList, False)
        End If
    End Sub
#End Region

#Region " Other "
    ReadOnly Property CanWriteLimlLoads() As Boolean Implements ISelectionProperty.CanWriteLimlLoads
        Get
            Return True
        End Get
    End Property

    Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        ' True for either potential-flow analysis type and for no other type.
        Return analysisType = ModelDataBase.AnalysisTypeType.PotentialFlow2D Or analysisType = ModelDataBase.AnalysisTypeType.PotentialFlow3D
    End Function
#End Region


#Region " Store Expanded State "
    ''' <summary>
    ''' ManagerTreeNode restores this state on the next rebuild.
    ''' </summary>
    Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements ISelectionProperty.StoreExpandedState
        Me.ManagerNodeExpanded = isExpanded
    End Sub
#End Region
End Class
