' Builds triangle lists for an axis arrow and the letters X, Y and Z, reports whether the view or
' the manager needs refreshing by combining many change flags, runs the selection-based editing
' commands, and draws the whole model each frame. Each shape builder writes triangles through
' MakeLittleTriangle into a caller-supplied vertex array at a ByRef running index and returns how
' many vertices it added. Every editing command except the two node editors first refuses a
' solution model, and each one that changes data saves an undo state before changing anything and
' refreshes all windows afterwards. RenderGraphics rebuilds the mesh vertex buffers only when
' heavy or interior flags are raised, then draws in a fixed order that switches lighting, culling
' and deformation on and off around each pass. It clears the heavy, interior and light flags it
' consumed, so the next frame skips the rebuild unless something raises them again.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.Xna
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics

Partial Friend Class ModelData
	Inherits ModelDataBase
	'   Octree for selecting faces
	'   View settings for the geometry part of the model

#Region "Create Drawing Primitives"
	'================================================================================================
	Private Function MakeTriadArrow(ByRef Vertices() As Direct3D.VertexPositionNormalColor,
	 ByRef VertexIndex As Integer) As Integer
		'Returns the number of vertices that were created
		'================================================================================================
		Dim Points(25) As Direct3D.VertexPositionNormalColor
		' Scratch vector reused for every computed normal; X is reassigned in both loops, so
		' nothing carries over between points.
		Dim Normal As Vector3

		' Points 1-8 form a ring of radius 0.8 in the YZ plane at X = 0, stepping 45 degrees with
		' Y = r·cos and Z = r·sin. For example, point 2 at 45 degrees is (0, 0.566, 0.566). Index
		' 0 of the array is never used.
		Points(1).position.X = 0
		Points(1).position.Y = 0.8F
		Points(1).position.Z = 0

		Points(2).position.X = 0
		Points(2).position.Y = 0.8F * Math.Cos(2 * Math.PI * 45 / 360)
		Points(2).position.Z = 0.8F * Math.Sin(2 * Math.PI * 45 / 360)

		Points(3).position.X = 0
		Points(3).position.Y = 0
		Points(3).position.Z = 0.8F

        Points(4).position.X = 0
        Points(4).position.Y = 0.8F * Math.Cos(2 * Math.PI * 135 / 360)
        Points(4).position.Z = 0.8F * Math.Sin(2 * Math.PI * 135 / 360)

        Points(5).position.X = 0
		Points(5).position.Y = -0.8F
		Points(5).position.Z = 0

        Points(6).position.X = 0
        Points(6).position.Y = 0.8F * Math.Cos(2 * Math.PI * 225 / 360)
        Points(6).position.Z = 0.8F * Math.Sin(2 * Math.PI * 225 / 360)

        Points(7).position.X = 0
		Points(7).position.Y = 0
		Points(7).position.Z = -0.8F

        Points(8).position.X = 0
        Points(8).position.Y = 0.8F * Math.Cos(2 * Math.PI * 315 / 360)
        Points(8).position.Z = 0.8F * Math.Sin(2 * Math.PI * 315 / 360)

        ' Points 9-16 repeat the same radius-0.8 ring at X = 9, so points N and N+8 lie on the
        ' same angle and together bound the shaft.
        Points(9).position.X = 9
		Points(9).position.Y = 0.8F
		Points(9).position.Z = 0

        Points(10).position.X = 9
        Points(10).position.Y = 0.8F * Math.Cos(2 * Math.PI * 45 / 360)
        Points(10).position.Z = 0.8F * Math.Sin(2 * Math.PI * 45 / 360)

        Points(11).position.X = 9
		Points(11).position.Y = 0
		Points(11).position.Z = 0.8F

        Points(12).position.X = 9
        Points(12).position.Y = 0.8F * Math.Cos(2 * Math.PI * 135 / 360)
        Points(12).position.Z = 0.8F * Math.Sin(2 * Math.PI * 135 / 360)

        Points(13).position.X = 9
		Points(13).position.Y = -0.8F
		Points(13).position.Z = 0

        Points(14).position.X = 9
        Points(14).position.Y = 0.8F * Math.Cos(2 * Math.PI * 225 / 360)
        Points(14).position.Z = 0.8F * Math.Sin(2 * Math.PI * 225 / 360)

        Points(15).position.X = 9
		Points(15).position.Y = 0
		Points(15).position.Z = -0.8F

        Points(16).position.X = 9
        Points(16).position.Y = 0.8F * Math.Cos(2 * Math.PI * 315 / 360)
        Points(16).position.Z = 0.8F * Math.Sin(2 * Math.PI * 315 / 360)

        ' Points 17-24 form the wider radius-2 ring at X = 9, which is the base of the arrow head.
        Points(17).position.X = 9
		Points(17).position.Y = 2
		Points(17).position.Z = 0

        Points(18).position.X = 9
        Points(18).position.Y = 2 * Math.Cos(2 * Math.PI * 45 / 360)
        Points(18).position.Z = 2 * Math.Sin(2 * Math.PI * 45 / 360)

        Points(19).position.X = 9
		Points(19).position.Y = 0
		Points(19).position.Z = 2

        Points(20).position.X = 9
        Points(20).position.Y = 2 * Math.Cos(2 * Math.PI * 135 / 360)
        Points(20).position.Z = 2 * Math.Sin(2 * Math.PI * 135 / 360)

        Points(21).position.X = 9
		Points(21).position.Y = -2
		Points(21).position.Z = 0

        Points(22).position.X = 9
        Points(22).position.Y = 2 * Math.Cos(2 * Math.PI * 225 / 360)
        Points(22).position.Z = 2 * Math.Sin(2 * Math.PI * 225 / 360)

        Points(23).position.X = 9
		Points(23).position.Y = 0
		Points(23).position.Z = -2

        Points(24).position.X = 9
        Points(24).position.Y = 2 * Math.Cos(2 * Math.PI * 315 / 360)
        Points(24).position.Z = 2 * Math.Sin(2 * Math.PI * 315 / 360)

        ' Single tip point on the X axis, 4 units beyond the head base, shared by all eight cone
        ' triangles.
        Points(25).position.X = 13
		Points(25).position.Y = 0
		Points(25).position.Z = 0

		' Shaft normals are the negated radial direction with no X part. For point 2, (0, -0.566,
		' -0.566) normalizes to (0, -0.707, -0.707).
		For I = 1 To 16
			Normal.X = 0
			Normal.Y = -Points(I).position.Y
			Normal.Z = -Points(I).position.Z
			Normal = Vector3.Normalize(Normal)
			Points(I).normal = Normal
		Next I

		' Head-base normals add an X component of -1. For point 18 at (9, 1.414, 1.414), the
		' vector (-1, -1.414, -1.414) has length √5 and normalizes to about (-0.447, -0.632,
		' -0.632).
		For I = 17 To 24
			Normal.X = -1
			Normal.Y = -Points(I).position.Y
			Normal.Z = -Points(I).position.Z
			Normal = Vector3.Normalize(Normal)
			Points(I).normal = Normal
		Next I

		' Sixteen triangles, two per 45-degree sector, join ring 1-8 to ring 9-16 to form the
		' shaft. The last pair wraps from point 8/16 back to 1/9.
		MakeLittleTriangle(Vertices, VertexIndex, Points(1), Points(9), Points(2))
		MakeLittleTriangle(Vertices, VertexIndex, Points(2), Points(9), Points(10))
		MakeLittleTriangle(Vertices, VertexIndex, Points(2), Points(10), Points(3))
		MakeLittleTriangle(Vertices, VertexIndex, Points(3), Points(10), Points(11))
		MakeLittleTriangle(Vertices, VertexIndex, Points(3), Points(11), Points(4))
		MakeLittleTriangle(Vertices, VertexIndex, Points(4), Points(11), Points(12))
		MakeLittleTriangle(Vertices, VertexIndex, Points(4), Points(12), Points(5))
		MakeLittleTriangle(Vertices, VertexIndex, Points(5), Points(12), Points(13))
		MakeLittleTriangle(Vertices, VertexIndex, Points(5), Points(13), Points(6))
		MakeLittleTriangle(Vertices, VertexIndex, Points(6), Points(13), Points(14))
		MakeLittleTriangle(Vertices, VertexIndex, Points(6), Points(14), Points(7))
		MakeLittleTriangle(Vertices, VertexIndex, Points(7), Points(14), Points(15))
		MakeLittleTriangle(Vertices, VertexIndex, Points(7), Points(15), Points(8))
		MakeLittleTriangle(Vertices, VertexIndex, Points(8), Points(15), Points(16))
		MakeLittleTriangle(Vertices, VertexIndex, Points(8), Points(16), Points(1))
		MakeLittleTriangle(Vertices, VertexIndex, Points(1), Points(16), Points(9))
		' Sixteen triangles join the radius-0.8 ring to the radius-2 ring, all at X = 9, forming
		' the flat annulus under the head.
		MakeLittleTriangle(Vertices, VertexIndex, Points(9), Points(17), Points(10))
		MakeLittleTriangle(Vertices, VertexIndex, Points(10), Points(17), Points(18))
		MakeLittleTriangle(Vertices, VertexIndex, Points(10), Points(18), Points(11))
		MakeLittleTriangle(Vertices, VertexIndex, Points(11), Points(18), Points(19))
		MakeLittleTriangle(Vertices, VertexIndex, Points(11), Points(19), Points(12))
		MakeLittleTriangle(Vertices, VertexIndex, Points(12), Points(19), Points(20))
		MakeLittleTriangle(Vertices, VertexIndex, Points(12), Points(20), Points(13))
		MakeLittleTriangle(Vertices, VertexIndex, Points(13), Points(20), Points(21))
		MakeLittleTriangle(Vertices, VertexIndex, Points(13), Points(21), Points(14))
		MakeLittleTriangle(Vertices, VertexIndex, Points(14), Points(21), Points(22))
		MakeLittleTriangle(Vertices, VertexIndex, Points(14), Points(22), Points(15))
		MakeLittleTriangle(Vertices, VertexIndex, Points(15), Points(22), Points(23))
		MakeLittleTriangle(Vertices, VertexIndex, Points(15), Points(23), Points(16))
		MakeLittleTriangle(Vertices, VertexIndex, Points(16), Points(23), Points(24))
		MakeLittleTriangle(Vertices, VertexIndex, Points(16), Points(24), Points(9))
		MakeLittleTriangle(Vertices, VertexIndex, Points(9), Points(24), Points(17))

		' Overwrites the normals of the 48 vertices just written, which are the 16 annulus
		' triangles, with (1, 0, 0). This relies on each MakeLittleTriangle call having advanced
		' VertexIndex by exactly three.
		For I = VertexIndex - 3 * 16 To VertexIndex - 1
			Vertices(I).normal.X = 1
			Vertices(I).normal.Y = 0
			Vertices(I).normal.Z = 0
		Next I

		' Eight cone triangles each run from a head-base point through the tip (point 25) to the
		' next base point. The tip is always the middle vertex.
		MakeLittleTriangle(Vertices, VertexIndex, Points(17), Points(25), Points(18))
		MakeLittleTriangle(Vertices, VertexIndex, Points(18), Points(25), Points(19))
		MakeLittleTriangle(Vertices, VertexIndex, Points(19), Points(25), Points(20))
		MakeLittleTriangle(Vertices, VertexIndex, Points(20), Points(25), Points(21))
		MakeLittleTriangle(Vertices, VertexIndex, Points(21), Points(25), Points(22))
		MakeLittleTriangle(Vertices, VertexIndex, Points(22), Points(25), Points(23))
		MakeLittleTriangle(Vertices, VertexIndex, Points(23), Points(25), Points(24))
		MakeLittleTriangle(Vertices, VertexIndex, Points(24), Points(25), Points(17))

		' VertexIndex - 24 is the first vertex of the first cone triangle, so offsets 1, 4, …, 22
		' select the middle (tip) vertex of each of the eight cone triangles. Only those tip
		' normals are replaced here.
		Vertices(VertexIndex - 8 * 3 + 1).normal.X = -1
		Vertices(VertexIndex - 8 * 3 + 4).normal.X = -1
		Vertices(VertexIndex - 8 * 3 + 7).normal.X = -1
		Vertices(VertexIndex - 8 * 3 + 10).normal.X = -1
		Vertices(VertexIndex - 8 * 3 + 13).normal.X = -1
		Vertices(VertexIndex - 8 * 3 + 16).normal.X = -1
		Vertices(VertexIndex - 8 * 3 + 19).normal.X = -1
		Vertices(VertexIndex - 8 * 3 + 22).normal.X = -1

		' The tip normal's Y and Z values are hard-coded pairs from ±1 and ±√3, one pair per
		' sector. For example, the first sector (points 17→18) gets (-1, -√3, -1).
		Vertices(VertexIndex - 8 * 3 + 1).normal.Y = -Math.Sqrt(3)
		Vertices(VertexIndex - 8 * 3 + 4).normal.Y = -1
		Vertices(VertexIndex - 8 * 3 + 7).normal.Y = 1
		Vertices(VertexIndex - 8 * 3 + 10).normal.Y = Math.Sqrt(3)
		Vertices(VertexIndex - 8 * 3 + 13).normal.Y = Math.Sqrt(3)
		Vertices(VertexIndex - 8 * 3 + 16).normal.Y = 1
		Vertices(VertexIndex - 8 * 3 + 19).normal.Y = -1
		Vertices(VertexIndex - 8 * 3 + 22).normal.Y = -Math.Sqrt(3)

		Vertices(VertexIndex - 8 * 3 + 1).normal.Z = -1
		Vertices(VertexIndex - 8 * 3 + 4).normal.Z = -Math.Sqrt(3)
		Vertices(VertexIndex - 8 * 3 + 7).normal.Z = -Math.Sqrt(3)
		Vertices(VertexIndex - 8 * 3 + 10).normal.Z = -1
		Vertices(VertexIndex - 8 * 3 + 13).normal.Z = 1
		Vertices(VertexIndex - 8 * 3 + 16).normal.Z = Math.Sqrt(3)
		Vertices(VertexIndex - 8 * 3 + 19).normal.Z = Math.Sqrt(3)
		Vertices(VertexIndex - 8 * 3 + 22).normal.Z = 1

		' Total is 16 shaft + 16 annulus + 8 cone = 40 triangles, or 120 vertices. This must be
		' kept in step if triangles are added or removed above.
		Return 40 * 3
	End Function
	'================================================================================================
	Private Function MakeLetterX(ByRef Vertices() As Direct3D.VertexPositionNormalColor,
	 ByRef VertexIndex As Integer) As Integer
		'Returns the number of vertices that were created
		'================================================================================================
		Dim Points(8) As Direct3D.VertexPositionNormalColor
		Dim I As Integer

		' The eight points sit on the lines Y = 1 and Y = -1 at X = -1, -0.5, 0.5 and 1, giving
		' the corners of two slanted strokes. Only positions are assigned; normal and color keep
		' their default values.
		I = 1
		Points(I).position.X = -1
		Points(I).position.Y = 1
		Points(I).position.Z = 0

		I = 2
		Points(I).position.X = -0.5
		Points(I).position.Y = 1
		Points(I).position.Z = 0

		I = 3
		Points(I).position.X = 0.5
		Points(I).position.Y = 1
		Points(I).position.Z = 0

		I = 4
		Points(I).position.X = 1
		Points(I).position.Y = 1
		Points(I).position.Z = 0

		I = 5
		Points(I).position.X = 1
		Points(I).position.Y = -1
		Points(I).position.Z = 0

		I = 6
		Points(I).position.X = 0.5
		Points(I).position.Y = -1
		Points(I).position.Z = 0

		I = 7
		Points(I).position.X = -0.5
		Points(I).position.Y = -1
		Points(I).position.Z = 0

		I = 8
		Points(I).position.X = -1
		Points(I).position.Y = -1
		Points(I).position.Z = 0

        ' Triangles (1,2,6) and (5,6,2) make the stroke from top-left to bottom-right. Triangles
        ' (3,4,7) and (7,8,3) make the opposite stroke.
        MakeLittleTriangle(Vertices, VertexIndex, Points(1), Points(2), Points(6))
        MakeLittleTriangle(Vertices, VertexIndex, Points(3), Points(4), Points(7))
        MakeLittleTriangle(Vertices, VertexIndex, Points(5), Points(6), Points(2))
		MakeLittleTriangle(Vertices, VertexIndex, Points(7), Points(8), Points(3))

		' Four triangles of three vertices each.
		Return 3 * 4
    End Function
    '================================================================================================
    Private Function MakeLetterY(ByRef Vertices() As Direct3D.VertexPositionNormalColor,
     ByRef VertexIndex As Integer) As Integer
        'Returns the number of vertices that were created
        '================================================================================================
        Dim Points(8) As Direct3D.VertexPositionNormalColor
        Dim I As Integer

        ' Points 1-4 are the tops of the two arms, points 7-8 are the junction at Y = -0.2, and
        ' points 5-6 are the bottom of the stem, which is 0.5 wide.
        I = 1
        Points(I).position.X = -1
        Points(I).position.Y = 1
        Points(I).position.Z = 0

        I = 2
        Points(I).position.X = -0.5
        Points(I).position.Y = 1
        Points(I).position.Z = 0

        I = 3
        Points(I).position.X = 0.5
        Points(I).position.Y = 1
        Points(I).position.Z = 0

        I = 4
        Points(I).position.X = 1
        Points(I).position.Y = 1
        Points(I).position.Z = 0

        I = 5
        Points(I).position.X = 0.25
        Points(I).position.Y = -1
        Points(I).position.Z = 0

        I = 6
        Points(I).position.X = -0.25
        Points(I).position.Y = -1
        Points(I).position.Z = 0

        I = 7
        Points(I).position.X = -0.25
        Points(I).position.Y = -0.2
        Points(I).position.Z = 0

        I = 8
        Points(I).position.X = 0.25
        Points(I).position.Y = -0.2
        Points(I).position.Z = 0

        ' Quad 1-2-8-7 is the left arm and quad 3-4-8-7 is the right arm. Both close on the
        ' junction edge 7-8, from which quad 7-8-5-6 drops the stem.
        MakeLittleTriangle(Vertices, VertexIndex, Points(1), Points(2), Points(7))
        MakeLittleTriangle(Vertices, VertexIndex, Points(2), Points(8), Points(7))
        MakeLittleTriangle(Vertices, VertexIndex, Points(3), Points(4), Points(8))
        MakeLittleTriangle(Vertices, VertexIndex, Points(3), Points(8), Points(7))
        MakeLittleTriangle(Vertices, VertexIndex, Points(7), Points(8), Points(5))
        MakeLittleTriangle(Vertices, VertexIndex, Points(7), Points(5), Points(6))

        ' Six triangles of three vertices each.
        Return 3 * 6
    End Function
    '================================================================================================
    Private Function MakeLetterZ(ByRef Vertices() As Direct3D.VertexPositionNormalColor,
     ByRef VertexIndex As Integer) As Integer
        'Returns the number of vertices that were created
        '================================================================================================
        Dim Points(10) As Direct3D.VertexPositionNormalColor
        Dim I As Integer

        ' Points 1-4 bound the diagonal, from (0.5..1, 1) to (-1..-0.5, -1). Points 5-7 with point
        ' 1 bound the top bar, 0.5 tall. Points 8-10 with point 3 bound the bottom bar.
        I = 1
        Points(I).position.X = 0.5
        Points(I).position.Y = 1
        Points(I).position.Z = 0

        I = 2
        Points(I).position.X = 1
        Points(I).position.Y = 1
        Points(I).position.Z = 0

        I = 3
        Points(I).position.X = -0.5
        Points(I).position.Y = -1
        Points(I).position.Z = 0

        I = 4
        Points(I).position.X = -1
        Points(I).position.Y = -1
        Points(I).position.Z = 0

        I = 5
        Points(I).position.X = -1
        Points(I).position.Y = 1
        Points(I).position.Z = 0

        I = 6
        Points(I).position.X = 0.5
        Points(I).position.Y = 0.5
        Points(I).position.Z = 0

        I = 7
        Points(I).position.X = -1
        Points(I).position.Y = 0.5
        Points(I).position.Z = 0

        I = 8
        Points(I).position.X = 1
        Points(I).position.Y = -1
        Points(I).position.Z = 0

        I = 9
        Points(I).position.X = -0.5
        Points(I).position.Y = -0.5
        Points(I).position.Z = 0

        I = 10
        Points(I).position.X = 1
        Points(I).position.Y = -0.5
        Points(I).position.Z = 0

        ' Two triangles for each of the three strokes: the diagonal, the top bar and the bottom
        ' bar. Point 1 is shared by the diagonal and the top bar, and point 3 by the diagonal and
        ' the bottom bar.
        MakeLittleTriangle(Vertices, VertexIndex, Points(1), Points(2), Points(4))
        MakeLittleTriangle(Vertices, VertexIndex, Points(2), Points(3), Points(4))
        MakeLittleTriangle(Vertices, VertexIndex, Points(5), Points(1), Points(6))
        MakeLittleTriangle(Vertices, VertexIndex, Points(6), Points(7), Points(5))
        MakeLittleTriangle(Vertices, VertexIndex, Points(8), Points(3), Points(9))
        MakeLittleTriangle(Vertices, VertexIndex, Points(9), Points(10), Points(8))

        ' Six triangles of three vertices each.
        Return 3 * 6
    End Function
