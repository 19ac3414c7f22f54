' The client's part only: the program's class is made by ProgId and driven late bound, as a COM
' client drives it. LisaCode builds nodes and elements, so the material, the fixed face and the
' load are written into the saved file before it is opened back.
Module Program
    Sub Main()
        Dim lisa As Object = CreateObject("Lisa8.LisaCode")
        ' A unit cube: nodes 1 to 4 at z = 0, nodes 5 to 8 at z = 1.
        For Each z In {0, 1}
            lisa.AddNode(0, 0, z) : lisa.AddNode(1, 0, z) : lisa.AddNode(1, 1, z) : lisa.AddNode(0, 1, z)
        Next
        lisa.AddElement8(Lisa8.LisaCode.Shape.Hex8, 1, 2, 3, 4, 5, 6, 7, 8)
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "cube.liml")
        lisa.SaveAs(file)

        ' E = 1000 without lateral contraction; hex face 1 (z = 0) is fixed, face 2 (z = 1) carries 100 in Z.
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace("<elset ", "<elset material=""M"" ").Replace("<solution>",
            "<mat mid=""1"" name=""M""><mechanical type=""Isotropic"" youngsmodulus=""1000"" poissonratio=""0"" /></mat>" &
            "<faceselection name=""bottom""><face eid=""1"" faceid=""1"" /></faceselection><fix selection=""bottom"" />" &
            "<faceselection name=""top""><face eid=""1"" faceid=""2"" /></faceselection><force selection=""top""><z>100</z></force><solution>"))

        lisa.Open(file)
        lisa.Solve()
        ' Stress 100 / E 1000 over a height of 1: the top face rises by 0.1.
        Console.WriteLine("Node 7 displacement in Z: " & lisa.NodeValue(7, Lisa8.LisaCode.FieldValue.DisplacementZ, 1))
    End Sub
End Module
