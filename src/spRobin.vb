' Defines a Robin boundary condition on a named face selection, with coefficients c0 and c1 held
' as load scalars. ApplyLoads picks a point-load type from the analysis type and passes the
' timeless coefficients for each selected face to the shared Robin boundary routine. Unlike
' radiation, the coefficients do not depend on the current solution. File writing, the editor
' dialog, the manager node and the refresh flag follow the same pattern: EditUI sets the flag and
' ManagerTreeNode clears it. Selected faces are drawn with the shared circle symbols.
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.XPath
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Content
Imports Microsoft.Xna.Framework.GamerServices
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Input
Imports Microsoft.Xna.Framework.Net
Imports Microsoft.Xna.Framework.Storage

Class spRobin
    Implements ISelectionProperty

    ''' <summary>
    ''' Set by EditUI on OK, reported by DoesItNeedToRefreshManager and cleared by ManagerTreeNode.
    ''' </summary>
    Dim ViewChanges As ViewNotificationType
    Structure ViewNotificationType
        Dim Manager As Boolean 'Whether the ISelectionProperty should update the manager if it has to be updated
    End Structure

    Dim NamedSelection As INamedSelection
    ''' <summary>
    ''' Passed to the Robin routine ahead of c1, in the same position on every call.
    ''' </summary>
    Dim c0 As LoadScalar
    Dim c1 As LoadScalar
    Dim ManagerNodeExpanded As Boolean 'Controls whether the treenode is expanded in the manager

    ''' <summary>
    ''' DeepCopy calls this with Nothing and then replaces every field.
    ''' </summary>
    Sub New(ByVal namedSelection As INamedSelection)
        c0 = New LoadScalar()
        c1 = New LoadScalar()
        Me.NamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' Reads the selection name and both coefficients under the tag names c0 and c1, as the v8
    ''' writer uses them.
    ''' </summary>
    Public Sub New(ByVal xpiter As XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        'constructor used during file loading

        Dim NamedSelectionAttributeValue As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(NamedSelectionAttributeValue)

        Me.c0 = New LoadScalar(xpiter, "c0")
        Me.c1 = New LoadScalar(xpiter, "c1")
    End Sub

    ''' <summary>
    ''' The parameters shadow the fields, so Me. is needed to assign the fields.
    ''' </summary>
    Public Sub New(ByVal c0 As Double, ByVal c1 As Double, ByVal namedSelection As INamedSelection)
        'Constructor used when a command line argument is passed in

        Me.NamedSelection = namedSelection
        Me.c0 = New LoadScalar(c0)
        Me.c1 = New LoadScalar(c1)
    End Sub

    ''' <summary>
    ''' Both scalars are duplicated through their own DeepCopy. The selection is copied via CopyOfMe
    ''' only when it is set, and the flag and expanded state are copied by value.
    ''' </summary>
    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        Dim newSelectionProperty As New spRobin(DirectCast(Nothing, INamedSelection))
        newSelectionProperty.ViewChanges = ViewChanges
        newSelectionProperty.c0 = c0.DeepCopy
        newSelectionProperty.c1 = c1.DeepCopy
        If NamedSelection IsNot Nothing Then newSelectionProperty.NamedSelection = NamedSelection.CopyOfMe
        newSelectionProperty.ManagerNodeExpanded = ManagerNodeExpanded
        Return newSelectionProperty
    End Function

    Public Sub WriteLimlFile(ByVal Writer As XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile

        ' v8 writes one element with the selection name and both scalars. Versions other than v7
        ' and v8 write nothing.
        If fileFormatVersion = LimlFormatVersion.v8 Then 'Liml version8 file
            Writer.WriteStartElement(TypeName)
            Writer.WriteAttributeString("selection", "", NsName)

            c0.WriteLimlFile(Writer, "c0")
            c1.WriteLimlFile(Writer, "c1")

            Writer.WriteEndElement()
            Exit Sub
        End If

        If fileFormatVersion = LimlFormatVersion.v7 AndAlso NamedSelection IsNot Nothing Then
            ' One robin record is written per face with timeless coefficients. Unlike radiation,
            ' no temperature offset is applied, and a missing selection writes nothing.
            For Each aface As AFace In NamedSelection.Faces
                Writer.WriteStartElement("robin")
                Writer.WriteAttributeString("eid", "", aface.ElemID)
                Writer.WriteAttributeString("faceid", "", aface.FaceID)
                Writer.WriteAttributeString("c0", "", c0.getValueTimeless)
                Writer.WriteAttributeString("c1", "", c1.getValueTimeless)
                Writer.WriteEndElement()
            Next
        End If
    End Sub

    ''' <summary>
    ''' loadCaseId and nodalTemperatures are not used, because the coefficients are constants rather
    ''' than functions of the solution.
    ''' </summary>
    Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoads
        ' Frobin = c0 + c1*vdot
        'RobinConvection  = [0 0 ... 0 ]T
        'MassMatrixContribution =double integral c1*[N]T[N] 
        '                    = [Sum(r=1,m=size_of_SparseCSR)a_r_m * Ar_csr(i) * Am_csr(j)] 
        '                   m = j
        '                   r = index such that Ac_csr(m-1)<= r < Ac_csr(m) 
        '                   Ar_csr, Ac_csr come from the m x n shape function matrix csr representation
        '                   a_r_m = the same but "aij" term from shape function matrix 

        Dim myPointType As PointLoadType
        ' The four cases that get a real point-load type are exactly the types
        ' ValidityAnalysisType accepts, so Invalid is passed only for an analysis that
        ' ValidityAnalysisType rejects.
        Select Case model.AnalysisType
            Case ModelDataBase.AnalysisTypeType.DCCurrent3D
                myPointType = PointLoadType.Current 'flux and current are the same thing in electric field
            Case ModelDataBase.AnalysisTypeType.ElectroStatic2D, ModelDataBase.AnalysisTypeType.ElectroStatic3D
                myPointType = PointLoadType.PointCharge
            Case ModelDataBase.AnalysisTypeType.MagnetoStatic2D
                myPointType = PointLoadType.Current
            Case Else
                myPointType = PointLoadType.Invalid
        End Select

        Dim element As ElementWrapper
        For Each face As AFace In model.NamedSelections.FacesInSelection(NamedSelection)
            element = model.Element(face.ElemID)
            ' Both coefficients are evaluated without a time, once per face.
            ElementMatrices.ApplyRobinBoundary(model, equations, myPointType, element, element.Material, c0.getValueTimeless, c1.getValueTimeless, face.FaceID)
        Next
    End Sub

    ''' <summary>
    ''' Has no body, so during time-dependent application this property adds no terms.
    ''' </summary>
    Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoadsAtTime

    End Sub

    ''' <summary>
    ''' A Robin condition adds no constraints, so both constraint methods do nothing.
    ''' </summary>
    Public Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable) Implements ISelectionProperty.ApplyConstraints
    End Sub

    Public Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double) Implements ISelectionProperty.ApplyConstraintsAtTime
    End Sub

    ''' <summary>
    ''' Rebuilds the node with the selection as a child and runs the shared error check with the
    ''' face type and the validity result. It then restores the expanded state and clears the
    ''' refresh flag.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode Implements ISelectionProperty.ManagerTreeNode
        Dim MyTreeNode As New ManagerCustomTreeNode(DefaultName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))

        'Add the named selection
        If NamedSelection IsNot Nothing Then MyTreeNode.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections))

        'Error checking
        CommonCode.SelectionPropertyTypeErrorCheck(MyTreeNode, AllowedSelectionTypes(), NamedSelection, ValidityAnalysisType(model.AnalysisType))

        If ManagerNodeExpanded Then MyTreeNode.Expand()

        ViewChanges.Manager = False
        Return MyTreeNode
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function

    ''' <summary>
    ''' Returns an empty string when no selection is set, so a v8 element still gets a selection
    ''' attribute.
    ''' </summary>
    ReadOnly Property NsName() As String
        Get
            If NamedSelection Is Nothing Then Return ""
            Return NamedSelection.Name
        End Get
    End Property

    ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "robin boundary condition"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "robinbc"
        End Get
    End Property

    ''' <summary>
    ''' On OK the selection and both coefficients are replaced from the dialog and True is returned.
    ''' On cancel nothing changes and False is returned.
    ''' </summary>
    Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI
        Using frmEditor As New frmSelectionPropertyEditor
        frmEditor.Text = DefaultName
        namedSelections.PopulateComboBox(frmEditor.cboNS, NamedSelection, AllowedSelectionTypes)

        'Build the dialog controls used to set scalar value
        Dim Components As New List(Of LoadComponentEditor)
        Components.Add(c0.UiEditControls(False, False, "c0")(0))
        Components.Add(c1.UiEditControls(False, False, "c1")(0))
        ' Places the c1 editor beside the c0 editor. LoadControls(0) and (1) follow this same
        ' order.
        Components(1).Left += Components(0).Width
        frmEditor.SetLoadComponents(Components, False)

        If frmEditor.ShowDialog = DialogResult.OK Then
            ViewChanges.Manager = True

            'Update the values in this object with the dialog values
            NamedSelection = DirectCast(frmEditor.cboNS.SelectedItem, NamedSelectionProvider).GetIt
            c0 = New LoadScalar(frmEditor.LoadControls(0))
            c1 = New LoadScalar(frmEditor.LoadControls(1))
            Return True
        End If
        End Using

        Return False
    End Function

    Public Sub ShowGraph() Implements ISelectionProperty.ShowGraph
    End Sub

    Public Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return False
    End Function

    ''' <summary>
    ''' Matched by reference identity. A deleted selection leaves this property with Nothing.
    ''' </summary>
    Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
        If NamedSelection Is deletedNamedSelection Then NamedSelection = Nothing
    End Sub

    Public Function HasNamedSelection(ByVal namedSelection As INamedSelection) As Boolean Implements ISelectionProperty.HasNamedSelection
        Return namedSelection Is Me.NamedSelection
    End Function


    Public Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function

    Public Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
        Return True
    End Function

    ''' <summary>
    ''' Draws nothing unless loads are shown. Lighting is off only while the selection's circle
    ''' symbols are drawn.
    ''' </summary>
    Public Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal time As Double, ByVal isActive As Boolean) Implements ISelectionProperty.Render
        If Display.ShowLoads = False Then Exit Sub
        effect.LightingEnabled = False
        Direct3D.RenderAVertexBuffer(xnaDevice, effect, CommonCode.VertexBufferCircles(Display, model, xnaDevice, NamedSelection), PrimitiveType.LineList, False)
        effect.LightingEnabled = True
    End Sub


    Public ReadOnly Property CanWriteLimlLoads() As Boolean Implements ISelectionProperty.CanWriteLimlLoads
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Accepts exactly the analyses for which ApplyLoads chooses a point-load type other than
    ''' Invalid.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        Return analysisType = ModelDataBase.AnalysisTypeType.DCCurrent3D Or analysisType = ModelDataBase.AnalysisTypeType.MagnetoStatic2D Or
            analysisType = ModelDataBase.AnalysisTypeType.ElectroStatic2D Or analysisType = ModelDataBase.AnalysisTypeType.ElectroStatic3D
    End Function

    ''' <summary>
    ''' Kept so the next ManagerTreeNode rebuild can restore the expanded state.
    ''' </summary>
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements ISelectionProperty.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub
End Class
