''' <summary>
''' Dialog that converts the selected mesh elements from one shape type to another. On load it scans
''' the current element selection and enables only the labels and options whose source shape occurs
''' in it. Command1 turns the checked option into a from/to shape pair and passes it, with the
''' selection, to MeshTools.ChangeShapes. Command2 closes the dialog. The selection is read from
''' CommonCode.Project.MDLmodel both times, so the click uses whatever is selected then, not what
''' was selected at load.
''' </summary>
Public Class frmChangeShape

    Private Sub Command1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command1.Click
        Dim fromshape As ShapeType
        Dim toshape As ShapeType
        ' The checks run in order, so if more than one option were checked the last match would
        ' win. If none is checked, both variables keep the enumeration's zero default.
        If opt36.Checked = True Then fromshape = ShapeType.TRI3 : toshape = ShapeType.TRI6
        If opt34.Checked = True Then fromshape = ShapeType.TRI3 : toshape = ShapeType.QUAD4
        If optq48.Checked = True Then fromshape = ShapeType.QUAD4 : toshape = ShapeType.QUAD8
        If opt43.Checked = True Then fromshape = ShapeType.QUAD4 : toshape = ShapeType.TRI3
        If opt63.Checked = True Then fromshape = ShapeType.TRI6 : toshape = ShapeType.TRI3
        If opt89.Checked = True Then fromshape = ShapeType.QUAD8 : toshape = ShapeType.QUAD9
        If optq84.Checked = True Then fromshape = ShapeType.QUAD8 : toshape = ShapeType.QUAD4
        If opt98.Checked Then fromshape = ShapeType.QUAD9 : toshape = ShapeType.QUAD8
        If opt96.Checked Then fromshape = ShapeType.QUAD9 : toshape = ShapeType.TRI6
        If opt410.Checked = True Then fromshape = ShapeType.TET4 : toshape = ShapeType.TET10
        If opt48.Checked = True Then fromshape = ShapeType.TET4 : toshape = ShapeType.HEX8
        If opt104.Checked = True Then fromshape = ShapeType.TET10 : toshape = ShapeType.TET4
        If opt513.Checked = True Then fromshape = ShapeType.PYR5 : toshape = ShapeType.PYR13
        If opt135.Checked = True Then fromshape = ShapeType.PYR13 : toshape = ShapeType.PYR5
        If opt615.Checked = True Then fromshape = ShapeType.WEDGE6 : toshape = ShapeType.WEDGE15
        If opt156.Checked = True Then fromshape = ShapeType.WEDGE15 : toshape = ShapeType.WEDGE6
        If opt84.Checked = True Then fromshape = ShapeType.HEX8 : toshape = ShapeType.TET4
        If opt85.Checked = True Then fromshape = ShapeType.HEX8 : toshape = ShapeType.PYR5
        If opt86.Checked = True Then fromshape = ShapeType.HEX8 : toshape = ShapeType.WEDGE6
        If opt820.Checked = True Then fromshape = ShapeType.HEX8 : toshape = ShapeType.HEX20
        If opt208.Checked = True Then fromshape = ShapeType.HEX20 : toshape = ShapeType.HEX8
        ' The selection is queried again here rather than taken from load. The form is not closed
        ' afterwards, so further conversions can follow.
        MeshTools.ChangeShapes(CommonCode.Project.MDLmodel, CommonCode.Project.MDLmodel.SelectedElements(True, True), fromshape, toshape)
    End Sub

    Private Sub Command2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command2.Click
        Me.Close()
    End Sub

    Private Sub frmChangeShape_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Flags are indexed by the integer value of each element's Shape, covering 0 to 15; only
        ' indices 3 to 15 are read below.
        Dim anyofshape(15) As Boolean
        For Each elem As Integer In CommonCode.Project.MDLmodel.SelectedElements(True, True)
            ' Duplicate shapes just set the same flag again, so the array records presence, not
            ' counts. With an empty selection every flag stays False and every option below is
            ' disabled.
            anyofshape(CInt(CommonCode.Project.MDLmodel.Element(elem).Shape)) = True
        Next

        ' Each label and the options leaving that shape share one flag. For example, a selection
        ' holding only shape value 5 enables lblQuad4, optq48 and opt43 and nothing else.
        lblTri3.Enabled = anyofshape(3)
        opt36.Enabled = anyofshape(3)
        opt34.Enabled = anyofshape(3)
        lblTri6.Enabled = anyofshape(4)
        opt63.Enabled = anyofshape(4)
        lblQuad4.Enabled = anyofshape(5)
        optq48.Enabled = anyofshape(5)
        opt43.Enabled = anyofshape(5)
        lblQuad8.Enabled = anyofshape(6)
        opt89.Enabled = anyofshape(6)
        optq84.Enabled = anyofshape(6)
        lblQuad9.Enabled = anyofshape(7)
        opt98.Enabled = anyofshape(7)
        opt96.Enabled = anyofshape(7)
        lblTet4.Enabled = anyofshape(8)
        opt410.Enabled = anyofshape(8)
        opt48.Enabled = anyofshape(8)
        lblTet10.Enabled = anyofshape(9)
        opt104.Enabled = anyofshape(9)
        lblPyr5.Enabled = anyofshape(10)
        opt513.Enabled = anyofshape(10)
        lblPyr13.Enabled = anyofshape(11)
        opt135.Enabled = anyofshape(11)
        lblWedge6.Enabled = anyofshape(12)
        opt615.Enabled = anyofshape(12)
        lblWedge15.Enabled = anyofshape(13)
        opt156.Enabled = anyofshape(13)
        lblHex8.Enabled = anyofshape(14)
        ' Index 14 enables all four options leaving HEX8: to HEX20, TET4, PYR5 and WEDGE6.
        opt820.Enabled = anyofshape(14)
        opt84.Enabled = anyofshape(14)
        opt85.Enabled = anyofshape(14)
        opt86.Enabled = anyofshape(14)
        lblHex20.Enabled = anyofshape(15)
        opt208.Enabled = anyofshape(15)

    End Sub

End Class
