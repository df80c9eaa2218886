' Handles two streams of notifications for the instrument context control: user-interface
' framework events arriving through IAgtUIContext.Update, and callbacks from the data acquisition
' server through IDAQInstrumentControlNotify. Update picks a handler by event type, and for some
' event types it writes a reply back into the caller's args array. Each server callback that
' touches the UI is forwarded with Me.Invoke to an On... handler on the control's own thread.
' Invoke is synchronous, so the server thread waits until that handler finishes. The handlers
' share the framework interaction object (progress bar, status bar, context bar) and the
' per-connection pane info returned by GetInstPaneInfo. Most of them trace exceptions instead of
' rethrowing, so a failure does not propagate back into the server.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic
Imports TraceBplListener
Imports Interop
Imports BelroDor.ExternalInfo


Partial Public NotInheritable Class ctrlInstContextClass
    Inherits System.Windows.Forms.UserControl
    Implements DataAcqServer.IDAQInstrumentControlNotify, AgtUIFramework.IAgtUIContext

#Region "Variables"

    ' Constants:


#End Region

#Region "IAgtUIContext"

    ''' <summary>
    ''' args is both input and output. Some cases only read it; others store their result in args(0)
    ''' or args(1) for the framework to read after the call returns. Any exception from a handler is
    ''' reported to the user through ShowError.
    ''' </summary>
    Private Sub IAgtUIContext_Update(ByVal lngEventType As Integer, ByRef args As System.Array) Implements AgtUIFramework.IAgtUIContext.Update
        Dim lngHconn As Integer
        Try

            Select Case lngEventType
                Case AgtVespucciEventTypes.eUIFW_EVENT_TAB_SWITCH
                    Call HandleTabSwitchEvent(CInt(args(1)))
                Case AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_CHANGED
                    ' The framework sends a one-based sample number. Only positive values are
                    ' forwarded, converted to zero-based: 3 becomes index 2, and 0 is ignored.
                    lngHconn = CInt(args(0))
                    If lngHconn > 0 Then
                        Call HandleSampleChangeEvent(lngHconn - 1)
                    End If

                Case AgtVespucciEventTypes.eUIFW_EVENT_DISPLAYMODE_CHANGED
                    ' Display mode is also shifted from one-based to zero-based, but with no
                    ' positivity check: args(0) = 1 gives 0.
                    Call HandleDisplayModeChangeEvent(NODE_TYPE_INSTRUMENT, CInt(args(0)) - 1)

                Case AgtVespucciEventTypes.eUIFW_EVENT_MENU_ITEM_CLICKED
                    Call HandleMenuItemClick(args)
                Case AgtVespucciEventTypes.eUIFW_EVENT_FILE_OPEN_IN_INSTCONTEXT
                    ' The result of opening the assay goes back to the framework in args(1).
                    args(1) = HandleOpenAssay(CStr(args(0)), True)
                Case AgtVespucciEventTypes.eUIFW_EVENT_INIT_CONNECTION
                    ' Node clicks are ignored while the blocking connection call runs, so tree
                    ' selection events raised meanwhile do not act on a half-built connection. The
                    ' wait message is shown only for the duration of the call.
                    m_blnIsIgnoreNodeClick = True
                    m_ifcAgtUIFWInteraction.StatusBar.Text = "Please wait, establishing connection ..."
                    args(1) = HandleInitConnectionEvent(CBool(args(0)))
                    m_ifcAgtUIFWInteraction.StatusBar.Text = ""
                    m_blnIsIgnoreNodeClick = False
                Case AgtVespucciEventTypes.eUIFW_EVENT_START_RUN
                    ' The input is read from args(1) and the reply is written to args(0), the
                    ' reverse of the file-open case.
                    args(0) = ProcessStartRun(CInt(args(1)))

                Case AgtVespucciEventTypes.eUIFW_EVENT_DOWNLOAD_FIRMWARE
                    Call HandleDownloadFirmwareEvent(CStr(args(0)))
                Case AgtVespucciEventTypes.eUIFW_EVENT_SELECT_NODE_IN_CONTEXT
                    Call HandleSelectNodeInWindowsMenu(CInt(args(0)))
                Case AgtVespucciEventTypes.eUIFW_EVENT_WINDOWS_LIST
                    Call HandleSendWindowsListEvent(args(0), args(1))
                Case AgtVespucciEventTypes.eUIFW_EVENT_GET_ONLINE_INSTRUMENTS
                    Call HandleGetOnlineInstrumentsEvent(args(0))
                Case AgtVespucciEventTypes.eUIFW_EVENT_ARE_FILES_BEING_ACQUIRED
                    args(0) = IsAnyOnGoingInstRun()
                Case AgtVespucciEventTypes.eUIFW_EVENT_MENU_BAND_OPEN
                    ' The value goes through Integer first, so a boxed value outside the Short
                    ' range raises an overflow, which the Catch reports.
                    Call HandleMenuBandOpenEvent(CShort(CInt(args(0))))
                Case AgtVespucciEventTypes.eUIFW_EVENT_DIAGNOSTICS_RUN_STARTED
                    Call HandleDiagnosticsRunStartedEvent(CInt(args(0)))
                Case AgtVespucciEventTypes.eUIFW_EVENT_DIAGNOSTICS_RUN_STOPPED
                    Call HandleDiagnosticsRunStoppedEvent(CInt(args(0)))
                Case AgtVespucciEventTypes.eUIFW_EVENT_GET_INSTRUMENTCONTEXT_COOKIE
                    ' The cookie reply is always the fixed DUMMY_GUID constant.
                    args(0) = DUMMY_GUID
                Case AgtVespucciEventTypes.eUIFW_EVENT_STOP_RUN
                    args(0) = HandleStopRun()
                Case AgtVespucciEventTypes.eUIFW_EVENT_TERMINATE_CONNECTION
                    TerminateConnection(m_clsCurrentInstPaneInfo)
                Case AgtVespucciEventTypes.eUIFW_EVENT_REFRESH_INSTRUMENT_LIST

                Case AgtVespucciEventTypes.eUIFW_EVENT_CHANGE_FILENAME_IN_DATACONTEXT
                    Call HandleFileNameChanged(CStr(args(0)), CStr(args(1)))
                Case AgtVespucciEventTypes.eUIFW_EVENT_BEFORE_LEAVING_MAIN
                Case AgtVespucciEventTypes.eUIFW_EVENT_STOP_ALL_INSTRUMENTS

                Case AgtVespucciEventTypes.eUIFW_EVENT_LOCK_INSTRUMENT_CONTEXT_TREE
                    ' Disabling the tree blocks user selection until the matching unlock event
                    ' re-enables it.
                    instrumentsTree.Enabled = False
                Case AgtVespucciEventTypes.eUIFW_EVENT_UNLOCK_INSTRUMENT_CONTEXT_TREE
                    instrumentsTree.Enabled = True
                Case AgtVespucciEventTypes.eUIFW_EVENT_DOUBLE_CLICK_PROFILE_FILE
                    instrumentsTree.Focus()
            End Select
        Catch ex As Exception
            Call modAppConstants.ShowError(ex)
        End Try
    End Sub

#End Region

#Region "DAQ Notify"


    Private Sub AcquireStateChanged(ByVal hconn As Integer, ByVal previousState As DataAcqServer.DAQ_ACQUIRE_STATE, ByVal currentState As DataAcqServer.DAQ_ACQUIRE_STATE) Implements DataAcqServer.IDAQInstrumentControlNotify.AcquireStateChanged

    End Sub
    Private Sub ClamShellChanged(ByVal hconn As Integer, ByVal prevClamShell As String, ByVal currClamShell As String) Implements DataAcqServer.IDAQInstrumentControlNotify.ClamShellChanged
    End Sub

    Private Sub DownloadFirmwareProgress(ByVal hconn As Integer, ByVal Value As Integer, ByVal Max As Integer, ByVal Description As String) Implements DataAcqServer.IDAQInstrumentControlNotify.DownloadFirmwareProgress
        ' Callbacks come in on the server's thread. Invoke runs the handler on the UI thread and
        ' blocks until it returns. The object array must match the delegate's parameter order.
        Me.Invoke(New DownloadFirmwareProgressEvent(AddressOf OnDownloadFirmwareProgress), New Object() {hconn, Value, Max, Description})
    End Sub

    ''' <summary>
    ''' Acts only for the connection currently shown. When Value equals Max, the bar resets and the
    ''' status text clears; otherwise the bar tracks Value against Max. For example, Value = Max =
    ''' 100 with Description "Preparing download" resets the bar but skips the termination check.
    ''' </summary>
    Private Sub OnDownloadFirmwareProgress(ByVal hconn As Integer, ByVal Value As Integer, ByVal Max As Integer, ByVal Description As String)
        Try
            Dim strDescription As String
            If IsCurrentConnectionUIAndContext(hconn) Then

                If Value = Max Then
                    m_ifcAgtUIFWInteraction.ProgressBar.Value = 0
                    strDescription = ""

                    ' InStr returns 0 when the text is absent, and CompareMethod.Text makes the
                    ' match case-insensitive. So any description without "Preparing" leads to the
                    ' termination check once the download finishes.
                    If InStr(1, Description, "Preparing", CompareMethod.Text) = 0 Then
                        CheckWhetherToTerminateConnection(hconn, False)
                    End If


                Else
                    ' Min is set before Max and Value so the new range is in place before the
                    ' position is applied.
                    With m_ifcAgtUIFWInteraction.ProgressBar
                        .Min = 0
                        .Max = Max
                        .Value = Value
                    End With
                    strDescription = Description
                End If

                m_ifcAgtUIFWInteraction.StatusBar.Text = strDescription

            End If
        Catch ex As Exception
            ' Failures are only traced, so a bad progress update never shows a dialog or
            ' interrupts the download.
            Codesite.TraceWarning(ex.ToString)
        End Try
    End Sub

    Private Sub DownloadScriptProgress(ByVal hconn As Integer, ByVal Value As Integer, ByVal Max As Integer) Implements DataAcqServer.IDAQInstrumentControlNotify.DownloadScriptProgress
        Me.Invoke(New DownloadScriptProgressEvent(AddressOf OnDownloadScriptProgress), New Object() {hconn, Value, Max})
    End Sub

    ''' <summary>
    ''' Same guard as the firmware progress handler. Here the status text always shows the
    ''' initializing state, whatever the progress value.
    ''' </summary>
    Private Sub OnDownloadScriptProgress(ByVal hconn As Integer, ByVal Value As Integer, ByVal Max As Integer)
        Try
            If Not IsCurrentConnectionUIAndContext(hconn) Then Exit Sub
            With m_ifcAgtUIFWInteraction.ProgressBar
                .Min = 0
                .Max = Max
                .Value = Value
            End With
            Call UpdateStatusBarText(DataAcqServer.DAQS_RUN_STATE.DAQS_INITIALIZING)
        Catch ex As Exception
            Codesite.TraceWarning(ex.ToString)
        End Try
    End Sub
    Private Sub InstrumentErrorOccurred(ByVal hconn As Integer, ByVal desc As String, ByVal errorCode As Integer, ByVal errorLevel As Integer) Implements DataAcqServer.IDAQInstrumentControlNotify.InstrumentErrorOccurred
        Me.Invoke(New InstrumentErrorOccurredEvent(AddressOf OnInstrumentErrorOccurred), New Object() {hconn, desc, errorCode, errorLevel})
    End Sub
    Private Sub OnInstrumentErrorOccurred(ByVal hconn As Integer, ByVal desc As String, ByVal errorCode As Integer, ByVal errorLevel As Integer)
        Try
            ' Both error callbacks end in HandleInstError. This one passes its arguments through
            ' in the same order.
            Call HandleInstError(hconn, desc, errorCode, errorLevel)
        Catch ex As Exception
            Codesite.TraceWarning(ex.ToString)
        End Try

    End Sub

    Private Sub InstrumentWentOffline(ByVal hconn As Integer) Implements DataAcqServer.IDAQInstrumentControlNotify.InstrumentWentOffline
        Me.Invoke(New InstrumentWentOfflineEvent(AddressOf OnInstrumentWentOffline), New Object() {hconn})
    End Sub

    Private Sub OnInstrumentWentOffline(ByVal hconn As Integer)
        Try
            ' Only positive handles are logged, and the handle is written as the port number. The
            ' status bar and logbook tab are updated for any handle.
            If hconn > 0 Then

                AddLogItem(AgtLogObject.LogBook.LOGBOOK_Run_Log, enumRunLogItemType.enum_INSTRUMENT_OFFLINE, hconn, Nothing, String.Format("Instrument offline on port: {0}", hconn), 0, Nothing, 0)
            End If

            Call UpdateStatusBarText(DataAcqServer.DAQS_RUN_STATE.DAQS_OFFLINE)

            EnableDisableLogbookTab()
        Catch ex As Exception
            Codesite.TraceWarning(ex.ToString)
        End Try
    End Sub


    Private Sub InstrumentWentOnline(ByVal hconn As Integer, ByVal fw As String, ByVal productId As String, ByVal serialNum As String, ByVal clamShell As String, ByVal company As String, ByVal instName As String, ByVal downloadedFirmware As Boolean) Implements DataAcqServer.IDAQInstrumentControlNotify.InstrumentWentOnline
        Me.Invoke(New InstrumentWentOnlineEvent(AddressOf OnInstrumentWentOnline), New Object() {hconn, fw, productId, serialNum, clamShell, company, instName, downloadedFirmware})
    End Sub
    ''' <summary>
    ''' Logs serial number and firmware for positive handles, then passes the handle and serial
    ''' number on to the two-argument overload for the rest of the online handling.
    ''' </summary>
    Private Sub OnInstrumentWentOnline(ByVal hconn As Integer, ByVal fw As String, ByVal productId As String, ByVal serialNum As String, ByVal clamShell As String, ByVal company As String, ByVal instName As String, ByVal downloadedFirmware As Boolean)
        Try

            If hconn > 0 Then
                Dim strDesc As String = String.Format("Instrument online on port: {0}, Serial#:{1}, Firmware Version:{2}", hconn, serialNum, fw)
                AddLogItem(AgtLogObject.LogBook.LOGBOOK_Run_Log, enumRunLogItemType.enum_INSTRUMENT_ONLINE, hconn, Nothing, strDesc, 0, Nothing, 0)
            End If
            OnInstrumentWentOnline(hconn, serialNum)
        Catch ex As Exception
            Codesite.TraceWarning(ex.ToString)
        End Try
    End Sub


    Private Sub OnError(ByVal hconn As Integer, ByVal number As Integer, ByVal level As Integer, ByVal Description As String) Implements DataAcqServer.IDAQInstrumentControlNotify.OnError
        ' OnError is routed to OnInstrumentError. That handler reorders the arguments to match
        ' HandleInstError's description, code, level order.
        Me.Invoke(New OnErrorEvent(AddressOf OnInstrumentError), New Object() {hconn, number, level, Description})
    End Sub

    Private Sub OnInstrumentError(ByVal hconn As Integer, ByVal number As Integer, ByVal level As Integer, ByVal Description As String)
        Try
            Call HandleInstError(hconn, Description, number, level)
        Catch ex As Exception
            Codesite.TraceWarning(ex.ToString)
        End Try
    End Sub

    Private Sub QueryClientPID(ByRef ClientPID As Integer) Implements DataAcqServer.IDAQInstrumentControlNotify.QueryClientPID
        ' Answered directly on the calling thread without Invoke, since no control is touched.
        ClientPID = Process.GetCurrentProcess().Id
    End Sub


    Private Sub RunStateChanged(ByVal hconn As Integer, ByVal previousState As DataAcqServer.DAQS_RUN_STATE, ByVal currentState As DataAcqServer.DAQS_RUN_STATE) Implements DataAcqServer.IDAQInstrumentControlNotify.RunStateChanged
        Me.Invoke(New RunStateChangedEvent(AddressOf OnRunStateChanged), New Object() {hconn, previousState, currentState})
    End Sub
    ''' <summary>
    ''' Runs on every run-state change for a connection. The completion block runs only when the new
    ''' state is completed or aborted and the pane still marks a run as ongoing. Later steps (node
    ''' image, status bar, autorun, diagnostics tab) run for every state.
    ''' </summary>
    Private Sub OnRunStateChanged(ByVal hconn As Integer, ByVal previousState As DataAcqServer.DAQS_RUN_STATE, ByVal currentState As DataAcqServer.DAQS_RUN_STATE)
        Dim clsInstPaneInfo As CInstPaneInfoClass

        Dim enumEventType As enumRunLogItemType
        Dim enumVespucciRunType As AgtVespucciRunTypes
        Dim arrEventArgs1 As Array
        Dim arrEventArgs2 As Array
        Dim arrEventArgs3 As Array
        Try
            ' The Using block disposes FreezeUI on every exit path, including the early Exit Sub
            ' and exceptions.
            Using freezeUI As New FreezeUI(m_ifcAgtUIFramework, m_ifcAgtUIContainer, m_lngContextCookie)
                clsInstPaneInfo = GetInstPaneInfo(hconn)
                ' A handle with no pane info stops all processing for this notification.
                If clsInstPaneInfo Is Nothing Then Exit Sub


                If (currentState = DataAcqServer.DAQS_RUN_STATE.DAQS_COMPLETED Or currentState = DataAcqServer.DAQS_RUN_STATE.DAQS_ABORTED) AndAlso clsInstPaneInfo.IsOnGoingInstRun Then
                    If IsCurrentConnectionUIAndContext(hconn) Then
                        Using New Hourglass
                            ' The UI is frozen, and the progress bar and chip image reset, only
                            ' when the finished run belongs to the connection on screen.
                            freezeUI.Freeze()

                            m_ifcAgtUIFWInteraction.ProgressBar.Value = 0
                            m_ifcAgtUIFWInteraction.ContextBar.SetChipImage(0, " ", False)
                        End Using
                    End If

                    ' Crash-recovery registry entries are updated before logging and file
                    ' notification.
                    Call UpdateCrashRecoveryRegEntries(clsInstPaneInfo)


                    ' Given the outer condition, exactly one of these branches runs, so
                    ' enumVespucciRunType is always set before it is used below.
                    If currentState = DataAcqServer.DAQS_RUN_STATE.DAQS_COMPLETED Then
                        enumEventType = enumRunLogItemType.enum_RUN_COMPLETE
                        enumVespucciRunType = AgtVespucciRunTypes.UIFW_RUN_COMPLETED
                        AddLogItem(AgtLogObject.LogBook.LOGBOOK_Run_Log, enumEventType, hconn, Nothing, "", 0, Nothing, 0)
                    ElseIf currentState = DataAcqServer.DAQS_RUN_STATE.DAQS_ABORTED Then
                        enumEventType = enumRunLogItemType.enum_RUN_ABORTED
                        enumVespucciRunType = AgtVespucciRunTypes.UIFW_RUN_ABORTED
                        AddLogItem(AgtLogObject.LogBook.LOGBOOK_Run_Log, enumEventType, hconn, Nothing, "", 0, Nothing, 0)
                    End If

                    CheckRawDataLimit()

                    ' The framework is told the file's final run state only when the run produced
                    ' a data file name.
                    If Not String.IsNullOrEmpty(clsInstPaneInfo.DataFile) Then
                        ' A manual stop that ends in an abort in secure mode also sends the
                        ' signature node. The field is then cleared so the node is not attached to
                        ' a later run.
                        If m_ifcAppContext.IsSecureMode And clsInstPaneInfo.IsManualStopRun And currentState = DataAcqServer.DAQS_RUN_STATE.DAQS_ABORTED Then
                            arrEventArgs3 = Array.CreateInstance(GetType(Object), 3)
                            arrEventArgs3(0) = clsInstPaneInfo.DataFile
                            arrEventArgs3(1) = enumVespucciRunType
                            arrEventArgs3(2) = m_ifcSignatureDOMNode


                            m_ifcAppContext.Update(m_lngContextCookie, AgtVespucciEventTypes.eUIFW_EVENT_UPDATE_FILE_RUN_STATE, arrEventArgs3)
                            m_ifcSignatureDOMNode = Nothing
                        Else
                            arrEventArgs2 = Array.CreateInstance(GetType(Object), 2)
                            arrEventArgs2(0) = clsInstPaneInfo.DataFile
                            arrEventArgs2(1) = enumVespucciRunType

                            m_ifcAppContext.Update(m_lngContextCookie, AgtVespucciEventTypes.eUIFW_EVENT_UPDATE_FILE_RUN_STATE, arrEventArgs2)
                        End If
                    End If

                    ' All conditions must hold: an acknowledgement is pending, the port is
                    ' positive, this context is current, the connection is the one displayed, and
                    ' the display is in single mode.
                    If clsInstPaneInfo.ErrorAcknowledgeRequired And
                      clsInstPaneInfo.Port > 0 And
                      m_blnIsCurrentContext And
                      IsCurrentConnectionUIAndContext(clsInstPaneInfo.ConnectionHandle) AndAlso m_lngDisplayMode = TALLALOR_SINGLE_MODE Then

                        ' The UI is unfrozen before the logbook tab is enabled and the
                        ' acknowledgement is requested, so the user can interact with it.
                        If freezeUI.IsFrozen Then freezeUI.UnFreeze()

                        arrEventArgs1 = Array.CreateInstance(GetType(Object), 1)
                        ' The logbook tab is identified to the framework by the tab id mapped from
                        ' its prog id.
                        arrEventArgs1(0) = ProgIdToTabId("agtuicomplogbook.agtlogbook")
                        m_ifcAgtUIFramework.Update(AgtUIFramework.EventID.UIFW_DO_NOT_PROCESS_PRIORITY_ENABLE_TAB_EVENT, arrEventArgs1)

                        ' In order to give a research mode user the ability to able to acknowledge the error message box  during a run,
                        ' the log book tab should be changed to activate mood.
                        InvokeUIComp("agtuicomplogbook.agtlogbook")
                        OnDemandErrorAcknowledge()
                    End If

                    ' HandleRunComplete runs while IsOnGoingInstRun is still True. Clearing the
                    ' flag afterwards makes repeated completed or aborted notifications skip this
                    ' block, and lets the autorun check below see no run in progress.
                    HandleRunComplete(hconn)

                    clsInstPaneInfo.IsOnGoingInstRun = False

                    ' If the UI is still frozen because the acknowledgement path did not release
                    ' it, it is released here and the status and progress display are cleared.
                    If freezeUI.IsFrozen Then
                        freezeUI.UnFreeze()
                        m_ifcAgtUIFWInteraction.StatusBar.Text = ""
                        m_ifcAgtUIFWInteraction.ProgressBar.Value = 0
                    End If
                End If


                ' The tree node image follows every state change, including for connections not on
                ' screen.
                UpdateInstNodeImage(clsInstPaneInfo, currentState)

                ' The status bar, context bar and diagnostics tab are updated only for the
                ' connection currently displayed.
                If IsCurrentConnectionUIAndContext(hconn) Then
                    Call DisableDiagTab(True)
                    Call UpdateStatusBarText(currentState)

                    UpdateContextBarEvent(currentState, 0, False)
                End If

                ' If there is no ongoing instrument run and user is logged in under research mode then only turn on the Autorun functionality.

                If currentState = DataAcqServer.DAQS_RUN_STATE.DAQS_ONLINE And hconn > 0 And Not m_ifcAppContext.IsSecureMode Then
                    ' Autorun starts only when all of these hold: the new state is online, the
                    ' handle is positive, the user is not in secure mode, and no run is in
                    ' progress.
                    If Not clsInstPaneInfo.IsOnGoingInstRun Then
                        ' The registry value is converted to Integer and then to Boolean, so any
                        ' nonzero number enables autorun: "1" starts it and "0" does not.
                        If CBool(CInt(GetRegistryValue(modRegKeys.REGVAL_DW_AUTORUN))) Then
                            Call StartAutoRun(hconn)
                        End If
                    End If
                End If

                If (currentState = DataAcqServer.DAQS_RUN_STATE.DAQS_RUN_WAIT_START_CMD) Then
                    ' Diagnostics stay disabled while the instrument waits for the start command.
                    HandleEnableDisableTab(False, ContextTabConstants.TAB_DIAGNOSTICS)
                End If
            End Using
        Catch ex As Exception
            ' Exceptions are only traced, so the server's callback returns normally.
            Codesite.TraceWarning(ex.ToString)
        End Try
    End Sub
    Private Sub StatusChanged(ByVal hconn As Integer, ByVal status As BioReader.IDAQReaderStatus) Implements DataAcqServer.IDAQInstrumentControlNotify.StatusChanged

    End Sub

    Private Sub NewPacketReceived(ByVal hconn As Integer, ByVal packet As String) Implements DataAcqServer.IDAQInstrumentControlNotify.NewPacketReceived
    End Sub

    Private Sub ReplyReceived(ByVal hconn As Integer, ByVal reply As String) Implements DataAcqServer.IDAQInstrumentControlNotify.ReplyReceived
    End Sub

    Private Sub ReplyTimeout(ByVal hconn As Integer, ByVal reply As String) Implements DataAcqServer.IDAQInstrumentControlNotify.ReplyTimeout
    End Sub
    Private Sub UserInteractionRequired(ByVal hconn As Integer, ByVal strPrompt As String, Optional ByVal nButtons As Integer = 0, Optional ByVal strTitle As String = "Data Acquisition Server", Optional ByVal strHelpFile As String = "", Optional ByVal lContext As Integer = 1000) Implements DataAcqServer.IDAQInstrumentControlNotify.UserInteractionRequired
        ' The optional values are forwarded as given, so the handler sees the same defaults.
        Me.Invoke(New UserInteractionRequiredEvent(AddressOf OnUserInteractionRequired), New Object() {hconn, strPrompt, nButtons, strTitle, strHelpFile, lContext})
    End Sub
    Private Sub OnUserInteractionRequired(ByVal hconn As Integer, ByVal strPrompt As String, Optional ByVal nButtons As Integer = 0, Optional ByVal strTitle As String = "Data Acquisition Server", Optional ByVal strHelpFile As String = "", Optional ByVal lContext As Integer = 1000)
        Try
            Dim rslt As DialogResult
            ' Masking with &H7 keeps only the button-set bits: 36 (&H24) becomes 4, which is
            ' YesNo. The icon is always Question, whatever other bits nButtons carries.
            rslt = MessageBox.Show(strPrompt, strTitle, CType(nButtons And &H7, MessageBoxButtons), MessageBoxIcon.Question)
            ' The Windows.Forms.DialogResult type returns same values as the VB6 constants:
            m_DAQ.UserInteractionReply(hconn, rslt)
        Catch ex As Exception
            ' The modal box blocks the UI thread, and Invoke keeps the server thread waiting until
            ' the reply is sent. Errors are shown to the user rather than traced.
            Call ShowError(ex)
        End Try
    End Sub

#End Region

    Private Sub m_Assay_AnalysisStarted(ByVal WellID As Integer)
    End Sub


End Class
