''' <summary>
''' Holds a node's moment history as X, Y and Z dictionaries keyed by time step, and converts them
''' into one moment property. Add creates each dictionary when its axis first gets a value and
''' overwrites repeated steps. Types other than the three moment axes are ignored.
''' </summary>
Class TimeStepMoments
    Private MomX As Dictionary(Of Integer, Double)
    Private MomY As Dictionary(Of Integer, Double)
    Private MomZ As Dictionary(Of Integer, Double)

    Public Sub Add(ByVal nodePropertyType As PointLoadType, ByVal timeStep As Integer, ByVal value As Double)
        Select Case nodePropertyType
            Case PointLoadType.MomX
                If MomX Is Nothing Then
                    MomX = New Dictionary(Of Integer, Double)
                End If
                MomX(timeStep) = value
            Case PointLoadType.MomY
                If MomY Is Nothing Then
                    MomY = New Dictionary(Of Integer, Double)
                End If
                MomY(timeStep) = value
            Case PointLoadType.MomZ
                If MomZ Is Nothing Then
                    MomZ = New Dictionary(Of Integer, Double)
                End If
                MomZ(timeStep) = value
        End Select
    End Sub

    Public Sub Convert(ByVal selectionProperties As SelectionPropertyCollection, ByVal timeStepSize As Double, ByVal namedSelection As INamedSelection)
        ' An axis with no values reaches spMoment as Nothing.
        selectionProperties.Add(New spMoment(MomX, MomY, MomZ, timeStepSize, namedSelection))
    End Sub
End Class
