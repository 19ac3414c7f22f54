' Solves a deep copy of the project model on a BackgroundWorker, so the model on screen is
' untouched while the solver runs. Load stops animations, clears the old solution and starts the
' worker. Progress reports are marshalled to ChangeProgressBar, which adds timestamped lines to
' the monitor box and moves the bar. On completion the copy is installed into the project only
' when SolverSucceeded is true. A user close while the solver is busy requests cancellation, and
' the form closes once the worker completes.
Imports System.ComponentModel
Imports System.Text

Friend Class frmSolver

	Private Delegate Sub ChangeProgressBarHandler(ByVal percentage As Integer, ByVal ProgressMessage As String)

	Private SolutionStartTime As DateTime
	Private SolverCanceled As Boolean
	Private SolvingModel As ModelData
	Private MessageBuffer As New StringBuilder

	Private WarningMessage As String

	Public Function IsBusy() As Boolean
		Return BackgroundSolver.IsBusy
	End Function

	Private Sub frmSolver_FormClosing(ByVal sender As Object, ByVal EventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		Dim Cancel As Boolean = EventArgs.Cancel
		Dim Reason As Windows.Forms.CloseReason = EventArgs.CloseReason
		Select Case Reason
			Case System.Windows.Forms.CloseReason.UserClosing
				If BackgroundSolver.IsBusy Then
					SolverCanceled = True

					Me.Text = "Closing..."
					BackgroundSolver.CancelAsync()
					' Keeps the form open for now; RunWorkerCompleted closes it later because
					' SolverCanceled is set.
					Cancel = True
				Else
					Cancel = False
				End If
		End Select
		EventArgs.Cancel = Cancel
	End Sub

	Private Sub frmSolver_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Me.Icon = My.Resources.LisaIcon

		WarningMessage = Nothing

		SolverSucceeded = False
		SolverCanceled = False

		Project.MDLmodel.TimeSteps.StopAnimation()
		Project.GPHModel.TimeSteps.StopAnimation()
		Application.DoEvents()

		txtMonitor.Clear()
		txtMonitor.BackColor = Drawing.Color.Cyan
		Project.GPHModel.ClearSolution()
		UIState.NoteNearMouse = ""

		WindowView.AddTimeGraphCurve("", Nothing, "", Nothing, "", Nothing)
		WindowView.RefreshAll()

		' The solver works on this copy, which also carries the graph model's tables, and the copy
		' is installed back only on success.
		SolvingModel = Project.MDLmodel.DeepCopy
		SolvingModel.CopyTablesFrom(Project.GPHModel)

		SolutionStartTime = Date.Now
		BackgroundSolver.RunWorkerAsync(SolvingModel)
	End Sub

	Private Sub BackgroundSolver_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundSolver.DoWork
		Dim Model As ModelData = e.Argument
		Model.Solve(BackgroundSolver)
	End Sub

	Private Sub ChangeProgressBar(ByVal percentage As Integer, ByVal ProgressMessage As String)

		If ProgressMessage <> "" Then
			CurrentProgressBar.Value = 0
			If ProgressMessage = "CLEAR" Then
				' CLEAR empties the log but re-adds the last warning, so the warning stays
				' visible.
				MessageBuffer.Length = 0
				If Not String.IsNullOrEmpty(WarningMessage) Then
					MessageBuffer.Append(WarningMessage & vbCrLf)
				End If
			Else
				' Only Minutes and Seconds are printed, so a run of 1 h 2 min 5 s shows as 02:05.
				Dim SinceStart As TimeSpan = Date.Now.Subtract(SolutionStartTime)
				MessageBuffer.Append(CStr(SinceStart.Minutes).PadLeft(2, "0"c))
				MessageBuffer.Append(":")
				MessageBuffer.Append(CStr(SinceStart.Seconds).PadLeft(2, "0"c))
				MessageBuffer.Append(vbTab)
				MessageBuffer.Append(ProgressMessage)
				MessageBuffer.Append(vbCrLf)
			End If
			If ProgressMessage.StartsWith("Warning:") Then
				WarningMessage = ProgressMessage
			End If
			If ProgressMessage = "Failed" Then
				txtMonitor.BackColor = Drawing.Color.Red
			End If
			txtMonitor.Text = MessageBuffer.ToString
			txtMonitor.Select(txtMonitor.Text.Length, 0)
			txtMonitor.ScrollToCaret()
		End If
		' A zero percentage leaves the bar alone; any message has already reset it to 0. Values
		' above 100 are clamped to 100.
		If percentage <> 0 Then
			If percentage > 100 Then
				CurrentProgressBar.Value = 100
			Else
				CurrentProgressBar.Value = percentage
			End If
		End If
	End Sub

	Private Sub BackgroundSolver_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundSolver.ProgressChanged
		' Invoke runs ChangeProgressBar synchronously on the form's UI thread.
		Me.Invoke(New ChangeProgressBarHandler(AddressOf ChangeProgressBar), e.ProgressPercentage, CStr(e.UserState))
	End Sub

	Private Sub BackgroundSolver_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundSolver.RunWorkerCompleted

		If e.Error IsNot Nothing Then
			ChangeProgressBar(0, "Error: " & e.Error.Message)
			ChangeProgressBar(0, "Failed")
		ElseIf SolverSucceeded Then
			Project.InstallSolution(SolvingModel)

			Project.GPHModel.FindFittedSize()
			WindowView.RefreshAll()
			Project.SaveChanges = True
			txtMonitor.BackColor = Drawing.Color.Lime
			Refresh()
		End If

		' This also completes a user close that was deferred while the solver was still busy.
		If AutoCloseSolver Or SolverCanceled Then Me.Close()
	End Sub
End Class
