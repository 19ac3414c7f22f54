' Lists a model's elements and nodes on two tabs and lets the user edit or delete the selected
' rows. SetupForm must supply the model before the form loads, because the load handler reads it
' for every row. The Edit and Delete buttons pick an action by the selected tab and call the same
' routines used by double-click and the Delete key. Each edit or delete ends by rerunning the load
' handler, so the lists show the changed model.
Option Strict Off
Option Explicit On

Friend Class frmElementList
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set by SetupForm and read by every handler below.
    ''' </summary>
    Dim model As ModelData
    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command1.Click
        Me.Close()
    End Sub

    Public Sub SetupForm(ByVal theModel As ModelData)
        model = theModel

    End Sub

    Private Sub frmInfoE_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim listitem As ListViewItem
        Dim Elem As ElementWrapper
        Dim str As String
        Dim j As Integer

        ' Columns are cleared as well as items because this handler runs again after each edit or
        ' delete; otherwise the headers would pile up.
        List1.Items.Clear()
        List1.Columns.Clear()
        List1.Columns.Add("Element")
        List1.Columns.Add("Shape")
        List1.Columns.Add("Component")
        List1.Columns.Add("Material")
        List1.Columns.Add("Nodes")

        ' Row k of the list (0-based) holds element k+1, and the edit and delete routines rely on
        ' that mapping.
        For i = 1 To model.NEGESGlobal
            Elem = model.element(i)
            listitem = New ListViewItem(CStr(i))
            listitem.SubItems.Add(ElementWrapper.ShapeName(Elem.Shape))
            listitem.SubItems.Add(model.Components.Name(Elem.componentid))
            ' Elements with no actual material still get an empty cell, so the Nodes text stays
            ' under its own column.
            If Elem.Material.ActualMaterial IsNot Nothing Then
                listitem.SubItems.Add(Elem.Material.Name)
            Else
                listitem.SubItems.Add("")
            End If
            ' EType gives how many links to join, e.g. EType 4 with links 3, 7, 8, 2 gives
            ' "3,7,8,2".
            str = Elem.Links(1)
            For j = 2 To Elem.EType
                str = str & "," & Elem.Links(j)
            Next
            listitem.SubItems.Add(str)
            List1.Items.Add(listitem)
        Next  'i
        List1.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        List1.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)

        'Nodes tab 
        Dim nnodes As Integer = model.NNGESGlobal
        LstNodes.Items.Clear()
        For i = 1 To nnodes
            listitem = New ListViewItem(CStr(i))
            listitem.SubItems.Add(CStr(model.XGlobal(i, False)))
            listitem.SubItems.Add(CStr(model.YGlobal(i, False)))
            listitem.SubItems.Add(CStr(model.ZGlobal(i, False)))
            LstNodes.Items.Add(listitem)
        Next i
    End Sub
    ''' <summary>
    ''' If the selected tab matches neither list, nothing happens.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
        Dim tabName As String

        tabName = TabGroup.SelectedTab.Name

        Select Case tabName
            Case TabNodeList.Name
                ListNodes_DoubleClick(LstNodes, New EventArgs())
            Case TabElementList.Name
                List1_DoubleClick(List1, New EventArgs())
        End Select

    End Sub
    Private Sub List1_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles List1.DoubleClick
        Dim ElemList As List(Of Integer) = New List(Of Integer)
        Dim i As Integer

        If List1.SelectedIndices.Count > 0 Then
            For i = 0 To List1.SelectedIndices.Count - 1
                ElemList.Add(List1.SelectedIndices(i) + 1) '+1 to adjust to 1 based arrays
            Next

            frmElementProperties.SetValues(model, ElemList)

            frmElementProperties.ShowDialog()

            ' The lists are rebuilt after the dialog closes so they show any changed values.
            frmInfoE_Load(Me, New System.EventArgs())

        End If
    End Sub

    Private Sub ListNodes_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LstNodes.DoubleClick
        Dim i As Integer

        If LstNodes.SelectedIndices.Count > 0 Then
            ' The earlier selection is cleared so only the rows picked here are edited; row i maps
            ' to node i+1.
            model.ClearSelection()
            For Each i In LstNodes.SelectedIndices
                model.NodeSelected(i + 1) = True '+1 to adjust to 1 based arrays
            Next

            model.EditNodeCoordinates(model.SelectedNodes())

            frmInfoE_Load(Me, New System.EventArgs())
        End If

    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim tabName As String

        tabName = TabGroup.SelectedTab.Name
        Select Case tabName
            Case TabNodeList.Name
                DeleteNodes()
            Case TabElementList.Name
                DeleteElements()
        End Select
    End Sub

    Private Sub List1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles List1.KeyDown
        If e.KeyCode = Keys.Delete Then
            DeleteElements()
        End If
    End Sub

    Private Sub LstNodes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LstNodes.KeyDown
        If e.KeyCode = Keys.Delete Then
            DeleteNodes()
        End If
    End Sub

    Private Sub DeleteElements()
        Dim i As Integer

        ' A single undo snapshot is taken before the loop, so one undo restores the whole batch.
        Project.SaveForUndo()
        ' The selection is walked from last to first, so lower numbers still point at their
        ' elements if deleting shifts later ones down. For example, rows 2 and 5 delete element 6
        ' first, then element 3.
        For i = (List1.SelectedIndices.Count - 1) To 0 Step -1
            model.DeleteElement(List1.SelectedIndices(i) + 1)
        Next
        ' The views are redrawn before the list itself is rebuilt from the model.
        WindowView.RefreshAll()
        frmInfoE_Load(Me, New System.EventArgs())
    End Sub

    Private Sub DeleteNodes()
        Dim i As Integer

        Project.SaveForUndo()
        ' Nodes are removed in reverse selection order, for the same reason as the elements.
        For i = LstNodes.SelectedIndices.Count - 1 To 0 Step -1
            model.DeleteNode(LstNodes.SelectedIndices(i) + 1)
        Next
        WindowView.RefreshAll()
        frmInfoE_Load(Me, New System.EventArgs())
    End Sub
End Class
