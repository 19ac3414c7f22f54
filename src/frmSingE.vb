' Dialog that adds one element to the model: the user picks a shape in ListView1 and enters node
' numbers in Text1, either by typing or through AddNode calls. CmdAdd_Click checks the list, then
' records the element. NumNodesClicked links the two paths: AddNode counts each inserted node, and
' when the count reaches the selected shape's node count it calls CmdAdd_Click itself, which
' resets the count. Loading the form switches the mouse mode to AddElement, and closing it
' restores SelectRectangle.
Option Strict Off
Option Explicit On
Friend Class frmSingE
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Number of nodes AddNode has inserted since the form loaded or since the last add attempt;
	''' typed numbers are not counted.
	''' </summary>
	Dim NumNodesClicked As Integer
	
        Private Sub CmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
            ' newnodes is used from index 1, so index 0 stays unused.
            Dim nenodes, itype, newnodes(20) As Integer
            Dim shape As ShapeType
            Dim namestr As String = ""
            Dim error_found As Boolean
            Dim model As ModelData
            model = Project.MDLmodel

            ' The count is reset even when validation fails below.
            NumNodesClicked = 0
            Dim listnodestr As String = Text1.Text
            Dim i As Integer
            ' Spaces become commas so both work as separators, e.g. "3 7,12" becomes "3,7,12"; Mid
            ' is 1-based, hence i + 1.
            For i = 0 To Len(listnodestr) - 1
                If listnodestr(i) = " " Then Mid(listnodestr, i + 1, 1) = ","
            Next
            Dim delim() As String
            delim = Split(listnodestr, ",")
            Dim outlist(UBound(delim)) As Integer
            Dim k As Integer = 0
            For i = 0 To UBound(delim)
                ' Entries where valint gives zero or less, such as the empty piece between two
                ' commas, are dropped.
                If valint(delim(i)) > 0 Then
                    outlist(k) = valint(delim(i))
                    k = k + 1
                End If
            Next
            ' Trims outlist to the k kept numbers; with none kept, outlist becomes empty and its
            ' UBound is -1, so the count check below reports 0 nodes.
            ReDim Preserve outlist(k - 1)

            For i = 0 To UBound(outlist)
                ' Only the upper limit model.NNGESGlobal is checked here, since numbers of zero or
                ' less were already dropped.
                If outlist(i) > model.NNGESGlobal Then
                    error_found = True
                    MsgBox("Error: Node " & outlist(i) & " does not exist")
                    Exit For
                End If
            Next
            If ListView1.SelectedItems.Count > 0 Then
                shape = ElementWrapper.ShapeByName(ListView1.SelectedItems.Item(0).SubItems(0).Text)
                nenodes = ElementWrapper.etype(shape)
                namestr = ElementWrapper.ShapeName(shape)
                ' The typed count must equal the shape's node count, e.g. a four-node shape with
                ' "3,7,12" gives "requires 4 nodes but 3 nodes were specified".
                If nenodes <> UBound(outlist) + 1 Then
                    error_found = True
                    If UBound(outlist) + 1 = 1 Then
                        MsgBox("Error: The selected element shape requires " & nenodes & " nodes but only 1 node was specified.")
                    Else
                        MsgBox("Error: The selected element shape requires " & nenodes & " nodes but " & UBound(outlist) + 1 & " nodes were specified.")
                    End If
                End If
            Else
                error_found = True
                MsgBox("Please select an element shape")
            End If
            ' Every check runs before this single exit, so more than one message can appear for
            ' one click.
            If error_found = True Then Exit Sub

            ' The undo snapshot is taken only once validation has passed and before the model
            ' changes.
            Project.SaveForUndo()
            For itype = 1 To nenodes
                newnodes(itype) = outlist(itype - 1)
            Next itype

            Text1.Text = ""
            ' After AddElement, the code treats model.NEGESGlobal as the index of the new element
            ' for all the settings that follow.
            Call model.AddElement()
            model.ElementShape(model.NEGESGlobal) = shape
            For itype = 1 To nenodes
                model.ElementNode(model.NEGESGlobal, itype) = newnodes(itype)
            Next itype
            model.element(model.NEGESGlobal).ComponentId = 0
            ' The Truss flag is set only when ValidityElemProps reports the Truss property as
            ' required for this shape.
            If model.ValidityElemProps(model.element(model.NEGESGlobal).shape, ModelData.ElemPropID.Truss) = VALID.REQD Then
                model.element(model.NEGESGlobal).Truss = True
            End If
            WindowView.RefreshAll()

        End Sub

	Public Sub AddNode(ByVal NewNodeNo As Integer)
		Dim NewList As String
		Dim StartText, EndText As String
		Dim iPosition, ncp As Integer
        Dim dummy As Integer
        Dim shape As ShapeType
        Dim TypeName As String
        Dim nenodes As Integer

        ' Numbers of zero or less are ignored and not counted.
        If NewNodeNo <= 0 Then Exit Sub
		
		iPosition = Text1.SelectionStart
		If iPosition = 0 Then
			ncp = 0
		ElseIf iPosition = Len(Text1.Text) Then 
			ncp = Len(Text1.Text)
		Else
			' When the caret sits inside a number, ncp moves to just after the last non-digit
			' before it. E.g. "12,345" with the caret at 4 gives ncp = 3, and inserting 9 yields
			' "12,9,345".
			If Int32.TryParse(Text1.Text.Chars(iPosition), dummy) And Int32.TryParse(Text1.Text.Chars(iPosition - 1), dummy) Then
				ncp = 0
				For i As Integer = 0 To iPosition
					If Not Int32.TryParse(Text1.Text.Chars(i), dummy) Then ncp = i
				Next i
				If ncp > 0 Then ncp = ncp + 1
			Else
				ncp = iPosition
			End If
		End If
		StartText = Mid(Text1.Text, 1, ncp)
		EndText = Mid(Text1.Text, ncp + 1, Len(Text1.Text))
		NewList = StartText
        If Len(StartText) > 0 Then
            ' Adds a comma only when the text before the insertion point ends in a digit, so
            ' existing separators are not doubled.
            If Int32.TryParse(StartText.Chars(Len(StartText) - 1), dummy) Then NewList = NewList & ","
        End If
        NewList = NewList & NewNodeNo

		' The caret is placed right after the inserted number, before any comma added for EndText.
		iPosition = Len(NewList)
        If EndText <> "" Then
            If Int32.TryParse(EndText.Chars(0), dummy) Then NewList = NewList & ","
            NewList = NewList & EndText
        End If
		Text1.Text = NewList
		Text1.SelectionStart = iPosition

        NumNodesClicked = NumNodesClicked + 1
        'auto add on last node click
        If ListView1.SelectedItems.Count > 0 Then
            shape = ElementWrapper.ShapeByName(ListView1.SelectedItems.Item(0).SubItems(0).Text)
            nenodes = ElementWrapper.etype(shape)
            TypeName = ElementWrapper.ShapeName(shape)
            ' The auto-add fires only on an exact match; CmdAdd_Click then clears Text1 and the
            ' counter.
            If NumNodesClicked = nenodes Then
                CmdAdd_Click(Nothing, Nothing)
            End If
        End If
    End Sub

	Private Sub Command2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command2.Click
        Me.Close()
    End Sub

    Private Sub frmSingE_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Restores the rectangle-select mouse mode that the form's load replaced.
        UIState.MouseMode = MouseModeType.SelectRectangle
    End Sub

    Private Sub frmSingE_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim shape As ShapeType
        ' Places the dialog at the top-left of the render panel's position.
        Top = frmModel.pnlRender.Top
        Left = frmModel.pnlRender.Left
        NumNodesClicked = 0
        ListView1.Items.Clear()
        ' Every shape from LINE2 up to MaxShape - 1 is listed, keyed by its name; the second
        ' column shows its meaning, or "N/A" when the meaning is empty.
        For shape = ShapeType.LINE2 To ShapeType.MaxShape - 1
            If Project.MDLmodel.ShapeMeaning(shape) <> "" Then
                ListView1.Items.Add(ElementWrapper.ShapeName(shape), ElementWrapper.ShapeName(shape), 0)
                ListView1.Items.Item(ElementWrapper.ShapeName(shape)).SubItems.Add(Project.MDLmodel.ShapeMeaning(shape))
            Else
                ListView1.Items.Add(ElementWrapper.ShapeName(shape), ElementWrapper.ShapeName(shape), 0)
                ListView1.Items.Item(ElementWrapper.ShapeName(shape)).SubItems.Add("N/A")
            End If
            ' Preselects the shape chosen last time, which ListView1_SelectedIndexChanged stores.
            If shape = frmModel.DefaultShape Then
                ListView1.Items(ListView1.Items.Count - 1).Selected = True
            End If
        Next
        ' Keeps the selected shape highlighted while focus moves away from the list.
        ListView1.HideSelection = False
        ListView1.AutoResizeColumns(System.Windows.Forms.ColumnHeaderAutoResizeStyle.ColumnContent)
        UIState.MouseMode = MouseModeType.AddElement
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        If ListView1.SelectedItems.Count > 0 Then
            ' Storing the choice in frmModel.DefaultShape lets the next load preselect it; shapes
            ' without a case below keep the previous picture.
            frmModel.DefaultShape = ElementWrapper.ShapeByName(ListView1.SelectedItems.Item(0).SubItems(0).Text)
            Select Case frmModel.DefaultShape
                Case ShapeType.LINE2
                    picTheShape.Image = My.Resources.ElementLine2
                Case ShapeType.LINE3
                    picTheShape.Image = My.Resources.ElementLine3
                Case ShapeType.TRI3
                    picTheShape.Image = My.Resources.ElementTri3
                Case ShapeType.TRI6
                    picTheShape.Image = My.Resources.ElementTri6
                Case ShapeType.QUAD4
                    picTheShape.Image = My.Resources.ElementQuad4
                Case ShapeType.QUAD8
                    picTheShape.Image = My.Resources.ElementQuad8
                Case ShapeType.QUAD9
                    picTheShape.Image = My.Resources.ElementQuad9
                Case ShapeType.TET4
                    picTheShape.Image = My.Resources.ElementTet4
                Case ShapeType.TET10
                    picTheShape.Image = My.Resources.ElementTet10
                Case ShapeType.PYR5
                    picTheShape.Image = My.Resources.ElementPyr5
                Case ShapeType.PYR13
                    picTheShape.Image = My.Resources.ElementPyr13
                Case ShapeType.WEDGE6
                    picTheShape.Image = My.Resources.ElementWedge6
                Case ShapeType.WEDGE15
                    picTheShape.Image = My.Resources.ElementWedge15
                Case ShapeType.HEX8
                    picTheShape.Image = My.Resources.ElementHex8
                Case ShapeType.HEX20
                    picTheShape.Image = My.Resources.ElementHex20
            End Select
        End If
    End Sub
End Class
