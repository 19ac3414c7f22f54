' Defines a selection property that carries no values and no named selection. Its only effects are
' a manager node, checked against the one analysis type ValidityAnalysisType accepts, and an empty
' element in v8 files. It adds no loads or constraints, draws nothing and opens no dialog, so
' every interface member is either empty or returns a fixed answer.
Imports System.Xml
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Content
Imports Microsoft.Xna.Framework.GamerServices
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Input
Imports Microsoft.Xna.Framework.Net
Imports Microsoft.Xna.Framework.Storage

Class spStressStiffening
    Implements ISelectionProperty

    Public Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable) Implements ISelectionProperty.ApplyConstraints
    End Sub

    Public Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double) Implements ISelectionProperty.ApplyConstraintsAtTime

    End Sub

    Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoads
    End Sub

    Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoadsAtTime

    End Sub

    ''' <summary>
    ''' There is no state, so a fresh instance is a complete copy.
    ''' </summary>
    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        Return New spStressStiffening
    End Function

    ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
        Get
            Return DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "stress stiffening"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "stressstiffening"
        End Get
    End Property

    ''' <summary>
    ''' Nothing about it can change, so it never asks the manager for a refresh.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return False
    End Function

    ''' <summary>
    ''' There is nothing to edit, so it returns True without showing any dialog.
    ''' </summary>
    Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI
        Return True
    End Function

    ''' <summary>
    ''' It holds no selection, so it never matches one, and NamedSelectionWasDeleted below has
    ''' nothing to clear.
    ''' </summary>
    Public Function HasNamedSelection(ByVal namedselection As INamedSelection) As Boolean Implements ISelectionProperty.HasNamedSelection
        Return False
    End Function

    ''' <summary>
    ''' Returns True, unlike the radiation and Robin properties, which both return False.
    ''' </summary>
    Public Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return True
    End Function

    ''' <summary>
    ''' Time dependence is disabled for the node, and the error check receives SelectionType.None
    ''' and no selection. Only the analysis type result varies between calls.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData) As System.Windows.Forms.TreeNode Implements ISelectionProperty.ManagerTreeNode
        Dim MyTreeNode As New ManagerCustomTreeNode(DefaultName, New SelectionPropertyOperations(container, Me, False, namedSelections))

        'Error check
        CommonCode.SelectionPropertyTypeErrorCheck(MyTreeNode, SelectionType.None, Nothing, ValidityAnalysisType(model.AnalysisType))

        Return MyTreeNode
    End Function

    Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
    End Sub

    Public Sub ShowGraph() Implements ISelectionProperty.ShowGraph
    End Sub

    Public Sub WriteLimlFile(ByVal Writer As XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
        ' Only v8 gets the element; any other version writes nothing. The element has no
        ' attributes or children because there are no values to store.
        If fileFormatVersion <> LimlFormatVersion.v8 Then Exit Sub 'Only write within liml version 8 file
        Writer.WriteStartElement(TypeName)
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Returns False, in line with the empty Render below.
    ''' </summary>
    Public Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
        Return False
    End Function

    Public Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal time As Double, ByVal isActive As Boolean) Implements ISelectionProperty.Render

    End Sub

    Public ReadOnly Property CanWriteLimlLoads() As Boolean Implements ISelectionProperty.CanWriteLimlLoads
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Accepts Eigen3D3 only, the single analysis type for which this property is valid.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        Return analysisType = ModelDataBase.AnalysisTypeType.Eigen3D3
    End Function

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements ISelectionProperty.StoreExpandedState

    End Sub
End Class
