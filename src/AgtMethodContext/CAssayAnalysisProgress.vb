' Mirrors an assay's analysis events onto the host UI: start and finish events set the framework's
' analysis status flag, and task progress drives the status bar and progress bar. The constructor
' shortens the file name once for display, and the Disable property silences only the progress
' updates. Each handler catches exceptions and reports them through the shared error display
' rather than letting them escape into the assay.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Friend Class CAssayAnalysisProgress
	Implements System.IDisposable

    Private WithEvents mclsAssay As Interop.AgtAssayManagement.Assay
    Private mifcAgtUIFWInteraction As Interop.AgtUIFramework.IAgtUIFWInteraction
    Private mifcAgtUIFramework As Interop.AgtUIFramework.IAgtUIFramework
	Private mstrFileName As String
	Private mblnSavingFile As Boolean
	Private mblnDisable As Boolean
	
    Public Sub New(ByVal clsAssay As Interop.AgtAssayManagement.Assay, ByVal strFileName As String, ByVal ifcUIFWInteraction As Interop.AgtUIFramework.IAgtUIFWInteraction, ByVal ifcUIFramework As Interop.AgtUIFramework.IAgtUIFramework)
		mclsAssay = clsAssay
		mifcAgtUIFWInteraction = ifcUIFWInteraction
		mifcAgtUIFramework = ifcUIFramework
		' The name passes through TruncatePath with 40 here, and again with 30 in each status
		' message.
		mstrFileName = modAppConstants.TruncatePath(strFileName, 40)
	End Sub
	
	
	Public Sub Dispose() Implements System.IDisposable.Dispose
		Finalize()
		System.GC.SuppressFinalize(Me)
	End Sub
	
	Public WriteOnly Property Disable() As Boolean
		Set(ByVal Value As Boolean)
			mblnDisable = Value
		End Set
	End Property
	
	Private Sub mclsAssay_AnalysisFinished(ByVal WellID As Integer) Handles mclsAssay.AnalysisFinished
		Dim varValue As System.Array
		
		Try
			varValue = System.Array.CreateInstance(GetType(Object), 1)
			' True marks the analysis as finished; AnalysisStarted sends False through the same
			' command.
			varValue(0) = True
			mifcAgtUIFramework.Update(Interop.AgtUIFramework.AgtUIFrameworkCommand.Command_SetAnalysisStatus, varValue)
		Catch e As Exception
			modAppConstants.ShowError(e)
		End Try
	End Sub
	
	Private Sub mclsAssay_AnalysisStarted(ByVal WellID As Integer) Handles mclsAssay.AnalysisStarted
		Dim varValue As System.Array
		
		Try
			varValue = System.Array.CreateInstance(GetType(Object), 1)
			varValue(0) = False
			mifcAgtUIFramework.Update(Interop.AgtUIFramework.AgtUIFrameworkCommand.Command_SetAnalysisStatus, varValue)
		Catch e As Exception
			modAppConstants.ShowError(e)
		End Try
	End Sub
	
	Private Sub mclsAssay_EnterSampleRun(ByVal WellID As Integer) Handles mclsAssay.EnterSampleRun
		
	End Sub
	
	Private Sub mclsAssay_ExitSampleRun(ByVal WellID As Integer) Handles mclsAssay.ExitSampleRun
		
	End Sub
	
	Private Sub mclsAssay_ProgessTask(ByVal Value As Integer, ByVal Max As Integer) Handles mclsAssay.ProgessTask
		Try
			If mblnDisable Then
				Exit Sub
			End If
			With mifcAgtUIFWInteraction
				
				If mblnSavingFile Then
					.StatusBar.Text = "Saving " & modAppConstants.TruncatePath(mstrFileName, 30) & ".."
				Else
					.StatusBar.Text = "Analyzing " & modAppConstants.TruncatePath(mstrFileName, 30) & ".."
				End If
				
				' Pumps pending window messages so the new status text can paint before the
				' handler returns.
				System.Windows.Forms.Application.DoEvents()
				
				' Value reaching Max ends the task, so the bar and text are cleared; otherwise the
				' bar shows Value plus one, so Value 9 of Max 10 shows 10 of 10, filling the bar
				' on the last step before completion.
				If Value = Max Then
					.ProgressBar.Value = 0
					.StatusBar.Text = ""
				Else
					.ProgressBar.Max = Max
					.ProgressBar.Value = (Value + 1)
				End If
				
			End With
		Catch e As Exception
			modAppConstants.ShowError(e)
		End Try
	End Sub
End Class
