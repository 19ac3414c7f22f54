''' <summary>
''' Gathers point and face loads keyed by time step and turns them into selection properties. Add
''' sorts each node value by type into one of three per-node histories (moments, temperatures,
''' everything else), creating each history on first use. Face values go into a per-face history.
''' Convert creates a node or face selection for each entry and has that history convert itself.
''' Temperatures are first trimmed and grouped, so nodes with identical histories share one
''' selection.
''' </summary>
Class TimeStepLoads
    Private LoadsByNodeId As New Dictionary(Of Integer, TimeStepLoadsAtNode)
    Private LoadsByFaceId As New Dictionary(Of AFace, TimeStepLoadsAtFace)
    Private MomentsByNodeId As New Dictionary(Of Integer, TimeStepMoments)
    Private TemperaturesByNodeId As New Dictionary(Of Integer, TimeStepTemperatures)

    Public Sub Add(ByVal nodeId As Integer, ByVal nodePropertyType As PointLoadType, ByVal timeStep As Integer, ByVal value As Double)
        ' Only moment and temperature types are split off here; any other PointLoadType goes to
        ' TimeStepLoadsAtNode, whose Add ignores types it does not handle.
        If nodePropertyType = PointLoadType.MomX Or nodePropertyType = PointLoadType.MomY Or nodePropertyType = PointLoadType.MomZ Then
            If Not MomentsByNodeId.ContainsKey(nodeId) Then
                MomentsByNodeId(nodeId) = New TimeStepMoments()
            End If
            MomentsByNodeId(nodeId).Add(nodePropertyType, timeStep, value)
        ElseIf nodePropertyType = PointLoadType.Temperature Then
            If Not TemperaturesByNodeId.ContainsKey(nodeId) Then
                TemperaturesByNodeId(nodeId) = New TimeStepTemperatures()
            End If
            TemperaturesByNodeId(nodeId).Add(timeStep, value)
        Else
            If Not LoadsByNodeId.ContainsKey(nodeId) Then
                LoadsByNodeId(nodeId) = New TimeStepLoadsAtNode()
            End If
            LoadsByNodeId(nodeId).Add(nodePropertyType, timeStep, value)
        End If
    End Sub

    ''' <summary>
    ''' A repeated call for the same face, type and time step overwrites the earlier components.
    ''' </summary>
    Public Sub Add(ByVal faceId As AFace, ByVal facePropertyType As FaceThingType, ByVal timeStep As Integer, ByVal component1 As Double, ByVal component2 As Double, ByVal component3 As Double)
        If Not LoadsByFaceId.ContainsKey(faceId) Then
            LoadsByFaceId(faceId) = New TimeStepLoadsAtFace()
        End If
        LoadsByFaceId(faceId).Add(facePropertyType, timeStep, component1, component2, component3)
    End Sub

    Public Sub Convert(ByVal selectionProperties As SelectionPropertyCollection, ByVal timeStepSize As Double, ByVal namedSelections As NamedSelectionCollection, ByVal model As ModelData, ByVal convertTemperatures As Boolean)
        Dim namedSelection As INamedSelection

        ' Force and moment histories get separate selections named after the node, so a node
        ' carrying both appears in two selections.
        For Each nodeId As Integer In LoadsByNodeId.Keys
            namedSelection = namedSelections.AddNodeSelection("Node " & nodeId)
            namedSelections.AddNode(namedSelection, nodeId)
            LoadsByNodeId(nodeId).Convert(selectionProperties, timeStepSize, namedSelection)
        Next

        For Each nodeId As Integer In MomentsByNodeId.Keys
            namedSelection = namedSelections.AddNodeSelection("Node " & nodeId)
            namedSelections.AddNode(namedSelection, nodeId)
            MomentsByNodeId(nodeId).Convert(selectionProperties, timeStepSize, namedSelection)
        Next

        If TemperaturesByNodeId.Count > 0 Then
            Dim groups As New List(Of GroupOfNodesWithSameTemperatures)
            For Each nodeId As Integer In TemperaturesByNodeId.Keys
                'check if there is a transient to a constant temperature
                If TemperaturesByNodeId.ContainsKey(nodeId) Then
                    ' A node with a value at step 0 but none at step 1 and no -100 key loses its
                    ' step-0 entry; -100 is the key TimeStepTemperatures.Convert handles as a
                    ' special case. For example, steps {0, 5} become {5}, while {0} alone becomes
                    ' empty and is dropped below.
                    If TemperaturesByNodeId(nodeId).ContainsTimeStep(0) And Not TemperaturesByNodeId(nodeId).ContainsTimeStep(1) And Not TemperaturesByNodeId(nodeId).ContainsTimeStep(-100) Then
                        TemperaturesByNodeId(nodeId).RemoveTimeStep(0)
                    End If
                End If
            Next
            'check if there is no temperature left
            Dim removeNodes As New List(Of Integer)
            ' Empty histories are collected first and removed in a second loop, because a
            ' Dictionary cannot be changed while its keys are being enumerated.
            For Each nodeId As Integer In TemperaturesByNodeId.Keys
                If TemperaturesByNodeId(nodeId).IsEmpty Then
                    removeNodes.Add(nodeId)
                End If
            Next
            For Each nodeId As Integer In removeNodes
                TemperaturesByNodeId.Remove(nodeId)
            Next
            ' Each node joins the first group whose history matches exactly, or else starts a new
            ' group, so the cost grows with nodes times groups.
            For Each nodeId As Integer In TemperaturesByNodeId.Keys
                Dim foundGrouped As Boolean = False
                For Each groupOfNodesWithSameTemperatures As GroupOfNodesWithSameTemperatures In groups
                    If groupOfNodesWithSameTemperatures.Temperatures.ContainsSameData(TemperaturesByNodeId(nodeId)) Then
                        foundGrouped = True
                        groupOfNodesWithSameTemperatures.Nodes.Add(nodeId)
                        Exit For
                    End If
                Next
                If foundGrouped = False Then
                    Dim newGroup As New GroupOfNodesWithSameTemperatures()
                    ' The group takes the first node's own history object, which replaces the one
                    ' made by the group's constructor; that object is what gets converted for the
                    ' whole group.
                    newGroup.Temperatures = TemperaturesByNodeId(nodeId)
                    newGroup.Nodes.Add(nodeId)
                    groups.Add(newGroup)
                End If
            Next
            For Each newGroup As GroupOfNodesWithSameTemperatures In groups
                ' Grouped temperature selections get an empty name, unlike the per-node selections
                ' above.
                namedSelection = namedSelections.AddNodeSelection("")
                For Each nodeId As Integer In newGroup.Nodes
                    namedSelections.AddNode(namedSelection, nodeId)
                Next
                newGroup.Temperatures.Convert(selectionProperties, timeStepSize, model.NumberOfTimeSteps, namedSelection, convertTemperatures)
            Next
        End If

        For Each faceId As AFace In LoadsByFaceId.Keys
            ' Face histories are not grouped: each face gets its own selection.
            namedSelection = namedSelections.AddFaceSelection("A Face", 0)
            namedSelections.AddFace(namedSelection, faceId)
            LoadsByFaceId(faceId).Convert(selectionProperties, timeStepSize, namedSelection, model)
        Next
    End Sub

End Class
