' Mesh-editing routines on a ModelData: two node-driven transition refinements for four-node
' quadrilaterals, a conversion that replaces volume elements with shell elements built on their
' faces, and a custom subdivision. TwoRef and ThreeRef share one pattern: mark the chosen nodes in
' a Boolean table indexed by node ID, pick a template number from which of each QUAD4's four
' corners are marked, apply it through Templates.ApplyTemplate, then pass the touched elements and
' the element count taken before any change to MergeByElements. RefineCustom follows the same
' order around SubdivideOneElement: record the count, change the elements, then merge.
' ConvertVolumesToShells adds all its new elements first and deletes the source volumes only at
' the end.
Imports System.Windows.Forms
Imports System.Math


Partial Friend Class MeshTools

#Region " NumOperation "

    ''' <summary>
    ''' A QUAD4 with at least one marked corner gets exactly one template, since the fifteen
    ''' non-empty corner patterns map to fifteen different template numbers. An element with no
    ''' marked corner is left alone and is not queued for merging. Elements of any other shape are
    ''' never examined.
    ''' </summary>
    Public Shared Sub TwoRef(ByVal model As ModelData, ByVal nodes As List(Of Integer))
        '-------------------------------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' grouping in to twos all given nodes and break adjoined elements with transition templates
        ''' </summary>
        ''' <param name="model">ModelData</param>
        ''' <param name="nodes">[list of integer] list of nodes that need to be grouped in to pairs and adjoined elements to be broken with
        ''' transition templates</param>
        ''' <remarks>
        ''' </remarks>
        '-------------------------------------------------------------------------------------------------------------------------
        Dim ListOfElementsToMerge As New List(Of Integer)
        Dim ElementID As Integer
        Dim nodeState1, nodeState2, nodeState3, nodeState4 As Boolean
        Dim lastElement As Integer

        ' Slots run from 0 to NNGESGlobal, one per node ID, so a listed node ID outside that range
        ' throws IndexOutOfRangeException. Duplicate IDs in the list just set the same flag again.
        Dim bNode(model.NNGESGlobal) As Boolean
        For Each nodeID As Integer In nodes
            bNode(nodeID) = True
        Next

        ' Recorded before ApplyTemplate can change the element count, and handed to
        ' MergeByElements together with the queued IDs.
        lastElement = model.NEGESGlobal

        ' A VB For loop evaluates its upper bound once, so elements added while the loop runs are
        ' not visited by it.
        For ElementID = 1 To model.NEGESGlobal
            If (model.Element(ElementID).Shape = ShapeType.QUAD4) Then
                ' Element(ID)(k) gives the global node ID at corner k, which is then looked up in
                ' the mark table.
                nodeState1 = bNode(model.Element(ElementID)(1))
                nodeState2 = bNode(model.Element(ElementID)(2))
                nodeState3 = bNode(model.Element(ElementID)(3))
                nodeState4 = bNode(model.Element(ElementID)(4))
                ' The element is queued before its template is chosen; because every non-empty
                ' pattern has a template, the queue holds exactly the elements that get one.
                If nodeState1 Or nodeState2 Or nodeState3 Or nodeState4 Then
                    ListOfElementsToMerge.Add(ElementID)
                End If

                ' When corner 1 is marked, all eight combinations of corners 2 to 4 are tested.
                ' Example: if only corners 1 and 3 are marked, the pattern is Not 2, 3, Not 4,
                ' which gives template 16.
                If nodeState1 Then
                    ' The GoTo skips the remaining tests once a template is applied. The flags
                    ' were read before ApplyTemplate ran, so any change it makes to the element
                    ' cannot alter the choice.
                    If nodeState2 And nodeState3 And nodeState4 Then Templates.ApplyTemplate(model, ElementID, 6) : GoTo EndCaseElement
                    If Not nodeState2 And Not nodeState3 And Not nodeState4 Then Templates.ApplyTemplate(model, ElementID, 9) : GoTo EndCaseElement
                    If nodeState2 And Not nodeState3 And Not nodeState4 Then Templates.ApplyTemplate(model, ElementID, 12) : GoTo EndCaseElement
                    If Not nodeState2 And Not nodeState3 And nodeState4 Then Templates.ApplyTemplate(model, ElementID, 15) : GoTo EndCaseElement
                    If Not nodeState2 And nodeState3 And Not nodeState4 Then Templates.ApplyTemplate(model, ElementID, 16) : GoTo EndCaseElement
                    If nodeState2 And nodeState3 And Not nodeState4 Then Templates.ApplyTemplate(model, ElementID, 18) : GoTo EndCaseElement
                    If Not nodeState2 And nodeState3 And nodeState4 Then Templates.ApplyTemplate(model, ElementID, 20) : GoTo EndCaseElement
                    If nodeState2 And Not nodeState3 And nodeState4 Then Templates.ApplyTemplate(model, ElementID, 21) : GoTo EndCaseElement
                Else
                    ' When corner 1 is unmarked, seven combinations are covered; the all-unmarked
                    ' case matches none and falls through to the label. Example: an element with
                    ' corners (10, 11, 12, 13) and nodes {11} has only corner 2 marked, which
                    ' gives template 8.
                    If nodeState2 And Not nodeState3 And Not nodeState4 Then Templates.ApplyTemplate(model, ElementID, 8) : GoTo EndCaseElement
                    If Not nodeState2 And nodeState3 And Not nodeState4 Then Templates.ApplyTemplate(model, ElementID, 10) : GoTo EndCaseElement
                    If Not nodeState2 And Not nodeState3 And nodeState4 Then Templates.ApplyTemplate(model, ElementID, 11) : GoTo EndCaseElement
                    If nodeState2 And nodeState3 And Not nodeState4 Then Templates.ApplyTemplate(model, ElementID, 13) : GoTo EndCaseElement
                    If Not nodeState2 And nodeState3 And nodeState4 Then Templates.ApplyTemplate(model, ElementID, 14) : GoTo EndCaseElement
                    If nodeState2 And Not nodeState3 And nodeState4 Then Templates.ApplyTemplate(model, ElementID, 17) : GoTo EndCaseElement
                    If nodeState2 And nodeState3 And nodeState4 Then Templates.ApplyTemplate(model, ElementID, 19) : GoTo EndCaseElement
                End If
