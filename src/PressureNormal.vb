''' <summary>
''' Holds one pressure magnitude that acts along each selected face's normal, and turns it into
''' nodal force loads for the solver or into arrows for display. Storage, time lookup, XML reading
''' and writing, graphing and editor controls are all handed to a single LoadScalar field, whose XML
''' value is tagged "normal". ApplyLoads and ApplyLoadsAtTime differ only in how the magnitude is
''' looked up: one uses the time-independent value, the other the value at a given time. Both then
''' pass it to ApplyToFaces. A positive magnitude acts against the face normal, which is why
''' ApplyToFaces negates it and Render points arrows opposite the normal.
''' </summary>
Friend Class PressureNormal
    Implements IPressure

    Private ScalarValue As LoadScalar

    Sub New()
        ScalarValue = New LoadScalar()
    End Sub

    Sub New(ByVal timeStepList As System.Collections.Generic.Dictionary(Of Integer, Double), ByVal timeStepSize As Double)
        ScalarValue = New LoadScalar(timeStepList, timeStepSize, False)
    End Sub

    Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
        ScalarValue = New LoadScalar(xpiter, "normal")
    End Sub

    Sub New(ByVal UiEditData As System.Collections.Generic.IList(Of LoadComponentEditor))
        ScalarValue = New LoadScalar(UiEditData)
    End Sub
    Sub New(ByVal pressureValue As Double)
        ScalarValue = New LoadScalar(pressureValue)
    End Sub

    ''' <summary>
    ''' Builds a default instance and then overwrites its LoadScalar with the result of
    ''' ScalarValue.DeepCopy, so the scalar the default constructor created is discarded.
    ''' </summary>
    Function DeepCopy() As IPressure Implements IPressure.DeepCopy
        Dim copy As New PressureNormal()
        copy.ScalarValue = ScalarValue.DeepCopy
        Return copy
    End Function

    Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter) Implements IPressure.WriteLimlFile
        ScalarValue.WriteLimlFile(Writer, "normal")
    End Sub

    Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, _
                ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double, _
                ByVal namedSelection As INamedSelection) Implements IPressure.ApplyLoads
        ApplyToFaces(model, equations, loadCaseId, ScalarValue.getValueTimeless(), namedSelection)
    End Sub

    Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, _
        ByVal time As Double, ByVal namedSelection As INamedSelection) Implements IPressure.ApplyLoadsAtTime
        ' Time-dependent loads always go to load case 1; no load case number from the caller is
        ' involved on this path.
        ApplyToFaces(model, equations, 1, ScalarValue.getValueAtTime(time), namedSelection)
    End Sub

    Private Sub ApplyToFaces(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, _
                ByVal pressure As Double, ByVal namedSelection As INamedSelection)
        Dim elemID As Integer, face As AFace, localLoadVector() As Double, node As Integer

        For Each face In model.NamedSelections.FacesInSelection(namedSelection)
            elemID = face.ElemID

            ' The value is negated so a positive pressure acts against the face normal, matching
            ' the arrow direction chosen in Render. The returned vector holds three entries per
            ' element node in X, Y, Z order, starting at index 1.
            localLoadVector = ElementMatrices.LoadVectorForcePerAreaLocal(model, face.ElemID, face.FaceID, -pressure)

            With model.Element(elemID)
                ' EType is used as the element's node count. Node n's components sit at (n-1)*3+1
                ' through (n-1)*3+3, so node 2 reads indices 4, 5 and 6.
                For node = 1 To .EType
                    equations.ApplyLoad(.Links(node), PointLoadType.ForceX, localLoadVector((node - 1) * 3 + 1), loadCaseId)
                    equations.ApplyLoad(.Links(node), PointLoadType.ForceY, localLoadVector((node - 1) * 3 + 2), loadCaseId)
                    equations.ApplyLoad(.Links(node), PointLoadType.ForceZ, localLoadVector((node - 1) * 3 + 3), loadCaseId)
                Next
            End With
        Next
    End Sub

    Sub ShowGraph(ByVal label As String) Implements IPressure.ShowGraph
        ScalarValue.ShowGraph(label, 0, Double.PositiveInfinity)
    End Sub

    Function UiEditControls(ByVal allowTimeDependence As Boolean) As System.Collections.Generic.IList(Of LoadComponentEditor) _
        Implements IPressure.UiEditControls
        Return ScalarValue.UiEditControls(allowTimeDependence, False, "")
    End Function

    Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, _
        ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, _
        ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, _
        ByVal namedSelection As INamedSelection, _
        ByVal time As Double) Implements IPressure.Render
        Dim normalX As Double, normalY As Double, normalZ As Double
        Dim listOfFaces As List(Of AFace), listOfVector As List(Of Microsoft.Xna.Framework.Vector3)
        Dim vector3 As Microsoft.Xna.Framework.Vector3, selectedFace As AFace

        ' Only face selections get arrows; any other selection type draws nothing.
        If namedSelection.MatchesType(SelectionType.Faces) Then

            listOfFaces = New List(Of AFace)
            listOfVector = New List(Of Microsoft.Xna.Framework.Vector3)

            ' Faces come straight from the selection here, whereas ApplyToFaces asks
            ' model.NamedSelections for them. One direction is stored per face in the same order
            ' as listOfFaces, so the two lists stay index-aligned for CreateWireframeArrows.
            For Each selectedFace In namedSelection.Faces
                listOfFaces.Add(selectedFace)

                model.FaceNormal(selectedFace.ElemID, selectedFace.FaceID, normalX, normalY, normalZ)
                ' Zero counts as positive. A value of 0 or more gives an arrow opposite the face
                ' normal, and a negative value gives one along it.
                If ScalarValue.getValueAtTime(time) >= 0 Then
                    vector3.X = -CSng(normalX)
                    vector3.Y = -CSng(normalY)
                    vector3.Z = -CSng(normalZ)
                Else
                    vector3.X = CSng(normalX)
                    vector3.Y = CSng(normalY)
                    vector3.Z = CSng(normalZ)
                End If
                listOfVector.Add(vector3)
            Next

            'The arrows can DT intersect with the elements
            effect.LightingEnabled = False
            Direct3D.RenderAVertexBuffer(xnaDevice, effect, _
                Direct3D.CreateWireframeArrows(Display, model, xnaDevice, listOfFaces, listOfVector), _
                Microsoft.Xna.Framework.Graphics.PrimitiveType.LineList, False)
            ' Lighting is switched back on straight after the draw, so later rendering through the
            ' same effect object is lit as before.
            effect.LightingEnabled = True
        End If
    End Sub

End Class
