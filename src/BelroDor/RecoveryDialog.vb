' Lists runs recorded in the registry as "file,port;" pairs, reconnects to each instrument whose
' .xad data file still exists, and shows one recovery frame per entry. Init must be called first:
' it stores the registry access and DAQ object, sets the title from the crash flag, then runs
' DoRecovery, which calls MakeConnection and FillForm for each entry. Connected runs are
' subscribed for callbacks, and when one aborts or completes OnRunStateChanged removes its port
' from the registry string and re-enables OK once no run is still going. OK and closing the form
' both clear the stored string, and OK also releases the live connections when the DAQ did not
' crash.
Option Strict On
Option Explicit On

Imports Interop.DataAcqServer

Friend Class RecoveryDialog
    Inherits System.Windows.Forms.Form
    Implements IDAQInstrumentControlNotify

    Private appRegistry As Interop.AgtRegAccess.CRegAccess

    Private daq As InstrumentControl
    Private instrumentState As IDAQInstrumentState

    ''' <summary>
    ''' When True, no connection is attempted, so every entry keeps handle 0 and an empty serial
    ''' number.
    ''' </summary>
    Private daqCrashed As Boolean

    ''' <summary>
    ''' Number of listed runs still running; OK stays disabled while this is above zero.
    ''' </summary>
    Private recoveryCount As Integer

    ''' <summary>
    ''' Keys are assigned 0, 1, 2 in insertion order, which is also the ctrlRecFrame index of each
    ''' entry's frame, so one number finds both.
    ''' </summary>
    Private recoveryFileInfos As Dictionary(Of Integer, RecoveryFileInfo)

    Private Const DAQ_CRASHED As Short = &H1CE

    ''' <summary>
    ''' Gap, in form units, between stacked frames and below the OK button.
    ''' </summary>
    Private Const CTRL_PADDING As Short = 100

    ''' <summary>
    ''' Empties the stored recovery string, saving only if it held something, and unlocks OK.
    ''' Because DoRecovery reads this key, clearing it stops the same runs from being offered on a
    ''' later start.
    ''' </summary>
    Private Sub DoCleanUp()
        If Not String.IsNullOrEmpty(Convert.ToString(GetRegistryValue("DefaultCrashRecoverySettings"))) Then
            Call SetRegistryValue("DefaultCrashRecoverySettings", "")
            appRegistry.SaveAll()
        End If
        cmdOk.Enabled = True
    End Sub

    ''' <summary>
    ''' Example: "C:\a.xad,3;C:\b.txt,4;" splits into three items. The trailing empty item has one
    ''' subitem and is skipped, b.txt fails the extension check, and only a.xad, if it exists, gets
    ''' an entry. A non-numeric port makes CInt throw out of Init.
    ''' </summary>
    Private Sub DoRecovery()

        Dim items() As String = Split(CStr(GetRegistryValue("DefaultCrashRecoverySettings")), ";", , CompareMethod.Text)
        ' Enabled up front, then switched off below for any entry that is still running.
        cmdOk.Enabled = True
        For index As Integer = 0 To items.Length - 1
            Dim subitems() As String = Split(items(index), ",", , CompareMethod.Text)
            If subitems.Length = 2 Then
                Dim dataFileName As String = subitems(0)
                Dim port As Integer = CInt(subitems(1))

                Dim fileExt As String = GetFileExtension(dataFileName)
                Dim validRunPrefs As Boolean = False
                If Not String.IsNullOrEmpty(fileExt) Then
                    If StrComp(fileExt, "xad", CompareMethod.Text) = 0 Then
                        If FileIO.FileSystem.FileExists(dataFileName) Then
                            validRunPrefs = True
                        End If
                    End If
                End If

                Dim serialNum As String = ""
                Dim hConn As Integer
                Dim isRunning As Boolean = False
                If validRunPrefs Then
                    ' DoCleanUp here clears the registry string, but items already holds the split
                    ' entries, so the remaining entries are still listed.
                    If Not daqCrashed Then

                        hConn = MakeConnection(dataFileName, port, isRunning)
                        ' A positive handle is a live connection. A negative handle is a negative
                        ' port passed straight through by MakeConnection and is labelled as a
                        ' demo. Zero leaves the serial number empty.
                        If (hConn > 0) Then
                            instrumentState.GetDetails(hConn, "", "", "", serialNum, "", "")
                        ElseIf (hConn < 0) Then
                            serialNum = "Demo version"
                        End If

                        If isRunning Then
                            recoveryCount += 1
                            cmdOk.Enabled = False
                        End If
                    Else
                        Call DoCleanUp()
                    End If
                    Dim recoveryInfo As New RecoveryFileInfo
                    recoveryInfo.Port = port
                    recoveryInfo.ConnectionHandle = hConn
                    recoveryInfo.DataFileName = dataFileName
                    recoveryInfo.SerialNumber = serialNum
                    ' Starts as aborted and is overwritten by OnRunStateChanged when a subscribed
                    ' connection reports aborted or completed.
                    recoveryInfo.RunState = DAQS_RUN_STATE.DAQS_Aborted
                    ' The key is Count before the Add, so Count - 1 afterwards is this entry's key
                    ' and its frame index.
                    recoveryFileInfos.Add(recoveryFileInfos.Count, recoveryInfo)
                    Call FillForm(recoveryInfo, recoveryFileInfos.Count - 1, isRunning)
                End If
            End If
        Next

        ' If nothing could be listed, the stored settings are cleared so the dialog opens with OK
        ' usable.
        If (recoveryFileInfos.Count = 0) Then
            Call DoCleanUp()
        End If
    End Sub

    ''' <summary>
    ''' Index 0 fills the existing frame. Each later index loads a new frame with the previous
    ''' frame's left, width and height, CTRL_PADDING below it, then moves OK under it and grows the
    ''' form. Example: previous top 200 and height 1000 give a new top of 1300, OK top 2400, and
    ''' form height 2400 plus OK's height plus 500.
    ''' </summary>
    Public Sub FillForm(ByVal recoveryInfo As RecoveryFileInfo, ByVal entryCount As Integer, ByVal isRunning As Boolean)
        If (entryCount > 0) Then
            Dim positionTop As Integer = ctrlRecFrame(CShort(entryCount - 1)).Top + ctrlRecFrame(CShort(entryCount - 1)).Height + CTRL_PADDING
            Dim frameHeight As Integer = ctrlRecFrame(CShort(entryCount - 1)).Height
            Dim framePositionLeft As Integer = ctrlRecFrame(CShort(entryCount - 1)).Left
            Dim frameWidth As Integer = ctrlRecFrame(CShort(entryCount - 1)).Width
            ctrlRecFrame.Load(CShort(entryCount))
            ctrlRecFrame(CShort(entryCount)).SetBounds(framePositionLeft, positionTop, frameWidth, frameHeight)
            ctrlRecFrame(CShort(entryCount)).Visible = True
            cmdOk.Top = positionTop + frameHeight + CTRL_PADDING
            Me.Height = cmdOk.Top + cmdOk.Height + (5 * CTRL_PADDING)
        End If

        Dim reader As Interop.BioReader.DAQBioReader = Nothing
        ' A reader is fetched only for live positive handles while the DAQ is up; otherwise the
        ' frame is initialised with Nothing.
        If (Not daqCrashed AndAlso recoveryInfo.ConnectionHandle > 0) Then
            reader = daq.GetReader(recoveryInfo.ConnectionHandle)
        End If

        With ctrlRecFrame(CShort(entryCount))
            .Init(reader, daqCrashed)
            .DataFileLabel = recoveryInfo.DataFileName
            .PortLabel = Convert.ToString(recoveryInfo.Port)
            .SerialNoLabel = recoveryInfo.SerialNumber
            ' The stop button is offered only for runs that are still running.
            .EnableStopButton = isRunning
        End With
    End Sub

    Public Sub Init(clsRegAccess As Interop.AgtRegAccess.CRegAccess, ByVal pDAQ As InstrumentControl, blnDAQcrashed As Boolean)
        appRegistry = clsRegAccess
        daq = pDAQ
        ' The DAQ object must also implement IDAQInstrumentState, or CType throws
        ' InvalidCastException here.
        instrumentState = CType(daq, IDAQInstrumentState)
        daqCrashed = blnDAQcrashed

        recoveryFileInfos = New Dictionary(Of Integer, RecoveryFileInfo)

        cmdOk.Enabled = daqCrashed

        If daqCrashed Then
            lblTitle.Text = "Following runs were aborted due to DAQ crash"
        Else
            lblTitle.Text = "User interface crashed during following still ongoing runs"
        End If

        Call DoRecovery()

    End Sub

    ''' <summary>
    ''' Returns the connection handle and sets bIsRunning only when the dialog subscribed to that
    ''' handle. A positive port goes online using the firmware file from
    ''' InstallDirectory\Configuration. If that instrument is not running, or is running a different
    ''' file by case-insensitive compare, or reports no file, the settings are cleared and the
    ''' handle is returned unsubscribed. A negative port is returned as the handle, and port 0
    ''' yields 0.
    ''' </summary>
    Private Function MakeConnection(ByVal strDataFile As String, ByVal lngPort As Integer, ByRef bIsRunning As Boolean) As Integer
        Const ERROR_DAQ_CRASHED As Integer = &H1CE

        ' On an error, the DAQ-crash code clears the settings and the function returns its default
        ' 0, so the caller treats the entry as unconnected. Any other error is traced and raised
        ' again.
        On Error GoTo MakeConnectionVbErr

        Dim reqdFirmFile As String = _
            System.IO.Path.Combine(Convert.ToString(GetRegistryValue("InstallDirectory")), "Configuration")

        Dim firmwareFile As String = System.IO.Path.Combine(reqdFirmFile, Convert.ToString(GetRegistryValue("ReqdFirmwareFile")))
        Dim firmwareVersion As String = Convert.ToString(GetRegistryValue("ReqdFirmwareVersion"))
        Dim readerMain As Interop.BioReader.DAQBioReader = Nothing
        Dim runningDataFile As String = ""
        Dim state As Interop.DataAcqServer.DAQ_Initialization_State
        Dim hConn As Integer

        If 0 < lngPort Then
            hConn = daq.TryGoingOnline(firmwareVersion, firmwareFile, False, lngPort, _
                              Process.GetCurrentProcess().Id, False, Nothing, _
                              state, runningDataFile, readerMain)
            If instrumentState.GetRunState(hConn) = Interop.DataAcqServer.DAQS_RUN_STATE.DAQS_RUNNING Then
                If String.IsNullOrEmpty(runningDataFile) Or StrComp(strDataFile, runningDataFile, CompareMethod.Text) <> 0 Then
                    Call DoCleanUp()
                    Return hConn
                End If
            Else
                Call DoCleanUp()
                Return hConn
            End If
        ElseIf (0 > lngPort) Then
            hConn = lngPort
        End If
        ' Registers this form for the handle's callbacks; cmdOK_Click undoes it with UnAdvise
        ' before terminating the connection.
        If (0 < hConn) Then
            daq.Advice(hConn, Me)
            bIsRunning = True
        End If

        Return hConn