EndCaseElement:
            End If
        Next
        ' Called once after the whole sweep, with the touched element IDs in ascending order.
        MergeByElements(model, ListOfElementsToMerge, lastElement)

    End Sub

    ''' <summary>
    ''' Follows the same marking, queueing and merge sequence as TwoRef, but with templates 22 to
    ''' 36. The choice branches first on corner 1, then on corner 2, then on corners 3 and 4.
    ''' </summary>
    Public Shared Sub ThreeRef(ByVal model As ModelData, ByVal nodes As List(Of Integer))
        '-------------------------------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' grouping and breaking adjoined elements with transition templates
        ''' </summary>
        ''' <param name="model">ModelData</param>
        ''' <param name="nodes">[list of integer] list of nodes that need to be grouped in to three and adjoined elements
        ''' to be broken structred elements with transition templates</param>
        ''' <remarks>
        ''' </remarks>
        '-------------------------------------------------------------------------------------------------------------------------
        Dim ListOfElementsToMerge As New List(Of Integer)
        Dim elementID As Integer
        Dim nodeState1, nodeState2, nodeState3, nodeState4 As Boolean
        Dim lastElement As Integer

        ' The same sizing rule as in TwoRef applies: every node ID in the list must lie between 0
        ' and NNGESGlobal.
        Dim bNode(model.NNGESGlobal) As Boolean
        For Each nodeID As Integer In nodes
            bNode(nodeID) = True
        Next

        lastElement = model.NEGESGlobal

        For elementID = 1 To model.NEGESGlobal
            If (model.Element(elementID).Shape = ShapeType.QUAD4) Then
                nodeState1 = bNode(model.Element(elementID)(1))
                nodeState2 = bNode(model.Element(elementID)(2))
                nodeState3 = bNode(model.Element(elementID)(3))
                nodeState4 = bNode(model.Element(elementID)(4))
                If nodeState1 Or nodeState2 Or nodeState3 Or nodeState4 Then
                    ListOfElementsToMerge.Add(elementID)
                End If

                ' Corners 1 and 2 split the cases into four groups, each over the combinations of
                ' corners 3 and 4. Every group covers all four combinations except the one where
                ' corners 1 and 2 are both unmarked. Example: corners 1, 2 and 4 marked with 3
                ' unmarked gives template 36.
                If nodeState1 Then
                    If nodeState2 Then
                        '2
                        If nodeState3 And nodeState4 Then Templates.ApplyTemplate(model, elementID, 26) : GoTo EndCaseElement
                        '12
                        If Not nodeState3 And Not nodeState4 Then Templates.ApplyTemplate(model, elementID, 28) : GoTo EndCaseElement
                        '124
                        If nodeState3 And Not nodeState4 Then Templates.ApplyTemplate(model, elementID, 33) : GoTo EndCaseElement
                        '127
                        If Not nodeState3 And nodeState4 Then Templates.ApplyTemplate(model, elementID, 36) : GoTo EndCaseElement
                    Else
                        '23
                        If Not nodeState3 And Not nodeState4 Then Templates.ApplyTemplate(model, elementID, 23) : GoTo EndCaseElement
                        '13
                        If Not nodeState3 And nodeState4 Then Templates.ApplyTemplate(model, elementID, 27) : GoTo EndCaseElement
                        '13
                        If nodeState3 And Not nodeState4 Then Templates.ApplyTemplate(model, elementID, 32) : GoTo EndCaseElement
                        '123
                        If nodeState3 And nodeState4 Then Templates.ApplyTemplate(model, elementID, 35) : GoTo EndCaseElement
                    End If
                Else
                    ' With corner 1 unmarked and corner 2 marked, the four combinations of corners
                    ' 3 and 4 map to templates 22, 29, 31 and 34.
                    If nodeState2 Then
                        If Not nodeState3 And Not nodeState4 Then Templates.ApplyTemplate(model, elementID, 22) : GoTo EndCaseElement
                        '24
                        If nodeState3 And Not nodeState4 Then Templates.ApplyTemplate(model, elementID, 29) : GoTo EndCaseElement
                        '27
                        If Not nodeState3 And nodeState4 Then Templates.ApplyTemplate(model, elementID, 31) : GoTo EndCaseElement
                        '237
                        If nodeState3 And nodeState4 Then Templates.ApplyTemplate(model, elementID, 34) : GoTo EndCaseElement
                    Else
                        '34
                        If nodeState3 And Not nodeState4 Then Templates.ApplyTemplate(model, elementID, 24) : GoTo EndCaseElement
                        '37
                        If Not nodeState3 And nodeState4 Then Templates.ApplyTemplate(model, elementID, 25) : GoTo EndCaseElement
                        '347
                        If nodeState3 And nodeState4 Then Templates.ApplyTemplate(model, elementID, 30) : GoTo EndCaseElement
                    End If
                End If