#End Region
#Region "Camera and Locatiion Stuff"
    '================================================================================================
	Public Function DoesItNeedToRenderGraphics() As Boolean
		'================================================================================================
		If DisplayInfo.ViewChanges.HeavyGraphics Or DisplayInfo.ViewChanges.MeshInterior Or DisplayInfo.ViewChanges.LightGraphics Or ViewChanges.LightGraphics Or ViewChanges.HeavyGraphics Or ViewChanges.MeshInterior Or NamedSelections.DoesItNeedToRenderGraphics Or TimeSteps.DoesItNeedToRenderGraphics Or FieldValues.DoesItNeedToRenderGraphics Or LoadCases.DoesItNeedToRenderGraphics Or Modes.DoesItNeedToRenderGraphics Or NodeProperties.DoesItNeedToRenderGraphics Or Materials.DoesItNeedToRenderGraphics Or Components.DoesItNeedToRenderGraphics Or SelectionProperties.DoesItNeedToRenderGraphics Then Return True
        ' Reached only when every flag and sub-object check above is False. Because the If uses Or
        ' rather than OrElse, every one of those members is evaluated on each call, even after one
        ' returns True.
        Return False
    End Function
    '================================================================================================
    Public Function DoesItNeedToRefreshManager() As Boolean
        '================================================================================================
        Dim DoesItNeedToRefreshManagerRet As Boolean
        ' Non-short-circuit Or, so every collection's DoesItNeedToRefreshManager runs on each
        ' call. Load cases are the only ones told whether this is a solution model.
        ' ViewChanges.Manager is only read here, not cleared.
        DoesItNeedToRefreshManagerRet = ViewChanges.Manager Or
         NamedSelections.DoesItNeedToRefreshManager _
         Or NodeProperties.DoesItNeedToRefreshManager Or SelectionProperties.DoesItNeedToRefreshManager _
         Or FieldValues.DoesItNeedToRefreshManager Or TimeSteps.DoesItNeedToRefreshManager Or Modes.DoesItNeedToRefreshManager _
         Or CoupledDOFs.DoesItNeedToRefreshManager Or LoadCases.DoesItNeedToRefreshManager(IsSolution) _
         Or Materials.DoesItNeedToRefreshManager Or Components.DoesItNeedToRefreshManager Or InitialConditions.DoesItNeedToRefreshManager _
         Or Tables.DoesItNeedToRefreshManager
        Return DoesItNeedToRefreshManagerRet
    End Function
    '================================================================================================
    Public Function GraphicsContextMenu() As System.Windows.Forms.ContextMenuStrip
		'================================================================================================
		Return NamedSelections.ContextMenu(Me)
	End Function
