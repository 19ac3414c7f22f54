''' <summary>
''' Starts the program's shared state as CommonCode.Init does and gives each test its own folder.
''' </summary>
Public MustInherit Class TestBase
    Implements IDisposable

    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "lisa8-" & Guid.NewGuid().ToString("N"))

    ' The nodes of a 1 x 1 x 2 block (node 7 at 1, 1, 2), the hexahedron on them, and a static model of it.
    Protected Const CubeNodes As String =
        "<node nid=""1"" x=""0"" y=""0"" z=""0"" /><node nid=""2"" x=""1"" y=""0"" z=""0"" />" &
        "<node nid=""3"" x=""1"" y=""1"" z=""0"" /><node nid=""4"" x=""0"" y=""1"" z=""0"" />" &
        "<node nid=""5"" x=""0"" y=""0"" z=""2"" /><node nid=""6"" x=""1"" y=""0"" z=""2"" />" &
        "<node nid=""7"" x=""1"" y=""1"" z=""2"" /><node nid=""8"" x=""0"" y=""1"" z=""2"" />"
    Protected Const Hexahedron As String = "<elem eid=""1"" shape=""hex8"" nodes=""1 2 3 4 5 6 7 8"" />"
    Protected Const CubeLiml As String = "<liml8><analysis type=""S30"" />" & CubeNodes & "<elset>" & Hexahedron & "</elset></liml8>"

    Protected Sub New()
        Directory.CreateDirectory(Folder)
        If Environment.GetEnvironmentVariable("TEMP") Is Nothing Then Environment.SetEnvironmentVariable("TEMP", Path.GetTempPath())
        CommonCode.Init()
    End Sub

    Protected Function WriteFile(ByVal name As String, ByVal text As String) As String
        Dim fileName = Path.Combine(Folder, name)
        File.WriteAllText(fileName, text)
        Return fileName
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>The main window, as the program's start makes it.</summary>
    Friend Shared ReadOnly Property Window As frmModel
        Get
            Return Global.Lisa8.My.MyProject.Forms.frmModel
        End Get
    End Property

    ''' <summary>
    ''' Clicks, and drives the dialog of the type that the click shows and waits on, as the user
    ''' would, once it is open: a timer finds it, since a dialog shown again raises no Shown.
    ''' </summary>
    Protected Shared Sub ClickAndDrive(Of T As System.Windows.Forms.Form)(ByVal click As Action, ByVal drive As Action(Of T))
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub(s, e)
                                   Dim form = System.Windows.Forms.Application.OpenForms.OfType(Of T).FirstOrDefault
                                   If form Is Nothing OrElse Not form.Visible Then Exit Sub
                                   timer.Stop()
                                   drive(form)
                               End Sub
        timer.Start()
        Try
            click()
        Finally
            timer.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the file in the main window as the program's start does and clicks Solve on the
    ''' Solution node; returns the solver window's log once its worker has finished.
    ''' </summary>
    Protected Shared Function SolveFromTree(ByVal file As String) As String
        Window.OpenFile(file)
        ManagerTree.Click(ManagerTree.Node("Solution"), "Solve")
        Dim solver = Global.Lisa8.My.MyProject.Forms.frmSolver
        Do While solver.IsBusy
            System.Windows.Forms.Application.DoEvents()
        Loop
        System.Windows.Forms.Application.DoEvents()
        Return solver.txtMonitor.Text
    End Function

    ''' <summary>
    ''' A 10 x 1 x 1 bar along x of n hexahedra (hex20 when quadratic) of the material, with face
    ''' selections root (x = 0), tip (x = 10) and sides; centred puts the x axis through the middle
    ''' of its section.
    ''' </summary>
    Protected Shared Function Bar(ByVal n As Integer, ByVal quadratic As Boolean, ByVal analysis As String, ByVal material As String, ByVal loads As String, Optional ByVal centred As Boolean = False) As String
        Dim ids As New Dictionary(Of String, Integer)
        Dim nodes, elems, sides As New System.Text.StringBuilder
        Dim edges = {1, 2, 2, 3, 3, 4, 4, 1, 1, 5, 2, 6, 3, 7, 4, 8, 5, 6, 6, 7, 7, 8, 8, 5}
        Dim low = If(centred, -0.5, 0.0), high = low + 1
        For e = 1 To n
            Dim p As New List(Of Double())
            For Each x In {10.0 * (e - 1) / n, 10.0 * e / n}
                p.AddRange({New Double() {x, low, low}, New Double() {x, high, low}, New Double() {x, high, high}, New Double() {x, low, high}})
            Next
            For k = 0 To If(quadratic, 22, -1) Step 2
                Dim a = p(edges(k) - 1), b = p(edges(k + 1) - 1)
                p.Add({(a(0) + b(0)) / 2, (a(1) + b(1)) / 2, (a(2) + b(2)) / 2})
            Next
            Dim links As New List(Of Integer)
            For Each c In p
                Dim key = String.Join(" ", c)
                If Not ids.ContainsKey(key) Then
                    ids(key) = ids.Count + 1
                    nodes.Append("<node nid=""" & ids.Count & """ x=""" & c(0) & """ y=""" & c(1) & """ z=""" & c(2) & """ />")
                End If
                links.Add(ids(key))
            Next
            elems.Append("<elem eid=""" & e & """ shape=""" & If(quadratic, "hex20", "hex8") & """ nodes=""" & String.Join(" ", links) & """ />")
            For f = 3 To 6 : sides.Append("<face eid=""" & e & """ faceid=""" & f & """ />") : Next
        Next
        Return "<liml8><analysis type=""" & analysis & """ maxmode=""2"" />" & nodes.ToString &
            "<mat mid=""1"" name=""m"">" & material & "</mat><elset name=""bar"" color=""0"" material=""m"">" & elems.ToString & "</elset>" &
            "<faceselection name=""root""><face eid=""1"" faceid=""1"" /></faceselection>" &
            "<faceselection name=""tip""><face eid=""" & n & """ faceid=""2"" /></faceselection>" &
            "<faceselection name=""sides"">" & sides.ToString & "</faceselection>" & loads & "</liml8>"
    End Function
End Class

''' <summary>
''' The main window's manager tree as the user reaches it: after the window refreshes, a node by
''' the start of its text, the menu it shows on a right click, and a click on one of its items.
''' </summary>
Friend Module ManagerTree
    ''' <summary>The first node whose text starts with the given text, in the whole tree or below a node.</summary>
    Public Function Node(ByVal text As String, Optional ByVal under As ManagerCustomTreeNode = Nothing) As ManagerCustomTreeNode
        If under Is Nothing Then CommonCode.WindowView.RefreshAll()
        Return Find(If(under Is Nothing, Global.Lisa8.My.MyProject.Forms.frmModel.tvManager.Nodes, under.Nodes), text)
    End Function

    Private Function Find(ByVal nodes As System.Windows.Forms.TreeNodeCollection, ByVal text As String) As ManagerCustomTreeNode
        For Each treeNode As ManagerCustomTreeNode In nodes
            If treeNode.Text.StartsWith(text) Then Return treeNode
            Dim found = Find(treeNode.Nodes, text)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Public Function Menu(ByVal treeNode As ManagerCustomTreeNode) As System.Windows.Forms.ContextMenuStrip
        Dim operations = GetType(ManagerCustomTreeNode).GetField("Operations", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(treeNode)
        Return DirectCast(operations, IManagerNodeOperations).GetMenu()
    End Function

    Public Function MenuItem(ByVal treeNode As ManagerCustomTreeNode, ByVal text As String) As System.Windows.Forms.ToolStripItem
        For Each item As System.Windows.Forms.ToolStripItem In Menu(treeNode).Items
            If item.Text = text Then Return item
        Next
        Return Nothing
    End Function

    Public Sub Click(ByVal treeNode As ManagerCustomTreeNode, ByVal text As String)
        MenuItem(treeNode, text).PerformClick()
    End Sub
End Module
