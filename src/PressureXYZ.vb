''' <summary>
''' Holds a pressure given as separate X, Y and Z components in global directions, independent of
''' face orientation. It converts that pressure into nodal forces on selected faces or into display
''' arrows. Storage, time lookup, XML, graphing and editor controls are delegated to a single
''' LoadVector field. ApplyLoads reads the time-independent components and ApplyLoadsAtTime reads
''' the components at a given time. Both feed ApplyToFaces, which scales them by each face's area
''' before distributing them over the element's nodes.
''' </summary>
Friend Class PressureXYZ
    Implements IPressure

    Private VectorValue As LoadVector

    Sub New()
        VectorValue = New LoadVector(False)
    End Sub
    Sub New(ByVal timeStepListX As System.Collections.Generic.Dictionary(Of Integer, Double), _
        ByVal timeStepListY As System.Collections.Generic.Dictionary(Of Integer, Double), _
        ByVal timeStepListZ As System.Collections.Generic.Dictionary(Of Integer, Double), _
        ByVal timeStepSize As Double)
        VectorValue = New LoadVector(timeStepListX, timeStepListY, timeStepListZ, timeStepSize, False, False)
    End Sub
    Sub New(ByVal pressureX As Double, ByVal pressureY As Double, ByVal pressureZ As Double)
        VectorValue = New LoadVector(pressureX, pressureY, pressureZ, False)
    End Sub

    Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
        VectorValue = New LoadVector(xpiter, False)
    End Sub

    Sub New(ByVal UiEditData As System.Collections.Generic.IList(Of LoadComponentEditor))
        VectorValue = New LoadVector(UiEditData, False)
    End Sub

    Function DeepCopy() As IPressure Implements IPressure.DeepCopy
        Dim copy As New PressureXYZ()
        copy.VectorValue = VectorValue.DeepCopy
        Return copy
    End Function

    Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter) Implements IPressure.WriteLimlFile
        VectorValue.WriteLimlFile(Writer)
    End Sub

    Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, _
                ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double, _
                ByVal namedSelection As INamedSelection) Implements IPressure.ApplyLoads
        ApplyToFaces(model, equations, loadCaseId, VectorValue.getXtimeless(), VectorValue.getYtimeless(), _
                     VectorValue.getZtimeless(), namedSelection)
    End Sub

    Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, _
        ByVal time As Double, ByVal namedSelection As INamedSelection) Implements IPressure.ApplyLoadsAtTime
        ' As on the normal-pressure path, time-dependent loads are always applied to load case 1.
        ApplyToFaces(model, equations, 1, VectorValue.getXatTime(time), VectorValue.getYatTime(time), _
                     VectorValue.getZatTime(time), namedSelection)
    End Sub

    Private Sub ApplyToFaces(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, _
                ByVal pressureX As Double, ByVal pressureY As Double, ByVal pressureZ As Double, _
                ByVal namedSelection As INamedSelection)
        Dim elem As ElementWrapper, area As Double, face As AFace, localLoadVector() As Double, node As Integer

        For Each face In model.NamedSelections.FacesInSelection(namedSelection)
            elem = model.Element(face.ElemID)

            ' The face area turns the per-area components into a total force for the face, with
            ' the model's axisymmetric flag passed to AreaOfFace. For example, an area of 2 with
            ' pressureX = 5 gives a total X force of 10.
            area = elem.AreaOfFace(face.FaceID, model.IsAxisymmetric)

            ' No sign flip is applied here, unlike the normal-pressure path, so the components act
            ' exactly in the given global directions. The result is indexed per element node like
            ' the normal-pressure load vector.
            localLoadVector = ElementMatrices.LoadVectorGeneralForce(elem, face.FaceID, area * pressureX, _
                                                                     area * pressureY, area * pressureZ)

            ' Same layout as the normal-pressure path: three entries per node, with node n at
            ' (n-1)*3+1 to (n-1)*3+3 and EType used as the node count.
            For node = 1 To elem.EType
                equations.ApplyLoad(elem.Links(node), PointLoadType.ForceX, localLoadVector((node - 1) * 3 + 1), loadCaseId)
                equations.ApplyLoad(elem.Links(node), PointLoadType.ForceY, localLoadVector((node - 1) * 3 + 2), loadCaseId)
                equations.ApplyLoad(elem.Links(node), PointLoadType.ForceZ, localLoadVector((node - 1) * 3 + 3), loadCaseId)
            Next
        Next
    End Sub

    Sub ShowGraph(ByVal label As String) Implements IPressure.ShowGraph
        VectorValue.ShowGraph(label, 0, Double.PositiveInfinity)
    End Sub

    Function UiEditControls(ByVal allowTimeDependence As Boolean) As System.Collections.Generic.IList(Of LoadComponentEditor) _
        Implements IPressure.UiEditControls
        Return VectorValue.UiEditControls(allowTimeDependence, False)
    End Function

    Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, _
        ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, _
        ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, _
        ByVal namedSelection As INamedSelection, _
        ByVal time As Double) Implements IPressure.Render
        Dim listOfFaces As List(Of AFace), listOfVector As List(Of Microsoft.Xna.Framework.Vector3)
        Dim vector3 As Microsoft.Xna.Framework.Vector3, selectedFace As AFace

        ' Only face selections are drawn; other selection types produce no arrows.
        If namedSelection.MatchesType(SelectionType.Faces) Then

            listOfFaces = New List(Of AFace)
            listOfVector = New List(Of Microsoft.Xna.Framework.Vector3)

            For Each selectedFace In namedSelection.Faces
                listOfFaces.Add(selectedFace)

                ' The vector depends only on time, not on the face, so every face in the selection
                ' gets the same direction. It is built from the pressure components themselves
                ' rather than from a face normal. The components are evaluated again for each face
                ' and cast to Single for XNA.
                vector3.X = CSng(VectorValue.getXatTime(time))
                vector3.Y = CSng(VectorValue.getYatTime(time))
                vector3.Z = CSng(VectorValue.getZatTime(time))

                listOfVector.Add(vector3)
            Next

            'The arrows can DT intersect with the elements
            effect.LightingEnabled = False
            Direct3D.RenderAVertexBuffer(xnaDevice, effect, _
                Direct3D.CreateWireframeArrows(Display, model, xnaDevice, listOfFaces, listOfVector), _
                Microsoft.Xna.Framework.Graphics.PrimitiveType.LineList, False)
            ' Lighting is restored after the arrows are drawn, so later rendering through the
            ' shared effect is lit as before.
            effect.LightingEnabled = True
        End If
    End Sub
End Class
