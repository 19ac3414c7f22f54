''' <summary>
''' Holds one face's load history, keyed by time step, in up to three forms: a local pressure, and
''' global per-area and per-length force components. Add creates the dictionaries for the form it
''' receives on first use and overwrites any value already stored at that time step. Convert turns
''' each form that was filled into its own selection property, all on the same selection.
''' </summary>
Class TimeStepLoadsAtFace
    Private Pressure As Dictionary(Of Integer, Double)
    Private ForcePerAreaX As Dictionary(Of Integer, Double)
    Private ForcePerAreaY As Dictionary(Of Integer, Double)
    Private ForcePerAreaZ As Dictionary(Of Integer, Double)
    Private ForcePerLengthX As Dictionary(Of Integer, Double)
    Private ForcePerLengthY As Dictionary(Of Integer, Double)
    Private ForcePerLengthZ As Dictionary(Of Integer, Double)

    Public Sub Add(ByVal facePropertyType As FaceThingType, ByVal timeStep As Integer, ByVal component1 As Double, ByVal component2 As Double, ByVal component3 As Double)
        Select Case facePropertyType
            Case FaceThingType.ForcePerAreaLocal
                If Pressure Is Nothing Then
                    Pressure = New Dictionary(Of Integer, Double)
                End If
                ' The local form keeps only component1; component2 and component3 are discarded.
                Pressure(timeStep) = component1
            Case FaceThingType.ForcePerAreaGlobal
                ' X, Y and Z are created together, which is why Convert checks only the X
                ' dictionary of each global form.
                If ForcePerAreaX Is Nothing Then
                    ForcePerAreaX = New Dictionary(Of Integer, Double)
                    ForcePerAreaY = New Dictionary(Of Integer, Double)
                    ForcePerAreaZ = New Dictionary(Of Integer, Double)
                End If
                ForcePerAreaX(timeStep) = component1
                ForcePerAreaY(timeStep) = component2
                ForcePerAreaZ(timeStep) = component3
            Case FaceThingType.ForcePerLengthGlobal
                If ForcePerLengthX Is Nothing Then
                    ForcePerLengthX = New Dictionary(Of Integer, Double)
                    ForcePerLengthY = New Dictionary(Of Integer, Double)
                    ForcePerLengthZ = New Dictionary(Of Integer, Double)
                End If
                ForcePerLengthX(timeStep) = component1
                ForcePerLengthY(timeStep) = component2
                ForcePerLengthZ(timeStep) = component3
        End Select

    End Sub

    Public Sub Convert(ByVal selectionProperties As SelectionPropertyCollection, ByVal timeStepSize As Double, ByVal namedSelection As INamedSelection, ByVal model As ModelData)
        If Pressure IsNot Nothing Then
            ' The pressure is negated into a new dictionary, leaving the stored history unchanged;
            ' for example, 5.0 at step 2 is passed on as -5.0.
            Dim newPressure As Dictionary(Of Integer, Double) = New Dictionary(Of Integer, Double)
            Dim timeStep As Integer
            For Each timeStep In Pressure.Keys
                newPressure(timeStep) = -Pressure(timeStep)
            Next
            selectionProperties.Add(New spPressure(newPressure, timeStepSize, namedSelection))
        End If
        If ForcePerLengthX IsNot Nothing Then
            ' The global forms are passed on as stored, with all three component dictionaries.
            selectionProperties.Add(New spLinePressure(ForcePerLengthX, ForcePerLengthY, ForcePerLengthZ, timeStepSize, namedSelection))
        End If
        If ForcePerAreaX IsNot Nothing Then
            selectionProperties.Add(New spPressure(ForcePerAreaX, ForcePerAreaY, ForcePerAreaZ, timeStepSize, namedSelection))
        End If
    End Sub
End Class
