''' <summary>
''' The class a client program creates by ProgId: it builds, saves and opens models and reads results.
''' </summary>
Public Class LisaCodeTests
    Inherits TestBase

    Private Const Cube As String = CubeNodes & "<elset>" & Hexahedron & "</elset>"

    <Fact>
    Public Sub BuildsSavesAndOpensModel()
        Dim lisa As New LisaCode
        For Each z In {0, 1}
            lisa.AddNode(0, 0, z) : lisa.AddNode(1, 0, z) : lisa.AddNode(1, 1, z) : lisa.AddNode(0, 1, z)
        Next
        Assert.Equal(1, lisa.AddElement8(LisaCode.Shape.Hex8, 1, 2, 3, 4, 5, 6, 7, 8))
        Dim saved = Path.Combine(Folder, "built.liml")
        lisa.SaveAs(saved)

        Dim client As New LisaCode
        client.Open(saved)
        Assert.Equal(8, client.NumberOfNodes())
        Assert.Equal(1, client.NumberOfElements())
        Assert.Equal(8, client.ElementNumberOfNodes(1))
        Assert.Equal(7, client.ElementNode(1, 7))
        Assert.Equal(1.0, client.Z(7))
    End Sub

    ''' <summary>
    ''' Each group holds node 7's Z displacement for two steps (0.1, then 0.5); step 2 is asked for.
    ''' Field values have one set only. Node 1 has no value, which the client reads as 0.
    ''' </summary>
    <Theory>
    <InlineData("<node nid=""7"" displz=""0.5"" />")>
    <InlineData("<mode id=""1"" angularfrequency=""3""><node nid=""7"" displz=""0.1"" /></mode><mode id=""2"" angularfrequency=""4""><node nid=""7"" displz=""0.5"" /></mode>")>
    <InlineData("<loadcase name=""A""><node nid=""7"" displz=""0.1"" /></loadcase><loadcase name=""B""><node nid=""7"" displz=""0.5"" /></loadcase>")>
    <InlineData("<timestep id=""1"" time=""1""><node nid=""7"" displz=""0.1"" /></timestep><timestep id=""2"" time=""2""><node nid=""7"" displz=""0.5"" /></timestep>")>
    Public Sub ReadsNodeValueOfActiveResultGroup(ByVal results As String)
        Dim lisa As New LisaCode
        lisa.Open(WriteFile("solved.liml", "<liml8><analysis type=""S30"" />" & Cube &
            "<solution><analysis type=""S30"" />" & Cube & "<results>" & results & "</results></solution></liml8>"))
        Assert.Equal(0.5, lisa.NodeValue(7, LisaCode.FieldValue.DisplacementZ, 2))
        Assert.Equal(0.0, lisa.NodeValue(1, LisaCode.FieldValue.DisplacementZ, 2))
    End Sub

    <Fact>
    Public Sub AddElement8RefusesShapeOfMoreThanEightNodes()
        Dim lisa As New LisaCode
        For i = 1 To 20
            lisa.AddNode(i, 0, 0)
        Next
        Assert.Equal(0, lisa.AddElement8(LisaCode.Shape.Hex20, 1, 2, 3, 4, 5, 6, 7, 8))
        Assert.Equal(0, lisa.NumberOfElements())
    End Sub
End Class
