''' <summary>
''' Holds the choice of what a results table covers, namely modes, load cases, time range,
''' components, named selections, field values and display flags, and saves and restores it as XML
''' elements. Dictionaries whose values are always zero act as sets, so adding the same key twice
''' keeps one entry. InitializeNodesElements must run against a model before GetElementNodes,
''' GetNodes or NumberOfAnyNodes give results, since it rebuilds the element-node and node sets from
''' the selected components and named selections. DeepCopy builds an instance with fresh collections
''' holding the same keys.
''' </summary>
Friend Class TableOptions
      Public Function DeepCopy() As TableOptions
          Dim ret As TableOptions = New TableOptions
          ret.ElementValues = Me.ElementValues
          ret.ShowMaterials = Me.ShowMaterials
          ret.ShowNodeCoordinates = Me.ShowNodeCoordinates
          ' Sets are rebuilt key by key so that adding to the copy's collections never changes
          ' this instance.
          For Each mode As Integer In Modes.Keys
              ret.Modes(mode) = 0
          Next mode
          For Each loadCase As String In LoadCases.Keys
              ret.LoadCases(loadCase) = 0
          Next loadCase
          ret.StartTime = StartTime
          ret.EndTime = EndTime
          For Each component As String In ComponentNames.Keys
              ret.ComponentNames(component) = 0
          Next component
          For Each selName As String In NamedSelectionNames.Keys
              ret.NamedSelectionNames(selName) = 0
          Next selName
          For Each item As Integer In ElementNodes.Keys
              ' Each element gets its own new inner list, so the copy shares no local-node list
              ' with the original.
              ret.ElementNodes(item) = New SortedList(Of Integer, Integer)()
              For Each value As Integer In ElementNodes(item).Keys
                  ret.ElementNodes(item).Add(value, 0)
              Next value
          Next item
          For Each fieldValue As FieldValueType In FieldValues.Keys
              ret.FieldValues(fieldValue) = 0
          Next fieldValue
          For Each nodeNo As Integer In Nodes.Keys
              ret.Nodes(nodeNo) = 0
          Next nodeNo
          ret.SaveOnSolveFileName = Me.SaveOnSolveFileName
          Return ret
      End Function

  Public Sub AddMode(ByVal modeNo As Integer)
    ' Assigning through the indexer makes a repeated key a no-op, whereas Dictionary.Add would
    ' throw on a duplicate.
    Modes(modeNo) = 0
      End Sub

      Public Sub AddLoadCase(ByVal loadCase As String)
          LoadCases(loadCase) = 0
      End Sub

      Public Sub AddComponent(ByVal name As String)
          ComponentNames(name) = 0
      End Sub

      Public Sub AddNamedSelection(ByVal name As String)
          NamedSelectionNames(name) = 0
      End Sub

      Public Sub AddFieldValue(ByVal fieldValue As FieldValueType)
          FieldValues(fieldValue) = 0
      End Sub

      Private Sub AddElementNode(ByVal elemID As Integer, ByVal localNode As Integer)
          ' The inner sorted list is created on the first local node recorded for an element.
          If Not ElementNodes.ContainsKey(elemID) Then ElementNodes(elemID) = New SortedList(Of Integer, Integer)
          ElementNodes(elemID)(localNode) = 0
      End Sub

      Public Function NumberOfAnyNodes() As Integer
          Dim ret As Integer
          ' Counts element and local-node pairs when element values are chosen, otherwise distinct
          ' global nodes; two elements sharing one node, each with four local nodes recorded, give
          ' 8 pairs but 7 nodes.
          If ElementValues Then
              For Each node As ElementNode In GetElementNodes()
                  ret += 1
              Next node
          Else
              For Each node As Integer In GetNodes()
                  ret += 1
              Next node
          End If
          Return ret
      End Function

      Public Sub InitializeNodesElements(ByVal model As ModelData)
          ' Clearing first keeps repeated calls from piling up results of earlier selections.
          ElementNodes.Clear()
          For elemID As Integer = 1 To model.NEGESGlobal
              ' Every local node of an element whose component name is selected is recorded.
              If ComponentNames.ContainsKey(model.Components.Name(model.element(elemID).ComponentID)) Then
                  For localNode As Integer = 1 To model.element(elemID).EType
                      AddElementNode(elemID, localNode)
                  Next localNode
              End If
          Next elemID
          For Each selName As String In NamedSelectionNames.Keys
              Dim namedSelection As INamedSelection = model.NamedSelections.GetByName(selName)
              ' For each node in the selection, the code records each local position at which a
              ' connected element refers to that node, since one element can reach the node only
              ' through specific local positions.
              For Each nodeID As Integer In model.NamedSelections.NodesInSelection(model, False, False, namedSelection)
                  For Each elemID As Integer In model.ElementsConnectedToNode(nodeID)
                      For localNode As Integer = 1 To model.element(elemID).EType
                          If model.element(elemID)(localNode) = nodeID Then
                              AddElementNode(elemID, localNode)
                          End If
                      Next localNode
                  Next elemID
              Next nodeID
              For Each face As AFace In model.NamedSelections.FacesInSelection(namedSelection)
                  For localNode As Integer = 1 To model.element(face.ElemID).NumFaceNodes(face.FaceID)
                      ' The face's node position is turned into the element's local node number
                      ' before it is recorded.
                      AddElementNode(face.ElemID, model.element(face.ElemID).FaceAnyNode(localNode, face.FaceID))
                  Next localNode
              Next face
              ' Elements in the selection contribute all their local nodes.
              For Each elemID As Integer In model.NamedSelections.ElementsInSelection(model, False, False, namedSelection)
                  For localNode As Integer = 1 To model.element(elemID).EType
                      AddElementNode(elemID, localNode)
                  Next localNode
              Next elemID
          Next selName
          ' The global node set is derived from the element nodes just gathered; nodes shared by
          ' several elements collapse into one key.
          Nodes.Clear()
          For Each elemID As Integer In ElementNodes.Keys
              For Each localNode As Integer In ElementNodes(elemID).Keys
                  Nodes(model.element(elemID)(localNode)) = 0
              Next localNode
          Next elemID
      End Sub

      Public Function GetElementNodes() As IEnumerable(Of ElementNode)
          Dim ret As List(Of ElementNode) = New List(Of ElementNode)
          For Each elemID As Integer In ElementNodes.Keys
              For Each localNode As Integer In ElementNodes(elemID).Keys
                  ret.Add(New ElementNode(elemID, localNode))
              Next localNode
          Next elemID
          ' Sorting uses the default comparison of ElementNode, so the order does not depend on
          ' dictionary insertion order.
          ret.Sort()
          Return ret
      End Function

      Public Function GetNodes() As IEnumerable(Of Integer)
          ' The key collections are returned directly, so callers see later changes, and changing
          ' a set while a caller enumerates it makes that enumeration throw.
          Return Nodes.Keys
      End Function

      Public Function GetComponentNames() As IEnumerable(Of String)
          Return ComponentNames.Keys
      End Function

      Public Function GetNamedSelectionNames() As IEnumerable(Of String)
          Return NamedSelectionNames.Keys
      End Function

      Public Function GetModes() As IEnumerable(Of Integer)
          Return Modes.Keys
      End Function

      Public Function GetLoadCases() As IEnumerable(Of String)
          Return LoadCases.Keys
      End Function

      Public Function GetFieldValues() As IEnumerable(Of FieldValueType)
          Return FieldValues.Keys
      End Function

      Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter)
          For Each M As Integer In Modes.Keys
              Writer.WriteElementString("mode", M)
          Next M
          For Each L As String In LoadCases.Keys
              Writer.WriteElementString("loadcase", L)
          Next L
          ' A zero start or end time is left out, and reading restores it as zero only because the
          ' field starts at zero.
          If StartTime <> 0.0 Then Writer.WriteElementString("timefrom", StartTime)
          If EndTime <> 0.0 Then
              ' This end time is written as an empty element, which ReadLimlFile maps back to the
              ' same value.
              If EndTime = 1.0633823966279327E+37 Then
                  Writer.WriteElementString("timeto", "")
              Else
                  Writer.WriteElementString("timeto", EndTime)
              End If
          End If
          For Each C As String In ComponentNames.Keys
              Writer.WriteElementString("component", C)
          Next C
          For Each S As String In NamedSelectionNames.Keys
              Writer.WriteElementString("namedselection", S)
          Next S
          For Each F As FieldValueType In FieldValues.Keys
              Writer.WriteElementString("fieldvalue", FieldValueShortName(F))
          Next F
          ' Flags are written as empty elements whose presence alone means true.
          If ElementValues Then
              Writer.WriteElementString("elementvalues", "")
          End If
          If ShowMaterials Then
              Writer.WriteElementString("materials", "")
          End If
          If ShowNodeCoordinates Then
              Writer.WriteElementString("coordinates", "")
          End If
          ' In Visual Basic a string equal to Nothing also compares equal to "", so neither writes
          ' the element.
          If SaveOnSolveFileName <> "" Then
              Writer.WriteStartElement("saveonsolve", "")
              Writer.WriteAttributeString("filename", "", SaveOnSolveFileName)
              Writer.WriteEndElement()
          End If
      End Sub

      Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
          ' Walks the children of the current node in any order, ignoring unknown names; values
          ' are added to the existing sets without clearing them, and flags are only ever set to
          ' true.
          If xpiter.Current.MoveToFirstChild Then
              Do
                  Select Case xpiter.Current.Name
                      Case "mode"
                          AddMode(valint(xpiter.Current.Value))
                      Case "loadcase"
                          AddLoadCase(xpiter.Current.Value)
                      Case "timefrom"
                          StartTime = valdbl(xpiter.Current.Value)
                      Case "timeto"
                          If xpiter.Current.Value = "" Then
                              EndTime = 1.0633823966279327E+37
                          Else
                              EndTime = valdbl(xpiter.Current.Value)
                          End If
                      Case "component"
                          AddComponent(xpiter.Current.Value)
                      Case "namedselection"
                          AddNamedSelection(xpiter.Current.Value)
                      Case "fieldvalue"
                          AddFieldValue(FieldValueFromShortName(xpiter.Current.Value))
                      Case "elementvalues"
                          ElementValues = True
                      Case "materials"
                          ShowMaterials = True
                      Case "coordinates"
                          ShowNodeCoordinates = True
                      Case "saveonsolve"
                          SaveOnSolveFileName = xpiter.Current.GetAttribute("filename", "")
                  End Select
              Loop While xpiter.Current.MoveToNext
              ' Returns the navigator to the parent so that its position is the same as before the
              ' call.
              xpiter.Current.MoveToParent()
          End If
      End Sub

      Public ElementValues As Boolean
      Public ShowMaterials As Boolean
      Public ShowNodeCoordinates As Boolean
      ''' <summary>
      ''' Keys are the chosen mode numbers; all values are zero.
      ''' </summary>
      Private Modes As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)
      Private LoadCases As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)
      Public StartTime As Double
      Public EndTime As Double
      Private ComponentNames As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)
      Private NamedSelectionNames As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)
      Private FieldValues As Dictionary(Of FieldValueType, Integer) = New Dictionary(Of FieldValueType, Integer)
      Public SaveOnSolveFileName As String
      ''' <summary>
      ''' Element ID to the sorted set of its chosen local node numbers, filled by
      ''' InitializeNodesElements.
      ''' </summary>
      Private ElementNodes As Dictionary(Of Integer, SortedList(Of Integer, Integer)) = New Dictionary(Of Integer, SortedList(Of Integer, Integer))
      ''' <summary>
      ''' Sorted set of global node numbers derived from ElementNodes.
      ''' </summary>
      Private Nodes As SortedList(Of Integer, Integer) = New SortedList(Of Integer, Integer)
  End Class
