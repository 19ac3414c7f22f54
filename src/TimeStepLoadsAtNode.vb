''' <summary>
''' Holds a node's force history as separate X, Y and Z dictionaries keyed by time step, and
''' converts them into one force property. Add creates each axis dictionary when that axis first
''' receives a value and overwrites repeated steps. Types other than the three force axes are
''' ignored.
''' </summary>
Class TimeStepLoadsAtNode
    Private ForceX As Dictionary(Of Integer, Double)
    Private ForceY As Dictionary(Of Integer, Double)
    Private ForceZ As Dictionary(Of Integer, Double)

    Public Sub Add(ByVal nodePropertyType As PointLoadType, ByVal timeStep As Integer, ByVal value As Double)
        Select Case nodePropertyType
            Case PointLoadType.ForceX
                If ForceX Is Nothing Then
                    ForceX = New Dictionary(Of Integer, Double)
                End If
                ForceX(timeStep) = value
            Case PointLoadType.ForceY
                If ForceY Is Nothing Then
                    ForceY = New Dictionary(Of Integer, Double)
                End If
                ForceY(timeStep) = value
            Case PointLoadType.ForceZ
                If ForceZ Is Nothing Then
                    ForceZ = New Dictionary(Of Integer, Double)
                End If
                ForceZ(timeStep) = value
        End Select
    End Sub

    Public Sub Convert(ByVal selectionProperties As SelectionPropertyCollection, ByVal timeStepSize As Double, ByVal namedSelection As INamedSelection)
        ' An axis that never received a value is passed as Nothing, and one property is added even
        ' if only one axis was set.
        selectionProperties.Add(New spForce(ForceX, ForceY, ForceZ, timeStepSize, namedSelection))
    End Sub
End Class