#Region "Make Changes"
    '================================================================================================
    Public Sub DeleteSelectedThings_Click()
		'================================================================================================
		If IsSolution Then Exit Sub
		' The undo snapshot is taken before any deletion, so a single undo restores both the nodes
		' and the elements removed below.
		Project.SaveForUndo()
        ' Nodes are deleted first, so the element selection on the next line is read only after
        ' the node deletion has run.
        MeshTools.DeleteNodes(Me, SelectedNodes(False, False))
        ' The second argument is True here and False in DeleteSelectedElementsAndRetainNodes; this
        ' call uses the same selection flags as that method.
        DeleteElements(SelectedElements(False, True), True)
		WindowView.RefreshAll()
    End Sub
    '================================================================================================
    Public Sub DeleteSelectedElementsAndRetainNodes()
        '================================================================================================
        If IsSolution Then Exit Sub
        Project.SaveForUndo()
        ' Same element call as DeleteSelectedThings_Click, but with False as the second argument
        ' and with no node deletion beforehand.
        DeleteElements(SelectedElements(False, True), False)
        WindowView.RefreshAll()
    End Sub

    '================================================================================================
    Public Sub EditSelectedElementProperties()
		'================================================================================================
		Dim Elements As List(Of Integer) = SelectedElements(True, True)
		' With nothing selected, the method returns before saving undo, so no empty undo step is
		' recorded. This selection query passes True as its first flag, unlike the delete
		' commands.
		If Elements.Count = 0 Then Exit Sub
		' Undo is saved before the dialog opens, so a snapshot is recorded even if the dialog
		' makes no change.
		Project.SaveForUndo()
        My.Forms.frmElementProperties.SetValues(Me, Elements)
        My.Forms.frmElementProperties.ShowDialog()
        WindowView.RefreshAll()
	End Sub
	'================================================================================================
	Public Sub EditSelectedNodeLoads()
		'================================================================================================
		Project.SaveForUndo()
        ' Unlike the element editors, there is no solution-model check and no empty-selection
        ' check. The same selected-node list is requested twice and passed as both arguments.
        Using frmObjectLoads = New frmSubObjectLoads
        ' The dialog is configured with three columns (Type, Node, Value). The Using block
        ' disposes the form once the modal dialog closes, before the views are refreshed.
        frmObjectLoads.Setup(NodeProperties.GetEditingRows(SelectedNodes(False, False), SelectedNodes(False, False)), "Node Loads & Constraints", New String() {"Type", "Node", "Value"})
        frmObjectLoads.ShowDialog()
        End Using
		WindowView.RefreshAll()
	End Sub
	'================================================================================================
	Public Sub EditSelectedNodeCoupledDofs()
		'================================================================================================
		Project.SaveForUndo()
        Using frmObjectLoads = New frmSubObjectLoads
        ' Same pattern as EditSelectedNodeLoads, but the rows come from the coupled-DOF collection
        ' and are shown in four master/slave columns.
        frmObjectLoads.Setup(CoupledDOFs.GetEditingRows(SelectedNodes(False, False), SelectedNodes(False, False)), "Coupled DOF", New String() {"Master Node", "Master DOF", "Slave Node", "Slave DOF"})
        frmObjectLoads.ShowDialog()
        End Using
		WindowView.RefreshAll()
	End Sub
