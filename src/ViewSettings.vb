' Holds the camera and display state of one model view: a world rotation matrix, a pan position, a
' world-units-per-pixel zoom, near and far clip depths, and switches for what is drawn. Rotate,
' pan and zoom calls change this state, and GetMatrices turns it into the orthographic view and
' projection matrices that projection, unprojection and zoom-about-cursor pass to the device
' viewport. Setters and pan/zoom calls raise HeavyGraphics, MeshInterior or LightGraphics in
' ViewChanges to show how much must be redrawn. A second set of triad matrices draws a small axis
' indicator that turns with the model but ignores pan and zoom, and ColorOf maps a 0..1 fraction
' to an opaque ARGB colour.
Option Explicit On

Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Content
Imports Microsoft.Xna.Framework.Design

Class ViewSettings

#Region "Fields and Initialization"

    ''' <summary>
    ''' Only ever set to Identity or multiplied by axis-angle rotations, so it carries rotation
    ''' alone; the pan lives in ViewXWorld/ViewYWorld instead.
    ''' </summary>
    Private MatWorld As Matrix
    ''' <summary>
    ''' Zoom as world units per screen pixel; ZoomSet keeps it within 1E-21..1E+16, and GetMatrices
    ''' multiplies it by the window size to get the visible world width and height.
    ''' </summary>
    Private _WorldUnitsPerPixel As Single = 1.0#
    ''' <summary>
    ''' Camera position in rotated world X/Y; the camera sits at (ViewXWorld, ViewYWorld,
    ''' NearClipZWorld) and looks along -Z toward FarClipZWorld.
    ''' </summary>
    Private ViewXWorld As Double = 0.0#
    Private ViewYWorld As Double = 0.0#
    ''' <summary>
    ''' Rotated world Z of the far and near planes; the projection depth is Near minus Far, so Near
    ''' must stay above Far. FindClipDistances refits both to the visible nodes.
    ''' </summary>
    Private FarClipZWorld As Single = -10.0#
    Private NearClipZWorld As Single = 10.0#
    ''' <summary>
    ''' Model-space point that Rotate keeps fixed on screen, via the pan compensation in
    ''' RotateAboutPoint.
    ''' </summary>
    Public RotateCenterX As Double
    Public RotateCenterY As Double
    Public RotateCenterZ As Double

    Private _HiddenLine, _VectorField, _DefUnDef, _ThickShells As Boolean
    Private _WireFrame, _ShowNodeNumbers, _ShowElementNumbers, _OrientationVectors As Boolean

    ''' <summary>
    ''' The triad projection covers a third of the window in each direction, so one triad unit spans
    ''' three pixels.
    ''' </summary>
    Private Const triadZoomFactor As Single = 3.0#
    Private _MeshColor As Integer
    Private _NumberOfColors As Integer
    Private _ContourRes As Integer
    Private _ShowAxes As Boolean
    Private _ShowLoads As Boolean
    ''' <summary>
    ''' This class only ever sets these flags to True and never clears them.
    ''' </summary>
    Public ViewChanges As ViewInvalidation

    ''' <summary>
    ''' Flags are raised first, then properties go through their setters. ThickShells and ShowLoads
    ''' are assigned twice, and the later forPostPro values win, so a post-processing view starts
    ''' with hidden lines on and thick shells and loads off. RotatePreset runs last, after MatWorld
    ''' is Identity, to set the starting orientation and pan.
    ''' </summary>
    Sub New(ByVal forPostPro As Boolean)
        ViewChanges.HeavyGraphics = True
        ViewChanges.MeshInterior = True
        ViewChanges.LightGraphics = True
        WireFrame = True
        ShowAxes = True
        ShowLoads = True
        MeshColor = -16740352
        ContourRes = 16
        NumberOfColors = My.Settings.NumberOfColors
        DefUnDef = False
        OrientationVectors = False
        RotateCenterX = 0.0#
        RotateCenterY = 0.0#
        RotateCenterZ = 0.0#
        VectorField = False
        ThickShells = True
        MatWorld = Matrix.Identity
        HiddenLine = forPostPro
        ThickShells = Not forPostPro
        ShowLoads = Not forPostPro
        RotatePreset(PresetRotations.XYplusZ3D)
    End Sub

    ''' <summary>
    ''' Builds a default instance and then overwrites each field through its backing field, so no
    ''' setter runs and ViewChanges is copied from this instance instead of staying at the
    ''' constructor's all-True. The constructor still runs RotatePreset and writes NumberOfColors
    ''' back to My.Settings before the fields are overwritten.
    ''' </summary>
    Public Function DeepCopy() As ViewSettings
        Dim cop As New ViewSettings(False)
        cop.MatWorld = MatWorld
        cop._WorldUnitsPerPixel = _WorldUnitsPerPixel
        cop.ViewXWorld = ViewXWorld
        cop.ViewYWorld = ViewYWorld
        cop.FarClipZWorld = FarClipZWorld
        cop.NearClipZWorld = NearClipZWorld
        cop.RotateCenterX = RotateCenterX
        cop.RotateCenterY = RotateCenterY
        cop.RotateCenterZ = RotateCenterZ
        cop._WireFrame = _WireFrame
        cop._HiddenLine = _HiddenLine
        cop._ShowNodeNumbers = _ShowNodeNumbers
        cop._ShowElementNumbers = _ShowElementNumbers
        cop._OrientationVectors = _OrientationVectors
        cop._VectorField = _VectorField
        cop._DefUnDef = _DefUnDef
        cop._MeshColor = _MeshColor
        cop._ContourRes = _ContourRes
        ' Taken from My.Settings, not from this instance's field; the NumberOfColors setter keeps
        ' the two equal whenever it is used.
        cop._NumberOfColors = My.Settings.NumberOfColors
        cop._ShowAxes = _ShowAxes
        cop._ThickShells = _ThickShells
        cop._ShowLoads = _ShowLoads
        cop.ViewChanges = ViewChanges

        Return cop
    End Function

#End Region

#Region "Public Properties and Functions"

    ''' <summary>
    ''' The setter saves every assignment to My.Settings, even an unchanged one, but raises
    ''' HeavyGraphics only when the value differs.
    ''' </summary>
    Property NumberOfColors() As Integer
        Get
            Return _NumberOfColors
        End Get
        Set(ByVal value As Integer)
            If value <> _NumberOfColors Then ViewChanges.HeavyGraphics = True
            My.Settings.NumberOfColors = value
            _NumberOfColors = value
        End Set
    End Property

    Property ContourRes() As Integer
        ' this is the ultimate resolution of the texture, which gets scaled when relevant
        Get
            Return _ContourRes
        End Get
        Set(ByVal value As Integer)
            If _ContourRes <> value Then ViewChanges.HeavyGraphics = True
            _ContourRes = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other switches, this raises LightGraphics on every assignment, even when the
    ''' value is unchanged.
    ''' </summary>
    Property ShowLoads() As Boolean
        Get
            Return _ShowLoads
        End Get
        Set(ByVal value As Boolean)
            _ShowLoads = value
            ViewChanges.LightGraphics = True
        End Set
    End Property

    ''' <summary>
    ''' Copies MatWorld, zeroes the translation row and the fourth column, and sets M44 to 1,
    ''' leaving the 3x3 rotation alone.
    ''' </summary>
    Public Function GetMatWorldTriad() As Matrix
        ' this Matrix is for rotating the world before it moves
        GetMatWorldTriad = MatWorld
        With GetMatWorldTriad
            .M14 = 0.0
            .M24 = 0.0
            .M34 = 0.0
            .M44 = 1.0
            .M41 = 0.0
            .M42 = 0.0
            .M43 = 0.0
        End With
    End Function

    Public Function GetMatViewTriad() As Matrix
        ' this is going to look at the origin from very far away
        ' following the position of the last click
        Dim camPos, origin As Vector3
        ' Offsets the camera so the triad origin lands about 60 pixels from the right edge and 55
        ' from the bottom. For an 900x600 window: X = (-450+60)/3 = -130, so the origin is 130
        ' units, or 390 px, right of centre, at x = 840; Y = (300-55)/3 = 81.67 puts it 245 px
        ' below centre, at y = 545.
        camPos.X = (-GraphicsWidth / 2.0# + 60.0#) / triadZoomFactor
        camPos.Y = (GraphicsHeight / 2.0# - 55.0#) / triadZoomFactor
        ' 666.67 units above the triad plane, matching the near and far distances in
        ' GetMatProjTriad.
        camPos.Z = 500.0# / 0.75
        origin.X = camPos.X
        origin.Y = camPos.Y
        origin.Z = 0.0
        Dim upDir As New Vector3(0, 1, 0)
        Return Matrix.CreateLookAt(camPos, origin, upDir)
    End Function

    Public Function GetMatProjTriad() As Matrix
        ' With the camera at 666.67, the near plane is 50 units in front of the z = 0 triad plane
        ' and the far plane 666.67 behind it, so triad geometry within 50 units toward the camera
        ' stays visible.
        Return Matrix.CreateOrthographic(GraphicsWidth / triadZoomFactor, GraphicsHeight / triadZoomFactor, 500 / 0.75 - 50.0#, 1000 / 0.75)
    End Function

    Public Function GetMatWorld() As Matrix
        Return MatWorld
    End Function

    ''' <summary>
    ''' GetMatView and GetMatProj rebuild both matrices on each call and keep one, so they always
    ''' reflect the current pan, zoom and clip depths.
    ''' </summary>
    Public Function GetMatView() As Matrix
        Dim MatView, MatProj As Matrix
        GetMatrices(MatView, MatProj)
        Return MatView
    End Function

    Public Function GetMatProj() As Matrix
        Dim MatView, MatProj As Matrix
        GetMatrices(MatView, MatProj)
        Return MatProj
    End Function

    ''' <summary>
    ''' Angle is in degrees; axis 1, 2 or 3 selects X, Y or Z.
    ''' </summary>
    Public Sub Rotate(ByVal axis As Integer, ByRef Angle As Double, _
                      Optional ByVal reset As Boolean = False)
        ' rotates about the current world origin
        RotateAboutPoint(axis, Angle, RotateCenterX, RotateCenterY, RotateCenterZ, reset)
    End Sub

    ''' <summary>
    ''' The rotation is appended after MatWorld, so it turns about the fixed screen-aligned axes.
    ''' The pivot's transformed position is recorded before (RotAxis0) and after the rotation, and
    ''' the view is panned by the X/Y difference so the pivot keeps its screen position. With Angle
    ''' 0 and reset False the two positions match and the pan is unchanged.
    ''' </summary>
    Public Sub RotateAboutPoint(ByVal axis As Integer, ByRef Angle As Double, _
                                ByVal axisX As Double, ByVal axisY As Double, ByVal axisZ As Double, _
                                ByVal reset As Boolean)
        ' rotates about the provided axis
        Dim rotVect As Vector3
        Select Case axis
            Case 1 : rotVect = New Vector3(1, 0, 0)
            Case 2 : rotVect = New Vector3(0, 1, 0)
            Case 3 : rotVect = New Vector3(0, 0, 1)
        End Select
        Dim RotAxis As Vector3 = New Vector3(axisX, axisY, axisZ)
        Dim RotAxis0, RotAxisFinal As Vector3
        RotAxis0 = Vector3.Transform(RotAxis, MatWorld)

        ' With reset, the pivot's new position is measured against Identity, but the pan still
        ' offsets from the old position, so the pivot stays where it was on screen.
        If reset Then MatWorld = Matrix.Identity
        RotAxis = New Vector3(axisX, axisY, axisZ)
        RotAxisFinal = Vector3.Transform(RotAxis, MatWorld)

        ' Multiplying in this order (MatWorld, then the new rotation) applies the new rotation
        ' last, about the screen axes.
        MatWorld = Matrix.Multiply(MatWorld, Matrix.CreateFromAxisAngle(rotVect, Angle * Math.PI / 180))

        Dim RotAxisFinal_unRot As Vector3
        ' Equals the pivot transformed by the new MatWorld.
        RotAxisFinal_unRot = Vector3.Transform(RotAxisFinal, Matrix.CreateFromAxisAngle(rotVect, Angle * Math.PI / 180))
        PanToPoint(ViewXWorld + Vector3.Subtract(RotAxisFinal_unRot, RotAxis0).X, _
                   ViewYWorld + Vector3.Subtract(RotAxisFinal_unRot, RotAxis0).Y)
    End Sub

    ''' <summary>
    ''' Each preset begins with a reset = True call, so it replaces the orientation instead of
    ''' adding to it. The two 3D presets turn 45 degrees about the vertical axis (or 135 degrees for
    ''' the minus-Z view), then tilt by atan(sin 45 degrees), about 35.26 degrees, which gives the
    ''' standard isometric view. Rotate(1, 0, True) alone just resets to the plain XY view.
    ''' </summary>
    Public Sub RotatePreset(ByVal Direction As PresetRotations)
        ' rotates the view according to the given direction listed
        Select Case Direction
            Case PresetRotations.XYminusZ3D
                Rotate(1, 0, True)
                Rotate(2, 180 - 45, False)
                Rotate(1, -Math.Atan(Math.Sin(0.25 * Math.PI)) * 180 / Math.PI, False)
            Case PresetRotations.XYplusZ3D
                Rotate(1, 0, True)
                Rotate(2, -45, False)
                Rotate(1, Math.Atan(Math.Sin(0.25 * Math.PI)) * 180 / Math.PI, False)
            Case PresetRotations.XYplusZ2D
                Rotate(1, 0, True)
            Case PresetRotations.XYminusZ2D
                Rotate(2, 180, True)
            Case PresetRotations.YZplusX2D
                Rotate(2, -90, True)
            Case PresetRotations.YZminusX2D
                Rotate(2, 90, True)
            Case PresetRotations.ZXplusY2D
                Rotate(1, 90, True)
            Case PresetRotations.ZXminusY2D
                Rotate(1, -90, True)
        End Select
    End Sub

    Enum PresetRotations
        XYplusZ2D = 1
        YZplusX2D = 2
        ZXplusY2D = 3
        XYminusZ2D = 4
        YZminusX2D = 5
        ZXminusY2D = 6
        XYplusZ3D = 7
        XYminusZ3D = 8
    End Enum

    ''' <summary>
    ''' Projects each axis tip, 11 triad units along X, Y and Z, and the origin marker point (5,5,5)
    ''' into window pixels. A point is hit when the cursor lies strictly inside a 12 x 12 pixel box
    ''' around it. Where several boxes overlap, the candidate with the smallest viewport depth wins,
    ''' and on a tie the earlier one is kept. The result is 0 when nothing is hit or when there is
    ''' no device. Example: a cursor at (100,100) with the X tip at (103,98) is within 6 px on both
    ''' axes, so the result is 1.
    ''' </summary>
    Public Function TriadHitTest(WindowX As Double, WindowY As Double) As Integer
        ' returns '1' if the mouse is over the triad axis
        ' returns '2' if the mouse is over the triad axis
        ' returns '3' if the mouse is over the triad axis
        ' returns '4' if the mouse is over the triad origin
        Dim Tol As Double = 6
        Dim zTest As Double
        Dim testPoint As Vector3
        TriadHitTest = 0

        If Not XnaDevice Is Nothing Then
            testPoint = XnaDevice.Viewport.Project(New Vector3(11, 0, 0), GetMatProjTriad, GetMatViewTriad, GetMatWorldTriad)
            If WindowX > testPoint.X - Tol And WindowX < testPoint.X + Tol And WindowY > testPoint.Y - Tol And WindowY < testPoint.Y + Tol Then
                zTest = testPoint.Z : TriadHitTest = 1
            End If

            testPoint = XnaDevice.Viewport.Project(New Vector3(0, 11, 0), GetMatProjTriad, GetMatViewTriad, GetMatWorldTriad)
            If WindowX > testPoint.X - Tol And WindowX < testPoint.X + Tol And WindowY > testPoint.Y - Tol And WindowY < testPoint.Y + Tol Then
                ' The TriadHitTest = 0 test comes first because zTest holds no depth until a hit
                ' has been recorded.
                If TriadHitTest = 0 Or testPoint.Z < zTest Then zTest = testPoint.Z : TriadHitTest = 2
            End If

            testPoint = XnaDevice.Viewport.Project(New Vector3(0, 0, 11), GetMatProjTriad, GetMatViewTriad, GetMatWorldTriad)
            If WindowX > testPoint.X - Tol And WindowX < testPoint.X + Tol And WindowY > testPoint.Y - Tol And WindowY < testPoint.Y + Tol Then
                If TriadHitTest = 0 Or testPoint.Z < zTest Then zTest = testPoint.Z : TriadHitTest = 3
            End If

            testPoint = XnaDevice.Viewport.Project(New Vector3(5, 5, 5), GetMatProjTriad, GetMatViewTriad, GetMatWorldTriad)
            If WindowX > testPoint.X - Tol And WindowX < testPoint.X + Tol And WindowY > testPoint.Y - Tol And WindowY < testPoint.Y + Tol Then
                If TriadHitTest = 0 Or testPoint.Z < zTest Then TriadHitTest = 4
            End If
        End If
    End Function

    ''' <summary>
    ''' The view matrix has no rotation, because all rotation lives in MatWorld; it just centres on
    ''' the pan point and looks down -Z with +Y up. The orthographic box spans WorldUnitsPerPixel
    ''' times the window size, so at 0.5 units/px an 800 px window shows 400 world units. Depth runs
    ''' from the camera (0) to Near minus Far.
    ''' </summary>
    Public Sub GetMatrices(ByRef MatView As Matrix, ByRef MatProj As Matrix)
        MatView = Matrix.CreateLookAt(New Vector3(ViewXWorld, ViewYWorld, NearClipZWorld), New Vector3(ViewXWorld, ViewYWorld, FarClipZWorld), New Vector3(0, 1, 0))
        MatProj = Matrix.CreateOrthographic(_WorldUnitsPerPixel * GraphicsWidth, _WorldUnitsPerPixel * GraphicsHeight, 0, NearClipZWorld - FarClipZWorld)
    End Sub

    ''' <summary>
    ''' Pixels per world unit, the reciprocal of WorldUnitsPerPixel; 0.25 units/px gives 4.
    ''' </summary>
    Public ReadOnly Property ZoomFactor() As Double
        Get
            Return 1.0F / _WorldUnitsPerPixel
        End Get
    End Property

    Public ReadOnly Property WorldUnitsPerPixel() As Single
        Get
            Return _WorldUnitsPerPixel
        End Get
    End Property

    ''' <summary>
    ''' The argument is stored as world units per pixel after clamping, and LightGraphics is raised
    ''' even if the value is unchanged.
    ''' </summary>
    Public Sub ZoomSet(ByVal NewWidth As Single)
        ViewChanges.LightGraphics = True
        If NewWidth > 1.0E+16 Then
            _WorldUnitsPerPixel = 1.0E+16
        ElseIf NewWidth < 1.0E-21 Then
            _WorldUnitsPerPixel = 1.0E-21
        Else
            _WorldUnitsPerPixel = CSng(NewWidth)
        End If
    End Sub

    ''' <summary>
    ''' A factor above 1 widens the view (zooms out) and a factor below 1 zooms in.
    ''' UIState.NoteNearMouse is cleared on every zoom.
    ''' </summary>
    Public Sub ZoomScale(ByVal AdjustFactor As Single)
        UIState.NoteNearMouse = ""
        ZoomSet(_WorldUnitsPerPixel * AdjustFactor)
    End Sub

    ''' <summary>
    ''' Keeps the world point under the given pixel fixed: it is unprojected before the zoom,
    ''' reprojected after it, and the pixel difference is panned back. Example in an 800 px wide
    ''' view: zooming in 2x about x = 200 (200 px left of centre) moves that point to x = 0, so
    ''' PanPixels(200, ...) brings it back. XnaDevice must be set when this is called.
    ''' </summary>
    Public Sub ZoomScale(ByVal AdjustFactor As Single, centerXPixel As Single, centerYPixel As Single)
        Dim orgXPix, centXPix As Vector3
        orgXPix = XnaDevice.Viewport.Unproject(New Vector3(centerXPixel, centerYPixel, 0), GetMatProj, GetMatView, Matrix.Identity)
        ZoomScale(AdjustFactor)
        centXPix = XnaDevice.Viewport.Project(orgXPix, GetMatProj, GetMatView, Matrix.Identity)
        PanPixels(centerXPixel - centXPix.X, centerYPixel - centXPix.Y)
    End Sub

    Public Sub PanToPoint(ByVal worldX As Single, ByVal worldY As Single)
        ViewChanges.LightGraphics = True
        ViewXWorld = worldX
        ViewYWorld = worldY
    End Sub

    ''' <summary>
    ''' Converts a pixel delta to a world delta by unprojecting pixel (0,0) and (dx,dy) and
    ''' subtracting. The camera then moves the opposite way, so content follows the drag. At 0.5
    ''' units/px, dx = 10 lowers ViewXWorld by 5; screen Y grows downward, so a positive dy raises
    ''' ViewYWorld.
    ''' </summary>
    Public Sub PanPixels(ByVal deltaX As Single, ByVal deltaY As Single)
        Dim worldOrigin, worldOffset As Vector3
        worldOrigin = XnaDevice.Viewport.Unproject(New Vector3(0, 0, 0), GetMatProj, GetMatView, Matrix.Identity)
        worldOffset = XnaDevice.Viewport.Unproject(New Vector3(deltaX, deltaY, 0), GetMatProj, GetMatView, Matrix.Identity)
        PanToPoint(ViewXWorld - (worldOffset.X - worldOrigin.X), ViewYWorld - (worldOffset.Y - worldOrigin.Y))
    End Sub

    ''' <summary>
    ''' Despite their names, minClipZ ends as the largest rotated Z (nearest the camera) and
    ''' maxClipZ as the smallest, taken over the world origin and every visible node. Both planes
    ''' are then pushed out by twice that depth span, but never by less than Materials.PaddingDist
    ''' or 40 pixels' worth of world units. Example: visible Z from -3 to 7 with smaller minimums
    ''' gives padding 20, Far = -23 and Near = 27.
    ''' </summary>
    Public Sub FindClipDistances(ByVal Model As ModelData)
        Dim maxClipZ As Single = Single.MaxValue
        Dim minClipZ As Single = Single.MinValue
        Dim clipPaddingDist As Single
        Dim node As Integer
        Dim dispVector As Vector3

        dispVector = New Vector3(0, 0, 0)
        ' Including the origin means the extremes are replaced at once and never stay at
        ' Single.MaxValue/MinValue, even when no node is visible.
        dispVector = Vector3.Transform(dispVector, GetMatWorld)
        minClipZ = Math.Max(minClipZ, dispVector.Z)
        maxClipZ = Math.Min(maxClipZ, dispVector.Z)
        ' Node indices are 1-based up to NNGESGlobal.
        For node = 1 To Model.NNGESGlobal
            If Model.NodeVisible(node) Then
                dispVector = New Vector3(CSng(Model.XGlobal(node)), CSng(Model.YGlobal(node)), CSng(Model.ZGlobal(node)))
                dispVector = Vector3.Transform(dispVector, GetMatWorld)
                minClipZ = Math.Max(minClipZ, dispVector.Z)
                maxClipZ = Math.Min(maxClipZ, dispVector.Z)
            End If
        Next node

        clipPaddingDist = 2 * (minClipZ - maxClipZ)

        clipPaddingDist = Math.Max(clipPaddingDist, Model.Materials.PaddingDist)
        clipPaddingDist = Math.Max(clipPaddingDist, 40 * WorldUnitsPerPixel)
        FarClipZWorld = maxClipZ - clipPaddingDist
        NearClipZWorld = minClipZ + clipPaddingDist
    End Sub

    ''' <summary>
    ''' WireFrame, ThickShells, HiddenLine and DefUnDef raise MeshInterior, and only when the value
    ''' actually changes.
    ''' </summary>
    Property WireFrame() As Boolean
        Get
            Return _WireFrame
        End Get
        Set(ByVal value As Boolean)
            If _WireFrame <> value Then ViewChanges.MeshInterior = True
            _WireFrame = value
        End Set
    End Property

    Property ThickShells() As Boolean
        Get
            Return _ThickShells
        End Get
        Set(ByVal value As Boolean)
            If _ThickShells <> value Then ViewChanges.MeshInterior = True
            _ThickShells = value
        End Set
    End Property

    Property HiddenLine() As Boolean
        Get
            Return _HiddenLine
        End Get
        Set(ByVal value As Boolean)
            If _HiddenLine <> value Then ViewChanges.MeshInterior = True
            _HiddenLine = value
        End Set
    End Property

    ''' <summary>
    ''' ShowAxes, ShowNodeNumbers, ShowElementNumbers, OrientationVectors and VectorField raise only
    ''' LightGraphics, and only on an actual change.
    ''' </summary>
    Property ShowAxes() As Boolean
        Get
            Return _ShowAxes
        End Get
        Set(ByVal value As Boolean)
            If _ShowAxes <> value Then ViewChanges.LightGraphics = True
            _ShowAxes = value
        End Set
    End Property

    Property ShowNodeNumbers() As Boolean
        Get
            Return _ShowNodeNumbers
        End Get
        Set(ByVal value As Boolean)
            If _ShowNodeNumbers <> value Then ViewChanges.LightGraphics = True
            _ShowNodeNumbers = value
        End Set
    End Property

    Property ShowElementNumbers() As Boolean
        Get
            Return _ShowElementNumbers
        End Get
        Set(ByVal value As Boolean)
            If _ShowElementNumbers <> value Then ViewChanges.LightGraphics = True
            _ShowElementNumbers = value
        End Set
    End Property

    Property OrientationVectors() As Boolean
        Get
            Return _OrientationVectors
        End Get
        Set(ByVal value As Boolean)
            If _OrientationVectors <> value Then ViewChanges.LightGraphics = True
            _OrientationVectors = value
        End Set
    End Property

    Property VectorField() As Boolean
        Get
            Return _VectorField
        End Get
        Set(ByVal value As Boolean)
            If _VectorField <> value Then ViewChanges.LightGraphics = True
            _VectorField = value
        End Set
    End Property

    Property DefUnDef() As Boolean
        Get
            Return _DefUnDef
        End Get
        Set(ByVal value As Boolean)
            If _DefUnDef <> value Then ViewChanges.MeshInterior = True
            _DefUnDef = value
        End Set
    End Property

    ''' <summary>
    ''' Raises MeshInterior on every assignment, even when the colour is the same.
    ''' </summary>
    Public Property MeshColor() As Integer
        Get
            Return _MeshColor
        End Get
        Set(ByVal value As Integer)
            ViewChanges.MeshInterior = True
            _MeshColor = value
        End Set
    End Property

    ''' <summary>
    ''' If there is no device, ScnVector keeps its zeroed default, so this overload returns (0,0,0).
    ''' </summary>
    Public Sub ProjectPoint(ByVal MdlX As Single, ByVal MdlY As Single, ByVal MdlZ As Single, ByRef ScnX As Single, ByRef ScnY As Single, ByRef ScnZ As Single)
        Dim ScnVector As Vector3
        ProjectPoint(New Vector3(MdlX, MdlY, MdlZ), ScnVector)
        ScnX = ScnVector.X : ScnY = ScnVector.Y : ScnZ = ScnVector.Z
    End Sub

    ''' <summary>
    ''' Maps model coordinates through MatWorld, view and projection to viewport pixels, with Z as
    ''' 0..1 depth; with no device, ScnVector is left as passed.
    ''' </summary>
    Public Sub ProjectPoint(ByVal MdlVector As Vector3, ByRef ScnVector As Vector3)
        If Not XnaDevice Is Nothing Then
            ScnVector = XnaDevice.Viewport.Project(MdlVector, GetMatProj, GetMatView, GetMatWorld)
        End If
    End Sub

    Public Sub UnProject(ByVal ScnX As Single, ByVal ScnY As Single, ByVal ScnZ As Single, ByRef MdlVector As Vector3)
        UnProject(New Vector3(ScnX, ScnY, ScnZ), MdlVector)
    End Sub

    ''' <summary>
    ''' The inverse of ProjectPoint: screen Z 0 lands on the near plane and 1 on the far plane,
    ''' given in unrotated model coordinates. With no device, MdlVector is left untouched.
    ''' </summary>
    Public Sub UnProject(ByVal ScnVector As Vector3, ByRef MdlVector As Vector3)
        If Not XnaDevice Is Nothing Then
            MdlVector = XnaDevice.Viewport.Unproject(ScnVector, GetMatProj, GetMatView, GetMatWorld)
        End If
    End Sub

    ''' <summary>
    ''' Out-of-range fractions, and any ColorSpectrum setting not listed, leave all channels at 0,
    ''' which gives opaque black. The result packs alpha FF with red, green and blue as 0xAARRGGBB.
    ''' </summary>
    Public Function ColorOf(ByVal Fraction As Double, Optional ByVal discrete As Boolean = False) As UInteger
        ' returns a color for the given inputs
        Dim red, green, blue As Integer
        Dim i As Integer
        Dim fracInterp As Double
        Dim RR(5), GG(5), BB(5) As Integer

        If discrete Then
            ' Snaps Fraction to the centre of one of NumberOfColors equal bands, with 1 put in the
            ' top band. With 10 colours, 0.37 gives (3 + 0.5)/10 = 0.35 and 1 gives (10 - 1 +
            ' 0.5)/10 = 0.95.
            Fraction = (Fix(Fraction * NumberOfColors) - If(Fraction = 1, 1, 0) + 0.5) / NumberOfColors
        End If

        If Fraction < 0 Or Fraction > 1 Then
            red = 0
            green = 0
            blue = 0
        Else
            Select Case My.Settings.ColorSpectrum
                Case 0
                    ' traditional 6 color spectrum
                    If 1 - Fraction < 1 / 4 Then
                        red = 255 : green = Math.Round((1 - Fraction) * 4 * 255) : blue = 0
                    ElseIf 1 - Fraction < 1 / 2 Then
                        red = Math.Round((-0.5 + Fraction) * 4 * 255) : green = 255 : blue = 0
                    ElseIf 1 - Fraction < 3 / 4 Then
                        red = 0 : green = 255 : blue = Math.Round((1 - Fraction - 1 / 2) * 4 * 255)
                    Else
                        red = 0 : green = Math.Round((Fraction) * 4 * 255) : blue = 255
                    End If
                Case 1
                    ' 2 color ramp
                    Dim bgrStart, red0, green0, blue0 As Integer
                    ' The mask drops alpha. The ramp goes from black at 0 to RampColor at 0.5 and
                    ' white at 1.
                    bgrStart = My.Settings.RampColor.ToArgb And &HFFFFFF
                    red0 = (bgrStart And &HFF0000) >> 16 : green0 = (bgrStart And &HFF00) >> 8 : blue0 = bgrStart And &HFF

                    If Fraction < 1 / 2 Then
                        red = Math.Round(red0 * Fraction * 2) : green = Math.Round(green0 * Fraction * 2) : blue = Math.Round(blue0 * Fraction * 2)
                    Else
                        red = Math.Round((red0 * (1 - Fraction) * 2) + 255 * (Fraction - 1 / 2) * 2)
                        green = Math.Round((green0 * (1 - Fraction) * 2) + 255 * (Fraction - 1 / 2) * 2)
                        blue = Math.Round((blue0 * (1 - Fraction) * 2) + 255 * (Fraction - 1 / 2) * 2)
                    End If
                Case 2
                    ' dark multicolor spectrum
                    If 1 - Fraction < 1 / 5 Then
                        red = 255 : green = Math.Round((1 - Fraction) * 205 * 5 + 50) : blue = 0
                    ElseIf 1 - Fraction < 2 / 5 Then
                        red = Math.Round((-0.6 + Fraction) * 205 * 5 + 50) : green = 255 : blue = 0
                    ElseIf 1 - Fraction < 3 / 5 Then
                        red = 0 : green = 255 : blue = Math.Round((1 - Fraction - 2 / 5) * 205 * 5 + 50)
                    ElseIf 1 - Fraction < 4 / 5 Then
                        red = 0 : green = Math.Round((-1 + 4 / 5 + Fraction) * 205 * 5 + 50) : blue = 255
                    Else
                        red = Math.Round((1 - Fraction - 4 / 5) * 205 * 5 + 50) : green = 0 : blue = 255
                    End If
                Case 3
                    ' rainbow color spectrum
                    RR(0) = 212 : GG(0) = 0 : BB(0) = 0
                    RR(1) = 255 : GG(1) = 255 : BB(1) = 76
                    RR(2) = 255 : GG(2) = 255 : BB(2) = 255
                    RR(3) = 237 : GG(3) = 251 : BB(3) = 255
                    RR(4) = 190 : GG(4) = 241 : BB(4) = 255
                    RR(5) = 97 : GG(5) = 155 : BB(5) = 209
                    ' The six table entries bound five intervals. The \ operator divides as whole
                    ' numbers, so i is the interval index. Example: 0.5 gives 2500 \ 1000 = 2 and
                    ' fracInterp 0.5, halfway between entries 2 and 3.
                    i = Fraction * 5 * 1000 \ 1000
                    ' A Fraction of exactly 1 would index past the table, so it maps to the end of
                    ' the last interval instead.
                    If i = 5 Then
                        i = i - 1 : fracInterp = 1
                    Else
                        fracInterp = Fraction * 5 - i
                    End If
                    red = Math.Round((RR(i)) * (1 - fracInterp) + (RR(i + 1)) * (fracInterp))
                    green = Math.Round((GG(i)) * (1 - fracInterp) + (GG(i + 1)) * (fracInterp))
                    blue = Math.Round((BB(i)) * (1 - fracInterp) + (BB(i + 1)) * (fracInterp))
                Case 4
                    ' RGB spectrum
                    If Fraction < 1 / 2 Then
                        ' Goes from (50,0,255) at 0 to (255,0,255) at 0.5 and (255,0,50) at 1.
                        red = Fraction * 205 * 2 + 50 : green = 0 : blue = 255
                    Else
                        red = 255 : green = 0 : blue = (1 - Fraction) * 205 * 2 + 50
                    End If
                Case 5
                    ' grayscale
                    red = Math.Round(Fraction * 255) : green = Math.Round(Fraction * 255) : blue = Math.Round(Fraction * 255)
            End Select
        End If

        ' put it together!
        Return &HFF000000UI + _
                &H10000 * red + _
                &H100 * green + _
                blue
    End Function

    ''' <summary>
    ''' Mirrors the current switches onto the frmModel toolbar buttons; the thick-shell button is
    ''' enabled only while hidden-line mode is on.
    ''' </summary>
    Public Sub RenderControls()
        frmModel.BtnShowElementNumbers.Checked = ShowElementNumbers
        frmModel.btnElementAxes.Checked = OrientationVectors
        frmModel.BtnHiddenLine.Checked = HiddenLine
        frmModel.BtnWireFrame.Checked = WireFrame
        frmModel.btnThickShells.Checked = ThickShells
        frmModel.btnThickShells.Enabled = HiddenLine
        frmModel.btnVectorArrows.Checked = VectorField
        frmModel.btnDefUnDef.Checked = DefUnDef
        frmModel.btnShowLoads.Checked = ShowLoads
    End Sub

#End Region

End Class