' Reached by every GoTo, and also by the all-unmarked pattern, which has no template and leaves
' the element unchanged.
EndCaseElement:
            End If
        Next
        ' The queue and the element count captured before the sweep go to the merge in a single
        ' call.
        MergeByElements(model, ListOfElementsToMerge, lastElement)
    End Sub

    ''' <summary>
    ''' Only elements whose IsVolume is true are collected and later deleted; any other elements in
    ''' elementList are left as they are. Each face returned for the collected volumes becomes a new
    ''' element of matching shape and node order. Faces whose shape is not Tri3, Tri6, Quad4 or
    ''' Quad8 produce nothing.
    ''' </summary>
    Public Shared Sub ConvertVolumesToShells(ByVal model As ModelData, ByVal elementList As IEnumerable(Of Integer))
        '-------------------------------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' replacing cells with surface elements
        ''' </summary>
        ''' <param name="model"></param>
        ''' <param name="elementList"></param>
        ''' <remarks>
        ''' </remarks>
        '-------------------------------------------------------------------------------------------------------------------------
        Dim ccsAreShells As Boolean
        Dim volumesList As New List(Of AFace)
        Dim volumeSidesList As New List(Of Integer)
        Dim FaceList As ArrayList
        Dim volume As Integer
        Dim face As AFace

        For Each element As Integer In elementList
            If model.Element(element).IsVolume Then
                volumeSidesList.Add(element)
            End If
        Next

        ' The faces are searched among the collected volumes only. Each returned item is converted
        ' to AFace by the For Each below, so an item of another type would throw
        ' InvalidCastException.
        FaceList = model.FindOutSideFaces(volumeSidesList)

        For Each face In FaceList
            ' The flag is reset for each face, so a face of an unlisted shape adds no element and
            ' updates no selections.
            ccsAreShells = False

            ' FaceAnyNode(k, FaceID) gives a local node position within the element, and indexing
            ' the element with it yields the global node ID. The new element therefore reuses
            ' existing nodes instead of creating new ones.
            Select Case model.Element(face.ElemID).FaceShape(face.FaceID)
                Case FaceShapeType.Tri3
                    ccsAreShells = True
                    model.AddElement(ShapeType.TRI3, New Integer() {model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(1, face.FaceID)), _
                            model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(2, face.FaceID)), _
                            model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(3, face.FaceID))})
                Case FaceShapeType.Tri6
                    ccsAreShells = True
                    model.AddElement(ShapeType.TRI6, New Integer() {model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(1, face.FaceID)), _
                            model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(2, face.FaceID)), _
                            model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(3, face.FaceID)), _
                            model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(4, face.FaceID)), _
                            model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(5, face.FaceID)), _
                            model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(6, face.FaceID))})
                Case FaceShapeType.Quad4
                    ccsAreShells = True
                    model.AddElement(ShapeType.QUAD4, New Integer() {model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(1, face.FaceID)), _
                            model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(2, face.FaceID)), _
                            model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(3, face.FaceID)), _
                            model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(4, face.FaceID))})
                Case FaceShapeType.Quad8
                    ccsAreShells = True
                    model.AddElement(ShapeType.QUAD8, New Integer() {model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(1, face.FaceID)), _
                            model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(2, face.FaceID)), _
                            model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(3, face.FaceID)), _
                            model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(4, face.FaceID)), _
                            model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(5, face.FaceID)), _
                            model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(6, face.FaceID)), _
                            model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(7, face.FaceID)), _
                            model.Element(face.ElemID)(model.Element(face.ElemID).FaceAnyNode(8, face.FaceID))})
            End Select
            'NamedSelections
            If ccsAreShells Then
                ' This relies on AddElement having just made the new element number NEGESGlobal.
                ' The new element takes the component of the volume its face came from.
                model.Element(model.NEGESGlobal).ComponentId = model.Element(face.ElemID).ComponentId
                volumesList.Clear()
                volumesList.Add(New AFace(model.NEGESGlobal, 5))

                'main part
                model.NamedSelections.IfHasFaceThenAddFace(face, New AFace(model.NEGESGlobal, 5))
                ' Selections holding the original face gain face 5 of the new element, and
                ' selections holding the source volume gain the new element itself. The Current
                ' variants are updated in the same way.
                model.NamedSelections.IfHasFaceThenAddFaceCurrent(face, New AFace(model.NEGESGlobal, 5), False)

                model.NamedSelections.IfHasElementThenAddElement(face.ElemID, model.NEGESGlobal)
                model.NamedSelections.IfHasElementThenAddElementCurrent(face.ElemID, model.NEGESGlobal)
            End If
        Next
        ' Deletion waits until every face is processed, because building each new element reads
        ' the source volume's node data. A volume listed twice in elementList appears twice in the
        ' list passed here.
        model.DeleteElements(volumeSidesList, True)
    End Sub

#End Region 'NumOperation()

#Region " Refining "

    ''' <summary>
    ''' Each listed element is subdivided with the same NR, NS, NT and GradR, GradS, GradT values,
    ''' and the whole list is then merged in a single call.
    ''' </summary>
    Public Shared Sub RefineCustom(ByVal Model As ModelData, ByVal elements As IEnumerable(Of Integer), ByVal NR As Integer, ByVal NS As Integer, ByVal NT As Integer, ByVal GradR As Double, ByVal GradS As Double, ByVal GradT As Double)
        ' The count is captured before any subdivision and later passed to MergeByElements
        ' alongside the original element list.
        Dim CurrentElementLast As Integer = Model.NEGESGlobal
        For Each EID As Integer In elements
            SubdivideOneElement(Model, EID, NR, NS, NT, GradR, GradS, GradT)
        Next
        ' The elements sequence is enumerated a second time here, so the merge receives the IDs
        ' that were requested rather than the IDs that subdivision created.
        Lisa8.MeshTools.MergeByElements(Model, elements, CurrentElementLast)
    End Sub

#End Region 'Refining

End Class 'MeshTools
