' Stores one double per element and Gauss point (up to 27 per element) in a grid that grows on
' demand, with the same read, write, copy and range rules as the per-element-node store. It also
' draws the values as coloured markers. Render turns lighting off, gets a vertex buffer from
' MakeGaussianPoints, draws it as a triangle list and disposes it. MakeGaussianPoints builds one
' hexagon template, then places a copy at every Gauss point of each visible element, coloured by
' where its value falls in the range the field-value collection supplies.
#Region "Imports"

Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Graphics

#End Region

Friend Class GaussPointFieldValue
    Implements IFieldValueThing

    ''' <summary>
    ''' Indexed (GpNo, elemID), with slot 0 of each dimension unused. The element id is last so that
    ''' ReDim Preserve can grow it.
    ''' </summary>
    Private Values(,) As Double
    Private MaxElemID As Integer
    Private _MaxAndMin As New MaxAndMinClass

    Sub New()
        Dim elem As Integer
        Dim FirstGaussianPoint As Integer

        ReDim Values(27, 100)
        For elem = 1 To UBound(Values, 2)
            For FirstGaussianPoint = 1 To 27
                Values(FirstGaussianPoint, elem) = 1.0633823966279327E+37
            Next
        Next
    End Sub


    Public ReadOnly Property MaxAndMin() As MaxAndMinClass Implements IFieldValueThing.MaxAndMin
        Get
            Return _MaxAndMin
        End Get
    End Property

    Default Public Property Value(ByVal elemID As Integer, ByVal GpNo As Integer) As Double
        Get
            ' Ids above the highest written one return the fill constant without indexing. GpNo
            ' must stay within 0 to 27.
            If elemID > MaxElemID Then Return 1.0633823966279327E+37
            Return Values(GpNo, elemID)
        End Get
        Set(ByVal newValue As Double)

            Dim elem As Integer
            Dim OrigNoElements As Integer
            Dim i As Integer

            If elemID > UBound(Values, 2) Then
                OrigNoElements = UBound(Values, 2)
                ' Writing element 150 into 100 columns grows the grid to (150 + 10) * 2 = 320
                ' columns and fills columns 101 to 320 with the constant.
                ReDim Preserve Values(27, (elemID + 10) * 2)
                For elem = OrigNoElements + 1 To UBound(Values, 2)
                    For i = 1 To 27
                        Values(i, elem) = 1.0633823966279327E+37
                    Next
                Next
            End If

            MaxElemID = Math.Max(elemID, MaxElemID)
            ' Every write, overwrites included, can only widen the auto range.
            _MaxAndMin.AddingValue(newValue)

            Values(GpNo, elemID) = newValue

        End Set
    End Property

    Public Function DeepCopy() As GaussPointFieldValue

        Dim copy As New GaussPointFieldValue

        copy.Values = CType(Values.Clone, Double(,))
        copy.MaxElemID = Me.MaxElemID
        copy._MaxAndMin = Me._MaxAndMin.DeepCopy

        Return copy

    End Function

    Public Function Count() As Integer Implements IFieldValueThing.Count

        Return MaxElemID

    End Function

    Public Function ManagerTreeNode(ByVal theFieldValue As FieldValueClass, ByVal fieldValues As FieldValueCollection, ByVal fieldValue As FieldValueType) As TreeNode Implements IFieldValueThing.ManagerTreeNode

        ' The number passed here is 3; the node and element stores pass 1 and 2 in the same
        ' position.
        Return New ManagerCustomTreeNode("Gauss point values" _
            , New FieldValueThingOperations(theFieldValue _
            , 3 _
            , Me _
            , fieldValues _
            , fieldValue _
            ) _
        )

    End Function

    Public Sub Render(ByVal model As ModelData _
                     , ByRef Display As ViewSettings _
                     , ByVal xnaDevice As GraphicsDevice _
                     , ByRef effect As BasicEffect _
                     , ByVal gaussPointInfo As Dictionary(Of Integer, GaussPointInfoOneElement) _
                     , ByVal sourceOfMinAndMax As FieldValueCollection)

        Dim vbuf As VertexBuffer

        'Scene, nodes, elements displayed transparently

        effect.LightingEnabled = False

        ' Lighting stays off only for this draw and is switched back on afterwards. The buffer is
        ' built anew on each call and disposed once drawn.
        vbuf = MakeGaussianPoints(Display, model, xnaDevice, gaussPointInfo, sourceOfMinAndMax)
        Direct3D.RenderAVertexBuffer(xnaDevice, effect, vbuf, PrimitiveType.TriangleList, False)
        If vbuf IsNot Nothing Then vbuf.Dispose()

        effect.LightingEnabled = True

    End Sub

    Private Function MakeGaussianPoints(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal xnaDevice As GraphicsDevice _
    , ByVal gaussPointInfo As Dictionary(Of Integer, GaussPointInfoOneElement) _
        , ByVal sourceOfMinAndMax As FieldValueCollection) As VertexBuffer

        ' Each marker is four triangles, so pointsOnCircle vertices (12) are copied per Gauss
        ' point.
        Const pointsOnCircle As Integer = 12
        Dim minMaxGaussianPoints As Direct3D.VertexPositionNormalColor()

        Dim triangleData(pointsOnCircle) As Direct3D.VertexPositionNormalColor

        Dim totalTriangles As Integer
        Dim endIndex As Integer
        Dim totalGpts As Integer

        Dim iEle As Integer
        Dim nodeNo As Integer
        Dim triangleNo As Integer

        Dim gptNo As Integer
        Dim quadNo As Integer

        Dim theMin As Double
        Dim theMax As Double

        Dim gptIndex As Integer
        Dim colorr As Integer

        'want something like this
        '     .4.........
        '     ....3.......
        '  ..........1.... 2
        '   ....5...
        '......6...........
        '   8....      7

        Dim vbuf As VertexBuffer
        Dim points(2) As Direct3D.VertexPositionNormalColor

        Dim center As Microsoft.Xna.Framework.Vector3

        ' Sizes the vertex array: totalTriangles ends as the number of Gauss points on visible
        ' elements, later multiplied by 12 vertices. gaussPointInfo needs an entry for every
        ' visible element id up to MaxElemID, or the dictionary lookup throws.
        totalTriangles = 0
        For iEle = 1 To MaxElemID
            If Model.Element(iEle).Visible() Then
                totalTriangles += gaussPointInfo(iEle).Count
            End If
        Next

        ReDim minMaxGaussianPoints((totalTriangles * pointsOnCircle) - 1)
        endIndex = 0

        ReDim triangleData(pointsOnCircle)

        ' center is still the zero vector, so this projects the model origin. The template is laid
        ' out in screen units around that point and unprojected afterwards.
        Display.ProjectPoint(center, center)

        ' The four triangles tile a regular hexagon of circumradius 5 with corners at (0, ±5) and
        ' (±4.33, ±2.5), where 4.33 is about 5 × cos 30°.
        For triangleNo = 1 To CInt(pointsOnCircle / 3)
            Select Case triangleNo

                'top right
                Case 1
                    points(0).position.X = CSng(-4.33)
                    points(0).position.Y = CSng(-2.5)
                    points(1).position.X = CSng(0.0)
                    points(1).position.Y = CSng(5.0)
                    points(2).position.X = CSng(4.33)
                    points(2).position.Y = CSng(-2.5)

                'bottom right
                Case 2
                    points(0).position.X = CSng(-4.33)
                    points(0).position.Y = CSng(2.5)
                    points(1).position.X = CSng(0.0)
                    points(1).position.Y = CSng(5.0)
                    points(2).position.X = CSng(-4.33)
                    points(2).position.Y = CSng(-2.5)

                'bottom left
                Case 3
                    points(0).position.X = CSng(4.33)
                    points(0).position.Y = CSng(2.5)
                    points(1).position.X = CSng(4.33)
                    points(1).position.Y = CSng(-2.5)
                    points(2).position.X = CSng(0.0)
                    points(2).position.Y = CSng(5.0)

                'top left
                Case 4

                    points(0).position.X = CSng(0.0)
                    points(0).position.Y = CSng(-5.0)
                    points(1).position.X = CSng(-4.33)
                    points(1).position.Y = CSng(-2.5)
                    points(2).position.X = CSng(4.33)
                    points(2).position.Y = CSng(-2.5)

            End Select

            'scale x and y part of triangle
            Dim scale As Double
            scale = 3
            ' Scaling by 3 / 5 shrinks circumradius 5 to 3; for example, 4.33 becomes about 2.6.
            points(0).position.X = CSng(points(0).position.X * scale / 5)
            points(0).position.Y = CSng(points(0).position.Y * scale / 5)
            points(1).position.X = CSng(points(1).position.X * scale / 5)
            points(1).position.Y = CSng(points(1).position.Y * scale / 5)
            points(2).position.X = CSng(points(2).position.X * scale / 5)
            points(2).position.Y = CSng(points(2).position.Y * scale / 5)

            points(0).position.Z = CSng(0)
            points(1).position.Z = CSng(0)
            points(2).position.Z = CSng(0)


            points(0).position.X += center.X
            points(0).position.Y += center.Y
            points(0).position.Z += center.Z

            points(1).position.X += center.X
            points(1).position.Y += center.Y
            points(1).position.Z += center.Z

            points(2).position.X += center.X
            points(2).position.Y += center.Y
            points(2).position.Z += center.Z

            points(0).normal.Z = 1
            points(1).normal.Z = 1
            points(2).normal.Z = 1


            ' triangleData and endIndex go to Direct3D.MakeLittleTriangle with the three corners.
            ' The loop below reads the first pointsOnCircle entries of triangleData as the
            ' template.
            Direct3D.MakeLittleTriangle(triangleData, endIndex, points(0), points(1), points(2))

        Next

        For triangleNo = 0 To pointsOnCircle - 1
            ' Converts the template from screen space back to model space, so it can be offset by
            ' each Gauss point's model coordinates.
            Display.UnProject(triangleData(triangleNo).position, triangleData(triangleNo).position)
            Display.UnProject(triangleData(triangleNo).normal, triangleData(triangleNo).normal)
            'not sure about normals
        Next

        ' The colour range comes from the collection rather than from this object's own MaxAndMin,
        ' so markers use the scale the collection reports for this display.
        sourceOfMinAndMax.RangeOfFieldValues(Display, theMin, theMax)

        ' endIndex is reused as the write position into the vertex array, so it restarts at 0.
        endIndex = 0
        For iEle = 1 To MaxElemID
            If Model.Element(iEle).Visible() Then

                For gptNo = 1 To gaussPointInfo(iEle).Count

                    'use latest values
                    If theMax - theMin = 0.0# Then
                        ' A zero range would divide by zero, so every marker gets ColorOf(-1,
                        ' False) instead.
                        colorr = Display.ColorOf(-1.0#, False)
                    Else
                        ' Normalises the value into 0 to 1 over the range: with min 10 and max 30,
                        ' a value of 20 maps to 0.5.
                        colorr = Display.ColorOf((Value(iEle, gptNo) - theMin) / (theMax - theMin), True)
                    End If

                    For triangleNo = 0 To pointsOnCircle - 1

                        minMaxGaussianPoints(endIndex) = triangleData(triangleNo)
                        minMaxGaussianPoints(endIndex).color.PackedValue = colorr

                        ' Every template vertex is shifted by the Gauss point's coordinates, so
                        ' all 12 copies share one colour and one location.
                        minMaxGaussianPoints(endIndex).position.X = CSng(minMaxGaussianPoints(endIndex).position.X + gaussPointInfo(iEle).X(gptNo))
                        minMaxGaussianPoints(endIndex).position.Y = CSng(minMaxGaussianPoints(endIndex).position.Y + gaussPointInfo(iEle).Y(gptNo))
                        minMaxGaussianPoints(endIndex).position.Z = CSng(minMaxGaussianPoints(endIndex).position.Z + gaussPointInfo(iEle).Z(gptNo))
                        endIndex += 1

                    Next
                Next
            End If
        Next

        totalGpts = endIndex

        ' When no element is visible the count stays 0 and no buffer is made.
        If totalGpts > 0 Then
            vbuf = New VertexBuffer(xnaDevice, GetType(Direct3D.VertexPositionNormalColor), totalGpts, BufferUsage.None)
            vbuf.SetData(minMaxGaussianPoints)
        Else
            vbuf = Nothing
        End If

        Return vbuf

    End Function

    Public Function CompareSolution(ByVal trialGaussPointValues As GaussPointFieldValue _
                                   , ByVal leadingText As String, ByVal maxAbsVal As Double) As String

        Dim error1 As Double
        Dim factor As Double
        Dim msg As String
        Dim refElemNo As Integer
        Dim refnodeNo As Integer
        Dim anodeNo As Integer
        Dim anElemId As Integer
        Dim aRefValue As Double
        Dim trialRefValue As Double

        error1 = 0.0#
        ' Scans 27 points of each element up to Count and keeps the first largest CompValues
        ' factor. Only the element of that entry is reported, not the point. Returns Nothing when
        ' no factor exceeds zero.
        For anElemId = 1 To Me.Count()
            For anodeNo = 1 To 27
                factor = CompValues(Me.Value(anElemId, anodeNo), trialGaussPointValues.Value(anElemId, anodeNo), maxAbsVal)
                If factor > error1 Then
                    error1 = factor
                    refnodeNo = anElemId
                    aRefValue = Me.Value(anElemId, anodeNo)
                    trialRefValue = trialGaussPointValues.Value(anElemId, anodeNo)
                End If
            Next
        Next

        If error1 > 0 Then
            msg = msg + leadingText + "GP "
            ' The percentage is rounded to four decimals, so a factor of 0.05 prints as 5%.
            msg += Math.Round(error1 * 100, 4) & "% error at element " & refnodeNo.ToString
            msg += " was " & ResultToText(aRefValue)
            msg += ", is now " & ResultToText(trialRefValue)
        End If

        Return msg

    End Function


End Class
