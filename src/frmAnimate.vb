' Animates the model's deformed shape by changing GPHModel.DeformFactor over time and redrawing
' the window view each step. On load, three combo boxes are filled with field value short names,
' with DisplacementX, Y and Z picked by default where the model has them. ReadComboBoxes maps the
' chosen names back to field values, and SetDefaultFactor proposes an amplitude. Play copies the
' three fields into the model and then loops on the UI thread. It calls DoEvents on every pass so
' that the Stop, Close and FormClosing handlers can clear KeepGoing and end the loop.
Option Strict Off
Option Explicit On

Public Class frmAnimate
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Play checks this flag after every DoEvents call, and it is the only way to end continuous
	''' play.
	''' </summary>
	Private KeepGoing As Boolean

    Dim XFieldValue As FieldValueType
    Dim YFieldValue As FieldValueType
    Dim ZFieldValue As FieldValueType

	Private Sub Play(ByVal Continuous As Boolean)
		Dim i As Integer
		Dim StartTime As Date
		Dim NowTime As Date
		Dim ElapsedTime As Long
		Dim CycleTime As Long
		Dim DisplForFreqZero As Double
		Dim HasOtherFrequency As Boolean
		Dim Done As Boolean

		HasOtherFrequency = False
		' Disabling the button stops a second Play from starting inside this one's DoEvents;
		' cmdStop_Click enables it again.
		cmdPlayCont.Enabled = False

        ' Seconds become ticks, so the default "1" gives 10,000,000 ticks per cycle.
        CycleTime = CLng((CommonCode.valdbl((txtCycleTime.Text) ) * 10000000#)) ' in ticks (100 ns units)
		DisplForFreqZero = CommonCode.valdbl((txtFactor.Text))

        ' If any mode's angular frequency is neither 0 nor this constant, the motion is a sine
        ' wave; otherwise it is a triangle ramp.
        For Each i In CommonCode.Project.GPHModel.Modes.ModesNumbers

            If CommonCode.Project.GPHModel.Modes.AngularFrequency(i) <> 0.0 And _
                CommonCode.Project.GPHModel.Modes.AngularFrequency(i) <> 1.0633823966279327E+37 Then
                HasOtherFrequency = True
                Exit For
            End If
        Next

        CommonCode.Project.GPHModel.DeformXFieldVal = XFieldValue
        CommonCode.Project.GPHModel.DeformYFieldVal = YFieldValue
        CommonCode.Project.GPHModel.DeformZFieldVal = ZFieldValue

		KeepGoing = True

		Do
			Done = False
			StartTime = Date.Now
			Do
				ElapsedTime = Date.Now.Subtract(StartTime).Ticks
				If HasOtherFrequency Then
                    ' With a 1 s cycle the factor reaches +DisplForFreqZero at 0.25 s and
                    ' -DisplForFreqZero at 0.75 s.
                    CommonCode.Project.GPHModel.DeformFactor = DisplForFreqZero * Math.Sin(2.0 * Math.PI * ElapsedTime / CycleTime)
				Else
					' The factor rises from 0 to DisplForFreqZero at half a cycle and falls back
					' to 0. For example, with a factor of 2 at 0.75 s of a 1 s cycle, 4 - 2*1.5
					' gives 1.
					If ElapsedTime < CycleTime / 2 Then
                        CommonCode.Project.GPHModel.DeformFactor = DisplForFreqZero * ElapsedTime / (CycleTime / 2.0)
					Else
                        CommonCode.Project.GPHModel.DeformFactor = 2.0 * DisplForFreqZero - DisplForFreqZero * ElapsedTime / (CycleTime / 2.0)
					End If
				End If

                CommonCode.WindowView.RefreshAll()

				' Button clicks and the closing event run here, inside this loop, which is how
				' KeepGoing can change during play.
				System.Windows.Forms.Application.DoEvents()

				' The inner loop ends after one cycle, and the outer loop restarts the timer only
				' when Continuous is set.
				If Date.Now.Subtract(StartTime).Ticks >= CycleTime Then Done = True
			Loop Until Done Or (Not KeepGoing)
		Loop Until Continuous = False Or (Not KeepGoing)

	End Sub

    Private Sub Command2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command2.Click
		' The animation is stopped first so that the Play loop exits rather than driving a form
		' that is closing.
		cmdStop_Click(Nothing, Nothing)
		Me.Close()
	End Sub

    Private Sub frmAnimate_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        KeepGoing = False
    End Sub

    Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click
        KeepGoing = False
        cmdPlayCont.Enabled = True
    End Sub

    Private Sub cmdPlayCont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPlayCont.Click
		Play(True)
	End Sub

    Private Sub frmAnimate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim fv As FieldValueType

		txtCycleTime.Text = "1"
		cboX.Items.Clear()
		cboY.Items.Clear()
		cboZ.Items.Clear()
		cboX.Items.Add("<none>")
		cboY.Items.Add("<none>")
		cboZ.Items.Add("<none>")
        cboX.Text = cboX.Items.Item(0)
        cboY.Text = cboY.Items.Item(0)
        cboZ.Text = cboZ.Items.Item(0)
        For Each fv In CommonCode.Project.GPHModel.FieldValueTypes()
            cboX.Items.Add(CommonCode.FieldValueShortName(fv))
            cboY.Items.Add(CommonCode.FieldValueShortName(fv))
            cboZ.Items.Add(CommonCode.FieldValueShortName(fv))
            If fv = FieldValueType.DisplacementX Then cboX.Text = CommonCode.FieldValueShortName(FieldValueType.DisplacementX)
            If fv = FieldValueType.DisplacementY Then cboY.Text = CommonCode.FieldValueShortName(FieldValueType.DisplacementY)
            If fv = FieldValueType.DisplacementZ Then cboZ.Text = CommonCode.FieldValueShortName(FieldValueType.DisplacementZ)
        Next

        ReadComboBoxes()
        SetDefaultFactor()
    End Sub

    Private Sub ReadComboBoxes()
        Dim fv As FieldValueType

        XFieldValue = 0
        YFieldValue = 0
        ZFieldValue = 0
        ' Only enum values from DisplacementMag through ModeNormalStrainXY are tried, so any other
        ' name stays 0.
        For fv = FieldValueType.DisplacementMag To FieldValueType.ModeNormalStrainXY
            If cboX.Text = CommonCode.FieldValueShortName(fv) Then XFieldValue = fv
            If cboY.Text = CommonCode.FieldValueShortName(fv) Then YFieldValue = fv
            If cboZ.Text = CommonCode.FieldValueShortName(fv) Then ZFieldValue = fv
        Next
    End Sub

    Private Sub cbo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboX.TextChanged, cboY.TextChanged, cboZ.TextChanged
        ReadComboBoxes()
        SetDefaultFactor()
    End Sub

    ''' <summary>
    ''' For example, a largest side of 80 and a maximum displacement of 0.5 give 80/(0.5*8) = 20.
    ''' When the displacement is 0, txtFactor keeps its current text.
    ''' </summary>
    Public Sub SetDefaultFactor()
        'Try to put the amplitude at about 1/8 of the maximum dimension of the object
        Dim AmountOfDisplacement As Double
        Dim XL As Double
        Dim XH As Double
        Dim YL As Double
        Dim YH As Double
        Dim ZL As Double
        Dim ZH As Double

        With CommonCode.Project.GPHModel
            AmountOfDisplacement = .ActiveFieldValueGroup.MaximumDisplacement(XFieldValue, YFieldValue, ZFieldValue)
            .BoundingBox(XL, YL, ZL, XH, YH, ZH, False)
            Dim MaxDimension As Double
            If XH - XL > YH - YL Then
                MaxDimension = XH - XL
            Else
                MaxDimension = YH - YL
            End If
            If ZH - ZL > MaxDimension Then MaxDimension = ZH - ZL
            If AmountOfDisplacement <> 0 Then txtFactor.Text = CStr(CSng(MaxDimension / (AmountOfDisplacement * 8.0)))
        End With
    End Sub

End Class
