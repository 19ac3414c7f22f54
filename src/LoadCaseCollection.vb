''' <summary>
''' Holds a model's load cases by name. Operations that apply to the whole model, such as
''' renumbering, node deletion, element value generation and loads, go to every case. Display and
''' field-value queries go only to the active case. A parallel name list sets the one-based
''' numbering that file writing, the older numeric file format, NameFromNumber and ApplyLoads all
''' share, so it has to stay in step with the dictionary. Three view flags record what changed since
''' the manager tree, graphics and deformed mesh were last rebuilt: edits raise them, and
''' ManagerTreeNodes, the render methods and RebuiltMesh clear them. Node property iteration keeps
''' state, so GetFirstNodeProperty must come before GetNextNodeProperty.
''' </summary>
Friend Class LoadCaseCollection
  Implements IFieldValueGroup

  ''' <summary>
  ''' A case's number is its position in this list plus one. The list holds the same names as Items,
  ''' in the order they were added, and new names are made unique against it.
  ''' </summary>
  Private legacyIDsToNames As New List(Of String) '(May be obsolete; don't alter!)

  ''' <summary>
  ''' Enumerating this dictionary, not the numbered list, drives Names, CompareSolution,
  ''' ManagerTreeNodes and the per-case loops.
  ''' </summary>
  Private Items As New Dictionary(Of String, LoadCase)
  Public ManagerNodeExpanded As Boolean = True

  ''' <summary>
  ''' Name stored by GetFirstNodeProperty so that GetNextNodeProperty continues over the same case.
  ''' </summary>
  Private LoadCaseForIterator As String

  ''' <summary>
  ''' Dirty flags for the three views. The constructor sets all of them True, so the first refresh,
  ''' render and mesh build always happen.
  ''' </summary>
  Private ViewChanges As ViewNotificationType


  Public Structure ViewNotificationType
    Public Graphics As Boolean
    Public Manager As Boolean
    Public Mesh As Boolean
  End Structure


  Public Sub New()
    ActiveLCname = ""
    LoadCaseForIterator = ""
    ViewChanges.Graphics = True
    ViewChanges.Manager = True
    ViewChanges.Mesh = True
  End Sub


  ''' <summary>
  ''' Each case is copied through its own DeepCopy, and the numbered list and expand state are
  ''' carried over. The view flags are copied by value because ViewNotificationType is a structure.
  ''' The active name is not carried over, so the copy starts with nothing active.
  ''' </summary>
  Public Function DeepCopy() As LoadCaseCollection
    Dim LoadCases As New LoadCaseCollection
    For Each LCname As String In Items.Keys
      LoadCases.Items.Add(LCname, Items(LCname).DeepCopy)
    Next
    LoadCases.ManagerNodeExpanded = ManagerNodeExpanded

    LoadCases.legacyIDsToNames = New List(Of String)
    For i = 0 To legacyIDsToNames.Count - 1
      LoadCases.legacyIDsToNames.Add(legacyIDsToNames(i))
    Next
   
    LoadCases.ViewChanges = ViewChanges

    Return LoadCases
  End Function

  ''' <summary>
  ''' Each incoming case gets a unique name here, is deep copied and is appended to the numbered
  ''' list, so it is numbered after the existing cases. Its node properties are then cleared and
  ''' rebuilt from the incoming ones with nodeOffset applied, so the unshifted copies do not survive
  ''' alongside the shifted ones.
  ''' </summary>
  Public Sub MergeFrom(ByVal incomingLoadCases As LoadCaseCollection, ByVal nodeOffset As Integer)
    For Each oldLCname As String In incomingLoadCases.Items.Keys
      ViewChanges.Manager = True
      Dim newLCname As String = FixName(oldLCname)
      Items.Add(newLCname, incomingLoadCases.Items(oldLCname).DeepCopy)
      legacyIDsToNames.Add(newLCname)
      Items(newLCname).NodeProperties.Clear()
      Items(newLCname).NodeProperties.MergeFrom(incomingLoadCases.Items(oldLCname).NodeProperties, nodeOffset)
    Next
  End Sub

  ''' <summary>
  ''' Returns the name actually stored, which can differ from lcName, so callers must use the
  ''' returned value to address the new case.
  ''' </summary>
  Public Function Add(ByVal lcName As String) As String
    ViewChanges.Manager = True
    Dim newLCname As String = FixName(lcName)
    Items.Add(newLCname, New LoadCase)
    legacyIDsToNames.Add(newLCname)
    Return newLCname
  End Function

  Private Function FixName(ByVal candidateName As String) As String
    ' A blank name becomes "Load Case N", where N is one past the current count, e.g. "Load Case
    ' 3" when two cases exist. The result is still made unique, so a user-named case with that
    ' name is not clobbered.
    If candidateName.Trim = "" Then candidateName = "Load Case " & legacyIDsToNames.Count + 1
    Return UniqueName(candidateName, legacyIDsToNames)
  End Function

  Public ReadOnly Property Names() As System.Collections.IEnumerable
    Get
      Return Items.Keys
    End Get
  End Property

  Public Function Count() As Integer
    Return Items.Count
  End Function

  ''' <summary>
  ''' Unknown names are ignored.
  ''' </summary>
  Public Sub Delete(ByVal lcName As String)
    If Items.ContainsKey(lcName) Then
      ViewChanges.Manager = True
      ' The bound uses Items' count, which still equals the list length because Items.Remove runs
      ' afterwards. The match is overwritten by the last name and the tail is dropped, so the last
      ' case takes the deleted number: deleting A from A, B, C leaves C, B, and C becomes number
      ' 1.
      For i = 0 To Count() - 1
        If legacyIDsToNames(i) = lcName Then
          legacyIDsToNames(i) = legacyIDsToNames(Count() - 1)
          legacyIDsToNames.RemoveAt(Count() - 1)
          Exit For
        End If
      Next


      Items.Remove(lcName)
      ' Deleting the active case leaves nothing active and forces a redraw and a mesh rebuild.
      If _ActiveLCname = lcName Then
        ViewChanges.Graphics = True
        ViewChanges.Mesh = True
        ActiveLCname = ""
      End If
    End If
  End Sub

  ''' <summary>
  ''' Returns the final name, or "" when oldName is unknown. The case keeps its number because its
  ''' slot in the numbered list is overwritten in place.
  ''' </summary>
  Public Function Rename(ByVal oldName As String, ByVal newName As String) As String
    If Items.ContainsKey(oldName) Then
      ViewChanges.Manager = True
      ' A name that cleans up to oldName keeps it; any other is checked against a list that still
      ' holds oldName.
      Dim newLCname As String = If(UniqueName(newName, New String() {}) = oldName, oldName, FixName(newName))
      ' Assigning before removing moves the same LoadCase object to the new key. When the names
      ' match, this is a plain rewrite and the removal is skipped.
      Items(newLCname) = Items(oldName)
      If newLCname <> oldName Then Items.Remove(oldName)

      For i = 0 To Count() - 1
        If legacyIDsToNames(i) = oldName Then legacyIDsToNames(i) = newLCname
      Next

      ' Writes the backing field, so renaming the active case raises no graphics or mesh flag.
      If _ActiveLCname = oldName Then _ActiveLCname = newLCname

      Return newLCname
    Else
      Return ""
    End If
  End Function

  '  ADAPTERS: these provides the node features for one load case.
  '            please the add appropriate data feed

  Public Function GetFirstNodeProperty(ByVal LCname As String) As NodePropertyCollection.APointLoad
    LoadCaseForIterator = LCname
    ' An unknown name yields an entry whose Type is Invalid; its other fields keep their default
    ' values.
    If Items.ContainsKey(LoadCaseForIterator) Then
      Return Items(LoadCaseForIterator).NodeProperties.GetFirst()
    Else
      Dim EmptyItem As NodePropertyCollection.APointLoad
      EmptyItem.Type = PointLoadType.Invalid
      Return EmptyItem
    End If
  End Function

  ''' <summary>
  ''' Continues over whichever case the last GetFirstNodeProperty call selected.
  ''' </summary>
  Public Function GetNextNodeProperty() As NodePropertyCollection.APointLoad
    Return Items(LoadCaseForIterator).NodeProperties.GetNext()
  End Function

  ''' <summary>
  ''' The getter expects an existing name, while the setter silently ignores unknown names.
  ''' </summary>
  Default Public Property NodePropertyValue(ByVal LCname As String, ByVal NID As Integer, ByVal Type As PointLoadType) As Double
    Get
      Return Items(LCname).NodeProperties(NID, Type)
    End Get
    Set(ByVal Value As Double)
      If Items.ContainsKey(LCname) Then
        Items(LCname).NodeProperties(NID, Type) = Value
      End If
    End Set
  End Property

  Public Sub DeleteNodeProperty(ByVal LCname As String, ByVal NodeID As Integer, ByVal PropType As PointLoadType)
    Items(LCname).NodeProperties.Delete(NodeID, PropType)
  End Sub

  ''' <summary>
  ''' Applied to every case so that node IDs stay consistent across all of them.
  ''' </summary>
  Public Sub ReNumber(ByVal OrigNID As Integer, ByVal NewNID As Integer)
    For Each Lcase As LoadCase In Items.Values
      Lcase.NodeProperties.ReNumber(OrigNID, NewNID)
    Next
  End Sub

  Public Sub DeleteNode(ByVal NID As Integer)
    For Each Lcase As LoadCase In Items.Values
      Lcase.NodeProperties.DeleteNode(NID)
    Next
  End Sub


  ''' <summary>
  ''' Writes the cases in numbered order, each through its own writer.
  ''' </summary>
  Public Sub WriteLimlFileWithoutFieldValues(ByRef Writer As Xml.XmlWriter, ByVal model As ModelData, ByVal fileFormatVersion As LimlFormatVersion)

    For i = 1 To legacyIDsToNames.Count
      Dim LCname As String = legacyIDsToNames(i - 1)
      Items(LCname).WriteLimlFileWithoutFieldValues(Writer, LCname, model, fileFormatVersion)
    Next
  End Sub

  ''' <summary>
  ''' Passes the one-based number i with the name; it is the same number ApplyLoads gives that case.
  ''' </summary>
  Public Sub WriteLimlFileWithFieldValues(ByRef Writer As Xml.XmlWriter, ByVal model As ModelData, ByVal fileFormatVersion As LimlFormatVersion)

    For i = 1 To legacyIDsToNames.Count
      Dim LCname As String = legacyIDsToNames(i - 1)
      Items(LCname).WriteLimlFileWithFieldValues(Writer, LCname, i, model, fileFormatVersion)
    Next
  End Sub

  ''' <summary>
  ''' Format 7 identifies cases by number. A non-zero id maps to the name already at that position,
  ''' so those cases must already exist in that order, and id 0 creates a case with a generated
  ''' name. Format 8 uses the name attribute and creates the case when it is missing. Other formats
  ''' use the name as read. Afterwards the navigator returns to the parent, restoring the caller's
  ''' position.
  ''' </summary>
  Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData, ByVal fileFormatVersion As Integer)
    If xpiter.Current.MoveToChild("loadcase", "") Then
      Do
        Dim lcID As Integer = valint(xpiter.Current.GetAttribute("id", ""))
        Dim lcName As String = xpiter.Current.GetAttribute("name", "")
        If fileFormatVersion = 7 Then
          If lcID <> 0 Then
            lcName = legacyIDsToNames(lcID - 1)
          Else
            lcName = Add("")
          End If
        ElseIf fileFormatVersion = 8 AndAlso lcName <> String.Empty AndAlso Not Items.ContainsKey(lcName) Then
          Add(lcName)
        End If
        Items(lcName).ReadLimlFile(xpiter, namedSelections, model, fileFormatVersion)
      Loop While xpiter.Current.MoveToNext("loadcase", "")
      xpiter.Current.MoveToParent()
    End If
  End Sub

  ''' <summary>
  ''' Every case is queried, with no early exit. The result is also true while this collection's own
  ''' Manager flag is set.
  ''' </summary>
  Public Function DoesItNeedToRefreshManager(ByVal isSolution As Boolean) As Boolean
    Dim doRefresh As Boolean

    For Each LC As LoadCase In Items.Values
      If LC.DoesItNeedToRefreshManager(isSolution) Then doRefresh = True
    Next
    If ViewChanges.Manager Then doRefresh = True

    Return doRefresh
  End Function

  Public Function ManagerTreeNodes(ByVal model As ModelData, ByVal isSolution As Boolean, ByVal solutionModel As ModelData, ByVal namedSelections As NamedSelectionCollection) As List(Of TreeNode)
    Dim ReturnedList As New List(Of TreeNode)

    For Each LCname As String In Names()

      Dim aTreeNode As TreeNode = Items(LCname).ManagerTreeNode(model, Me, LCname, isSolution, solutionModel, namedSelections)

      ReturnedList.Add(aTreeNode)
    Next

    ' Cleared only after all nodes are built, so the collection's flag no longer forces a refresh
    ' until the next edit.
    ViewChanges.Manager = False

    Return ReturnedList
  End Function


  Private _ActiveLCname As String
  Public Property ActiveLCname() As String
    Get
      Return _ActiveLCname
    End Get
    Set(ByVal Value As String)
      ' Only a real change raises the flags, so setting the same name again triggers no redraw.
      If Value <> _ActiveLCname Then
        ViewChanges.Graphics = True
        ViewChanges.Mesh = True
      End If
      _ActiveLCname = Value
    End Set
  End Property

  ''' <summary>
  ''' Throws for numbers outside 1 to the count, e.g. 0 or Count + 1.
  ''' </summary>
  Public Function NameFromNumber(ByVal loadCaseNumber As Integer) As String
    If loadCaseNumber >= 1 And loadCaseNumber <= legacyIDsToNames.Count() Then
      Return legacyIDsToNames(loadCaseNumber - 1)
    Else
      Throw New System.Exception("E629875")
    End If
  End Function

  ''' <summary>
  ''' Each case here is reported with the prefix "LC", its name and a tab. Cases missing from the
  ''' trial set read "Absent", and cases that exist only in the trial set are not reported.
  ''' </summary>
  Public Function CompareSolution(ByVal trialLoadCases As LoadCaseCollection, ByVal numberOfNodes As Integer, ByVal leadingText As String) As String
    Dim ReturnText As New Text.StringBuilder
    For Each LCname As String In Items.Keys
      Dim newText As String
      Dim newLeadingText As String = leadingText & "LC " & LCname & vbTab
      If trialLoadCases.Items.ContainsKey(LCname) Then
        newText = Items(LCname).CompareSolution(trialLoadCases.Items(LCname), numberOfNodes, newLeadingText)
      Else
        newText = newLeadingText & "Absent"
      End If
      ReturnText.Append(newText)
    Next
    Return ReturnText.ToString()
  End Function

  ''' <summary>
  ''' Returns False, the Boolean default, when the name is unknown.
  ''' </summary>
  Public Function NodePropertyExists(ByVal lcName As String, ByVal NID As Integer, ByVal Type As PointLoadType) As Boolean
    If Items.ContainsKey(lcName) Then
      Return Items(lcName).NodeProperties.Exists(NID, Type)
    End If
  End Function

  Public Sub GenerateElementValues(ByVal Model As ModelData, ByVal thermalStrainTempCommonLoadCase As ThermalStrain)
    For Each LC As LoadCase In Items.Values
      ' Each case gets its own copy, so changes made while generating one case's values do not
      ' carry into the next.
      Dim thermalStrainTempThisLoadCase As ThermalStrain = thermalStrainTempCommonLoadCase.DeepCopy
      LC.GenerateElementValues(Model, thermalStrainTempThisLoadCase)
    Next
  End Sub

  ''' <summary>
  ''' Unlike NodePropertyValue, an unknown name throws in both the getter and the setter.
  ''' </summary>
  Public Property NodeFieldValue(ByVal LCname As String, ByVal fieldValue As FieldValueType, ByVal NodeID As Integer) As Double
    Get
      If Items.ContainsKey(LCname) Then
        Return Items(LCname)(fieldValue, NodeID)
      Else
        Throw New System.Exception("E698134")
      End If
    End Get
    Set(ByVal Value As Double)
      If Items.ContainsKey(LCname) Then
        Items(LCname)(fieldValue, NodeID) = Value
      Else
        Throw New System.Exception("E698134")
      End If
    End Set
  End Property


  Public Property ElementFieldValue(ByVal LCname As String, ByVal fieldValue As FieldValueType, ByVal elemID As Integer, ByVal localNode As Integer) As Double
    Get
      If Items.ContainsKey(LCname) Then
        Return Items(LCname).ElementFieldValue(fieldValue, elemID, localNode)
      Else
        Throw New System.Exception("E698135")
      End If
    End Get
    Set(ByVal Value As Double)
      If Items.ContainsKey(LCname) Then
        Items(LCname).ElementFieldValue(fieldValue, elemID, localNode) = Value
      Else
        Throw New System.Exception("E698135")
      End If
    End Set
  End Property

  Public Property GaussPointFieldValue(ByVal LCname As String, ByVal fieldValue As FieldValueType, ByVal elemID As Integer, ByVal gpNo As Integer) As Double
    Get
      If Items.ContainsKey(LCname) Then
        Return Items(LCname).GaussPointFieldValue(fieldValue, elemID, gpNo)
      Else
        Throw New System.Exception("E696375")
      End If
    End Get
    Set(ByVal value As Double)
      If Items.ContainsKey(LCname) Then
        Items(LCname).GaussPointFieldValue(fieldValue, elemID, gpNo) = value
      Else
        Throw New System.Exception("E696775")
      End If
    End Set
  End Property

  Public Sub SetGaussPointCoordinates(ByVal LCname As String, ByVal elemID As Integer, ByVal gpNo As Integer, ByVal x As Double, ByVal y As Double, ByVal z As Double)
    If Items.ContainsKey(LCname) Then
      Items(LCname).SetGaussPointCoordinates(elemID, gpNo, x, y, z)
    Else
      Throw New System.Exception("E965515")
    End If
  End Sub

  Public Property ReactionForce(ByVal LCname As String, ByVal nodeID As Integer, ByVal Type As PointLoadType) As Double
    Get
      Return Items(LCname).ReactionForce(nodeID, Type)
    End Get
    Set(value As Double)
      Items(LCname).ReactionForce(nodeID, Type) = value
    End Set
  End Property

  Public Sub GenerateNodalAveragedFieldValues(ByVal model As ModelData)
    For Each LCase As LoadCase In Items.Values
      LCase.GenerateNodalAveragedFieldValues(model)
    Next
  End Sub

  Public Sub DeleteElementValues()
    For Each LCase As LoadCase In Items.Values
      LCase.DeleteElementValues()
    Next
  End Sub

  Public Sub GenerateVectorMagnitudes()
    For Each LCase As LoadCase In Items.Values
      LCase.GenerateVectorMagnitudes()
    Next
  End Sub

  Public Sub RenderGraphics(ByVal model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal isActive As Boolean)
    ' Only the active case draws, but the graphics flag is cleared either way.
    If Items.ContainsKey(ActiveLCname) Then
      Items(ActiveLCname).RenderGraphics(model, xnaDevice, effect, isActive)
    End If
    ViewChanges.Graphics = False
  End Sub

  Public Sub RenderFieldValues(ByVal model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal forceTextureRebuild As Boolean) Implements IFieldValueGroup.RenderGraphics
    If Items.ContainsKey(ActiveLCname) Then
      ' A pending graphics change forces a texture rebuild even when the caller did not request
      ' one.
      Items(ActiveLCname).RenderFieldValues(model, xnaDevice, effect, forceTextureRebuild Or ViewChanges.Graphics)
    End If
    ViewChanges.Graphics = False
  End Sub

  Public Sub RenderColorKey(ByRef Display As ViewSettings, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect)
    If Items.ContainsKey(ActiveLCname) Then
      Items(ActiveLCname).RenderColorKey(Display, xnaDevice, effect)
    End If
  End Sub

  ''' <summary>
  ''' Any pending graphics or mesh change forces a render. Otherwise the active case decides, and
  ''' with no active case the result is false.
  ''' </summary>
  Public Function DoesItNeedToRenderGraphics() As Boolean
    If ViewChanges.Graphics Or ViewChanges.Mesh Then Return True
    Return (Items.ContainsKey(ActiveLCname) AndAlso Items(ActiveLCname).DoesItNeedToRenderGraphics())
  End Function

  Public Sub ApplyLoads(ByVal equations As ISolvable, ByVal model As ModelData)
    ' Numbers come from the numbered list, so each case is passed the same number it is written
    ' with.
    For LCnumber = 1 To Count()
      Dim LCname As String = NameFromNumber(LCnumber)
      Items(LCname).ApplyLoads(model, equations, LCnumber)
    Next
  End Sub

  Public Function FieldValueTypes() As System.Collections.Generic.IEnumerable(Of FieldValueType) Implements IFieldValueGroup.FieldValueTypes
    ' Used as a set; the values are ignored, and the keys form the union of field types across all
    ' cases, with no duplicates.
    Dim fieldTypes As New Dictionary(Of FieldValueType, Integer)
    For Each lCase As LoadCase In Me.Items.Values()
      For Each field As FieldValueType In lCase.FieldValueTypes()
        fieldTypes(field) = 0
      Next
    Next
    Return fieldTypes.Keys()
  End Function

  Public Function ActiveNodeValue(ByVal fieldValue As FieldValueType, ByVal nodeId As Integer) As Double Implements IFieldValueGroup.ActiveNodeValue
    If Items.ContainsKey(ActiveLCname) Then
      Return Items(ActiveLCname)(fieldValue, nodeId)
    Else
      ' NaN signals that no case is active.
      Return LisaConstants.NaN
    End If
  End Function

  Public Function ActiveElementValue(ByVal fieldValue As FieldValueType, ByVal elemId As Integer, ByVal localNode As Integer) As Double Implements IFieldValueGroup.ActiveElementValue
    If Items.ContainsKey(ActiveLCname) Then
      Return Items(ActiveLCname).ElementFieldValue(fieldValue, elemId, localNode)
    Else
      Return LisaConstants.NaN
    End If
  End Function

  Public Function DoesItNeedToRebuildMesh(ByVal isDeformed As Boolean) As Boolean Implements IFieldValueGroup.DoesItNeedToRebuildMesh
    ' A pending mesh change matters only when the display is deformed.
    Return ViewChanges.Mesh And isDeformed
  End Function

  Public Sub RebuiltMesh() Implements IFieldValueGroup.RebuiltMesh
    ViewChanges.Mesh = False
  End Sub

  Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection)
    For Each LCase As LoadCase In Items.Values
      LCase.NamedSelectionWasDeleted(deletedNamedSelection)
    Next
  End Sub

  ''' <summary>
  ''' Column 1 gets the header. For each requested case held here, the case fills its columns from
  ''' columnOffset + 1. The case name is then written into Max(NumberOfAnyNodes, 1) rows after the
  ''' previous last row, so even with 0 nodes one row is labelled. Returns 2 in every case.
  ''' </summary>
  Public Function FillTable(ByVal table As TableData, ByVal columnOffset As Integer) As Integer Implements IFieldValueGroup.FillTable
    table(1) = "Load case"
    For Each lcName As String In table.Options.GetLoadCases()
      If Items.ContainsKey(lcName) Then
        Dim oldNumberOfRows As Integer = table.NumberOfRows
        Items(lcName).FillTable(table, columnOffset + 1)
        For i As Integer = 1 To Math.Max(table.Options.NumberOfAnyNodes(), 1)
          table.StringValueAt(oldNumberOfRows + i, 1) = lcName
        Next
      End If
    Next
    Return 2
  End Function

  Public Function MaximumDisplacement(ByVal XFieldValue As FieldValueType, ByVal YFieldValue As FieldValueType, ByVal ZFieldValue As FieldValueType) As Double Implements IFieldValueGroup.MaximumDisplacement
    ' 0 when no case is active.
    If Items.ContainsKey(ActiveLCname) Then
      Return Items(ActiveLCname).MaximumDisplacement(XFieldValue, YFieldValue, ZFieldValue)
    Else
      Return 0
    End If
  End Function

  Public Function ActiveFieldValueType() As FieldValueType Implements IFieldValueGroup.ActiveFieldValueType
    ' NotSet when no case is active.
    If Items.ContainsKey(ActiveLCname) Then
      Return Items(ActiveLCname).ActiveFieldValueType()
    Else
      Return FieldValueType.NotSet
    End If
  End Function

End Class
