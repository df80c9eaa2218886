''' <summary>
''' A user control that mirrors a BioReader's script-execution progress in the prgRunProgress bar.
''' Init stores the reader in a WithEvents field, which wires up the Handles clauses, and then calls
''' TriggerEvents on it. ProgressTask is the only handler with a body; every other handler is empty.
''' The bar's range and value change only for script-execution reports with consistent bounds, and
''' any report whose actual value equals its maximum resets and disables the bar. Callers set the
''' bar's enabled state and visibility through two write-only properties.
''' </summary>
Public Class ProgressBarControl
    ''' <summary>
    ''' Assigning this field attaches every Handles handler in the class to that reader instance,
    ''' and setting it to Nothing detaches them.
    ''' </summary>
    Private WithEvents m_bioreader As Interop.BioReader.DAQBioReader

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Runs after InitializeComponent so that the bar it adjusts already exists.
        UserControl_Initialize()
    End Sub

    Private Sub m_bioreader_BlueLedOnStatusChanged(ByVal newVal As Boolean) Handles m_bioreader.BlueLedOnStatusChanged

    End Sub

    Private Sub m_bioreader_ChipPresentStatusChanged(ByVal newVal As Boolean) Handles m_bioreader.ChipPresentStatusChanged

    End Sub

    Private Sub m_bioreader_CurrentScriptStepStatusChanged(ByVal prevVal As Integer, ByVal newVal As Integer) Handles m_bioreader.CurrentScriptStepStatusChanged

    End Sub

    Private Sub m_bioreader_DownloadFirmwareProgress(ByVal value As Integer, ByVal maxVal As Integer, ByVal Description As String) Handles m_bioreader.DownloadFirmwareProgress

    End Sub

    Private Sub m_bioreader_DownloadScriptProgress(ByVal value As Integer, ByVal maxVal As Integer) Handles m_bioreader.DownloadScriptProgress

    End Sub

    Private Sub m_bioreader_HeaterOnStatusChanged(ByVal newVal As Boolean) Handles m_bioreader.HeaterOnStatusChanged

    End Sub

    Private Sub m_bioreader_IdnChanged(ByVal firmware As String, ByVal productId As String, ByVal serialNum As String, ByVal clamShell As String, ByVal company As String, ByVal instName As String) Handles m_bioreader.IdnChanged

    End Sub

    Private Sub m_bioreader_InstrumentErrorOccurred(ByVal desc As String, ByVal errorCode As Integer, ByVal errorLevel As Integer) Handles m_bioreader.InstrumentErrorOccurred

    End Sub

    Private Sub m_bioreader_InstrumentWentOffline() Handles m_bioreader.InstrumentWentOffline

    End Sub

    Private Sub m_bioreader_InstrumentWentOnline(ByVal firmware As String, ByVal productId As String, ByVal serialNum As String, ByVal clamShell As String, ByVal company As String, ByVal instName As String, ByVal downloadRequired As Boolean) Handles m_bioreader.InstrumentWentOnline

    End Sub

    Private Sub m_bioreader_LidOpenStatusChanged(ByVal newValue As Boolean) Handles m_bioreader.LidOpenStatusChanged

    End Sub

    Private Sub m_bioreader_NoStartStatusChanged(ByVal newVal As Boolean) Handles m_bioreader.NoStartStatusChanged

    End Sub

    Private Sub m_bioreader_NotReadyStatusChanged(ByVal newVal As Boolean) Handles m_bioreader.NotReadyStatusChanged

    End Sub

    Private Sub m_bioreader_NumErrorsStatusChanged(ByVal prevVal As Integer, ByVal newVal As Integer) Handles m_bioreader.NumErrorsStatusChanged

    End Sub

    Private Sub m_bioreader_OnError(ByVal ErrNum As Integer, ByVal level As Integer, ByVal err_Renamed As String) Handles m_bioreader.OnError

    End Sub

    Private Sub m_bioreader_ProgressTask(ByVal TaskID As Interop.BioReader.DAQ_ProgressTaskIds, ByVal Description As String, ByVal minVal As Integer, ByVal maxVal As Integer, ByVal actVal As Integer) Handles m_bioreader.ProgressTask


        Try

            ' The bounds check keeps Value inside Minimum..Maximum. For example, min 0, max 50 and
            ' act 20 show 20 of 50, while act 60 or max equal to min leaves the bar unchanged.
            If TaskID = Interop.BioReader.DAQ_ProgressTaskIds.DAQ_PTID_SCRIPT_EXECUTION And maxVal > minVal And actVal >= minVal And actVal <= maxVal Then
                prgRunProgress.Minimum = minVal
                prgRunProgress.Maximum = maxVal
                prgRunProgress.Value = actVal
            End If

            ' This test applies to every task ID, not just script execution, so finishing any task
            ' (for example act 100 of max 100) clears the bar to 0 and disables it. Re-enabling is
            ' left to callers of EnableProgressBar.
            If actVal = maxVal Then
                prgRunProgress.Minimum = 0
                prgRunProgress.Value = 0
                EnableProgressBar = False
            End If
        Catch ex As Exception
            ' Any exception, such as a value the bar rejects, is traced rather than raised back
            ' into the reader's event.
            Codesite.TraceWarning(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Progress appears only after this call. Passing a different reader moves all the event
    ''' handlers to that instance.
    ''' </summary>
    Public Sub Init(ByVal bioreader As Interop.BioReader.DAQBioReader)
        m_bioreader = bioreader
        m_bioreader.TriggerEvents()
    End Sub

    ''' <summary>
    ''' This property is write-only, so callers cannot read the state back. ProgressTask also
    ''' switches it off when a task reaches its maximum.
    ''' </summary>
    Public WriteOnly Property EnableProgressBar() As Boolean
        Set(ByVal Value As Boolean)
            prgRunProgress.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Visibility is independent of Enabled, and hiding the bar keeps its current range and value.
    ''' </summary>
    Public WriteOnly Property ShowProgressBar() As Boolean
        Set(ByVal value As Boolean)
            prgRunProgress.Visible = value
        End Set
    End Property

    Private Sub m_bioreader_RedLaserOnStatusChanged(ByVal newVal As Boolean) Handles m_bioreader.RedLaserOnStatusChanged

    End Sub

    Private Sub m_bioreader_ReplyReceived(ByVal reply As String) Handles m_bioreader.ReplyReceived

    End Sub

    Private Sub m_bioreader_ReplyTimeout(ByVal reply As String) Handles m_bioreader.ReplyTimeout

    End Sub

    Private Sub m_bioreader_StatusChanged(ByVal pStatus As Interop.BioReader.IDAQReaderStatus) Handles m_bioreader.StatusChanged

    End Sub

    Private Sub m_bioreader_TestPropertyStatusChanged(ByVal prevVal As Object, ByVal newVal As Object) Handles m_bioreader.TestPropertyStatusChanged

    End Sub

    Private Sub m_bioreader_TestRunningStatusChanged(ByVal newValue As Boolean) Handles m_bioreader.TestRunningStatusChanged

    End Sub

    ''' <summary>
    ''' Only Minimum is reset here. Maximum keeps its initial value until the first valid
    ''' script-execution report.
    ''' </summary>
    Private Sub UserControl_Initialize()
        prgRunProgress.Minimum = 0
    End Sub

    Private Sub UserControl_Terminate()
        m_bioreader = Nothing
    End Sub
End Class
