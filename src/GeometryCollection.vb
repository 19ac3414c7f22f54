''' <summary>
''' A class to manage the set of Cad Geometries
''' </summary>
''' <remarks></remarks>
Class GeometryCollection
    Implements IManagerNodeOperations

    ''' <summary>
    ''' Holds the geometries keyed by geometry id. Keys come from FreeKey or from the id attribute
    ''' read in ReadLimlFile. The same key is handed to each geometry's constructor and written back
    ''' out as its id.
    ''' </summary>
    Private Items As New Dictionary(Of Integer, CadGeometryClass)

    ''' <summary>
    ''' Starts as True. StoreExpandedState sets it, and ManagerTreeNode applies it each time the
    ''' node is rebuilt.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean = True
    ''' <summary>
    ''' Add, MergeFrom and Delete raise the Manager flag. ManagerTreeNode clears it, and
    ''' DoesItNeedToRefreshManager reports it.
    ''' </summary>
    Private ViewChanges As ViewNotificationType

    ''' <summary>
    ''' Delete uses the owning project's MDLmodel to drop references to a removed geometry id.
    ''' </summary>
    Private Parent As ProjectClass

    Sub New(ByVal parent As ProjectClass)
        Me.Parent = parent
    End Sub

    ''' <summary>
    ''' Keys are kept unchanged in the copy, so each geometry is copied with -1 rather than a fresh
    ''' key as in MergeFrom. The pending refresh flag and the expanded state carry over to the copy.
    ''' </summary>
    Public Function DeepCopy(ByVal newParent As ProjectClass) As GeometryCollection

        Dim other As New GeometryCollection(newParent)

        ''--- make a full and complete copy
        For Each key As Integer In Items.Keys
            other.Items.Add(key, Items(key).DeepCopy(-1))
        Next key

        other.ManagerNodeExpanded = Me.ManagerNodeExpanded

        other.ViewChanges = Me.ViewChanges

        Return other

    End Function
    ''' <summary>
    ''' Each incoming geometry gets the lowest free key in this collection, and the returned table
    ''' maps incoming key to new key. For example, with own keys {1,3} and incoming keys {1,2}:
    ''' incoming 1 becomes 2, and then incoming 2 becomes 4, since 1 to 3 are now taken. The
    ''' incoming collection is not changed.
    ''' </summary>
    Public Function MergeFrom(ByVal incomingGeometry As GeometryCollection) As Dictionary(Of Integer, Integer)
        Dim translationTable As New Dictionary(Of Integer, Integer)

        ''--- make a full and complete copy
        For Each key As Integer In incomingGeometry.Items.Keys
            ' The key is fetched one entry at a time because FreeKey depends on the current Items,
            ' and each Add moves the next free key.
            translationTable(key) = FreeKey()
            Items.Add(translationTable(key), incomingGeometry.Items(key).DeepCopy(translationTable(key)))
        Next key

        ViewChanges.Manager = True

        Return translationTable
    End Function
    ''' <summary>
    ''' Creates the tree node for the manager control
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ManagerTreeNode() As TreeNode

        ' Passing Me makes this collection the node's handler, so its menu and expanded state are
        ' served by GetMenu and StoreExpandedState. Child nodes follow the dictionary's
        ' enumeration order.
        Dim myNode As New ManagerCustomTreeNode("Geometry", Me)
        myNode.ImageIndex = 15
        myNode.SelectedImageIndex = 15

        For Each myGeom As CadGeometryClass In Items.Values
            myNode.Nodes.Add(myGeom.ManagerTreeNode(Me))
        Next myGeom

        If ManagerNodeExpanded Then
            myNode.Expand()
        End If

        ' The tree now reflects the current contents, so the pending flag is cleared.
        ViewChanges.Manager = False

        Return myNode

    End Function

    ''' <summary>
    ''' Returns True on the first geometry reporting a change. Otherwise it returns the collection's
    ''' own flag, which is also the answer when the collection is empty.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean
        For Each item As CadGeometryClass In Items.Values
            If item.DoesItNeedToRefreshManager() Then Return True
        Next item
        Return ViewChanges.Manager
    End Function

    Sub Activate() Implements IManagerNodeOperations.Activate

    End Sub
    Public Function GetMenu() As System.Windows.Forms.ContextMenuStrip Implements Lisa8.IManagerNodeOperations.GetMenu
        Dim ctxMenu As New ContextMenuStrip
        ctxMenu.Items.Add("Import STEP/IGES file", Nothing, AddressOf Import_Click)
        Return ctxMenu
    End Function

    Private Sub Import_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        frmModel.CommonDialog1Open.ShowReadOnly = False
        frmModel.CommonDialog1Open.Filter = "All Supported Geometry Files|*.step;*.stp;*.iges;*.igs" _
                                            & "|STEP geometry|*.step;*.stp" _
                                            & "|IGES geometry|*.iges;*.igs"
        frmModel.CommonDialog1Open.FilterIndex = 0
        Dim dlgResult As DialogResult = frmModel.CommonDialog1Open.ShowDialog()
        ' Any dialog result other than Cancel is treated as acceptance. The file's own folder is
        ' passed as the reference path.
        If dlgResult <> Windows.Forms.DialogResult.Cancel Then
            ' The snapshot is taken before Add, so an undo restores the collection without the
            ' imported geometry.
            Project.SaveForUndo()
            Add(frmModel.CommonDialog1Open.FileName, System.IO.Path.GetDirectoryName(frmModel.CommonDialog1Open.FileName))
            WindowView.RefreshAll()
        End If
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        ManagerNodeExpanded = isExpanded
    End Sub

    ''' <summary>
    ''' Add a new geometry
    ''' </summary>
    ''' <param name="fileName">name of the file where the geometry is localed</param>
    ''' <param name="referencePath">path used for reading the file</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal fileName As String, ByVal referencePath As String)
        Dim newKey As Integer = FreeKey()

        Items.Add(newKey, New CadGeometryClass(newKey, fileName, referencePath))
        ViewChanges.Manager = True
    End Sub
    ''' <summary>
    ''' Scans 1 to Count+1. Since Count keys can occupy at most Count of those Count+1 candidates, a
    ''' free key is always found. Keys {1,2,4} give 3, and an empty collection gives 1. Keys freed
    ''' by Delete are reused.
    ''' </summary>
    Private Function FreeKey() As Integer
        For key As Integer = 1 To Items.Count + 1
            If Not Items.ContainsKey(key) Then
                Return key
            End If
        Next key
    End Function

    ''' <summary>
    ''' Writes the geometry elements of the liml file
    ''' </summary>
    ''' <param name="Writer"> output stream</param>
    ''' <remarks></remarks>
    Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, ByVal referencePath As String)
        ' Each geometry is written with its dictionary key as id, which lets ReadLimlFile restore
        ' the same keys.
        For Each geomId As Integer In Items.Keys
            Items(geomId).WriteLimlFile(Writer, geomId, referencePath)
        Next geomId
    End Sub
    ''' <summary>
    ''' Reads the geometry element of the liml file
    ''' </summary>
    ''' <param name="xpiter">xpath navigationator</param>
    ''' <param name="referencePath">path helpful for relative reading</param>
    ''' <remarks></remarks>
    Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal referencePath As String)

        ' Reads the first geometry child and then its siblings, then steps back to the parent so
        ' the caller's position is restored. Without a geometry child, nothing is read and the
        ' navigator stays put.
        If xpiter.Current.MoveToChild("geometry", "") Then

            ''--- loop geometry
            Do

                ' Indexer assignment is used rather than Add, so a repeated id in the file
                ' overwrites the earlier geometry instead of throwing.
                Dim geomId As Integer = valint(xpiter.Current.GetAttribute("id", ""))

                Items(geomId) = New CadGeometryClass(geomId, xpiter, referencePath)
            Loop While xpiter.Current.MoveToNext("geometry", "")

            xpiter.Current.MoveToParent()

        End If
    End Sub

    ''' <summary>
    ''' Dictionary.Remove on an absent key just returns False, but the model is still told to remove
    ''' the id.
    ''' </summary>
    Public Sub Delete(ByVal geomId As Integer)
        ViewChanges.Manager = True
        Items.Remove(geomId)
        Parent.MDLmodel.RemoveGeometry(geomId)

    End Sub
    Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure
End Class
