' IManagerNodeOperations is the contract the manager tree calls on each node: GetMenu for its
' context menu, Activate on selection, and StoreExpandedState on expand or collapse. The handlers
' in this file keep references to the objects their node edits. They mostly take an undo snapshot,
' make the change, and then refresh through WindowView.RefreshAll or a supplied callback. Some
' Activate methods switch the project into post-processing mode whenever the model is a solution.
Imports System.Windows.Forms

''' <summary>
''' An interface class used to "share info" with the management control
''' </summary>
''' <remarks></remarks>
Public Interface IManagerNodeOperations


    ''' <summary>
    ''' Used to monitor and control the context menu
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetMenu() As System.Windows.Forms.ContextMenuStrip

    ''' <summary>
    ''' Indicates that a node was selected in the manager
    ''' </summary>
    ''' <remarks></remarks>
    Sub Activate()


    ''' <summary>
    ''' Update tree node state when expanded or collapsed
    ''' </summary>
    ''' <param name="isExpanded"></param>
    ''' <remarks></remarks>
    Sub StoreExpandedState(ByVal isExpanded As Boolean)

End Interface



''' <summary>
''' A class for operations for cad geometry
''' </summary>
''' <remarks></remarks>
Partial Class CadGeometryOperations
    Implements IManagerNodeOperations

    Private CadGeometry As CadGeometryClass
    Private Geometries As GeometryCollection
    ''' <summary>
    ''' This is the key of CadGeometry within Geometries. Delete removes by this key, not by the
    ''' object.
    ''' </summary>
    Private GeomId As Integer

    Sub New(ByVal cadGeometry As CadGeometryClass, ByVal geometries As GeometryCollection, ByVal geomId As Integer)

        Me.CadGeometry = cadGeometry
        Me.Geometries = geometries
        Me.GeomId = geomId

    End Sub

    Sub Activate() Implements IManagerNodeOperations.Activate

    End Sub

    Public Function GetMenu() As System.Windows.Forms.ContextMenuStrip Implements Lisa8.IManagerNodeOperations.GetMenu
        Dim ctxMenu As New ContextMenuStrip
        ' The Mesh and Mesher options entries call methods on the geometry itself.
        ctxMenu.Items.Add("Mesh", Nothing, AddressOf CadGeometry.Mesh_Click)
        ManagerCustomTreeNode.SetLastMenuItemToDefault(ctxMenu)
        ctxMenu.Items.Add("Mesher options", Nothing, AddressOf CadGeometry.EditUI_Click)
        ctxMenu.Items.Add("New local refinement", Nothing, AddressOf NewRefinement_Click)
        ctxMenu.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)
        Return ctxMenu
    End Function

    ''' <summary>
    ''' GeometryCollection.Delete also removes the id from the model, so the snapshot covers both
    ''' changes.
    ''' </summary>
    Private Sub Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Project.SaveForUndo()
        Geometries.Delete(GeomId)
        WindowView.RefreshAll()
    End Sub
    ''' <summary>
    ''' The refinement is attached before its dialog opens. If EditUI returns False it is detached
    ''' again and no refresh happens. The undo snapshot is taken either way.
    ''' </summary>
    Private Sub NewRefinement_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Project.SaveForUndo()
        Dim Refinment As New SphereRefine
        CadGeometry.AddRefinement(Refinment)
        If Refinment.EditUI() Then
            WindowView.RefreshAll()
        Else
            CadGeometry.DeleteRefinement(Refinment)
        End If
    End Sub
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        CadGeometry.StoreExpandedState(isExpanded)
    End Sub
End Class

''' <summary>
''' A class for operations for mesh controls
''' </summary>
''' <remarks></remarks>
Class MeshRefinementOperations
    Implements IManagerNodeOperations

    Private Parameters As MesherParameters
    Private Refinement As IRefinement
    ''' <summary>
    ''' Optional callback. When it is Nothing, Edit_Click and Delete_Click refresh every window
    ''' instead.
    ''' </summary>
    Private AfterChange As AfterChangeDelegate


    Sub New(ByVal refinement As IRefinement, ByVal parameters As MesherParameters, Optional ByVal afterChange As AfterChangeDelegate = Nothing)

        Me.Refinement = refinement
        Me.Parameters = parameters

        Me.AfterChange = afterChange

    End Sub



    Sub Activate() Implements IManagerNodeOperations.Activate

    End Sub
    Public Function GetMenu() As System.Windows.Forms.ContextMenuStrip Implements Lisa8.IManagerNodeOperations.GetMenu
        Dim ctxMenu As New ContextMenuStrip

        ctxMenu.Items.Add("Edit", Nothing, AddressOf Edit_Click)
        ManagerCustomTreeNode.SetLastMenuItemToDefault(ctxMenu)

        ctxMenu.Items.Add("Delete", My.Resources.DeleteIcon, AddressOf Delete_Click)

        Return ctxMenu
    End Function

    ''' <summary>
    ''' The result of EditUI is ignored, so the snapshot and refresh happen even when the dialog is
    ''' cancelled.
    ''' </summary>
    Private Sub Edit_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Project.SaveForUndo()

        Refinement.EditUI()

        If AfterChange Is Nothing Then
            WindowView.RefreshAll()
        Else
            AfterChange()
        End If

    End Sub
    Private Sub Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Project.SaveForUndo()
        ' Removes the refinement from the mesher parameters given at construction.
        Parameters.DeleteRefinement(Refinement)

        If AfterChange Is Nothing Then
            WindowView.RefreshAll()
        Else
            AfterChange()
        End If

    End Sub
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState

    End Sub
End Class


''' <summary>
''' A class for operations for the model
''' </summary>
''' <remarks></remarks>
Class ModelOperations
    Implements IManagerNodeOperations

    Private _Project As ProjectClass
    Private Model As ModelData

    Sub New(ByVal model As ModelData, ByVal project As ProjectClass)
        Me._Project = project
        Me.Model = model
    End Sub
    ''' <summary>
    ''' Only solution models get a menu. For any other model this returns Nothing.
    ''' </summary>
    Public Function GetMenu() As System.Windows.Forms.ContextMenuStrip Implements Lisa8.IManagerNodeOperations.GetMenu
        If Model.IsSolution Then
            Dim ctxMenu As New ContextMenuStrip

            ctxMenu.Items.Add("Solve", My.Resources.EqualsIcon, AddressOf Solve_Click)
            ctxMenu.Items.Add("Clear", My.Resources.DeleteIcon, AddressOf ClearSolution_Click)
            Return ctxMenu
        Else
            Return Nothing
        End If
    End Function

    Sub Activate() Implements IManagerNodeOperations.Activate
        ' Selection sets post-processing mode to match the model, turning it off for a
        ' non-solution model.
        _Project.IsPostPro = Model.IsSolution
    End Sub

    ''' <summary>
    ''' Shows the model properties dialog
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub Properties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' The snapshot precedes the dialog, so everything changed in one dialog session is a
        ' single undo step.
        Project.SaveForUndo()
        frmGlobalProperties.loadvalues()
        frmGlobalProperties.ShowDialog()

        WindowView.RefreshAll()

    End Sub

    Private Sub ClearSolution_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' No undo snapshot is taken before the solution is cleared.
        Model.ClearSolution()
        WindowView.RefreshAll()

    End Sub

    Private Sub Solve_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' An idle solver form is closed before Show, while a busy one is left open and shown as
        ' is.
        If Not frmSolver.IsBusy() Then frmSolver.Close()

        frmSolver.Show()
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        Model.StoreExpandedState(isExpanded)
    End Sub