MakeConnectionVbErr:
        Select Case Err.Number
            Case 0
            Case ERROR_DAQ_CRASHED
                Call DoCleanUp()
            Case Else
                Call Codesite.TraceError(String.Format("Error {0} ({1}) in procedure MakeConnection of Form RecoveryDialog", Err.Number, Err.Description))
                Err.Raise(Err.Number, Err.Source, Err.Description, Err.HelpContext, Err.HelpContext)
        End Select

    End Function

    ''' <summary>
    ''' Stays readable after OK: a dialog ended by its DialogResult is closed but not disposed.
    ''' </summary>
    Public ReadOnly Property RecoveryInfo() As Dictionary(Of Integer, RecoveryFileInfo)
        Get
            Return recoveryFileInfos
        End Get
    End Property

    ''' <summary>
    ''' Clears the settings, then for each live connection unsubscribes before terminating. Any
    ''' error is shown, but the dialog still closes with OK.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim recoveryInfo As RecoveryFileInfo

        Try
            Call DoCleanUp()

            If Not daqCrashed Then
                For Each recoveryInfo In recoveryFileInfos.Values
                    ' Only positive handles were connected by MakeConnection; demo entries keep
                    ' their negative port and have no connection.
                    If recoveryInfo.ConnectionHandle > 0 Then
                        daq.UnAdvise(recoveryInfo.ConnectionHandle, Me)
                        daq.TerminateConnection(recoveryInfo.ConnectionHandle)
                    End If
                Next
            End If

        Catch ex As Exception
            Call ShowError(ex)
        End Try

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' The sender's frame index is the dictionary key of its entry. A missing key throws and is
    ''' shown through ShowError.
    ''' </summary>
    Private Sub ctrlRecFrame_StopRun(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles ctrlRecFrame.StopRun

        Dim recoveryInfo As RecoveryFileInfo

        Try
            Dim recCount As Short = ctrlRecFrame.GetIndex(CType(Sender, RecoveryControl))
            recoveryInfo = recoveryFileInfos(CInt(recCount))
            If Not recoveryInfo Is Nothing Then
                daq.StopRun(recoveryInfo.ConnectionHandle)
            End If
        Catch ex As Exception
            Call ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Any way of closing clears the settings, so these runs are not offered again.
    ''' </summary>
    Private Sub RecoveryDialog_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            Call DoCleanUp()
        Catch ex As Exception
            Call ShowError(ex)
        End Try
    End Sub

#Region "Call Backs"
    Private Sub ClamShellChanged(ByVal hConn As Integer, ByVal prevClamShell As String, ByVal currClamShell As String) Implements IDAQInstrumentControlNotify.ClamShellChanged

    End Sub

    ''' <summary>
    ''' Reports the same process id that MakeConnection passes to TryGoingOnline.
    ''' </summary>
    Private Sub QueryClientPID(ByRef clientPID As Integer) Implements IDAQInstrumentControlNotify.QueryClientPID
        clientPID = Process.GetCurrentProcess().Id
    End Sub

    Private Sub RunStateChanged(ByVal hconn As Integer, ByVal previousState As DAQS_RUN_STATE, ByVal currentState As DAQS_RUN_STATE) Implements IDAQInstrumentControlNotify.RunStateChanged
        ' The callback may arrive off the UI thread; Invoke runs the handler on the form's thread
        ' and waits for it to finish.
        Me.Invoke(New RunStateChangedEvent(AddressOf OnRunStateChanged), hconn, previousState, currentState)
    End Sub

    Public Delegate Sub RunStateChangedEvent(ByVal hconn As Integer, ByVal previousState As DAQS_RUN_STATE, ByVal currentState As DAQS_RUN_STATE)

    ''' <summary>
    ''' Acts only on aborted or completed states. It finds the entry by handle, counting its
    ''' position to reach the matching frame, and disables that frame's stop button. It then
    ''' rebuilds the stored string without that entry's port. Example: with port 3,
    ''' "a.xad,3;b.xad,5;" becomes "b.xad,5;". When the last running entry finishes, OK is enabled.
    ''' </summary>
    Private Sub OnRunStateChanged(ByVal hConn As Integer, ByVal previousState As DAQS_RUN_STATE, ByVal currentState As DAQS_RUN_STATE)
        Try
            Dim subitems() As String
            Dim contents As String
            Dim contentsNew As String = ""
            Dim recoveryInfo As RecoveryFileInfo = Nothing
            If (currentState = DAQS_RUN_STATE.DAQS_Aborted Or currentState = DAQS_RUN_STATE.DAQS_Completed) Then
                Dim recState As Integer = 0
                For Each recoveryInfo In recoveryFileInfos.Values
                    If recoveryInfo.ConnectionHandle = hConn Then
                        recoveryInfo.RunState = currentState
                        Exit For
                    End If
                    recState += 1
                Next

                ' The position counted above is used as the frame index, matching the key order
                ' used by DoRecovery.
                ctrlRecFrame(CShort(recState)).EnableStopButton = False
                recoveryCount -= 1

                contents = Convert.ToString(GetRegistryValue("DefaultCrashRecoverySettings"))
                Dim items() As String = Split(contents, ";", , CompareMethod.Text)
                For index As Integer = 0 To items.Length - 1
                    subitems = Split(items(index), ",", , CompareMethod.Text)
                    If subitems.Length = 2 AndAlso _
                                CDbl(subitems(1)) <> recoveryInfo.Port Then
                        contentsNew = String.Format("{0}{1},", contentsNew, subitems(0))
                        contentsNew = String.Format("{0}{1};", contentsNew, subitems(1))
                    End If
                Next

                appRegistry.SetValue("DefaultCrashRecoverySettings", contentsNew)
                appRegistry.SaveAll()
                If recoveryCount = 0 Then
                    cmdOk.Enabled = True
                End If
            End If
        Catch ex As Exception
            ' Errors here are only logged as warnings, because this runs inside a DAQ callback.
            Call Codesite.TraceWarning(ex.ToString)
        End Try
    End Sub

    Private Sub AcquireStateChanged(ByVal hConn As Integer, ByVal previousState As DAQ_ACQUIRE_STATE, ByVal currentState As DAQ_ACQUIRE_STATE) Implements IDAQInstrumentControlNotify.AcquireStateChanged

    End Sub

    Private Sub DownloadFirmwareProgress(ByVal hConn As Integer, ByVal Value As Integer, ByVal Max As Integer, ByVal Description As String) Implements IDAQInstrumentControlNotify.DownloadFirmwareProgress

    End Sub

    Private Sub DownloadScriptProgress(ByVal hConn As Integer, ByVal Value As Integer, ByVal Max As Integer) Implements IDAQInstrumentControlNotify.DownloadScriptProgress

    End Sub

    Private Sub InstrumentErrorOccurred(ByVal hConn As Integer, ByVal desc As String, ByVal errorCode As Integer, ByVal errorLevel As Integer) Implements IDAQInstrumentControlNotify.InstrumentErrorOccurred

    End Sub

    Private Sub InstrumentWentOffline(ByVal hConn As Integer) Implements IDAQInstrumentControlNotify.InstrumentWentOffline

    End Sub

    Private Sub InstrumentWentOnline(ByVal hConn As Integer, ByVal fw As String, ByVal productId As String, ByVal serialNum As String, ByVal clamShell As String, ByVal company As String, ByVal instName As String, ByVal downloadedFirmware As Boolean) Implements IDAQInstrumentControlNotify.InstrumentWentOnline

    End Sub

    Private Sub NewPacketReceived(ByVal hConn As Integer, ByVal packet As String) Implements IDAQInstrumentControlNotify.NewPacketReceived

    End Sub

    Private Sub OnError(ByVal hConn As Integer, ByVal number As Integer, ByVal level As Integer, ByVal Description As String) Implements IDAQInstrumentControlNotify.OnError
    End Sub

    Private Sub ReplyReceived(ByVal hConn As Integer, ByVal reply As String) Implements IDAQInstrumentControlNotify.ReplyReceived

    End Sub

    Private Sub ReplyTimeout(ByVal hConn As Integer, ByVal reply As String) Implements IDAQInstrumentControlNotify.ReplyTimeout

    End Sub

    Private Sub StatusChanged(ByVal hConn As Integer, ByVal pStatus As Interop.BioReader.IDAQReaderStatus) Implements IDAQInstrumentControlNotify.StatusChanged

    End Sub

    Private Sub UserInteractionRequired(ByVal hConn As Integer, ByVal strPrompt As String, Optional ByVal nButtons As Integer = 0, Optional ByVal strTitle As String = "Data Acquisition Server", Optional ByVal strHelpFile As String = "", Optional ByVal lContext As Integer = 1000) Implements IDAQInstrumentControlNotify.UserInteractionRequired

    End Sub

#End Region

    ''' <summary>
    ''' The value comes back through GetValue's ByRef argument. Callers using Convert.ToString or
    ''' CStr turn Nothing into an empty string.
    ''' </summary>
    Public Function GetRegistryValue(ByVal key As String) As Object
        Dim retVal As Object = Nothing
        Call appRegistry.GetValue(key, retVal)
        Return retVal
    End Function

    ''' <summary>
    ''' Only sets the value; callers must call appRegistry.SaveAll to persist it.
    ''' </summary>
    Public Sub SetRegistryValue(ByVal key As String, ByRef value As Object)
        Call appRegistry.SetValue(key, value)
    End Sub
End Class
