''' <summary>
''' Holds a temperature history keyed by time step and turns it into temperature properties.
''' TimeStepLoads uses ContainsTimeStep, RemoveTimeStep and IsEmpty to trim histories and
''' ContainsSameData to group nodes before calling Convert. The dictionary is created only in Add,
''' so Add must run before the other members. Convert treats the key -100 as a special case and
''' otherwise splits the steps into runs of consecutive integers.
''' </summary>
Class TimeStepTemperatures
    Private Temperature As Dictionary(Of Integer, Double)
    Public Function ContainsSameData(ByVal otherData As TimeStepTemperatures) As Boolean
        If otherData Is Nothing Then
            Return False
        End If

        ' Counts are compared first; together with the key-and-value loop, this makes the match
        ' exact and independent of insertion order.
        If Not otherData.Temperature.Count = Temperature.Count Then
            Return False
        End If

        For Each kvp As KeyValuePair(Of Integer, Double) In Temperature
            If Not otherData.Temperature.ContainsKey(kvp.Key) Then
                Return False
            End If
            If Not otherData.Temperature(kvp.Key) = kvp.Value Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Sub Add(ByVal timeStep As Integer, ByVal value As Double)
        If Temperature Is Nothing Then
            Temperature = New Dictionary(Of Integer, Double)
        End If
        Temperature(timeStep) = value
    End Sub

    Public Sub Convert(ByVal selectionProperties As SelectionPropertyCollection, ByVal timeStepSize As Double, ByVal numberOfTimeSteps As Integer, ByVal namedSelection As INamedSelection, ByVal convertTemperatures As Boolean)
        If Temperature.ContainsKey(-100) Then
            'Special case of transient to constant temperature
            Dim temp0 As Double
            ' When step 0 is missing, the start value becomes 273.15 if convertTemperatures is set
            ' and 0 otherwise; the value at -100 is passed as the second value.
            If Not Temperature.TryGetValue(0, temp0) Then
                If convertTemperatures Then
                    temp0 = 273.15
                Else
                    temp0 = 0
                End If

            End If
            Dim t20 As Double = Temperature.Item(-100)
            selectionProperties.Add(New spTemperature(temp0, t20, timeStepSize, namedSelection))
        Else
            ' Steps are copied into a SortedDictionary so that runs can be found in ascending
            ' order.
            Dim sortedTemps As New SortedDictionary(Of Integer, Double)
            For Each timeStep As Integer In Temperature.Keys
                sortedTemps.Add(timeStep, Temperature.Item(timeStep))
            Next
            Dim previousTimeStep As Integer
            For Each firstFoundTimeStep As Integer In sortedTemps.Keys
                ' Starting one below the smallest step keeps the first step from counting as a
                ' gap.
                previousTimeStep = firstFoundTimeStep - 1
                Exit For
            Next

            Dim iterationTemperatures As Dictionary(Of Integer, Double) = New Dictionary(Of Integer, Double)
            For Each timeStep As Integer In sortedTemps.Keys
                ' For steps 1, 2, 3, 7, 8, spTemperature is built here from 1 to 3 when 7 is
                ' reached, then the dictionary is cleared, and 7 and 8 go to the final call after
                ' the loop.
                If timeStep > previousTimeStep + 1 Then
                    selectionProperties.Add(New spTemperature(iterationTemperatures, timeStepSize, namedSelection))
                    iterationTemperatures.Clear()
                End If
                iterationTemperatures.Add(timeStep, Temperature.Item(timeStep))
                previousTimeStep = timeStep
            Next

            selectionProperties.Add(New spTemperature(iterationTemperatures, timeStepSize, namedSelection))
        End If
    End Sub

    Public Function ContainsTimeStep(ByVal timeStep As Integer) As Boolean
        Return Temperature.ContainsKey(timeStep)
    End Function

    Public Sub RemoveTimeStep(ByVal timeStep As Integer)
        Temperature.Remove(timeStep)
    End Sub

    Public Function IsEmpty() As Boolean
        Return Temperature.Count = 0
    End Function
End Class
