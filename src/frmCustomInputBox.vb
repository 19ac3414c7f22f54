' Shows a form with up to eleven label and text box pairs, filled from a flat list of alternating
' label and default-value strings, and an optional picture, then collects what the user typed.
' SetFields hides and clears every label and text box, shows one pair per field, lines up the
' labels, sizes the form and creates the result array. Clicking OK copies the visible text boxes
' into that array in field order, and UserInputs hands it back. SetFields must run before the form
' is shown, and UserInputs is only filled after OK has been clicked.
Option Strict On
Option Explicit On

Public Class frmCustomInputBox

    ''' <summary>
    ''' One slot per field, reallocated empty by each SetFields call and filled only by the OK click
    ''' handler.
    ''' </summary>
    Private FieldInputs() As String
    ''' <summary>
    ''' Half the number of strings passed to SetFields, so an odd trailing string is ignored; five
    ''' strings give two fields.
    ''' </summary>
    Private NumberOfFields As Integer

    Public Sub SetPicture(ByVal newPicture As Image)

    End Sub

    ''' <summary>
    ''' FieldNames alternates label then default text, so ("Name", "Bob", "Age", "30") shows two
    ''' pairs with those values already typed in.
    ''' </summary>
    Public Sub SetFields(ByVal newPicture As Image, ByVal ParamArray FieldNames() As String)

        NumberOfFields = FieldNames.Length \ 2

        ReDim FieldInputs(CInt(NumberOfFields - 1))

        Dim c As Control
        ' Clearing every label and text box first keeps pairs from an earlier call from staying
        ' visible when fewer fields are passed now.
        For Each c In Controls
            If TypeOf c Is Label Or TypeOf c Is TextBox Then
                c.Visible = False
                c.Text = ""
            End If
        Next

        ' At least one pair must be passed, because the form height is computed from this box's
        ' position after the loop.
        Dim LastTextBoxDisplayed As TextBox

        Dim i As Integer
        ' Field i takes its label from element 2i and its default text from element 2i+1, so i = 3
        ' uses elements 6 and 7; fields past index 10 have no controls and are skipped.
        For i = 0 To NumberOfFields - 1
            Select Case i
                Case 0
                    lbl0.Text = FieldNames(i * 2)
                    lbl0.Visible = True
                    txt0.Text = FieldNames(i * 2 + 1)
                    txt0.Visible = True
                    LastTextBoxDisplayed = txt0
                Case 1
                    lbl1.Text = FieldNames(i * 2)
                    lbl1.Visible = True
                    txt1.Text = FieldNames(i * 2 + 1)
                    txt1.Visible = True
                    LastTextBoxDisplayed = txt1
                Case 2
                    lbl2.Text = FieldNames(i * 2)
                    lbl2.Visible = True
                    txt2.Text = FieldNames(i * 2 + 1)
                    txt2.Visible = True
                    LastTextBoxDisplayed = txt2
                Case 3
                    lbl3.Text = FieldNames(i * 2)
                    lbl3.Visible = True
                    txt3.Text = FieldNames(i * 2 + 1)
                    txt3.Visible = True
                    LastTextBoxDisplayed = txt3
                Case 4
                    lbl4.Text = FieldNames(i * 2)
                    lbl4.Visible = True
                    txt4.Text = FieldNames(i * 2 + 1)
                    txt4.Visible = True
                    LastTextBoxDisplayed = txt4

                Case 5
                    lbl5.Text = FieldNames(i * 2)
                    lbl5.Visible = True
                    txt5.Text = FieldNames(i * 2 + 1)
                    txt5.Visible = True
                    LastTextBoxDisplayed = txt5

                Case 6
                    lbl6.Text = FieldNames(i * 2)
                    lbl6.Visible = True
                    txt6.Text = FieldNames(i * 2 + 1)
                    txt6.Visible = True
                    LastTextBoxDisplayed = txt6

                Case 7
                    lbl7.Text = FieldNames(i * 2)
                    lbl7.Visible = True
                    txt7.Text = FieldNames(i * 2 + 1)
                    txt7.Visible = True
                    LastTextBoxDisplayed = txt7

                Case 8
                    lbl8.Text = FieldNames(i * 2)
                    lbl8.Visible = True
                    txt8.Text = FieldNames(i * 2 + 1)
                    txt8.Visible = True
                    LastTextBoxDisplayed = txt8
                Case 9
                    lbl9.Text = FieldNames(i * 2)
                    lbl9.Visible = True
                    txt9.Text = FieldNames(i * 2 + 1)
                    txt9.Visible = True
                    LastTextBoxDisplayed = txt9
                Case 10
                    lbl10.Text = FieldNames(i * 2)
                    lbl10.Visible = True
                    txt10.Text = FieldNames(i * 2 + 1)
                    txt10.Visible = True
                    LastTextBoxDisplayed = txt10
            End Select
        Next

        'Right-justify the labels
        lbl0.Left = CInt(txt0.Left - lbl0.Width - (6 * CurrentAutoScaleDimensions.Width / 96))
        ' These lines, together with the lbl0 line above, put each label's right edge a gap of 6
        ' pixels, scaled by the form's current scale width over 96, to the left of its text box.
        ' At a scale width of 144 the gap is 6 * 144 / 96 = 9 pixels, so a 50-pixel label beside a
        ' box at 200 starts at 141.
        lbl1.Left = CInt(txt1.Left - lbl1.Width - (6 * CurrentAutoScaleDimensions.Width / 96))
        lbl2.Left = CInt(txt2.Left - lbl2.Width - (6 * CurrentAutoScaleDimensions.Width / 96))
        lbl3.Left = CInt(txt3.Left - lbl3.Width - (6 * CurrentAutoScaleDimensions.Width / 96))
        lbl4.Left = CInt(txt4.Left - lbl4.Width - (6 * CurrentAutoScaleDimensions.Width / 96))
        lbl5.Left = CInt(txt5.Left - lbl5.Width - (6 * CurrentAutoScaleDimensions.Width / 96))
        lbl6.Left = CInt(txt6.Left - lbl6.Width - (6 * CurrentAutoScaleDimensions.Width / 96))
        lbl7.Left = CInt(txt7.Left - lbl7.Width - (6 * CurrentAutoScaleDimensions.Width / 96))
        lbl8.Left = CInt(txt8.Left - lbl8.Width - (6 * CurrentAutoScaleDimensions.Width / 96))
        lbl9.Left = CInt(txt9.Left - lbl9.Width - (6 * CurrentAutoScaleDimensions.Width / 96))
        lbl10.Left = CInt(txt10.Left - lbl10.Width - (6 * CurrentAutoScaleDimensions.Width / 96))

        'Set the form height 
        Me.Height = CInt(LastTextBoxDisplayed.Top + LastTextBoxDisplayed.Height + cmdOK.Height + (50 * CurrentAutoScaleDimensions.Height / 96))

        'Add a picture
        If newPicture Is Nothing Then
            ' The height set above is the bottom of the last shown text box, plus the OK button's
            ' height, plus a 50-pixel scaled margin. Without a picture, the width is fixed at 355
            ' scaled pixels and the picture box is hidden.
            Me.Width = CInt(355 * CurrentAutoScaleDimensions.Width / 96)
            pic1.Visible = False

        Else
            Me.Width = CInt(570 * CurrentAutoScaleDimensions.Width / 96)
            ' With a picture, the form widens to 570 and grows to at least 284 scaled pixels tall,
            ' so a 200-pixel form at scale 96 becomes 284.
            Me.Height = CInt(Math.Max((284 * CurrentAutoScaleDimensions.Height / 96), Me.Height))
            pic1.Image = newPicture
            pic1.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Only the first NumberOfFields boxes are read, in field order; when more than eleven fields
    ''' were requested, the extra slots stay Nothing.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim i As Integer
        For i = 0 To NumberOfFields - 1
            Select Case i
                Case 0
                    FieldInputs(i) = txt0.Text

                Case 1
                    FieldInputs(i) = txt1.Text

                Case 2
                    FieldInputs(i) = txt2.Text

                Case 3
                    FieldInputs(i) = txt3.Text

                Case 4
                    FieldInputs(i) = txt4.Text

                Case 5
                    FieldInputs(i) = txt5.Text

                Case 6
                    FieldInputs(i) = txt6.Text

                Case 7
                    FieldInputs(i) = txt7.Text

                Case 8
                    FieldInputs(i) = txt8.Text

                Case 9
                    FieldInputs(i) = txt9.Text
                Case 10
                    FieldInputs(i) = txt10.Text
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Returns the form's own array, so changes made by the caller show up in it; its entries are
    ''' Nothing until OK is clicked.
    ''' </summary>
    Function UserInputs() As String()
        Return FieldInputs
    End Function


End Class