#End Region
#End Region
#Region "Draw Geometry"
	'================================================================================================
	Public Sub RenderGraphics(ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect)
		'================================================================================================
		' - Draw the entire model
		Dim ReTracking As Boolean
		'================================================================================================
		If Project.ViewChanges.HeavyGraphics Or ViewChanges.HeavyGraphics Or ViewChanges.MeshInterior _
		 Or DisplayInfo.ViewChanges.HeavyGraphics Or DisplayInfo.ViewChanges.MeshInterior Or UIState.ViewChanges.HeavyGraphics _
		 Or Materials.DoesItNeedToRenderGraphics Or Components.DoesItNeedToRenderGraphics _
		 Or ActiveFieldValueGroup.DoesItNeedToRebuildMesh(DeformFactor <> 0) Or Components.DoesItNeedToRebuidMeshInterior Then
			' ReTracking starts False and becomes True here only if the display heavy flag was
			' set, or in the interior rebuild below. It is later passed to the field-value group's
			' render call.
			ReTracking = ReTracking Or DisplayInfo.ViewChanges.HeavyGraphics
			' Interior rebuild happens when display or model interior flags are set, materials
			' need rendering, or components request it. Outside faces are invalidated first so the
			' element buffers built below start from an invalidated face set.
			If DisplayInfo.ViewChanges.MeshInterior Or ViewChanges.MeshInterior Or Materials.DoesItNeedToRenderGraphics _
			 Or Components.DoesItNeedToRebuidMeshInterior Then
				' Both interior flags are cleared and Components is told the rebuild happened, so
				' the same request does not repeat next frame.
				InvalidateOutsideFaces()
				DisplayInfo.ViewChanges.MeshInterior = False
				ViewChanges.MeshInterior = False
				Components.RebuiltMeshInterior()
				ReTracking = True
			End If
			' Edge and element vertex buffers are recreated from the current mesh, replacing the
			' ones built on an earlier heavy pass.
			CreateVertexBufferElementEdges(xnaDevice)
			CreateVertexBufferElements(xnaDevice)
			' Dropping the cached face tree keeps face selection from using the tree built for the
			' previous geometry.
			_FaceTree = Nothing
			Materials.RenderGraphics()
			Components.RenderGraphics()
			' Only the display and model heavy flags are cleared here. The project and UI-state
			' flags tested above are left as they are.
			DisplayInfo.ViewChanges.HeavyGraphics = False
			ViewChanges.HeavyGraphics = False
		End If
		' Called on every frame, not only after a rebuild, following the DoesItNeedToRebuildMesh
		' check made in the condition above.
		ActiveFieldValueGroup.RebuiltMesh()

        ' Clip distances are worked out from this model before the world, view and projection
        ' matrices are copied into the effect.
        DisplayInfo.FindClipDistances(Me)
        effect.World = DisplayInfo.GetMatWorld()
        effect.View = DisplayInfo.GetMatView()
        effect.Projection = DisplayInfo.GetMatProj()

        'Draw the geometric model
		'**************************** RotationCenter() ****************************
		'Find the rotation center
		'**************************************************************************
		RotationCenter(DisplayInfo.RotateCenterX, DisplayInfo.RotateCenterY, DisplayInfo.RotateCenterZ)
		' Lighting is off for the line and point passes that follow and is turned back on before
		' the axes and shaded surfaces.
		effect.LightingEnabled = False
		' In wireframe mode the mesh edges are drawn as lines, and the triangles built by
		' WireFrameLineElements are drawn on top in the mesh color.
		If (DisplayInfo.WireFrame) Then
			RenderAVertexBuffer(xnaDevice, effect, VB_Mesh, Graphics.PrimitiveType.LineList, False)
			RenderAVertexBuffer(xnaDevice, effect, WireFrameLineElements(Me, xnaDevice, DisplayInfo.MeshColor), Graphics.PrimitiveType.TriangleList, True)
		End If
		'Add undeformed geometry to graphic each time screen is re-drawn
		RenderAVertexBuffer(xnaDevice, effect, VB_Undeformed, Graphics.PrimitiveType.LineList, False)

        ' DeformEnabled is True only from the node dots through the element local axes; the number
        ' labels, color keys and triad drawn afterwards run with it False.
        DeformEnabled = True
        RenderAVertexBuffer(xnaDevice, effect, MakeNodeDots(DisplayInfo, Me, xnaDevice), Graphics.PrimitiveType.PointList, False)

        effect.LightingEnabled = True

        'draw the global axes
        RenderAxes(DisplayInfo, xnaDevice, effect)
        ' Clockwise faces are culled only for the surface and field-value passes. Culling is reset
        ' to None before selections, loads and properties are drawn.
        xnaDevice.RenderState.CullMode = CullMode.CullClockwiseFace
		' Plain surfaces are drawn only for a non-solution model; in a solution model, only the
		' field-value group's pass follows here.
		If Not (IsSolution) Then RenderAVertexBuffer(xnaDevice, effect, VB_Surfaces, Graphics.PrimitiveType.TriangleList, True)
        'Draw the variable elements
        ActiveFieldValueGroup.RenderGraphics(Me, xnaDevice, effect, ReTracking)
        xnaDevice.RenderState.CullMode = CullMode.None
		NamedSelections.RenderCurrentSelection(xnaDevice, effect, Me)

		' Exactly one branch runs: initial conditions replace the selection properties, load cases
		' and node properties for this frame.
		If InitialConditionsActive Then
			InitialConditions.RenderGraphics(Me, xnaDevice, effect)
		Else
			SelectionProperties.Render(Me.DisplayInfo, Me, xnaDevice, effect, LoadsActive, TimeSteps.ActiveTimeValue)
			LoadCases.RenderGraphics(Me, xnaDevice, effect, LoadCasesActive)
			NodeProperties.Render(Me.DisplayInfo, Me, xnaDevice, effect)
		End If

		effect.LightingEnabled = False
        ' Local axes are built fresh on each frame and disposed straight after drawing. The
        ' Nothing check covers frames where no buffer was produced.
        Dim localAxes = Me.MakeElementLocalAxes(Me.DisplayInfo, Me, xnaDevice)
        RenderAVertexBuffer(xnaDevice, effect, localAxes, Graphics.PrimitiveType.LineList, False)
        If localAxes IsNot Nothing Then localAxes.Dispose()
        effect.LightingEnabled = True
		DeformEnabled = False

		'add element numbers and node numbers in word form
        Dim NumbersBuffer As Graphics.VertexDeclaration
        Dim NumbersVertexBuffer As Graphics.VertexBuffer
        Dim I As Integer
        ' Pass 1 draws node numbers and pass 3 draws element numbers. Because And binds tighter
        ' than Or, pass 2 never satisfies the condition and draws nothing.
        For I = 1 To 3
            If I = 1 And Me.DisplayInfo.ShowNodeNumbers Or
             I = 3 And Me.DisplayInfo.ShowElementNumbers Then
                NumbersVertexBuffer = Me.MakeNumbers(Me.DisplayInfo, Me, xnaDevice, I)
                If NumbersVertexBuffer IsNot Nothing Then
                    effect.TextureEnabled = True
                    effect.VertexColorEnabled = False
                    ' Textured quads need their own vertex declaration. Texturing is switched on
                    ' and vertex colors off for this pass, and the next lines bind the buffer as
                    ' stream 0.
                    NumbersBuffer = New Graphics.VertexDeclaration(xnaDevice, Graphics.VertexPositionNormalTexture.VertexElements)
                    xnaDevice.VertexDeclaration = NumbersBuffer
                    xnaDevice.Vertices(0).SetSource(NumbersVertexBuffer, 0, NumbersBuffer.GetVertexStrideSize(0))
                    ' Element numbers (pass 3) use the bold font texture; node numbers use the
                    ' normal font texture.
                    If I = 3 Then
                        effect.Texture = Tex_FontBold
                    Else
                        effect.Texture = Tex_Font
                    End If
                    ' Vertex count is the buffer size divided by the stride. For example, a
                    ' 960-byte buffer with a 32-byte stride gives 30 vertices, or 10 triangles.
                    DrawVertices(effect, Graphics.PrimitiveType.TriangleList, 0, NumbersVertexBuffer.SizeInBytes \ NumbersBuffer.GetVertexStrideSize(0))
                    ' The declaration and buffer are created for each pass, so they are disposed
                    ' here and the effect's texture and color settings are restored for the next
                    ' draw.
                    NumbersBuffer.Dispose()
                    NumbersVertexBuffer.Dispose()
                    effect.TextureEnabled = False
                    effect.VertexColorEnabled = True
                End If
            End If
        Next
		' Color keys and the triad are drawn last, after all model geometry.
		FieldValues.RenderColorKey(Me.DisplayInfo, xnaDevice, effect, "", "")
		Modes.RenderColorKey(Me.DisplayInfo, xnaDevice, effect)
        LoadCases.RenderColorKey(Me.DisplayInfo, xnaDevice, effect)
        TimeSteps.RenderColorKey(Me.DisplayInfo, xnaDevice, effect)
        RenderTriad(DisplayInfo, xnaDevice, effect)
        ' Light flags are cleared only after the whole frame is drawn, so a light change made
        ' during rendering is overwritten.
        DisplayInfo.ViewChanges.LightGraphics = False
		ViewChanges.LightGraphics = False
	End Sub
    '================================================================================================
    Public Sub RenderControls(ByVal timeGraph As ZedGraph.ZedGraphControl)
        '================================================================================================
        My.Forms.frmModel.spltGraphicAndTime.Panel2Collapsed = Not HasTime()
        TimeSteps.RenderControls(timeGraph)
        NamedSelections.RenderControls()
        DisplayInfo.RenderControls()
    End Sub
#End Region
End Class
