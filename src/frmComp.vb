' Builds one or more mesh components for the shape named in the form's title and merges them into
' Project.MDLmodel. The parameter text goes to MeshTools.SingleComps_F, which returns each
' component. After merging, the new elements are passed on to MergeByElements and selected. The
' view is then refitted and redrawn.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class frmComp
	Inherits System.Windows.Forms.Form
	
	Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command1.Click
		
		Dim modID As Integer
		Dim vModel As ModelData
		Dim iCount As Integer
		Dim LastNodeOld, LastElementOld As Integer
		
		
		' These totals are taken before any merge, so the elements added here are numbered
		' LastElementOld+1 through NEGESGlobal.
		LastNodeOld = Project.MDLmodel.NNGESGlobal
		LastElementOld = Project.MDLmodel.NEGESGlobal
		
		' The title is upper-cased, so matching ignores case; a title not listed leaves modID at
		' 0.
		Select Case VB.UCase(Me.Text)
			Case "SPHERE"
				modID = 1
			Case "SEMI ELLIPSOID"
				modID = 3
			Case "TORISPHERE"
				modID = 2
			Case "CIRCULARPLATE"
				If Me.chkConcentric.Checked = False Then
					modID = 14 'to select random faces
				Else
					modID = 40
				End If
			Case "PLATEWITHCIRCHOLE"
				modID = 20
			Case "PLATEWITHOCTAHOLE"
				modID = 21
			Case "PLATEWITHQUADHOLE"
				modID = 22
			Case "OCTAGON"
				modID = 24
		End Select
		
		iCount = 0
		
		' Each checked box adds its own component, with ",1" to ",4" appended to the parameters;
		' for example, "10,2" with the first and third boxes checked gives "10,2,1" and "10,2,3".
		If Me.framePositions.Visible = True Then 'create 1, 2 or 3 or 4 components
			If Me.Chk090DEG.CheckState = System.Windows.Forms.CheckState.Checked Then
				vModel = MeshTools.SingleComps_F(modID, Trim(Me.txtParam.Text & ",1"))
				MeshTools.MergeMesh(Project.MDLmodel, vModel, Nothing)
				iCount = iCount + 1
			End If
			
			If Me.Chk90180DEG.CheckState = System.Windows.Forms.CheckState.Checked Then
				vModel = MeshTools.SingleComps_F(modID, Trim(Me.txtParam.Text & ",2"))
				MeshTools.MergeMesh(Project.MDLmodel, vModel, Nothing)
				iCount = iCount + 1
			End If
			
			If Me.Chk180270DEG.CheckState = System.Windows.Forms.CheckState.Checked Then
				vModel = MeshTools.SingleComps_F(modID, Trim(Me.txtParam.Text & ",3"))
				MeshTools.MergeMesh(Project.MDLmodel, vModel, Nothing)
				iCount = iCount + 1
			End If
			
			If Me.Chk270360DEG.CheckState = System.Windows.Forms.CheckState.Checked Then
				vModel = MeshTools.SingleComps_F(modID, Trim(Me.txtParam.Text & ",4"))
				MeshTools.MergeMesh(Project.MDLmodel, vModel, Nothing)
				iCount = iCount + 1
			End If
		Else
			vModel = MeshTools.SingleComps_F(modID, Trim(Me.txtParam.Text))
			MeshTools.MergeMesh(Project.MDLmodel, vModel, Nothing)
		End If
		
		' Skipped when no nodes were added, for example when the frame is shown and no box is
		' checked.
		If Project.MDLmodel.NNGESGlobal > LastNodeOld Then
			MeshTools.MergeByElements(Project.MDLmodel, New List(Of Integer), LastElementOld)
			Project.MDLmodel.ClearSelection()
			Project.MDLmodel.NamedSelections.CurrentType(Project.MDLmodel) = SelectionType.Elements
			' This reuses iCount, so the component count is lost; with 100 old elements and 160
			' now, elements 101–160 are selected.
			For iCount = LastElementOld + 1 To Project.MDLmodel.NEGESGlobal
				Project.MDLmodel.NamedSelections.AddElement(Nothing, iCount)
			Next
            Project.MDLmodel.FindFittedSize()
            WindowView.RefreshAll()
		End If
		
	End Sub
	
End Class
