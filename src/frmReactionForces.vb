Imports System.Text

Friend Class frmReactionForces
    ''' <summary>
    ''' Set by SetupForm, which must run before any radio button change, because the handler reads
    ''' from this collection.
    ''' </summary>
    Dim ReactionForces As NodePropertyCollection

    Public Sub SetupForm(ByVal theReactionForces As NodePropertyCollection)
        ReactionForces = theReactionForces

        ' setup form
        txtForces.Clear()
        lblTotal.Text = ""

        rdo1.Checked = True
        ' Called directly because setting Checked to True on a button that is already checked
        ' raises no CheckedChanged event, so the list would stay empty; the handler ignores sender
        ' and e, so Nothing is fine.
        rdo_CheckedChanged(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Runs for both the button being unchecked and the one being checked, rebuilding the same list
    ''' each time.
    ''' </summary>
    Private Sub rdo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdo1.CheckedChanged, rdo2.CheckedChanged, rdo3.CheckedChanged, rdo4.CheckedChanged, rdo5.CheckedChanged, rdo6.CheckedChanged

        Dim theLoad As NodePropertyCollection.APointLoad
        Dim LoadType As PointLoadType
        Dim vb As StringBuilder
        Dim total As Double

        If rdo1.Checked Then LoadType = PointLoadType.ForceX
        If rdo2.Checked Then LoadType = PointLoadType.ForceY
        If rdo3.Checked Then LoadType = PointLoadType.ForceZ
        If rdo4.Checked Then LoadType = PointLoadType.MomX
        If rdo5.Checked Then LoadType = PointLoadType.MomY
        If rdo6.Checked Then LoadType = PointLoadType.MomZ

        vb = New StringBuilder
        vb.Append("Node" & vbTab & "Value" & vbCrLf & vbCrLf)
        total = 0
        ' Walks the collection with its GetFirst/GetNext cursor until an entry of type Invalid
        ' marks the end.
        theLoad = ReactionForces.GetFirst
        Do While (theLoad.Type <> PointLoadType.Invalid)
            If theLoad.Type = LoadType Then
                total += theLoad.Value
                vb.Append(theLoad.Node & vbTab & theLoad.Value & vbCrLf)
            End If
            theLoad = ReactionForces.GetNext
        Loop

        txtForces.Text = vb.ToString
        ' Str puts a leading space before non-negative numbers.
        lblTotal.Text = "Total: " & Str(total)

    End Sub
    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Me.Close()
    End Sub

End Class
