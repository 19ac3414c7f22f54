''' <summary>
''' Writes a finite-element model to a VRML 2.0 UTF-8 text file, one helper per block of scene text.
''' VRMLutf8_F drives the run. It scans node coordinates for bounds and gives each element a color
''' and texture from up to seven From/To/By ranges. It then calls the helpers in a fixed order:
''' HeadLine empties the file, and every later helper takes a FreeFile number, reopens the same path
''' in append mode and closes it again. Element faces and optional wireframes go inside a Transform
''' named Complete, opened by StartTransFormDEF and closed by EndTransform. Sensors, interpolators
''' and ROUTE lines appended after it reach that node only through the DEF names they share
''' (Complete, Sensor, Clock, InterpolatorX/Y/Z, Coord plus element ID).
''' </summary>
Module VReality

    ''' <summary>
    ''' Appends the opening of a named Transform and its children list, so everything appended until
    ''' EndTransform becomes a child. The DEF name is what later ROUTE lines target; VRMLutf8_F
    ''' passes "Complete", the name hard-coded in AddSphereSensor, AddPlaneSensor and the Add_ROUTE
    ''' helpers.
    ''' </summary>
    Public Sub StartTransFormDEF(ByRef VRML_Name As String, ByRef DEFNname As String)

        'Subroutine for starting Transformations
        'All hooked Elements and Objects will declared by DEF

        Dim F As Integer
        ' FreeFile hands out a file number not currently open; Append keeps the text earlier
        ' helpers wrote, and closing before return lets the next helper reopen the same path.
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Append)
        PrintLine(F, "")
        PrintLine(F, "DEF " & DEFNname & " Transform {")
        PrintLine(F, "")
        PrintLine(F, "children [")
        PrintLine(F, "")
        FileClose(F)

    End Sub

    ''' <summary>
    ''' Closes the children list opened by StartTransFormDEF and then writes the Transform's own
    ''' fields, so the two calls must be paired and in that order. Translation is always zero and
    ''' scale always one; the fixed rotation turns the group -0.3 radians about Y, and the three
    ''' arguments only set the center that rotation and scale act around (VRMLutf8_F passes 0, 0,
    ''' 0).
    ''' </summary>
    Public Sub EndTransform(ByRef VRML_Name As String, ByRef Xtransform As Double, ByRef Ytransform As Double, ByRef Ztransform As Double)

        'Subroutine for ending Transformations

        Dim F As Integer
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Append)
        PrintLine(F, "")
        ' This bracket ends the children list; the field lines after it belong to the Transform
        ' itself.
        PrintLine(F, "]")
        PrintLine(F, "")
        PrintLine(F, "translation " & Str(0.0) & " " & Str(0.0) & " " & Str(0.0))
        PrintLine(F, "")
        PrintLine(F, "rotation 0.0 1.0 0.0 -0.3")
        PrintLine(F, "")
        ' Str always uses a period as decimal separator whatever the system locale and reserves a
        ' leading space for the sign of non-negative values, which VRML reads as ordinary
        ' whitespace.
        PrintLine(F, "center " & Str(Xtransform) & " " & Str(Ytransform) & " " & Str(Ztransform))
        PrintLine(F, "")
        PrintLine(F, "scale 1.0 1.0 1.0")
        PrintLine(F, "")
        PrintLine(F, "}")
        PrintLine(F, "")
        FileClose(F)

    End Sub

    ''' <summary>
    ''' Builds the whole file in one pass. The seven From/To/By triples each paint a stepped range
    ''' of element IDs with a color string and texture URL, applied in order 1 to 7, so a later
    ''' range overrides an earlier one on a shared ID. Flags equal to 1 switch on the comment text,
    ''' the wireframe and the X, Y and Z spin routes; TransRotFlag = 1 picks a sphere sensor that
    ''' rotates the model by drag, any other value a plane sensor that moves it. Any runtime error
    ''' jumps to Err_Handler.
    ''' </summary>
    Public Sub VRMLutf8_F(ByVal model As ModelData, ByRef VRML_Name As String, ByRef Backgr As Integer, ByRef LightType As Integer, ByRef GridColor As String, ByRef Transparency As Double, ByRef DrawMesh As Integer, ByRef PointColor As String, ByRef XRotFlag As Integer, ByRef YRotFlag As Integer, ByRef ZRotFlag As Integer, ByRef Kommentar As String, ByRef KomAusgFlag As Integer, ByRef DistanceRate As Double, ByRef From1 As Integer, ByRef To1 As Integer, ByRef By1 As Integer, ByRef MatColor1 As String, ByRef TextureUrl1 As String, ByRef From2 As Integer, ByRef To2 As Integer, ByRef By2 As Integer, ByRef MatColor2 As String, ByRef TextureUrl2 As String, ByRef From3 As Integer, ByRef To3 As Integer, ByRef By3 As Integer, ByRef MatColor3 As String, ByRef TextureUrl3 As String, ByRef From4 As Integer, ByRef To4 As Integer, ByRef By4 As Integer, ByRef MatColor4 As String, ByRef TextureUrl4 As String, ByRef From5 As Integer, ByRef To5 As Integer, ByRef By5 As Integer, ByRef MatColor5 As String, ByRef TextureUrl5 As String, ByRef From6 As Integer, ByRef To6 As Integer, ByRef By6 As Integer, ByRef MatColor6 As String, ByRef TextureUrl6 As String, ByRef From7 As Integer, ByRef To7 As Integer, ByRef By7 As Integer, ByRef MatColor7 As String, ByRef TextureUrl7 As String, ByRef TransRotFlag As Integer, ByRef SpeedVal As Double)

        'Subroutine for writing VRML 2.0 UTF-8 FILE ( OpennCore VRML )
        'The routine draws the Elements and Faces as Meshes and
        On Error GoTo Err_Handler

        ' Connectivity of the current element; slots 1 to 20 are filled for every element and slot
        ' 0 stays unused, so an element can carry at most 20 nodes.
        Dim L(20) As Integer
        Dim ColorNr As String
        Dim TextureNr As String
        ' Per-node coordinates of the current element, filled for indices 1 to EType and passed
        ' whole to ElemToVRML and ElemToVRML2.
        Dim XL(20) As Double
        Dim XAVG As Double
        Dim YL(20) As Double
        Dim YAVG As Double
        Dim ZL(20) As Double
        Dim ZAVG As Double
        Dim ID As Integer
        Dim Z As Integer
        Dim EType As Integer

        ' All fifteen are Double; MaxView and MinView get no explicit start value, so they begin
        ' at zero as every VB.NET local Double does, and the view-range search below builds on
        ' that.
        Dim MaxView, MinView, MaxViewZ, MinViewZ, MaxViewX, MinViewX, MaxViewY, MinViewY, ViewMaxX, ViewMinX, ViewMaxY, ViewMinY, ViewMaxZ, ViewMinZ, ViewRange As Double
        Dim AVGEle() As String
        ' Both arrays run from 0 to NEGESGlobal and are indexed by element ID: AVGEle holds the
        ' diffuse color string written into each element's Material, AVGArray its texture URL.
        ReDim AVGEle(model.NEGESGlobal)
        Dim AVGArray() As String
        ReDim AVGArray(model.NEGESGlobal)

        ' Calculation of geometry
        XAVG = 0
        YAVG = 0
        ZAVG = 0
        ' Maxima start at 0 and minima at 100000000, so a model lying wholly at negative X, Y or Z
        ' still reports a maximum of 0 on that axis, and no minimum ever exceeds 100000000.
        MaxViewX = 0.0#
        MaxViewY = 0.0#
        MaxViewZ = 0.0#

        MinViewX = 100000000.0#
        MinViewY = 100000000.0#
        MinViewZ = 100000000.0#

        ' Calc geometries
        For ID = 1 To model.NNGESGlobal
            ' model(ID, True) is read in the X slot beside YGlobal and ZGlobal for the same node;
            ' each term is divided by the node count before adding, so the running value ends as
            ' the mean coordinate.
            XAVG = XAVG + model(ID, True) / model.NNGESGlobal
            YAVG = YAVG + model.YGlobal(ID, True) / model.NNGESGlobal
            ZAVG = ZAVG + model.ZGlobal(ID, True) / model.NNGESGlobal
            ' The per-axis extremes are used only to size the viewpoint distances further down.
            If MaxViewX < model(ID, True) Then
                MaxViewX = model(ID, True)
            End If
            If MaxViewY < model.YGlobal(ID, True) Then
                MaxViewY = model.YGlobal(ID, True)
            End If
            If MaxViewZ < model.ZGlobal(ID, True) Then
                MaxViewZ = model.ZGlobal(ID, True)
            End If
            If MinViewX > model(ID, True) Then
                MinViewX = model(ID, True)
            End If
            If MinViewY > model.YGlobal(ID, True) Then
                MinViewY = model.YGlobal(ID, True)
            End If
            If MinViewZ > model.ZGlobal(ID, True) Then
                MinViewZ = model.ZGlobal(ID, True)
            End If
        Next ID

        ' Sets default ColorNr
        For ID = 1 To model.NEGESGlobal
            ' Every element starts light grey with no texture entry until a range below overwrites
            ' it; index 0 is never set and never drawn.
            AVGEle(ID) = "0.8 0.8 0.8"
        Next

        ' Sets different colors from view
        Select Case By1
            ' Only a positive step is applied: a zero step would make the For loop run without end
            ' when From does not exceed To. Example: From1 = 2, To1 = 10, By1 = 4 paints elements
            ' 2, 6 and 10. From and To must stay within 0 to NEGESGlobal, otherwise the array
            ' access raises an error that ends the export at Err_Handler.
            Case Is > 0
                For ID = From1 To To1 Step By1
                    AVGEle(ID) = MatColor1
                    AVGArray(ID) = TextureUrl1
                Next
        End Select
        'Sets different colors from view
        Select Case By2
            ' Same rule as range 1; because the ranges run in order, range 2 wins over range 1
            ' wherever their IDs coincide.
            Case Is > 0
                For ID = From2 To To2 Step By2
                    AVGEle(ID) = MatColor2
                    AVGArray(ID) = TextureUrl2
                Next
        End Select
        'Sets different colors from view
        Select Case By3
            ' Range 3 overrides ranges 1 and 2 on any shared element ID.
            Case Is > 0
                For ID = From3 To To3 Step By3
                    AVGEle(ID) = MatColor3
                    AVGArray(ID) = TextureUrl3
                Next
        End Select
        'Sets different colors from view
        Select Case By4
            Case Is > 0
                For ID = From4 To To4 Step By4
                    AVGEle(ID) = MatColor4
                    AVGArray(ID) = TextureUrl4
                Next
        End Select
        'Sets different colors from view
        Select Case By5
            Case Is > 0
                For ID = From5 To To5 Step By5
                    AVGEle(ID) = MatColor5
                    AVGArray(ID) = TextureUrl5
                Next
        End Select
        'Sets different colors from view
        Select Case By6
            Case Is > 0
                For ID = From6 To To6 Step By6
                    AVGEle(ID) = MatColor6
                    AVGArray(ID) = TextureUrl6
                Next
        End Select
        'Sets different colors from view
        Select Case By7
            ' Range 7 runs last, so its color and texture win for every ID it shares with an
            ' earlier range.
            Case Is > 0
                For ID = From7 To To7 Step By7
                    AVGEle(ID) = MatColor7
                    AVGArray(ID) = TextureUrl7
                Next
        End Select

        ' HeadLine must come first: it opens the path in Output mode, which empties any existing
        ' file, and every call after it appends.
        HeadLine(VRML_Name)
        ' NavigationInfo is only written for a positive speed; otherwise the browser keeps its own
        ' navigation defaults, headlight included.
        If SpeedVal > 0.0# Then
            Navigation(VRML_Name, SpeedVal)
        End If
        ' Background and light are written at file top level, before the Complete transform opens,
        ' so neither turns or moves with the model.
        Header(VRML_Name, Backgr)
        Light(VRML_Name, LightType)

        ' Calc ViewPoints
        If DistanceRate > 0.0# Then
            ' Each axis span is |max| + |min| scaled by DistanceRate. Example: X from 0 to 4, Y
            ' from 0 to 2, Z from 0 to 1 and DistanceRate 3 give ViewMaxX 12, ViewMaxY 6 and
            ' ViewMaxZ 3, with the negatives as minima.
            ViewMaxZ = (Math.Abs(MaxViewZ) + Math.Abs(MinViewZ)) * DistanceRate
            ViewMinZ = -(Math.Abs(MaxViewZ) + Math.Abs(MinViewZ)) * DistanceRate
            ViewMaxY = (Math.Abs(MaxViewY) + Math.Abs(MinViewY)) * DistanceRate
            ViewMinY = -(Math.Abs(MaxViewY) + Math.Abs(MinViewY)) * DistanceRate
            ViewMaxX = (Math.Abs(MaxViewX) + Math.Abs(MinViewX)) * DistanceRate
            ViewMinX = -(Math.Abs(MaxViewX) + Math.Abs(MinViewX)) * DistanceRate

            ' Tracing the example: MaxView goes from 0 to 3 on Z and from 3 to 6 on Y, and the X
            ' test (12 < 6) leaves it at 6.
            If ViewMaxZ > MaxView Then
                MaxView = ViewMaxZ
            End If
            If ViewMaxY > MaxView Then
                MaxView = ViewMaxY
            End If
            If ViewMaxX < MaxView Then
                MaxView = ViewMaxX
            End If
            ' MinView starts from MaxView, which is at least 0, and takes the smallest of the
            ' three negatives, so it ends at minus the largest scaled span: -12 in the example.
            MinView = MaxView
            If ViewMinZ < MinView Then
                MinView = ViewMinZ
            End If
            If ViewMinY < MinView Then
                MinView = ViewMinY
            End If
            If ViewMinX < MinView Then
                MinView = ViewMinX
            End If
            ' ViewRange keeps the larger magnitude; MaxView never exceeds the largest scaled span,
            ' so the result is always that span (12 in the example).
            If Math.Abs(MaxView) > Math.Abs(MinView) Then
                ViewRange = Math.Abs(MaxView)
            Else : ViewRange = Math.Abs(MinView)
            End If
            ' All six bounds become plus or minus ViewRange, so every axis viewpoint stands the
            ' same distance from the origin of the coordinates, not from the model's mean
            ' position.
            ViewMaxZ = ViewRange
            ViewMaxY = ViewRange
            ViewMaxX = ViewRange
            ViewMinZ = -ViewRange
            ViewMinY = -ViewRange
            ViewMinX = -ViewRange

            ' Viewpoints are written before any geometry, so the first one in the file is the one
            ' a browser starts with.
            AddViewPoints(VRML_Name, ViewMaxX, ViewMinX, ViewMaxY, ViewMinY, ViewMaxZ, ViewMinZ)
        End If
        ' Write  Text
        If KomAusgFlag = 1 Then
            ' The comment text is appended before the Complete transform opens, so it stays in
            ' place while sensors rotate or move the model.
            TextAusg(Kommentar, VRML_Name)
        End If

        'Start Transform
        StartTransFormDEF(VRML_Name, "Complete")

        ' Draws 3D Bodys.
        For ID = 1 To model.NEGESGlobal
            ' EType acts as the element's node count: it bounds the coordinate loop below and
            ' selects the face and line patterns in both drawing helpers.
            EType = model.Element(ID).EType
            ' All 20 connectivity slots are copied whatever the node count; only the first EType
            ' of them are looked up as coordinates.
            L(1) = model.Element(ID)(1)
            L(2) = model.Element(ID)(2)
            L(3) = model.Element(ID)(3)
            L(4) = model.Element(ID)(4)
            L(5) = model.Element(ID)(5)
            L(6) = model.Element(ID)(6)
            L(7) = model.Element(ID)(7)
            L(8) = model.Element(ID)(8)
            L(9) = model.Element(ID)(9)
            L(10) = model.Element(ID)(10)
            L(11) = model.Element(ID)(11)
            L(12) = model.Element(ID)(12)
            L(13) = model.Element(ID)(13)
            L(14) = model.Element(ID)(14)
            L(15) = model.Element(ID)(15)
            L(16) = model.Element(ID)(16)
            L(17) = model.Element(ID)(17)
            L(18) = model.Element(ID)(18)
            L(19) = model.Element(ID)(19)
            L(20) = model.Element(ID)(20)
            For Z = 1 To EType
                ' L(Z) holds the node ID for local node Z, so XL/YL/ZL entry Z is that node's
                ' position, written out as VRML point index Z - 1.
                XL(Z) = model(L(Z), True)
                YL(Z) = model.YGlobal(L(Z), True)
                ZL(Z) = model.ZGlobal(L(Z), True)

            Next Z
            'Draw element Elements
            ColorNr = AVGEle(ID)
            TextureNr = AVGArray(ID)
            ' Two-node elements get no face set; with DrawMesh = 1 they still show up as a single
            ' line drawn by ElemToVRML2.
            If Not EType = 2 Then
                ElemToVRML(model.Element(ID).Shape, XL, YL, ZL, L, EType, ID, VRML_Name, ColorNr, Transparency, TextureNr)

            End If
            '  Draw Mesh
            If DrawMesh = 1 Then
                ' The wireframe is appended right after the element's faces, inside the same
                ' Complete children list, using PointColor for the nodes and GridColor for the
                ' lines.
                ElemToVRML2(model.Element(ID).Shape, XL, YL, ZL, EType, ID, VRML_Name, GridColor, PointColor)

            End If
        Next ID
        'End of Objects
        EndTransform(VRML_Name, 0, 0, 0)
        ' The animation nodes follow the closed transform at top level and act on the model only
        ' through ROUTE lines that name Complete.
        AddTimeSensor(VRML_Name)
        AddXInterpolator(VRML_Name)
        AddYInterpolator(VRML_Name)
        AddZInterpolator(VRML_Name)
        ' Exactly one drag sensor is written: the sphere sensor routes to Complete.set_rotation,
        ' the plane sensor to Complete.set_translation.
        If TransRotFlag = 1 Then
            AddSphereSensor(VRML_Name)
        Else
            AddPlaneSensor(VRML_Name)
        End If
        ' Each axis flag adds its own three routes; with several flags set, several interpolators
        ' fed by the same Clock all write to Complete.set_rotation.
        If XRotFlag = 1 Then
            Add_ROUTE_X(VRML_Name)
        End If
        If YRotFlag = 1 Then
            Add_ROUTE_Y(VRML_Name)
        End If
        If ZRotFlag = 1 Then
            Add_ROUTE_Z(VRML_Name)
        End If
        ' Exit Sub keeps the normal path from falling into the error handler.
        Exit Sub

' Shows the runtime error's message text; the file keeps whatever was appended before the failure.
Err_Handler: MsgBox("VRML Conversion Error: " & ErrorToString(Err.Number), MsgBoxStyle.Critical)

    End Sub

    ''' <summary>
    ''' Starts a new file: OpenMode.Output creates or truncates the path, and the VRML 2.0 header
    ''' has to be the first line, so this call must precede every appending helper.
    ''' </summary>
    Public Sub HeadLine(ByRef VRML_Name As String)

        'Subroutine for writing VRML 2.0 UTF-8 FILE ( OpennCore VRML )

        Dim F As Integer
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Output)
        PrintLine(F, "#VRML V2.0 utf8")
        FileClose(F)
        ' Write VRML 2.0 UTF-8 FILE Begin


    End Sub

    ''' <summary>
    ''' Appends a NavigationInfo that sets walk mode at SpeedVal and turns the browser headlight
    ''' off, leaving scene lighting to what Light writes.
    ''' </summary>
    Public Sub Navigation(ByRef VRML_Name As String, ByRef SpeedVal As Double)

        'Subroutine for writing VRML 2.0 UTF-8 FILE ( OpennCore VRML )

        Dim F As Integer
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Append)

        PrintLine(F, "")
        PrintLine(F, "NavigationInfo { ")
        PrintLine(F, "")
        PrintLine(F, "   type " & Chr(34) & "WALK" & Chr(34))
        PrintLine(F, "")
        PrintLine(F, "   speed " & Str(SpeedVal))
        PrintLine(F, "")
        PrintLine(F, "   headlight FALSE")

        PrintLine(F, "")
        PrintLine(F, "   }")

        FileClose(F)

    End Sub
    ''' <summary>
    ''' Appends a Background chosen by Backgr: 0 a black sky, 1 a white sky, 2 a blue-to-white sky
    ''' gradient over a dark-to-grey ground; any other value writes only a blank line and the
    ''' browser default stays.
    ''' </summary>
    Public Sub Header(ByRef VRML_Name As String, ByRef Backgr As Integer)

        'Subroutine for writing VRML 2.0 UTF-8 FILE ( OpennCore VRML )

        Dim F As Integer
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Append)

        ' Write Backgr

        PrintLine(F, "")
        Select Case Backgr
            Case Is = 0
                PrintLine(F, "Background { skyColor 0.0 0.0 0.0 }")
                PrintLine(F, "")

            Case Is = 1
                PrintLine(F, "Background { skyColor 1.0 1.0 1.0 }")
                PrintLine(F, "")

            ' In the multi-color form, each angle marks where the next color is reached, so three
            ' sky colors go with two skyAngles and three ground colors with two groundAngles.
            Case Is = 2
                PrintLine(F, "Background { ")
                PrintLine(F, "")
                PrintLine(F, "   skyColor [")
                PrintLine(F, "")
                PrintLine(F, "      0.0 0.1 0.8,")
                PrintLine(F, "")
                PrintLine(F, "      0.0 0.5 1.0,")
                PrintLine(F, "")
                PrintLine(F, "      1.0 1.0 1.0")
                PrintLine(F, "")
                PrintLine(F, "   ]")
                PrintLine(F, "")
                PrintLine(F, "   skyAngle [ 0.785, 1.571 ]")
                PrintLine(F, "")
                PrintLine(F, "   groundColor [")
                PrintLine(F, "")
                PrintLine(F, "      0.0 0.0 0.0,")
                PrintLine(F, "")
                PrintLine(F, "      0.3 0.3 0.3,")
                PrintLine(F, "")
                PrintLine(F, "      0.5 0.5 0.5,")
                PrintLine(F, "")
                PrintLine(F, "   ]")
                PrintLine(F, "")
                PrintLine(F, "   groundAngle [ 0.785, 1.571 ]")
                PrintLine(F, "")
                PrintLine(F, "}")
                PrintLine(F, "")

        End Select
        FileClose(F)

    End Sub


    ''' <summary>
    ''' Appends one light chosen by LightType: 1 a directional light shining down -Y, 2 a point
    ''' light and 3 a spot light, both placed at 0, -1, 0; all are white with ambient intensity 0.7,
    ''' and any other value writes no light.
    ''' </summary>
    Public Sub Light(ByRef VRML_Name As String, ByRef LightType As Integer)

        'Subroutine for writing VRML 2.0 UTF-8 FILE ( OpennCore VRML )

        Dim F As Integer
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Append)
        PrintLine(F, "")

        Select Case LightType
            Case Is = 1

                'Directional Light
                PrintLine(F, "DirectionalLight {")
                PrintLine(F, "")
                PrintLine(F, "   direction 0.0 -1.0 0.0")
                PrintLine(F, "")
                PrintLine(F, "   ambientIntensity 0.7")
                PrintLine(F, "")
                PrintLine(F, "   color 1.0 1.0 1.0")
                PrintLine(F, "")
                PrintLine(F, "}")
                PrintLine(F, "")
            Case Is = 2

                ' Point Light
                PrintLine(F, "PointLight {")
                PrintLine(F, "")
                PrintLine(F, "   location 0.0 -1.0 0.0")
                PrintLine(F, "")
                PrintLine(F, "   ambientIntensity 0.7")
                PrintLine(F, "")
                PrintLine(F, "   color 1.0 1.0 1.0")
                PrintLine(F, "")
                PrintLine(F, "}")
                PrintLine(F, "")
            Case Is = 3

                'SpotLight
                PrintLine(F, "SpotLight {")
                PrintLine(F, "")
                PrintLine(F, "   location 0.0 -1.0 0.0")
                PrintLine(F, "")
                PrintLine(F, "   ambientIntensity 0.7")
                PrintLine(F, "")
                PrintLine(F, "   color 1.0 1.0 1.0")
                PrintLine(F, "")
                PrintLine(F, "}")
                PrintLine(F, "")

        End Select

        FileClose(F)


    End Sub


    ''' <summary>
    ''' Appends one element as a Shape with its own material, texture and IndexedFaceSet. The EType
    ''' points are listed with 0-based index comments, and coordIndex is chosen by EType and, for 3,
    ''' 4 and 8 nodes, by Shape: either one outline polygon, or every face of a solid separated by
    ''' -1. Each face repeats its first index at the end. A node count with no case, or a 3-node
    ''' element whose shape is not TRI3, leaves coordIndex empty.
    ''' </summary>
    Public Sub ElemToVRML(ByVal Shape As ShapeType, ByRef XL As Double(), ByRef YL As Double(), ByRef ZL As Double(), ByRef L As Integer(), ByRef EType As Integer, ByRef ID As Integer, ByRef VRML_Name As String, ByRef MatColor As String, ByRef Trasparency As Double, ByRef TextureUrl As String)

        'Subroutine for writing VRML 2.0 UTF-8 FILE ( OpennCore VRML )
        'The subroutine draws  3D hexa meshes as bodies. Calculation of faces via calculation result value(scalar) avarage of scalar from element

        Dim F As Integer
        Dim I As Integer

        'vrml
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Append)
        ' Trim drops the leading space Str reserves for the sign, giving comments such as "#
        ' Element 12".
        PrintLine(F, "# Element " & Trim(Str(ID)))
        PrintLine(F, "")
        PrintLine(F, "Shape {")
        PrintLine(F, "")
        PrintLine(F, "  appearance Appearance {")
        PrintLine(F, "")
        PrintLine(F, "     material Material { ")

        'define color hier interpolator use
        PrintLine(F, "")
        PrintLine(F, "       diffuseColor " & MatColor)
        PrintLine(F, "")
        ' Str writes the transparency with a period as decimal separator, as VRML needs, whatever
        ' the system locale.
        PrintLine(F, "       transparency " & Str(Trasparency))
        PrintLine(F, "")
        PrintLine(F, "     }")
        PrintLine(F, "")
        PrintLine(F, "     texture ImageTexture {")
        PrintLine(F, "")
        ' ControlChars.Quote wraps the URL in double quotes, the form a VRML string field takes.
        PrintLine(F, "        url " & ControlChars.Quote & TextureUrl & ControlChars.Quote & "")
        PrintLine(F, "")
        PrintLine(F, "     }")
        PrintLine(F, "")
        PrintLine(F, "  }")
        PrintLine(F, "")
        PrintLine(F, "geometry IndexedFaceSet {")
        PrintLine(F, "")
        ' solid FALSE makes the browser draw both sides of each face, so faces show whichever way
        ' their vertices wind.
        PrintLine(F, "solid FALSE")
        PrintLine(F, "")
        PrintLine(F, "coord Coordinate {")
        PrintLine(F, "")
        PrintLine(F, "   point [")
        PrintLine(F, "")


        For I = 1 To EType
            ' TAB and SPC only set column spacing; the trailing "# Index" comment gives the
            ' 0-based number coordIndex uses for point I.
            PrintLine(F, TAB(5), Str(XL(I)), SPC(1), Str(YL(I)), SPC(1), Str(ZL(I)), SPC(3), "# Index" & " " & Str(I - 1))
        Next I

        PrintLine(F, "")
        PrintLine(F, "   ]")
        PrintLine(F, "")
        PrintLine(F, "}")
        PrintLine(F, "")
        PrintLine(F, "coordIndex [")
        PrintLine(F, "")

        Select Case EType
            ' Triangle: a single face through points 0, 1 and 2.
            Case Is = 3
                If Shape = ShapeType.TRI3 Then
                    PrintLine(F, Str(0) & "," & Str(1) & " ," & Str(2) & " ," & Str(0))
                End If
            ' QUAD4 is one quadrilateral; any other 4-node shape is drawn as a tetrahedron with
            ' four triangular faces.
            Case Is = 4
                If Shape = ShapeType.QUAD4 Then
                    PrintLine(F, Str(0) & "," & Str(1) & "," & Str(2) & "," & Str(3) & "," & Str(0))
                Else
                    PrintLine(F, Str(0) & "," & Str(1) & "," & Str(2) & "," & Str(0) & ", -1")
                    PrintLine(F, Str(0) & "," & Str(1) & "," & Str(3) & "," & Str(0) & ", -1")
                    PrintLine(F, Str(1) & "," & Str(2) & "," & Str(3) & "," & Str(1) & ", -1")
                    PrintLine(F, Str(0) & "," & Str(2) & "," & Str(3) & "," & Str(0))
                End If
            ' Six nodes form one polygon in their stored order.
            Case Is = 6
                PrintLine(F, Str(0) & "," & Str(1) & "," & Str(2) & "," & Str(3) & "," & Str(4) & "," & Str(5) & "," & Str(0))
            ' QUAD8 is one 8-point outline in stored order; any other 8-node element is a brick
            ' with bottom 0-1-2-3, top 4-5-6-7 and four side faces joining node k to node k + 4.
            Case Is = 8
                If Shape = ShapeType.QUAD8 Then
                    PrintLine(F, Str(0) & "," & Str(1) & "," & Str(2) & "," & Str(3) & "," & Str(4) & "," & Str(5) & "," & Str(6) & "," & Str(7) & "," & Str(0))
                Else
                    PrintLine(F, Str(0) & "," & Str(1) & "," & Str(2) & "," & Str(3) & "," & Str(0) & ", -1")
                    PrintLine(F, Str(1) & "," & Str(2) & "," & Str(6) & "," & Str(5) & "," & Str(1) & ", -1")
                    PrintLine(F, Str(0) & "," & Str(1) & "," & Str(5) & "," & Str(4) & "," & Str(0) & ", -1")
                    PrintLine(F, Str(0) & "," & Str(3) & "," & Str(7) & "," & Str(4) & "," & Str(0) & ", -1")
                    PrintLine(F, Str(4) & "," & Str(5) & "," & Str(6) & "," & Str(7) & "," & Str(4) & ", -1")
                    PrintLine(F, Str(3) & "," & Str(2) & "," & Str(6) & "," & Str(7) & "," & Str(3))
                End If
            ' Nine nodes: only the first eight form the outline, so point index 8 is listed but
            ' used in no face.
            Case Is = 9

                PrintLine(F, Str(0) & "," & Str(1) & "," & Str(2) & "," & Str(3) & "," & Str(4) & "," & Str(5) & "," & Str(6) & "," & Str(7) & "," & Str(0))
            ' Twelve nodes: corners 0 to 3 with two edge nodes after each, 4-5 between corners 0
            ' and 1, 6-7 between 1 and 2, 8-9 between 2 and 3, and 10-11 closing back to 0.
            Case Is = 12

                PrintLine(F, Str(0) & "," & Str(4) & "," & Str(5) & "," & Str(1) & "," & Str(6) & "," & Str(7) & "," & Str(2) & "," & Str(8) & "," & Str(9) & "," & Str(3) & "," & Str(10) & "," & Str(11) & "," & Str(0))
            ' Ten nodes: corners 0 to 3 with edge nodes 4 to 9, giving four 6-point triangular
            ' faces; face 0-1-2, for example, takes 4, 5 and 6 on its edges.
            Case Is = 10

                PrintLine(F, Str(0) & "," & Str(4) & "," & Str(1) & "," & Str(5) & "," & Str(2) & "," & Str(6) & "," & Str(0) & ", -1")
                PrintLine(F, Str(0) & "," & Str(4) & "," & Str(1) & "," & Str(8) & "," & Str(3) & "," & Str(7) & "," & Str(0) & ", -1")
                PrintLine(F, Str(1) & "," & Str(5) & "," & Str(2) & "," & Str(9) & "," & Str(3) & "," & Str(8) & "," & Str(1) & ", -1")
                PrintLine(F, Str(0) & "," & Str(6) & "," & Str(2) & "," & Str(9) & "," & Str(3) & "," & Str(7) & "," & Str(0))
            ' Twenty nodes: corners 0 to 7 as in the 8-node brick, edge nodes 8 to 11 on the
            ' bottom, 12 to 15 on the vertical edges and 16 to 19 on the top, forming six 8-point
            ' faces.
            Case Is = 20

                PrintLine(F, Str(0) & "," & Str(8) & "," & Str(1) & "," & Str(9) & "," & Str(2) & "," & Str(10) & "," & Str(3) & "," & Str(11) & "," & Str(0) & ", -1")
                PrintLine(F, Str(1) & "," & Str(9) & "," & Str(2) & "," & Str(14) & "," & Str(6) & "," & Str(17) & "," & Str(5) & "," & Str(13) & "," & Str(1) & ", -1")
                PrintLine(F, Str(0) & "," & Str(8) & "," & Str(1) & "," & Str(13) & "," & Str(5) & "," & Str(16) & "," & Str(4) & "," & Str(12) & "," & Str(0) & ", -1")
                PrintLine(F, Str(0) & "," & Str(11) & "," & Str(3) & "," & Str(15) & "," & Str(7) & "," & Str(19) & "," & Str(4) & "," & Str(12) & "," & Str(0) & ", -1")
                PrintLine(F, Str(4) & "," & Str(16) & "," & Str(5) & "," & Str(17) & "," & Str(6) & "," & Str(18) & "," & Str(7) & "," & Str(19) & "," & Str(4) & ", -1")
                PrintLine(F, Str(2) & "," & Str(10) & "," & Str(3) & "," & Str(15) & "," & Str(7) & "," & Str(18) & "," & Str(6) & "," & Str(14) & "," & Str(2))
        End Select
        PrintLine(F, "")
        PrintLine(F, "   ]")
        PrintLine(F, "")
        PrintLine(F, " }")
        PrintLine(F, "")
        PrintLine(F, "}")

        FileClose(F)

    End Sub


    ''' <summary>
    ''' Appends the wireframe of one element as two Shapes. A PointSet defines the coordinates under
    ''' the name Coord plus the element ID; an IndexedLineSet reuses them and draws the same
    ''' outlines as ElemToVRML, plus one line for 2 nodes and an open two-segment path for a 3-node
    ''' element whose shape is not TRI3. F2 counts the polylines written so the colorIndex list gets
    ''' one entry per polyline.
    ''' </summary>
    Public Sub ElemToVRML2(ByVal Shape As ShapeType, ByRef XL As Double(), ByRef YL As Double(), ByRef ZL As Double(), ByRef EType As Integer, ByRef ID As Integer, ByRef VRML_Name As String, ByRef GridColor As String, ByRef PointColor As String)

        'Subroutine for writing VRML 2.0 UTF-8 FILE ( OpennCore VRML )
        'The subroutine draws  3D Meshs as Elementes calculation of faces via calculation result value(scalar) avarage of scalar from element
        Dim F As Integer
        Dim I As Integer
        Dim F2 As Integer

        'vrml
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Append)
        PrintLine(F, "# Element " & Trim(Str(ID)))
        PrintLine(F, "")
        PrintLine(F, "Shape {")
        PrintLine(F, "")
        PrintLine(F, "geometry PointSet {")
        PrintLine(F, "")
        ' The DEF name is unique per element because the element ID is, and the line set below
        ' must reuse exactly this name.
        PrintLine(F, "coord DEF Coord" & Trim(Str(ID)) & " Coordinate {")
        PrintLine(F, "")
        PrintLine(F, "   point [")
        PrintLine(F, "")


        For I = 1 To EType
            PrintLine(F, TAB(5), Str(XL(I)), SPC(1), Str(YL(I)), SPC(1), Str(ZL(I)), SPC(3), "# Index" & " " & Str(I - 1))
        Next I

        PrintLine(F, "")
        PrintLine(F, "   ]")
        PrintLine(F, "")
        PrintLine(F, "}")
        PrintLine(F, "")

        'grid
        PrintLine(F, "color Color {")
        PrintLine(F, "")

        PrintLine(F, "   color [")
        PrintLine(F, "")
        ' One PointColor per point, with a comma after every entry but the last, so the color
        ' count matches the EType points.
        For I = 1 To EType
            If I < EType Then
                PrintLine(F, SPC(3), (PointColor) & ",")
            Else
                PrintLine(F, SPC(3), PointColor)
            End If
            PrintLine(F, "")
        Next I
        PrintLine(F, "   ]")
        PrintLine(F, "")
        PrintLine(F, "}")
        PrintLine(F, "")
        ' end grid
        PrintLine(F, "}")
        PrintLine(F, "")
        PrintLine(F, "}")
        PrintLine(F, "")
        PrintLine(F, "Shape {")
        PrintLine(F, "")
        PrintLine(F, "geometry IndexedLineSet {")
        PrintLine(F, "")
        ' USE shares the PointSet's Coordinate node, so the point list is written only once per
        ' element.
        PrintLine(F, "coord USE Coord" & Trim(Str(ID)))
        PrintLine(F, "")

        PrintLine(F, "coordIndex [")
        PrintLine(F, "")

        ' F2 stays 0 for a node count with no case, and then no colorIndex line is written at all.
        F2 = 0
        Select Case EType
            Case Is = 2
                PrintLine(F, Str(0) & "," & Str(1))
                F2 = 1
            Case Is = 3
                If Shape = ShapeType.TRI3 Then
                    PrintLine(F, Str(0) & "," & Str(1) & " ," & Str(2) & " ," & Str(0))
                    F2 = 1
                Else
                    ' A 3-node element that is not TRI3 is drawn as the open path 0-1-2, written
                    ' as two polylines, hence F2 = 2.
                    PrintLine(F, Str(0) & "," & Str(1) & ", -1")
                    PrintLine(F, Str(1) & "," & Str(2))
                    F2 = 2

                End If
            Case Is = 4
                If Shape = ShapeType.QUAD4 Then
                    PrintLine(F, Str(0) & "," & Str(1) & "," & Str(2) & "," & Str(3) & "," & Str(0))
                    F2 = 1
                Else
                    PrintLine(F, Str(0) & "," & Str(1) & "," & Str(2) & "," & Str(0) & ", -1")
                    PrintLine(F, Str(0) & "," & Str(1) & "," & Str(3) & "," & Str(0) & ", -1")
                    PrintLine(F, Str(1) & "," & Str(2) & "," & Str(3) & "," & Str(1) & ", -1")
                    PrintLine(F, Str(0) & "," & Str(2) & "," & Str(3) & "," & Str(0))
                    F2 = 4

                End If
            Case Is = 6
                PrintLine(F, Str(0) & "," & Str(1) & "," & Str(2) & "," & Str(3) & "," & Str(4) & "," & Str(5) & "," & Str(0))
                F2 = 1
            Case Is = 8
                If Shape = ShapeType.QUAD8 Then
                    PrintLine(F, Str(0) & "," & Str(1) & "," & Str(2) & "," & Str(3) & "," & Str(4) & "," & Str(5) & "," & Str(6) & "," & Str(7) & "," & Str(0))
                    F2 = 1
                Else
                    PrintLine(F, Str(0) & "," & Str(1) & "," & Str(2) & "," & Str(3) & "," & Str(0) & ", -1")
                    PrintLine(F, Str(1) & "," & Str(2) & "," & Str(6) & "," & Str(5) & "," & Str(1) & ", -1")
                    PrintLine(F, Str(0) & "," & Str(1) & "," & Str(5) & "," & Str(4) & "," & Str(0) & ", -1")
                    PrintLine(F, Str(0) & "," & Str(3) & "," & Str(7) & "," & Str(4) & "," & Str(0) & ", -1")
                    PrintLine(F, Str(4) & "," & Str(5) & "," & Str(6) & "," & Str(7) & "," & Str(4) & ", -1")
                    PrintLine(F, Str(3) & "," & Str(2) & "," & Str(6) & "," & Str(7) & "," & Str(3))
                    F2 = 6
                End If

            Case Is = 9
                PrintLine(F, Str(0) & "," & Str(1) & "," & Str(2) & "," & Str(3) & "," & Str(4) & "," & Str(5) & "," & Str(6) & "," & Str(7) & "," & Str(0))
                F2 = 1
            Case Is = 12
                PrintLine(F, Str(0) & "," & Str(4) & "," & Str(5) & "," & Str(1) & "," & Str(6) & "," & Str(7) & "," & Str(2) & "," & Str(8) & "," & Str(9) & "," & Str(3) & "," & Str(10) & "," & Str(11) & "," & Str(0))
                F2 = 1
            Case Is = 10
                PrintLine(F, Str(0) & "," & Str(4) & "," & Str(1) & "," & Str(5) & "," & Str(2) & "," & Str(6) & "," & Str(0) & ", -1")
                PrintLine(F, Str(0) & "," & Str(4) & "," & Str(1) & "," & Str(8) & "," & Str(3) & "," & Str(7) & "," & Str(0) & ", -1")
                PrintLine(F, Str(1) & "," & Str(5) & "," & Str(2) & "," & Str(9) & "," & Str(3) & "," & Str(8) & "," & Str(1) & ", -1")
                PrintLine(F, Str(0) & "," & Str(6) & "," & Str(2) & "," & Str(9) & "," & Str(3) & "," & Str(7) & "," & Str(0))
                F2 = 4
            Case Is = 20
                PrintLine(F, Str(0) & "," & Str(8) & "," & Str(1) & "," & Str(9) & "," & Str(2) & "," & Str(10) & "," & Str(3) & "," & Str(11) & "," & Str(0) & ", -1")
                PrintLine(F, Str(1) & "," & Str(9) & "," & Str(2) & "," & Str(14) & "," & Str(6) & "," & Str(17) & "," & Str(5) & "," & Str(13) & "," & Str(1) & ", -1")
                PrintLine(F, Str(0) & "," & Str(8) & "," & Str(1) & "," & Str(13) & "," & Str(5) & "," & Str(16) & "," & Str(4) & "," & Str(12) & "," & Str(0) & ", -1")
                PrintLine(F, Str(0) & "," & Str(11) & "," & Str(3) & "," & Str(15) & "," & Str(7) & "," & Str(19) & "," & Str(4) & "," & Str(12) & "," & Str(0) & ", -1")
                PrintLine(F, Str(4) & "," & Str(16) & "," & Str(5) & "," & Str(17) & "," & Str(6) & "," & Str(18) & "," & Str(7) & "," & Str(19) & "," & Str(4) & ", -1")
                PrintLine(F, Str(2) & "," & Str(10) & "," & Str(3) & "," & Str(15) & "," & Str(7) & "," & Str(18) & "," & Str(6) & "," & Str(14) & "," & Str(2))

                F2 = 6
        End Select
        PrintLine(F, "")
        PrintLine(F, "   ]")
        PrintLine(F, "")

        'color indexes start
        PrintLine(F, "   colorPerVertex FALSE")
        PrintLine(F, "")
        PrintLine(F, "   color Color {")
        PrintLine(F, "")
        PrintLine(F, "      color [")
        PrintLine(F, "")

        ' With colorPerVertex FALSE each polyline takes a single color; GridColor is the only
        ' entry, at index 0, and the colorIndex below repeats 0 once per polyline.
        PrintLine(F, TAB(9), GridColor & "   # Index 0")
        PrintLine(F, "")

        PrintLine(F, "      ]")
        PrintLine(F, "")

        PrintLine(F, "   }")
        PrintLine(F, "")

        ' Example: the 8-node brick writes six polylines, sets F2 = 6 and gets six zeros here.
        If F2 = 6 Then
            PrintLine(F, " colorIndex [ 0, 0, 0, 0, 0, 0 ]")
        End If
        If F2 = 4 Then
            PrintLine(F, " colorIndex [ 0, 0, 0, 0 ]")
        End If
        If F2 = 3 Then
            PrintLine(F, " colorIndex [ 0, 0, 0 ]")
        End If
        If F2 = 2 Then
            PrintLine(F, " colorIndex [ 0, 0 ]")
        End If
        If F2 = 1 Then
            PrintLine(F, " colorIndex [ 0 ]")
        End If
        PrintLine(F, "")
        PrintLine(F, " }")
        PrintLine(F, "")
        PrintLine(F, "}")
        PrintLine(F, "")

        FileClose(F)


    End Sub


    ' Text
    Public Sub TextAusg(ByRef VRMLText As String, ByRef VRML_Name As String)

        'Subroutine for writing VRML 2.0 UTF-8 FILE ( OpennCore VRML )
        'Write text
        Dim F As Integer
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Append)

        PrintLine(F, "")
        ' Appends a Shape holding a Text node with VRMLText between double quotes, set bold serif
        ' at size 1 and placed at the origin of the file's top level.
        PrintLine(F, "Shape {")
        PrintLine(F, "")
        PrintLine(F, "   appearance Appearance {")
        PrintLine(F, "")
        PrintLine(F, "     material Material { }")
        PrintLine(F, "   }")
        PrintLine(F, "")
        PrintLine(F, "   geometry Text {")
        PrintLine(F, "")
        PrintLine(F, "      string " & Chr(34) & VRMLText & Chr(34))
        PrintLine(F, "")
        PrintLine(F, "      fontStyle FontStyle {")
        PrintLine(F, "")
        PrintLine(F, "      family " & Chr(34) & "SERIF" & Chr(34))
        PrintLine(F, "")
        PrintLine(F, "      style " & Chr(34) & "BOLD" & Chr(34))
        PrintLine(F, "")
        PrintLine(F, "      size 1.0")
        PrintLine(F, "")
        PrintLine(F, "      horizontal TRUE")
        PrintLine(F, "")
        PrintLine(F, "      }")
        PrintLine(F, "   }")
        PrintLine(F, "}")
        PrintLine(F, "")

        FileClose(F)

    End Sub


    ' Touch Sensor
    Public Sub AddTimeSensor(ByRef VRML_Name As String)

        'Subroutine for writing VRML 2.0 UTF-8 FILE ( OpennCore VRML )

        Dim F As Integer
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Append)

        PrintLine(F, "")
        PrintLine(F, "# Touch Sensor")
        PrintLine(F, "")
        ' Sensor is the name every Add_ROUTE helper reads: its isOver output switches the clock on
        ' while the pointer is over the sensor's geometry and off again when it leaves.
        PrintLine(F, "DEF Sensor TouchSensor { }")
        PrintLine(F, "")
        PrintLine(F, "# Clock")
        PrintLine(F, "")
        ' Clock starts disabled and, once enabled, loops over a 60-second cycle; its fraction
        ' output runs from 0 to 1 in each cycle and feeds the interpolators.
        PrintLine(F, "DEF Clock TimeSensor {")
        PrintLine(F, "")
        PrintLine(F, "   enabled FALSE")
        PrintLine(F, "")
        PrintLine(F, "   cycleInterval 60")
        PrintLine(F, "")
        PrintLine(F, "   loop TRUE")
        PrintLine(F, "")
        PrintLine(F, "}")
        PrintLine(F, "")
        FileClose(F)

    End Sub

    ''' <summary>
    ''' Appends a SphereSensor whose rotation output drives Complete directly, so dragging spins the
    ''' model; the Complete transform has to be written before this route.
    ''' </summary>
    Public Sub AddSphereSensor(ByRef VRML_Name As String)

        'Subroutine for writing VRML 2.0 UTF-8 FILE ( OpennCore VRML )

        Dim F As Integer
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Append)

        PrintLine(F, "")
        PrintLine(F, "# Sphere Sensor")
        PrintLine(F, "")
        PrintLine(F, "DEF SensorSphere SphereSensor { }")
        PrintLine(F, "")
        PrintLine(F, "# Route")
        PrintLine(F, "")
        PrintLine(F, "ROUTE SensorSphere.rotation_changed TO Complete.set_rotation")
        PrintLine(F, "")
        FileClose(F)

    End Sub


    ''' <summary>
    ''' Appends a PlaneSensor whose translation output drives Complete, so dragging slides the model
    ''' in a plane.
    ''' </summary>
    Public Sub AddPlaneSensor(ByRef VRML_Name As String)

        'Subroutine for writing VRML 2.0 UTF-8 FILE ( OpennCore VRML )

        Dim F As Integer
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Append)

        PrintLine(F, "")
        PrintLine(F, "# Plane Sensor")
        PrintLine(F, "")
        PrintLine(F, "DEF SensorPlane PlaneSensor { }")
        PrintLine(F, "")
        PrintLine(F, "# Route")
        PrintLine(F, "")
        PrintLine(F, "ROUTE SensorPlane.translation_changed TO Complete.set_translation")
        PrintLine(F, "")
        FileClose(F)

    End Sub

    ' Z-INTERPOLATOR
    Public Sub AddZInterpolator(ByRef VRML_Name As String)

        'Subroutine for writing VRML 2.0 UTF-8 FILE ( OpennCore VRML )

        Dim F As Integer
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Append)

        PrintLine(F, "")
        PrintLine(F, "# Z-Interpolator")
        PrintLine(F, "")
        PrintLine(F, "DEF InterpolatorZ OrientationInterpolator {")
        PrintLine(F, "")
        ' Keys 0, 0.5 and 1 map to angles 0, 3.14 and 6.28 radians about Z, so one 60-second clock
        ' cycle turns the model about one full revolution.
        PrintLine(F, "     key [ 0.0, 0.5, 1.0 ]")
        PrintLine(F, "")
        PrintLine(F, "     keyValue [")
        PrintLine(F, "")
        PrintLine(F, "        0.0 0.0 1.0 0.00,")
        PrintLine(F, "")
        PrintLine(F, "        0.0 0.0 1.0 3.14,")
        PrintLine(F, "")
        PrintLine(F, "        0.0 0.0 1.0 6.28")
        PrintLine(F, "")
        PrintLine(F, "     ]")
        PrintLine(F, "")
        PrintLine(F, "   }")
        PrintLine(F, "")
        FileClose(F)

    End Sub


    ' X-INTERPOLATOR
    Public Sub AddXInterpolator(ByRef VRML_Name As String)

        'Subroutine for writing VRML 2.0 UTF-8 FILE ( OpennCore VRML )

        Dim F As Integer
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Append)

        PrintLine(F, "")
        PrintLine(F, "# X-Interpolator")
        PrintLine(F, "")
        PrintLine(F, "DEF InterpolatorX OrientationInterpolator {")
        PrintLine(F, "")
        ' Same timing as the Z interpolator, with rotation about the X axis.
        PrintLine(F, "     key [ 0.0, 0.5, 1.0 ]")
        PrintLine(F, "")
        PrintLine(F, "     keyValue [")
        PrintLine(F, "")
        PrintLine(F, "        1.0 0.0 0.0 0.00,")
        PrintLine(F, "")
        PrintLine(F, "        1.0 0.0 0.0 3.14,")
        PrintLine(F, "")
        PrintLine(F, "        1.0 0.0 0.0 6.28")
        PrintLine(F, "")
        PrintLine(F, "     ]")
        PrintLine(F, "")
        PrintLine(F, "   }")
        PrintLine(F, "")
        FileClose(F)

    End Sub


    ' Y-INTERPOLATOR
    Public Sub AddYInterpolator(ByRef VRML_Name As String)

        'Subroutine for writing VRML 2.0 UTF-8 FILE ( OpennCore VRML )

        Dim F As Integer
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Append)

        PrintLine(F, "")
        PrintLine(F, "# Y-Interpolator")
        PrintLine(F, "")
        PrintLine(F, "DEF InterpolatorY OrientationInterpolator {")
        PrintLine(F, "")
        ' Same timing as the Z interpolator, with rotation about the Y axis.
        PrintLine(F, "     key [ 0.0, 0.5, 1.0 ]")
        PrintLine(F, "")
        PrintLine(F, "     keyValue [")
        PrintLine(F, "")
        PrintLine(F, "        0.0 1.0 0.0 0.00,")
        PrintLine(F, "")
        PrintLine(F, "        0.0 1.0 0.0 3.14,")
        PrintLine(F, "")
        PrintLine(F, "        0.0 1.0 0.0 6.28")
        PrintLine(F, "")
        PrintLine(F, "     ]")
        PrintLine(F, "")
        PrintLine(F, "   }")
        PrintLine(F, "")
        FileClose(F)

    End Sub

    'Add ROUTE for X direction 
    Public Sub Add_ROUTE_X(ByRef VRML_Name As String)

        Dim F As Integer
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Append)

        PrintLine(F, "")
        ' Chain: the pointer over Sensor enables Clock, Clock's fraction drives InterpolatorX, and
        ' its orientation sets Complete's rotation. All four names must already be defined in the
        ' file, which VRMLutf8_F ensures by calling this after the sensor and interpolator
        ' helpers.
        PrintLine(F, "ROUTE Sensor.isOver TO Clock.set_enabled")
        PrintLine(F, "")
        PrintLine(F, "ROUTE Clock.fraction_changed TO InterpolatorX.set_fraction")
        PrintLine(F, "")
        PrintLine(F, "ROUTE InterpolatorX.value_changed TO Complete.set_rotation")
        PrintLine(F, "")
        FileClose(F)

    End Sub

    'Add  ROUTE for Yirection 
    Public Sub Add_ROUTE_Y(ByRef VRML_Name As String)

        Dim F As Integer
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Append)

        PrintLine(F, "")
        ' Same chain as the X route, through InterpolatorY.
        PrintLine(F, "ROUTE Sensor.isOver TO Clock.set_enabled")
        PrintLine(F, "")
        PrintLine(F, "ROUTE Clock.fraction_changed TO InterpolatorY.set_fraction")
        PrintLine(F, "")
        PrintLine(F, "ROUTE InterpolatorY.value_changed TO Complete.set_rotation")
        PrintLine(F, "")
        FileClose(F)

    End Sub

    'Add  ROUTE for Z direction 
    Public Sub Add_ROUTE_Z(ByRef VRML_Name As String)

        Dim F As Integer
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Append)

        PrintLine(F, "")
        ' Same chain as the X route, through InterpolatorZ.
        PrintLine(F, "ROUTE Sensor.isOver TO Clock.set_enabled")
        PrintLine(F, "")
        PrintLine(F, "ROUTE Clock.fraction_changed TO InterpolatorZ.set_fraction")
        PrintLine(F, "")
        PrintLine(F, "ROUTE InterpolatorZ.value_changed TO Complete.set_rotation")
        PrintLine(F, "")
        FileClose(F)

    End Sub

    'Add  view points
    Public Sub AddViewPoints(ByRef VRML_Name As String, ByRef MaxViewX As Double, ByRef MinViewX As Double, ByRef MaxViewY As Double, ByRef MinViewY As Double, ByRef MaxViewZ As Double, ByRef MinViewZ As Double)
        'Subroutine for writing VRML 2.0 UTF-8 FILE ( OpennCore VRML )

        Dim F As Integer
        ' Appends seven Viewpoints: one on each side of the origin along every axis at the given
        ' bounds, plus one at the origin. Each orientation turns the default view direction (-Z)
        ' to face back toward the origin.
        F = FreeFile()
        FileOpen(F, VRML_Name, OpenMode.Append)

        PrintLine(F, "")
        PrintLine(F, "# Observer positions")
        PrintLine(F, "")

        'add view point
        PrintLine(F, "Viewpoint {")
        PrintLine(F, "")
        ' Front view stands on +Z at MaxViewZ and keeps the default orientation, looking down -Z
        ' toward the origin.
        PrintLine(F, "   position 0.0 0.0 " & Str(MaxViewZ)) 'pos x y z
        PrintLine(F, "")
        PrintLine(F, "   orientation 0.0 0.0 1.0 0.0")
        PrintLine(F, "")
        PrintLine(F, "   description " & Chr(34) & "Frontside" & Chr(34))
        PrintLine(F, "")
        PrintLine(F, "}")
        PrintLine(F, "")

        'Backside view point
        PrintLine(F, "Viewpoint {")
        PrintLine(F, "")
        PrintLine(F, "   position 0.0 0.0 " & Str(MinViewZ)) 'pos x y z
        PrintLine(F, "")
        ' Back view turns 3.141 radians about Y, so from MinViewZ it looks along +Z.
        PrintLine(F, "   orientation 0.0 1.0 0.0 3.141")
        PrintLine(F, "")
        PrintLine(F, "   description " & Chr(34) & "Backside" & Chr(34))
        PrintLine(F, "")
        PrintLine(F, "}")
        PrintLine(F, "")

        'Right  view point
        PrintLine(F, "Viewpoint {")
        PrintLine(F, "")
        PrintLine(F, "   position " & Str(MaxViewX) & " 0.0 0.0") 'pos x y z
        PrintLine(F, "")
        ' Turning the default view 1.571 radians about Y makes it look along -X, toward the origin
        ' from MaxViewX.
        PrintLine(F, "   orientation 0.0 1.0 0.0 1.571")
        PrintLine(F, "")
        PrintLine(F, "   description " & Chr(34) & "Right" & Chr(34))
        PrintLine(F, "")
        PrintLine(F, "}")
        PrintLine(F, "")

        'Left  view point
        PrintLine(F, "Viewpoint {")
        PrintLine(F, "")
        PrintLine(F, "   position " & Str(MinViewX) & " 0.0 0.0") 'pos x y z
        PrintLine(F, "")
        ' 4.712 radians about Y makes the view look along +X from MinViewX.
        PrintLine(F, "   orientation 0.0 1.0 0.0 4.712") 'Winkelxyz + W
        PrintLine(F, "")
        PrintLine(F, "   description " & Chr(34) & "Left" & Chr(34))
        PrintLine(F, "")
        PrintLine(F, "}")
        PrintLine(F, "")

        'Upside view point
        PrintLine(F, "Viewpoint {")
        PrintLine(F, "")
        PrintLine(F, "   position 0.0 " & Str(MaxViewY) & " 0.0") 'pos x y z
        PrintLine(F, "")
        ' 4.712 radians about X points the view down -Y from MaxViewY.
        PrintLine(F, "   orientation 1.0 0.0 0.0 4.712") 'Winkelxyz + W
        PrintLine(F, "")
        PrintLine(F, "   description " & Chr(34) & "Upside" & Chr(34))
        PrintLine(F, "")
        PrintLine(F, "}")
        PrintLine(F, "")

        'Bottom  view point
        PrintLine(F, "Viewpoint {")
        PrintLine(F, "")
        PrintLine(F, "   position 0.0 " & Str(MinViewY) & " 0.0") 'pos x y z
        PrintLine(F, "")
        ' 1.571 radians about X points the view up +Y from MinViewY.
        PrintLine(F, "   orientation 1.0 0.0 0.0 1.571") 'Winkelxyz + W
        PrintLine(F, "")
        PrintLine(F, "   description " & Chr(34) & "Bottom" & Chr(34))
        PrintLine(F, "")
        PrintLine(F, "}")
        PrintLine(F, "")

        'Centre  view point
        PrintLine(F, "Viewpoint {")
        PrintLine(F, "")
        ' The centre view sits at the origin of the coordinates, inside the model whenever the
        ' model spans the origin.
        PrintLine(F, "   position 0.0 0.0 0.0") 'pos x y z
        PrintLine(F, "")
        PrintLine(F, "   orientation 0.0 0.0 0.0 0.0") 'Winkelxyz + W
        PrintLine(F, "")
        PrintLine(F, "   description " & Chr(34) & "Centre" & Chr(34))
        PrintLine(F, "")
        PrintLine(F, "}")
        PrintLine(F, "")
        FileClose(F)

    End Sub


End Module
