''' <summary>
''' Edits the shared properties of a set of model elements in one dialog. SetValues stores the model
''' and a sorted copy of the element indices, then RefreshForm loads every control from the first
''' element. It enables each option that at least one selected shape allows, and blanks or unchecks
''' any field where another element differs. cmdOK_Click writes back only the fields left filled or
''' determinate to every selected element, raises the view-change flag and closes. The orientation
''' option handlers switch the vector panels, and the V handler may prefill default values.
''' Component names come from Project.MDLmodel rather than the stored model.
''' </summary>
Friend Class frmElementProperties

    Private ElementSelection As ArrayList
    Private model As ModelData

    ''' <summary>
    ''' Copies the indices into a new list, keeping duplicates. After the sort the lowest index
    ''' comes first and becomes the reference element in RefreshForm. The list must not be empty,
    ''' because RefreshForm reads ElementSelection(0).
    ''' </summary>
    Public Sub SetValues(ByVal theModel As ModelData, ByRef ElementList As IEnumerable(Of Integer))
        model = theModel

        ElementSelection = New ArrayList

        For Each i As Integer In ElementList
            ElementSelection.Add(i)
        Next

        ElementSelection.Sort()

        RefreshForm()

    End Sub

    Public Sub RefreshForm()

        Dim i As Integer
        Dim nn As Integer
        Dim firstElement As ElementWrapper
        Dim otherElement As ElementWrapper
        Dim n As Integer

        Dim elementDescription As String

        elementDescription = GenerateCompactList(ElementSelection)

        ' Very long compact descriptions are replaced by a count. For example, a 250-element
        ' selection whose list exceeds 3000 characters shows "(250 elements)".
        If elementDescription.Length > 3000 Then
            txtElements.Text = "(" & ElementSelection.Count & " elements)"
        Else
            txtElements.Text = GenerateCompactList(ElementSelection)
        End If

        cboComponent.Items.Clear()

        For n = 0 To Project.MDLmodel.Components.Count - 1
            cboComponent.Items.Add(Project.MDLmodel.Components.Name(n))
        Next

        ' Every field is first loaded from this element. The comparison loop below then clears the
        ' fields that other elements do not share.
        firstElement = model.element(CInt(ElementSelection(0)))

        'disable all the element types first ------------------------------
        chkTruss.Enabled = False
        optOrientationDefault.Enabled = False
        optOrientationOther.Enabled = False
        optOrientationVectorU.Enabled = False
        optOrientationVectorV.Enabled = False
        pnlVectorU.Enabled = False
        pnlVectorV.Enabled = False

        txtOrientationUX.Text = ""
        txtOrientationUY.Text = ""
        txtOrientationUZ.Text = ""
        txtOrientationVX.Text = ""
        txtOrientationVY.Text = ""
        txtOrientationVZ.Text = ""
        txtAngPrinc.Text = ""

        'enable all the element types that apply ------------------------------------------
        For i = 0 To ElementSelection.Count - 1
            ' ElementSelection holds boxed Objects, so each index is converted with CInt before
            ' the element lookup.
            If ShouldItBeEnabled(model, model.element(CInt(ElementSelection(i))).Shape, ModelData.ElemPropID.Truss) Then chkTruss.Enabled = True
            If ShouldItBeEnabled(model, model.element(CInt(ElementSelection(i))).Shape, ModelData.ElemPropID.OrientationDefault) Then optOrientationDefault.Enabled = True
            If ShouldItBeEnabled(model, model.element(CInt(ElementSelection(i))).Shape, ModelData.ElemPropID.OtherOrientation) Then optOrientationOther.Enabled = True
            If ShouldItBeEnabled(model, model.element(CInt(ElementSelection(i))).Shape, ModelData.ElemPropID.OrientationVectorU) Then optOrientationVectorU.Enabled = True : pnlVectorU.Enabled = True
            If ShouldItBeEnabled(model, model.element(CInt(ElementSelection(i))).Shape, ModelData.ElemPropID.OrientationVectorV) Then optOrientationVectorV.Enabled = True : pnlVectorV.Enabled = True
        Next

        'initialization
        chkTruss.CheckState = CheckState.Unchecked
        txtShape.Text = ElementWrapper.ShapeName(firstElement.Shape)
        ' The node text is joined from entries 1 through EType of the element. For example, EType
        ' 3 with nodes 4, 7 and 9 gives "4,7,9", the same text that cmdOK_Click passes to
        ' SetLinksWithList.
        txtNodes.Text = CStr(firstElement(1))
        For nn = 2 To firstElement.EType
            txtNodes.Text = txtNodes.Text & "," & CStr(firstElement(nn))
        Next

        'special properties
        chkTruss.Checked = firstElement.Truss

        ' The handlers are called directly because setting Checked on an option that is already
        ' checked raises no CheckedChanged event, so the panels would keep their state. The V
        ' handler runs before the stored vector is written below. Since this element's way is not
        ' DefaultWay, that handler does not prefill defaults here.
        Select Case firstElement.Orientation.Way
            Case OrientationType.DefaultWay
                optOrientationDefault.Checked = True
                optOrientationDefault_CheckedChanged(Nothing, Nothing)
            Case OrientationType.OtherOrientation
                optOrientationOther.Checked = True
                optOrientationOther_CheckedChanged(Nothing, Nothing)
            Case OrientationType.VectorU
                optOrientationVectorU.Checked = True
                optOrientationVectorU_CheckedChanged(Nothing, Nothing)
                ' The X, Y and Z values are shared by the U and V fields. Only the set that
                ' matches the element's way is filled; the other set stays empty from the reset
                ' above.
                txtOrientationUX.Text = CStr(firstElement.Orientation.VectorX)
                txtOrientationUY.Text = CStr(firstElement.Orientation.VectorY)
                txtOrientationUZ.Text = CStr(firstElement.Orientation.VectorZ)
            Case OrientationType.VectorV
                optOrientationVectorV.Checked = True
                optOrientationVectorV_CheckedChanged(Nothing, Nothing)
                txtOrientationVX.Text = CStr(firstElement.Orientation.VectorX)
                txtOrientationVY.Text = CStr(firstElement.Orientation.VectorY)
                txtOrientationVZ.Text = CStr(firstElement.Orientation.VectorZ)
                txtAngPrinc.Text = CStr(firstElement.Orientation.Angle)
        End Select

        cboComponent.Text = Project.MDLmodel.Components.Name(firstElement.ComponentId)

        'now compare
        For i = 1 To ElementSelection.Count - 1

            otherElement = model.element(CInt(ElementSelection(i)))

            If firstElement.Shape <> otherElement.Shape Then
                txtShape.Text = ""
            End If

            If firstElement.EType <> otherElement.EType Then
                txtNodes.Text = ""
            Else
                ' Even one differing node clears the list. Applying a blank list would otherwise
                ' overwrite links that differ between elements.
                For nn = 1 To firstElement.EType
                    If firstElement(nn) <> otherElement(nn) Then
                        txtNodes.Text = ""
                    End If
                Next

            End If

            If firstElement.Truss <> otherElement.Truss Then
                chkTruss.CheckState = CheckState.Indeterminate
            End If

            ' With no option checked, cmdOK_Click sets no orientation way, so each element keeps
            ' its own.
            If firstElement.Orientation.Way <> otherElement.Orientation.Way Then
                optOrientationDefault.Checked = False
                optOrientationOther.Checked = False
                optOrientationVectorU.Checked = False
                optOrientationVectorV.Checked = False
            End If

            If firstElement.Orientation.Angle <> otherElement.Orientation.Angle Then
                txtAngPrinc.Text = ""
            End If

            If firstElement.Orientation.VectorX <> otherElement.Orientation.VectorX Then
                txtOrientationUX.Text = ""
                txtOrientationVX.Text = ""
            End If

            If firstElement.Orientation.VectorY <> otherElement.Orientation.VectorY Then
                txtOrientationUY.Text = ""
                txtOrientationVY.Text = ""
            End If

            If firstElement.Orientation.VectorZ <> otherElement.Orientation.VectorZ Then
                txtOrientationUZ.Text = ""
                txtOrientationVZ.Text = ""
            End If

            ' All three are cleared so that cboComponent.Text reads empty and cmdOK_Click leaves
            ' component ids unchanged.
            If firstElement.ComponentId <> otherElement.ComponentId Then
                cboComponent.Text = ""
                cboComponent.SelectedText = ""
                cboComponent.SelectedIndex = -1
            End If

        Next i

    End Sub

    ''' <summary>
    ''' Returns True when the model's validity table entry for this shape and property is one of the
    ''' three listed values. Any other value leaves the control disabled.
    ''' </summary>
    Private Function ShouldItBeEnabled(ByVal model As ModelData, ByVal shape As ShapeType, ByVal elemProperty As ModelData.ElemPropID) As Boolean
        Return model.ValidityElemProps(shape, elemProperty) = VALID.USEFUL Or _
                model.ValidityElemProps(shape, elemProperty) = VALID.REQD Or _
                model.ValidityElemProps(shape, elemProperty) = VALID.NOTALLOWED
    End Function

    ''' <summary>
    ''' Closes without writing anything, which discards every edit made in the form.
    ''' </summary>
    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command1.Click

        Me.Close()

    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        Dim e As Integer
        Dim k As Integer

        ' The same form values are applied to each selected element in turn. Each skip test below
        ' therefore holds for the whole selection.
        For Each e In ElementSelection

            If txtNodes.Text <> "" Then
                model.SetLinksWithList(e, txtNodes.Text)
            End If

            ' An indeterminate check box means the selection was mixed, so Truss is left alone for
            ' every element.
            If chkTruss.CheckState <> CheckState.Indeterminate Then
                model.element(e).Truss = chkTruss.Checked
            End If

            If optOrientationDefault.Checked Then
                model.element(e).OrientationWay = OrientationType.DefaultWay
            End If
            If optOrientationOther.Checked Then
                model.element(e).OrientationWay = OrientationType.OtherOrientation
            End If
            If optOrientationVectorU.Checked Then
                model.element(e).OrientationWay = OrientationType.VectorU
                ' A blank vector field keeps that element's existing component. valdbl converts
                ' any filled field, so a single entered value can be changed while the others stay
                ' as they were.
                If txtOrientationUX.Text <> "" Then
                    model.element(e).OrientationVectorX = valdbl(txtOrientationUX.Text)
                End If
                If txtOrientationUY.Text <> "" Then
                    model.element(e).OrientationVectorY = valdbl(txtOrientationUY.Text)
                End If
                If txtOrientationUZ.Text <> "" Then
                    model.element(e).OrientationVectorZ = valdbl(txtOrientationUZ.Text)
                End If
            End If
            If optOrientationVectorV.Checked Then
                model.element(e).OrientationWay = OrientationType.VectorV
                If txtOrientationVX.Text <> "" Then
                    model.element(e).OrientationVectorX = valdbl(txtOrientationVX.Text)
                End If
                If txtOrientationVY.Text <> "" Then
                    model.element(e).OrientationVectorY = valdbl(txtOrientationVY.Text)
                End If
                If txtOrientationVZ.Text <> "" Then
                    model.element(e).OrientationVectorZ = valdbl(txtOrientationVZ.Text)
                End If
                If txtAngPrinc.Text <> "" Then
                    model.element(e).OrientationAngle = valdbl(txtAngPrinc.Text)
                End If
            End If

            ' The typed or chosen text is matched against component names. With no match nothing
            ' changes; if several components share the name, the loop leaves the last matching
            ' index.
            If cboComponent.Text <> "" Then
                For k = 0 To Project.MDLmodel.Components.Count - 1
                    If cboComponent.Text = Project.MDLmodel.Components.Name(k) Then
                        Project.MDLmodel.element(e).ComponentId = k
                    End If
                Next
            End If

        Next

        ' Sets the flag for the view manager once, after all elements are updated and before the
        ' form closes.
        Project.MDLmodel.ViewChanges.Manager = True

        Me.Close()

    End Sub

    ''' <summary>
    ''' Neither the default nor the other orientation uses an explicit vector, so both vector panels
    ''' are disabled.
    ''' </summary>
    Private Sub optOrientationDefault_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOrientationDefault.CheckedChanged

        pnlVectorU.Enabled = False
        pnlVectorV.Enabled = False

    End Sub

    Private Sub optOrientationOther_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOrientationOther.CheckedChanged

        pnlVectorU.Enabled = False
        pnlVectorV.Enabled = False

    End Sub

    ''' <summary>
    ''' Only the U vector fields become editable.
    ''' </summary>
    Private Sub optOrientationVectorU_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOrientationVectorU.CheckedChanged

        pnlVectorU.Enabled = True
        pnlVectorV.Enabled = False

    End Sub


    Private Sub optOrientationVectorV_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOrientationVectorV.CheckedChanged

        pnlVectorU.Enabled = False
        pnlVectorV.Enabled = True

        Dim parallelToZ As Boolean
        Dim useDefaults As Boolean
        Dim elementIndex As Integer

        ' CheckedChanged also fires when this option is unchecked. The guard limits the default
        ' filling to the moment it becomes checked.
        If optOrientationVectorV.Checked Then

            ' Defaults are used only when all four V fields are empty, every selected element
            ' still uses DefaultWay, and all elements agree on IsParallelToZ.
            useDefaults = True
            If txtOrientationVX.Text <> "" Or txtOrientationVY.Text <> "" Or txtOrientationVZ.Text <> "" Or txtAngPrinc.Text <> "" Then
                useDefaults = False
            End If

            For Each elementIndex In ElementSelection
                Dim orientation As ElementImplementation.ElemOrientation = model.element(elementIndex).Orientation
                If orientation.Way <> OrientationType.DefaultWay Then
                    useDefaults = False
                End If
            Next

            ' The first element sets the reference. A mixed selection with some elements parallel
            ' to Z and some not gets no defaults.
            parallelToZ = ElementMatrices.IsParallelToZ(model.element(CInt(ElementSelection(0))))

            For Each elementIndex In ElementSelection
                If ElementMatrices.IsParallelToZ(model.element(elementIndex)) <> parallelToZ Then
                    useDefaults = False
                End If
            Next

            If useDefaults Then
                ' If parallel to Z, the defaults are V = (0, 1, 0) with angle 0. Otherwise they
                ' are V = (0, 0, 1) with angle -90. cmdOK_Click stores them like any other typed
                ' values.
                If parallelToZ Then
                    txtOrientationVX.Text = CStr(0)
                    txtOrientationVY.Text = CStr(1)
                    txtOrientationVZ.Text = CStr(0)
                    txtAngPrinc.Text = CStr(0)
                Else
                    txtOrientationVX.Text = CStr(0)
                    txtOrientationVY.Text = CStr(0)
                    txtOrientationVZ.Text = CStr(1)
                    txtAngPrinc.Text = CStr(-90)
                End If
            End If

        End If

    End Sub

End Class