End Class

''' <summary>
''' Class that responds to commands to the analysis settings
''' </summary>
''' <remarks></remarks>
Class AnalysisSettingsOperations
    Implements IManagerNodeOperations

    Private _Project As ProjectClass
    Private Model As ModelData

    Sub New(ByVal model As ModelData, ByVal project As ProjectClass)
        _Project = project
        Me.Model = model
    End Sub
    Sub Activate() Implements IManagerNodeOperations.Activate
        _Project.IsPostPro = Model.IsSolution
    End Sub

    Public Function GetMenu() As System.Windows.Forms.ContextMenuStrip Implements Lisa8.IManagerNodeOperations.GetMenu

        Dim ctxMenu As New ContextMenuStrip

        ctxMenu.Items.Add("Edit", Nothing, AddressOf Edit_Click)
        ManagerCustomTreeNode.SetLastMenuItemToDefault(ctxMenu)

        Return ctxMenu

    End Function

    Private Sub Edit_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Project.SaveForUndo()
        frmGlobalProperties.loadvalues()
        frmGlobalProperties.ShowDialog()

        WindowView.RefreshAll()

    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState

    End Sub
End Class

''' <summary>
''' Class that responds to commands to the material collection
''' </summary>
''' <remarks></remarks>
Class MaterialCollectionOperations
    Implements IManagerNodeOperations

    Private _Project As ProjectClass
    Private Model As ModelData
    Private Materials As MaterialCollection

    Sub New(ByVal project As ProjectClass, ByVal model As ModelData, ByVal materials As MaterialCollection)
        Me.Model = model
        Me.Materials = materials
        Me._Project = project
    End Sub

    Function GetMenu() As System.Windows.Forms.ContextMenuStrip Implements Lisa8.IManagerNodeOperations.GetMenu
        Dim ctxMenu As New ContextMenuStrip
        ctxMenu.Items.Add("New material", Nothing, AddressOf NewMaterial_Click)
        Return ctxMenu

    End Function

    Private Sub NewMaterial_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Project.SaveForUndo()
        Model.AddMaterial()
        WindowView.RefreshAll()
    End Sub

    Sub Activate() Implements IManagerNodeOperations.Activate
        _Project.IsPostPro = Model.IsSolution
    End Sub

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements IManagerNodeOperations.StoreExpandedState
        ' The expanded state is stored on the material collection rather than on this handler.
        Materials.StoreExpandedState(isExpanded)
    End Sub
End Class
