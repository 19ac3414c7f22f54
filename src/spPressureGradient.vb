' Attaches a single scalar pressure gradient in Z to a selection of elements and applies it as a
' one-degree-of-freedom body load. The only analysis ValidityAnalysisType accepts is the
' non-Newtonian velocity one. The value lives in one LoadScalar, read from and written to XML
' under the "value" tag, and only its time-independent form is used, since ApplyLoadsAtTime and
' ShowGraph do nothing. Edits go through the shared selection-property editor dialog, which raises
' the Manager refresh flag that ManagerTreeNode later clears. Rendering draws a black circle,
' facing the viewer, at the midpoint of each visible selected element.
Imports System.Xml.XPath

Friend Class spPressureGradient
    Implements ISelectionProperty

    ''' <summary>
    ''' Holds only the manager-refresh flag, which EditUI sets and ManagerTreeNode clears.
    ''' </summary>
    Friend Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure

    Private ViewChanges As ViewNotificationType
    Private ScalarValue As LoadScalar
    Private NamedSelection As INamedSelection
    Private ManagerNodeExpanded As Boolean

    Sub New(ByVal namedSelection As INamedSelection)
        ScalarValue = New LoadScalar
        Me.NamedSelection = namedSelection
    End Sub
    ''' <summary>
    ''' The selection is looked up by name in the collection given, so that collection must already
    ''' hold the selections before this property is read.
    ''' </summary>
    Sub New(ByVal xpiter As XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim nsName As String = xpiter.Current.GetAttribute("selection", "")

        NamedSelection = namedSelections.GetByName(nsName)

        ' The scalar is read from the "value" sub-parameter, the same tag WriteLimlFile uses for
        ' the v8 format.
        ScalarValue = New LoadScalar(xpiter, "value")
    End Sub
    Sub New(ByVal value As Double, ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        ScalarValue = New LoadScalar(value)
    End Sub

    Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable) Implements ISelectionProperty.ApplyConstraints
    End Sub

    Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double) _
        Implements ISelectionProperty.ApplyConstraintsAtTime
    End Sub

    Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, _
            ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double) Implements ISelectionProperty.ApplyLoads
        ' Elements come from the selection through the model's named-selection collection, and
        ' each one receives the same negated time-independent value. For example, a gradient of 3
        ' becomes a body load of -3 on every selected element.
        For Each elemID As Integer In model.NamedSelections.ElementsInSelection(model, False, False, NamedSelection)
            'Positive z body force is positive when pointed "up" (increasing z)
            'Positive pressure gradients are positive when pointed "down" (decreasing pressure)
            'Therefore, pressure gradient is the opposite of body force, in terms of postive and negative values for the
            '  same physical effect

            ElementMatrices.Apply1DofBodyLoad(model, equations, PointLoadType.NonNewtonianLoad, -ScalarValue.getValueTimeless(), elemID)
        Next
    End Sub

    Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, _
        ByVal nodalTemperatures() As Double) Implements ISelectionProperty.ApplyLoadsAtTime
        'Intentionally, no loads at time - this is a static property
    End Sub

    Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        ' The copy starts with no selection and a default scalar, and then every field is
        ' overwritten. The selection is copied through CopyOfMe only when one exists.
        Dim copy As New spPressureGradient(CType(Nothing, INamedSelection))
        copy.ViewChanges = ViewChanges
        copy.ScalarValue = ScalarValue.DeepCopy
        If NamedSelection IsNot Nothing Then copy.NamedSelection = NamedSelection.CopyOfMe
        copy.ManagerNodeExpanded = ManagerNodeExpanded
        Return copy
    End Function

    ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
        Get
            Return DefaultNameShared
        End Get
    End Property

    Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "pressure gradient Z"
        End Get
    End Property

    Shared ReadOnly Property TypeName() As String
        Get
            Return "pressuregradientz"
        End Get
    End Property

    Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function
    Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean _
                Implements ISelectionProperty.EditUI
        Using Dialog As New frmSelectionPropertyEditor
        Dialog.Text = DefaultName
        namedSelections.PopulateComboBox(Dialog.cboNS, NamedSelection, AllowedSelectionTypes)

        ' The editor shows only the scalar's controls; unlike surface pressure there are no
        ' subtype radio buttons to wire up.
        Dialog.SetLoadComponents(ScalarValue.UiEditControls(allowTimeDependence, False, ""), allowTimeDependence)

        If Dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ViewChanges.Manager = True
            NamedSelection = CType(Dialog.cboNS.SelectedItem, NamedSelectionProvider).GetIt()
            ' A new LoadScalar is built from the dialog's controls, replacing the old value object
            ' rather than editing it.
            ScalarValue = New LoadScalar(Dialog.LoadControls)

            Return True
        End If
        End Using
        ' Any dialog result other than OK leaves the selection and the value untouched, and the
        ' refresh flag is not raised.
        Return False
    End Function

    Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return False
    End Function

    Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, _
        ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, _
        ByVal model As ModelData) As TreeNode Implements ISelectionProperty.ManagerTreeNode
        Dim newNode As New ManagerCustomTreeNode(DefaultName, _
            New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))
        If NamedSelection IsNot Nothing Then
            newNode.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections))
        End If
        CommonCode.SelectionPropertyTypeErrorCheck(newNode, AllowedSelectionTypes(), NamedSelection, _
                                                   ValidityAnalysisType(model.AnalysisType))
        If ManagerNodeExpanded Then newNode.Expand()

        ' Building the node consumes the refresh request raised by EditUI.
        ViewChanges.Manager = False

        Return newNode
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

    Sub ShowGraph() Implements ISelectionProperty.ShowGraph
        'This property is intentionally not graphed
    End Sub

    Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
        ' Format v8 writes one element holding the selection name and the raw value. Format v7
        ' instead writes a separate "pressuregradient" element for each element id, and only when
        ' the selection is an element selection. There the value is negated, so a stored 2.5
        ' appears as -2.5, the same sign flip ApplyLoads uses. Other format versions write
        ' nothing.
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            Writer.WriteAttributeString("selection", "", NsName)

            ScalarValue.WriteLimlFile(Writer, "value")

            Writer.WriteEndElement()
        ElseIf fileFormatVersion = LimlFormatVersion.v7 AndAlso NamedSelection IsNot Nothing _
            AndAlso TypeOf NamedSelection Is ElementSelection Then
            Dim elem As Integer
            ' Enumerating the selection directly yields element ids as integers for the eid
            ' attribute.
            For Each elem In NamedSelection
                Writer.WriteStartElement("pressuregradient")
                Writer.WriteAttributeString("eid", "", CStr(elem))
                Writer.WriteAttributeString("value", "", CStr(-ScalarValue.getValueTimeless()))
                Writer.WriteEndElement()
            Next
        End If
    End Sub

    Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
        If NamedSelection Is deletedNamedSelection Then NamedSelection = Nothing
    End Sub

    Function HasNamedSelection(ByVal namedSelection As INamedSelection) As Boolean Implements ISelectionProperty.HasNamedSelection
        Return (namedSelection Is Me.NamedSelection)
    End Function

    Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Elements
    End Function

    Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
        Return True
    End Function

    Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, _
                ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, _
                ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, _
                ByVal time As Double, ByVal isActive As Boolean) Implements ISelectionProperty.Render
        ' The symbols are rebuilt from the current view on every call, so the circles keep facing
        ' the viewer as the camera moves.
        If Display.ShowLoads Then
            'The symbols can DT intersect with the elements
            effect.LightingEnabled = False
            Direct3D.RenderAVertexBuffer(xnaDevice, effect, CreateSymbols(Display, model, xnaDevice), _
                Microsoft.Xna.Framework.Graphics.PrimitiveType.LineList, False)
            effect.LightingEnabled = True
        End If
    End Sub

    Private Function CreateSymbols(ByRef Display As ViewSettings, ByRef Model As ModelData, _
                ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice _
                ) As Microsoft.Xna.Framework.Graphics.VertexBuffer
        Dim elem As Integer, mp As Microsoft.Xna.Framework.Vector3
        Dim NumberOfCircles As Integer, numVertices As Integer, i As Integer
        Dim vertices() As Microsoft.Xna.Framework.Graphics.VertexPositionColor
        Dim npts As Integer, vm As New Microsoft.Xna.Framework.Vector3
        Dim vb1 As Microsoft.Xna.Framework.Graphics.VertexBuffer

        ' No buffer is built without a selection or when the zoom factor is zero.
        If NamedSelection Is Nothing Or Display.ZoomFactor = 0 Then Return Nothing

        'Determine number of circles
        NumberOfCircles = 0
        ' The first pass only counts visible elements so the vertex array can be sized once. The
        ' second pass below applies the same visibility test, so it fills exactly that many
        ' circles.
        For Each elem In Model.NamedSelections.ElementsInSelection(Model, False, False, NamedSelection)
            If Model.Element(elem).Visible Then NumberOfCircles += 1
        Next

        ' The temporary 101-entry array gives MakeCircle somewhere to write so that its return
        ' value, the vertex count of one circle, can be learned. The array is then resized to that
        ' count times the number of circles. For example, 4 visible elements and a count of 20
        ' give indices 0 to 79; zero visible elements give an empty array.
        ReDim vertices(100)
        ReDim vertices(NumberOfCircles * Direct3D.MakeCircle(vertices, numVertices, 6.0!) - 1)

        ' Writing restarts at index 0. Each loop below addresses numVertices - npts to numVertices
        ' - 1, the block the preceding MakeCircle call is expected to have filled, which requires
        ' MakeCircle to advance numVertices by the count it returns.
        numVertices = 0
        ' vm starts at the world origin and is projected once. Each circle point is offset from it
        ' in X and Y, given its depth, and unprojected, so every circle is built around the origin
        ' in a plane facing the view before it is moved.
        Display.ProjectPoint(vm, vm)

        'Create circles
        For Each elem In Model.NamedSelections.ElementsInSelection(Model, False, False, NamedSelection)
            If Model.Element(elem).Visible Then
                npts = Direct3D.MakeCircle(vertices, numVertices, 6.0!)
                'Make the circles face the camera
                For i = numVertices - npts To numVertices - 1
                    vertices(i).Position.X = vertices(i).Position.X + vm.X
                    vertices(i).Position.Y = vertices(i).Position.Y + vm.Y
                    vertices(i).Position.Z = vm.Z
                    Display.UnProject(vertices(i).Position, vertices(i).Position)
                Next
                'position circle
                mp = Model.Element(elem).Midpoint()
                For i = numVertices - npts To numVertices - 1
                    vertices(i).Position = Microsoft.Xna.Framework.Vector3.Add(vertices(i).Position, mp)
                    vertices(i).Color = Microsoft.Xna.Framework.Graphics.Color.Black
                Next
            End If
        Next

        ' With no circles, UBound is -1 and no buffer is created. Otherwise the buffer holds
        ' exactly the filled vertices, which Render draws as a line list.
        If UBound(vertices) >= 0 Then
            vb1 = New Microsoft.Xna.Framework.Graphics.VertexBuffer(xnaDevice, _
                GetType(Microsoft.Xna.Framework.Graphics.VertexPositionColor), UBound(vertices) + 1, _
                Microsoft.Xna.Framework.Graphics.BufferUsage.None)
            vb1.SetData(Of Microsoft.Xna.Framework.Graphics.VertexPositionColor)(vertices)
        Else
            vb1 = Nothing
        End If
        Return vb1
    End Function

    ReadOnly Property CanWriteLimlLoads() As Boolean Implements ISelectionProperty.CanWriteLimlLoads
        Get
            Return False
        End Get
    End Property

    Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        ' Only the non-Newtonian velocity analysis type passes; the result feeds the tree-node
        ' check in ManagerTreeNode.
        Return analysisType = ModelDataBase.AnalysisTypeType.NonNewtonianVelocity
    End Function

    Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements ISelectionProperty.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub
End Class
