''' <summary>
''' Holds one temperature history together with the ids of all nodes that share it exactly.
''' </summary>
Class GroupOfNodesWithSameTemperatures
    Public Temperatures As TimeStepTemperatures
    Public Nodes As List(Of Integer)

    Public Sub New()
        Temperatures = New TimeStepTemperatures()
        Nodes = New List(Of Integer)
    End Sub
End Class
