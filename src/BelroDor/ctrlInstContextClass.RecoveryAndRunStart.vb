' Manages one instrument context's run lifecycle. It builds status-bar text from a run state,
' lists free COM ports, recovers runs left open by an abnormal end, resets panes after a DAQ
' crash, classifies instrument errors and starts runs. The registry value
' "DefaultCrashRecoverySettings" links several members: AddEntryRecovery appends a
' "datafile,port;" entry when a hardware run starts, UpdateCrashRecoveryRegEntries removes the
' entries for one port, and CheckAndDoRecovery reads the value to reopen, log, save and announce
' the affected data files. ProcessStartRun checks the assay and configuration, fixes the data file
' name and then prepares and starts the run. OnAfterRunStart logs instrument details, commits or
' saves the file and notifies other UI components. m_blnIsCurrentContext and
' m_clsCurrentInstPaneInfo decide whether the shared status, progress and context bars are
' touched.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports DevExpress.XtraTreeList.Columns
Imports Interop

Partial Public NotInheritable Class ctrlInstContextClass
    Inherits System.Windows.Forms.UserControl

    'Internal variables of this context

    'Flag to check if this context is active or not

    Private Sub UpdateStatusBarText(ByVal lngRunState As DataAcqServer.DAQS_RUN_STATE)
        'Update status bar with current instrument name 
        Dim strStatusText As String
        Dim strActivePortText As String
        Dim strActiveProgressText As String
        Dim strModelName As String

        ' Both texts start empty. An empty progress text after the Select is what later selects
        ' the "Connected to" wording.
        strStatusText = ""
        strActivePortText = ""
        strActiveProgressText = ""

        ' The status bar is shared, so only the active context with a selected pane writes to it.
        ' Any other call leaves the bar unchanged.
        If Not m_blnIsCurrentContext Or IsNothing(m_clsCurrentInstPaneInfo) Then Exit Sub

        ' A port of 0 displays as "NONE". Port 3 displays as "3".
        strActivePortText = CType(IIf(m_clsCurrentInstPaneInfo.Port <> 0, Convert.ToString(m_clsCurrentInstPaneInfo.Port), "NONE"), String)

        'Update the status bar
        Select Case lngRunState
            Case DataAcqServer.DAQS_RUN_STATE.DAQS_OFFLINE
                strActiveProgressText = String.Format("Offline  (Serial port set to {0} )", strActivePortText)

            Case DataAcqServer.DAQS_RUN_STATE.DAQS_INITIALIZING
                strActiveProgressText = String.Format("Connecting to instrument at COM {0}", strActivePortText)

            Case DataAcqServer.DAQS_RUN_STATE.DAQS_DOWNLOADING_SCRIPT
                strStatusText = "Downloading script... "

            Case DataAcqServer.DAQS_RUN_STATE.DAQS_RUNNING
                ' While running, the status text becomes the current script step's description,
                ' and the progress bar restarts from 0.
                If Not IsNothing(m_clsAssayInstrument) Then
                    strStatusText = m_clsAssayInstrument.CurrentScriptStep.Description
                End If
                m_ifcAgtUIFWInteraction.ProgressBar.Value = 0

            Case DataAcqServer.DAQS_RUN_STATE.DAQS_OFFLINE
                strActiveProgressText = String.Format("Offline  (Serial port set to {0} )", strActivePortText)

        End Select

        strModelName = ""


        ' Port 0 overrides whatever progress text the run state chose, so a demo pane reads
        ' "Offline (Demo Mode)" in every state.
        If m_clsCurrentInstPaneInfo.Port = 0 Then  'In Demo
            strActiveProgressText = "Offline (Demo Mode)"

        Else
            ' On a real port, states that set no progress text (downloading, running and unlisted
            ' states) fall through to this wording. A running pane on port 4 whose model is X
            ' reads "Connected to X at COM 4".
            If String.IsNullOrEmpty(strActiveProgressText) Then
                ' Without a connection handle the model is not queried and stays empty, giving
                ' "Connected to  at COM 4".
                If Not m_clsCurrentInstPaneInfo.ConnectionHandle = NO_CONNECTION Then
                    ' Only the sixth argument is a local variable. It is the slot read back as the
                    ' model name. All other slots get String.Empty.
                    m_ifcInstrumentState.GetDetails(m_clsCurrentInstPaneInfo.ConnectionHandle, String.Empty, String.Empty, String.Empty, String.Empty, strModelName, String.Empty)
                End If

                strActiveProgressText = "Connected to " & strModelName & " at COM " & strActivePortText


            End If
        End If

        ' Both fields are written on every call, so a state that sets no status text clears the
        ' text left by the previous state.
        With m_ifcAgtUIFWInteraction.StatusBar
            .InstrumentState = strActiveProgressText
            .Text = strStatusText
        End With


    End Sub

    Private Sub GetFreePorts(ByRef arrFreePorts() As Int32)
        ' Purpose   : This is to replace RH.
        '             Add all ports to the collection, and then call
        '             on the AgtFSPrividerutils to see what it thinks
        '             are free.  We'll eventually need to remove from
        '             the collection.
        ' Inputs    : ByRef arrFreePorts -  RH has also been relying
        '             on this being set to nothing, and checking for
        '             that.
        Dim lngIndex As Integer
        ' lngIndexToReturnList is the highest filled index. It starts at 0 because element 0 is a
        ' placeholder.
        Dim lngIndexToReturnList As Integer
        Dim blnPortInUse As Boolean

        ' Element 0 always holds 0, and free ports start at index 1. With no free ports the caller
        ' gets the one-element array {0}.
        ReDim arrFreePorts(0)
        arrFreePorts(0) = 0
        lngIndexToReturnList = 0

        For lngIndex = 0 To availableCOMPorts.Count - 1
            ' Zero entries in availableCOMPorts are skipped and never returned.
            If (availableCOMPorts.Item(lngIndex) <> 0) Then

                blnPortInUse = False

                If IsPortInUse(availableCOMPorts.Item(lngIndex)) Then
                    blnPortInUse = True
                End If

                'Add the ports that aren't in use to port array to return
                If Not blnPortInUse Then
                    lngIndexToReturnList = lngIndexToReturnList + 1
                    ' The array grows by one element per free port. Available ports {0, 3, 5} with
                    ' port 5 in use give {0, 3}.
                    ReDim Preserve arrFreePorts(0 To lngIndexToReturnList)
                    arrFreePorts(lngIndexToReturnList) = availableCOMPorts.Item(lngIndex)

                End If

            End If
        Next lngIndex

    End Sub
    Private Function IsCurrentConnectionUIAndContext(ByVal hconn As Integer) As Boolean

        ' True only when three conditions all hold: this context is active, the current pane holds
        ' hconn, and the current UI component's prog id matches one of the two names. The names
        ' are compared case-insensitively. All parts are evaluated, because And does not
        ' short-circuit.
        IsCurrentConnectionUIAndContext = m_blnIsCurrentContext And _
            m_clsCurrentInstPaneInfo.ConnectionHandle = hconn And _
            (StrComp(m_strCurrentProgId, "agtuicompsingleinstrument.agtsingleinst", CompareMethod.Text) = 0 Or _
            StrComp(m_strCurrentProgId, "agtuicomplogbook.agtlogbook", CompareMethod.Text) = 0)
    End Function
    ' Function for check abnormal termination, related data file and do recovery



    Private Function CheckAndDoRecovery(ByRef bIsSwitchToDC As Boolean) As Boolean
        ' The registry value lists runs that were left open. The recovery dialog decides what is
        ' shown. Each existing data file is then reopened, logged with how the run ended, saved
        ' and added to the data context. The first recovered file is selected afterwards.
        Dim strDefaultRecoverEntries As String
        Dim strRcvryFileName As String
        Dim clsAssay As AgtAssayManagement.Assay
        Dim clsChipSet As AgtDataContainer.IChipset
        Dim ifcVespucciDC As AgtDataContainer.IAgtVespucciDC
        Dim strRunCompleteStatus As String
        Dim strCombinedRunStatus As String
        Dim arrOpenInfo As System.Array
        Dim strTerminatedMessage As String

        Dim arrOpens As System.Array
        Dim blnDefaultRecoveryEntryExist As Boolean
        Dim blnCheckAndRecovery As Boolean

        strDefaultRecoverEntries = Convert.ToString(GetRegistryValue("DefaultCrashRecoverySettings"))
        ' A missing or empty registry value means nothing to recover. The function then returns
        ' True without creating the DAQ or showing the dialog.
        blnDefaultRecoveryEntryExist = Not String.IsNullOrEmpty(strDefaultRecoverEntries)
        blnCheckAndRecovery = True


        ' Return  if no recovery entries
        If Not (blnDefaultRecoveryEntryExist) Then Return blnCheckAndRecovery
        strRcvryFileName = ""
        ' Show the recovery dialog
        Using frmRecovery As New RecoveryDialog
            With frmRecovery
                ' The DAQ is created before Init because the dialog receives m_DAQ and the
                ' m_blnDAQcrashed flag.
                CreateDAQ(False)
                .Init(m_clsAppRegistry, m_DAQ, m_blnDAQcrashed)
                ' The dialog and the start/end log items appear only when the dialog found at
                ' least one recovery entry.
                If Not .RecoveryInfo Is Nothing AndAlso .RecoveryInfo.Count > 0 Then
                    .ShowDialog()

                    AddLogItem(AgtLogObject.LogBook.SystemLogBook, enumRunLogItemType.enum_CRASH_RECOVERY_STARTED, 0, Nothing, "INST:CRASH_RECOVERED", 0, Nothing, 0)

                    ' When the DAQ crashed, no data file is reopened. Only the start and end log
                    ' items are written.
                    If m_blnDAQcrashed = False Then
                        For Each clsInfo As RecoveryFileInfo In .RecoveryInfo.Values

                            ' Each entry gets a fresh Assay, opened through its IAgtVespucciDC
                            ' view. It is released at the end of that entry's pass.
                            clsAssay = New AgtAssayManagement.Assay()
                            ifcVespucciDC = CType(clsAssay, AgtDataContainer.IAgtVespucciDC)


                            ' Entries whose data file no longer exists are skipped without a
                            ' message.
                            If IO.File.Exists(clsInfo.DataFileName) Then
                                ifcVespucciDC.Open(clsInfo.DataFileName)
                                clsChipSet = ifcVespucciDC.Chipset

                                ' update assay after run completed
                                strRunCompleteStatus = CType(IIf(clsInfo.RunState = DataAcqServer.DAQS_RUN_STATE.DAQS_ABORTED, "Run Aborted after ", "Run Completed after "), String)
                                strTerminatedMessage = CType(IIf(m_blnDAQcrashed = True, "DAQ crashed on port ", "UI crashed on port "), String)
                                ' Inside this branch m_blnDAQcrashed is always False, so the text
                                ' always reads "UI crashed on port". A run left in
                                ' DAQS_ABORTED on port 3 gives "Run Aborted after UI
                                ' crashed on port 3".
                                strCombinedRunStatus = String.Format("{0}{1}{2}", strRunCompleteStatus, strTerminatedMessage, clsInfo.Port)
                                AddLogItem(AgtLogObject.LogBook.LOGBOOK_Both, enumRunLogItemType.enum_CRASH_RECOVERY_RUN_OVER, clsInfo.ConnectionHandle, clsChipSet, strCombinedRunStatus, 0, Nothing, 0)
                                ' The run-over log item is recorded before the save, so the saved
                                ' file includes it. The assay is then handed to the data context
                                ' as {file name, assay} before its container is released.
                                clsAssay.AgtVespucciDC.Save()
                                arrOpenInfo = Array.CreateInstance(GetType(Object), 2)
                                arrOpenInfo(0) = clsInfo.DataFileName
                                arrOpenInfo(1) = clsAssay
                                m_ifcAppContext.Update(m_lngContextCookie, AgtVespucciEventTypes.eUIFW_EVENT_ADD_FILE_IN_DATACONTEXT, arrOpenInfo)
                                clsAssay.ReleaseDC()

                            End If
                        Next
                    End If
                    AddLogItem(AgtLogObject.LogBook.SystemLogBook, enumRunLogItemType.enum_CRASH_RECOVERY_ENDED, 0, Nothing, "INST:CRASH_RECOVER_END", 0, Nothing, 0)

                    ' The file taken is the first value the recovery collection enumerates,
                    ' whether or not it still exists. Existence is checked later, before
                    ' selection.
                    strRcvryFileName = System.Linq.Enumerable.First(.RecoveryInfo.Values).DataFileName
                End If  ' Form Nothing
                .Close()
            End With
        End Using  'Form show 
        ' Pending window messages are processed after the dialog is disposed and before the data
        ' context is asked to select the node.
        System.Windows.Forms.Application.DoEvents()
        If Not (String.IsNullOrEmpty(strRcvryFileName)) Then
            If IO.File.Exists(strRcvryFileName) Then
                arrOpens = Array.CreateInstance(GetType(Object), 1)
                arrOpens(0) = strRcvryFileName
                m_ifcAppContext.Update(m_lngContextCookie, AgtVespucciEventTypes.eUIFW_EVENT_SELECT_NODE_IN_CONTEXT, arrOpens)
                ' bIsSwitchToDC is set only when the recovered file exists and was selected.
                ' Otherwise it keeps the caller's value.
                bIsSwitchToDC = True
            End If
        End If

        ' COM ports are detected again after recovery. The function returns True on every path
        ' that reaches its end.
        DetectAvailableComPorts()
        blnCheckAndRecovery = True
        Return blnCheckAndRecovery
    End Function

    Private Sub ResetUIAfterDAQCrash(ByVal clsInstPane As CInstPaneInfoClass)

        Dim blnIsCurrentInstPane As Boolean
        Dim lngFreePorts() As Integer ' Array of int 


        ' Computed before Reset, so it reflects the pane as passed in. A pane without a connection
        ' never counts as current, even if the current pane also has none.
        blnIsCurrentInstPane = (clsInstPane.ConnectionHandle = m_clsCurrentInstPaneInfo.ConnectionHandle) And (clsInstPane.ConnectionHandle <> NO_CONNECTION)


        'Can't pass clsInstPaneInfo to reset, because this will clear the ConnectionHandle
        'Which we'll need later to close the DAQ connections
        clsInstPane.Reset()


        ' Both parts of the test are evaluated, because And does not short-circuit. When both
        ' objects exist, the node image becomes the offline image.
        If clsInstPane.TreeNode IsNot Nothing And clsInstPane.IAssayPtr IsNot Nothing Then

            ' Demo Mode
            If clsInstPane.IAssayPtr.AgtVespucciDC.Chipset.Chips.First.AssayHeader.DemoMode Then
                UpdateInstNodeImage(clsInstPane, DataAcqServer.DAQS_RUN_STATE.DAQS_OFFLINE)
            Else
                UpdateInstNodeImage(clsInstPane, DataAcqServer.DAQS_RUN_STATE.DAQS_OFFLINE)
            End If

            ' As in TerminateConnection, only the demo node (port 0) reads "Demo".
            If clsInstPane.Port = 0 Then clsInstPane.TreeNode.Item(Me.VisibleTextColumn.AbsoluteIndex) = "Demo"

        End If

        ' Only when the crashed pane is the selected one are the free-port list resent and the
        ' shared bars cleared.
        If (blnIsCurrentInstPane) Then

            'Reset the COM Port Combo
            GetFreePorts(lngFreePorts)

            'clear progress and context bar

            Dim vals() As Object = {m_lngCurrentInst + 1, m_clsCurrentInstPaneInfo, VB6.CopyArray(lngFreePorts), m_DAQ, m_clsInstFeature}
            ' The event carries the 1-based instrument index (m_lngCurrentInst + 1), the current
            ' pane, a copy of the free-port array, the DAQ object and the instrument feature
            ' object, in that order.
            Me.m_ifcAgtUIContainer.SendEventToUIComp("agtuicompsingleinstrument.agtsingleinst", m_lngContextCookie, AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_CHANGED, vals)

            m_ifcAgtUIFWInteraction.ProgressBar.Value = 0
            m_ifcAgtUIFWInteraction.ContextBar.SetEventState(AgtUIFramework.AgtEventLevel.EVENT_LEVEL_filler, "", "")
            m_ifcAgtUIFWInteraction.ContextBar.SetChipImage(0, " ", False)


        End If
        ' Cleared for every pane passed in, whether or not it is the current one.
        clsInstPane.IsDefaultConnEstablished = False

    End Sub

    Private Sub HandleInstError(ByVal hconn As Integer, ByVal desc As String, ByVal errorCode As Integer, ByVal errorLevel As Integer)

        Dim clsInstPaneInfo As CInstPaneInfoClass
        Dim lngRunState As DataAcqServer.DAQS_RUN_STATE
        Dim blnIsAnError As Boolean

        ' The pane is found by connection handle. The later steps dereference it without a null
        ' check.
        clsInstPaneInfo = GetInstPaneInfo(hconn)

        m_ifcAgtUIFWInteraction.ProgressBar.Value = 0


        ' Code 1537 sets blnIsAnError. Code 559 returns at once unless the sample run is in the
        ' visible range, in which case it continues with blnIsAnError False. Every other code
        ' continues with blnIsAnError False.
        Select Case errorCode
            Case 1537 'Caution
                blnIsAnError = True
            Case 559  'Not a caution and Not an Error
                If Not (clsInstPaneInfo.IAssayPtr.SampleRunInVisibleRange) Then
                    Exit Sub
                End If
            Case Else
                blnIsAnError = False

        End Select

        If Not blnIsAnError Then
            ' Only codes left with blnIsAnError False are logged. The event id is 1000000000 plus
            ' the code, so 559 becomes 1000000559. The context bar below uses the same id for
            ' every code, including 1537.
            AddLogItem(AgtLogObject.LogBook.LOGBOOK_Both, enumRunLogItemType.enum_ERROR_INSTRUMENT, hconn, Nothing, desc, errorCode, errorLevel, 1000000000 + errorCode)
        End If
        If IsCurrentConnectionUIAndContext(hconn) Then
            UpdateContextBarEvent(0, 1000000000 + errorCode, True)
        End If

        ' The run state is read after logging. It decides the node image and the acknowledgement
        ' flag.
        lngRunState = m_ifcInstrumentState.GetRunState(hconn)

        ' A level-3 error outside the running state changes the pane's tree node image to key 7.
        If (lngRunState <> DataAcqServer.DAQS_RUN_STATE.DAQS_RUNNING) And (errorLevel = 3) Then
            'if program is stoped by operator, then do not set any indicator
            With clsInstPaneInfo
                SetImageKey(.TreeNode, 7)
            End With


        End If

        ' Level 2 or 3 errors in the aborted, running or downloading states mark the pane as
        ' needing acknowledgement. A run stopped manually is exempt. The flag is never cleared
        ' here.
        If (errorLevel = 3 Or errorLevel = 2) And (lngRunState = DataAcqServer.DAQS_RUN_STATE.DAQS_ABORTED Or lngRunState = DataAcqServer.DAQS_RUN_STATE.DAQS_ABORTED Or lngRunState = DataAcqServer.DAQS_RUN_STATE.DAQS_RUNNING Or lngRunState = DataAcqServer.DAQS_RUN_STATE.DAQS_DOWNLOADING_SCRIPT) Then
            'if program encountered an error, then write event to log books only if not already acknowledged by UI

            If Not (clsInstPaneInfo.IsManualStopRun) Then
                clsInstPaneInfo.ErrorAcknowledgeRequired = True
            End If

        End If

    End Sub
    Private Sub UpdateCrashRecoveryRegEntries(ByVal clsInstPaneInfo As CInstPaneInfoClass)
        Dim strOutputToRegistry As String
        Dim strArrayOfEntries() As String
        Dim strSingleEntry() As String
        Dim lngIndex As Integer
        Dim strDefaultRecoverEntries As String

        ' A pane without a data file has no entry to remove. The registry is then left untouched.
        If String.IsNullOrEmpty(clsInstPaneInfo.DataFile) Then Exit Sub
        strDefaultRecoverEntries = Convert.ToString(GetRegistryValue("DefaultCrashRecoverySettings"))
        If String.IsNullOrEmpty(strDefaultRecoverEntries) Then
            Exit Sub
        End If

        ' Entries are separated by ";" and fields by ",". The trailing ";" yields an empty last
        ' element, which splits into one field and is dropped.
        strArrayOfEntries = Split(strDefaultRecoverEntries, ";", -1, CompareMethod.Text)
        strOutputToRegistry = ""

        For lngIndex = 0 To strArrayOfEntries.Length - 1
            strSingleEntry = Split(strArrayOfEntries(lngIndex), ",", -1, CompareMethod.Text)
            ' Only two-field entries are kept. An entry with any other field count disappears from
            ' the rewritten value.
            If strSingleEntry.Length = 2 Then
                ' Entries for this pane's port are dropped and the others are rebuilt. For
                ' example, "A,3;B,5;" with port 3 becomes "B,5;".
                If Not (strSingleEntry(1) = Convert.ToString(clsInstPaneInfo.Port)) Then
                    strOutputToRegistry = String.Format("{0}{1},", strOutputToRegistry, strSingleEntry(0))
                    strOutputToRegistry = String.Format("{0}{1};", strOutputToRegistry, strSingleEntry(1))
                End If
            End If
        Next

        ' The value is written even when it becomes empty. CheckAndDoRecovery then treats it as
        ' nothing to recover.
        SetRegistryValue("DefaultCrashRecoverySettings", strOutputToRegistry)
        Me.m_clsAppRegistry.SaveAll()

    End Sub
    Private Function IsAnyOnGoingDiagRun() As Boolean

        Dim clsInst As CInstPaneInfoClass

        For Each clsInst In m_collInstrumentInfo.Values
            ' Panes with a handle of zero or less are skipped. IsAnyOnGoingInstRun below skips
            ' only NO_CONNECTION.
            If Not (clsInst.ConnectionHandle <= 0) Then
                If clsInst.IsOnGoingDiagRun Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function
    Private Function IsAnyOnGoingInstRun() As Boolean
        Dim clsInst As CInstPaneInfoClass

        For Each clsInst In m_collInstrumentInfo.Values
            ' Returns on the first connected pane with an instrument run in progress. An empty
            ' collection gives False.
            If Not (clsInst.ConnectionHandle = NO_CONNECTION) Then
                If clsInst.IsOnGoingInstRun Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function
    Private Shared Function GetImageKeyForAssay(ByVal ifcChipset As AgtDataContainer.IChipset) As Integer

        ' Purpose   : TreeNode images were moved from 2100Expert.  This code is copied from a
        '             Function in CTOFLCPrecolumnCn2100Expert.cls, called RetrieveTreeImage2
        ' Input     : The Chipset of this assay, for which a Treenode image 
        ' Purpose   : To be consistent (at this point) with the treenode images that map to
        '             Assays in VI
        Select Case modInstrumentUtility.GetChipType(ifcChipset)

            ' Several chip types share one image. Types not listed fall to the same image as
            ' ReservedType.
            Case ChipControl.ChipType.CT_DMFIA
                GetImageKeyForAssay = Image_cellchip
            Case ChipControl.ChipType.ReservedType
                GetImageKeyForAssay = Image_dnachip
            Case ChipControl.ChipType.CT_ACCQTOF
                GetImageKeyForAssay = Image_rnachip
            Case ChipControl.ChipType.CT_TOFLC
                GetImageKeyForAssay = Image_rnachip
            Case ChipControl.ChipType.CT_ICTOF
                GetImageKeyForAssay = Image_rnachip
            Case ChipControl.ChipType.CT_TOFLCPRECOL
                GetImageKeyForAssay = Image_rnachip
            Case ChipControl.ChipType.CT_ACCQTOFLC
                GetImageKeyForAssay = Image_proteinchip
            Case ChipControl.ChipType.CT_LC_TAP_VALVE
                GetImageKeyForAssay = Image_diversilabchip
            Case ChipControl.ChipType.CT_ANALOG_TAP_VALVE
                GetImageKeyForAssay = Image_lipidchip
            Case ChipControl.ChipType.CT_LC_DMFIA_GEN1
                GetImageKeyForAssay = Image_proteinchip
            Case ChipControl.ChipType.CT_XDR1_ONLY
                GetImageKeyForAssay = Image_dnachip
            Case ChipControl.ChipType.CT_CAPCON_DMFIA
                GetImageKeyForAssay = Image_dnachip

            Case Else
                GetImageKeyForAssay = Image_dnachip

        End Select

    End Function

    Private Function ProcessStartRun(ByVal hconn As Integer) As Boolean

        'Summary: This procedure should be called by both toolbar and menu handlers
        'If hconn=0 then this function should use the currently selected instrument
        'Otherwise it should start the run for the independent instrument object
        'corresponding to hconn

        Dim blnReturn As Boolean
        Dim clsInstInfo As CInstPaneInfoClass
        Dim enumConfigStatus As modInstrumentUtility.enumInstConfigError
        Dim blnInDemoMode As Boolean
        Dim args() As Object
        Dim strDFName As String

        ' Any run-time error jumps to ErrorHandler. Leaving the Using block through that jump
        ' still disposes freezeObj.
        On Error GoTo ErrorHandler

        'Currently selected instrument
        If hconn = 0 Then
            clsInstInfo = m_clsCurrentInstPaneInfo
        Else
            clsInstInfo = GetInstPaneInfo(hconn)
        End If

        ' Every early Return inside the Using block disposes the FreezeUI object.
        Using freezeObj As New FreezeUI(m_ifcAgtUIFramework, m_ifcAgtUIContainer, m_lngContextCookie)

            If clsInstInfo Is Nothing Then Return False

            If clsInstInfo.IAssayPtr Is Nothing Then Return False
            ' Answering No starts the run with the changed assay as loaded. Answering Yes reloads
            ' it, and a failed reload ends with False.
            If clsInstInfo.AssayHasChanged Then
                If MessageBox.Show(String.Format("The currently loaded assay has been changed.{0}Do you want to reload?", Environment.NewLine), _
                        "2100 Expert", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    If Not ProcessOpenAssay(clsInstInfo, clsInstInfo.AssayFile) Then
                        MessageBox.Show("Failed to reload assay file!", "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return False
                    End If
                End If
            End If
            ' Any status other than INST_CONFIG_ERROR_NO is reported through
            ' HandleInstConfigError, and nothing is started.
            enumConfigStatus = m_clsInstUtils.CanStartRun(clsInstInfo)

            If enumConfigStatus <> modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_NO Then
                HandleInstConfigError(enumConfigStatus, clsInstInfo)
                Codesite.TraceError("Cannot start the run, invalid configration")
                Return False
            End If

            ' Cleared for the new run, so errors at levels 2 and 3 during it require
            ' acknowledgement in HandleInstError.
            clsInstInfo.IsManualStopRun = False

            ' The wait text and the freeze apply only when this connection's UI is shown. The
            ' hourglass lasts only while the freeze is applied.
            If IsCurrentConnectionUIAndContext(clsInstInfo.ConnectionHandle) Then
                m_ifcAgtUIFWInteraction.StatusBar.Text = "Please wait! starting run ..."
                'freeze the UI

                Using hg As New Hourglass
                    freezeObj.Freeze()
                    HandleEnableDisableTab(False, ContextTabConstants.TAB_DIAGNOSTICS)
                End Using
            End If

            ' Demo mode is read from the first chip's assay header. A missing chipset or chip
            ' raises an error and goes to ErrorHandler.
            blnInDemoMode = clsInstInfo.IAssayPtr.AgtVespucciDC.Chipset.Chips.First.AssayHeader.DemoMode

            'Assume, "demo" mode is still supposed to -connect- via the DAQ object
            '(network), but not actually connect to the controller.

            If (clsInstInfo.Port = 0 And blnInDemoMode And clsInstInfo.ConnectionHandle = NO_CONNECTION) Then
                HandleInitConnectionEvent(False)
            End If

            ' DataFile must be set before PrepareDCForRun and AddEntryRecovery, because the
            ' recovery entry records it.
            strDFName = m_clsInstUtils.GetDefaultDataFileName((clsInstInfo))
            If String.IsNullOrEmpty(strDFName) Then
                blnReturn = False
                Codesite.TraceError("Invalid data file name")
                ' This jump happens with no active error, so ErrorHandler shows no message but
                ' still runs the cleanup. The function returns False.
                GoTo ErrorHandler
            Else
                clsInstInfo.DataFile = strDFName
            End If

            blnReturn = PrepareDCForRun(clsInstInfo)

            If (Not blnReturn) Then
                ProcessStartRun = False
                Codesite.TraceError("Failed to prepare DC for run")
                GoTo ErrorHandler
            End If


            'Try switching to DaqRunning in Vespucci DC
            blnReturn = StartRun(clsInstInfo)
            If Not blnReturn Then
                ProcessStartRun = False
                GoTo ErrorHandler
            End If
            ' Only connected panes get a recovery entry. AddEntryRecovery adds its own port and
            ' demo checks.
            If clsInstInfo.ConnectionHandle > 0 Then
                AddEntryRecovery(clsInstInfo)
            End If
            ProcessStartRun = True
            m_ifcAgtUIFWInteraction.StatusBar.Text = " "

            ' The UI is unfrozen before the run-started notification. The notification goes out
            ' only when the started pane is the current one.
            freezeObj.UnFreeze()

            args = New Object(0) {}
            If m_clsCurrentInstPaneInfo.ConnectionHandle = clsInstInfo.ConnectionHandle Then
                m_ifcAgtUIContainer.NotifyUIComp(m_lngContextCookie, AgtVespucciEventTypes.eUIFW_EVENT_RUN_STARTED, args)
            End If
        End Using

    ' A successful start leaves here, so the cleanup below runs only on failure.
    Exit Function
ErrorHandler:
        ' Err.Number is nonzero only for a raised error. The deliberate jumps reach here silently.
        If Err.Number Then
            Codesite.TraceError(String.Format("Error {0} ({1}) in procedure ProcessStartRun of User Control ctrlInstContext", Err.Number, Err.Description))
            MessageBox.Show(Err.Description, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        ' These reset steps run on every failure path that reaches the handler.
        m_ifcAgtUIFWInteraction.StatusBar.Text = " "
        'Clean up appropriately
        m_blnIsIgnoreNodeClick = False
        'More cleanup
        StartRunErrorHandler(clsInstInfo)

    End Function
    Private Sub AddEntryRecovery(ByVal clsInstPaneInfo As CInstPaneInfoClass)

        Dim strCompleteEntries As String
        Dim blnInDemoMode As Boolean
        'with  extent entries 
        strCompleteEntries = Convert.ToString(GetRegistryValue("DefaultCrashRecoverySettings"))
        'memorize the original data file 
        ' we only add write to registry for HW insts.  

        blnInDemoMode = clsInstPaneInfo.IAssayPtr.AgtVespucciDC.Chipset.Chips.First.AssayHeader.DemoMode
        ' The DefaultPort test and the demo flag gate the write, but the entry records Port. For
        ' example, "A,3;" plus data file B on port 5 becomes "A,3;B,5;".
        If clsInstPaneInfo.DefaultPort > 0 And Not blnInDemoMode Then

            strCompleteEntries = String.Format("{0}{1},", strCompleteEntries, clsInstPaneInfo.DataFile)
            strCompleteEntries = String.Format("{0}{1};", strCompleteEntries, clsInstPaneInfo.Port)
            SetRegistryValue("DefaultCrashRecoverySettings", strCompleteEntries)
            'save user setting of default assay into registry
            Me.m_clsAppRegistry.SaveAll()
        End If
    End Sub

    Private Sub AddLogEntriesForRun(ByVal clsInstInfo As CInstPaneInfoClass)
        Dim strFWRevision As String = ""
        Dim strType As String = ""
        Dim strSerialNumber As String = ""
        Dim strModelName As String = ""
        Dim strProductNumber As String = ""

        Dim lngConnectionHandle As Integer = clsInstInfo.ConnectionHandle

        ' The detail lines are logged only for a real port. Each field becomes its own
        ' instrument-log item.
        If clsInstInfo.Port > 0 Then

            ' Only the second through sixth arguments are local variables. They are the strings
            ' written to the logbook below.
            m_ifcInstrumentState.GetDetails(lngConnectionHandle, _
                            String.Empty, strFWRevision, strType, _
                            strSerialNumber, strModelName, strProductNumber)
            'update logbook 
            AddLogItem(AgtLogObject.LogBook.LOGBOOK_Instrument_Log, enumRunLogItemType.enum_INSTRUMNET_INFO, lngConnectionHandle, Nothing, _
                        String.Format("Cartridge : {0}", m_clsInstUtils.GetCartridgeName(strType)), Nothing, Nothing, Nothing)
            AddLogItem(AgtLogObject.LogBook.LOGBOOK_Instrument_Log, enumRunLogItemType.enum_INSTRUMNET_INFO, lngConnectionHandle, Nothing, _
                       String.Format("Firmware  : {0}", strFWRevision), Nothing, Nothing, Nothing)
            AddLogItem(AgtLogObject.LogBook.LOGBOOK_Instrument_Log, enumRunLogItemType.enum_INSTRUMNET_INFO, lngConnectionHandle, Nothing, _
                      String.Format("Serial# : {0}", strSerialNumber), Nothing, Nothing, Nothing)
            AddLogItem(AgtLogObject.LogBook.LOGBOOK_Instrument_Log, enumRunLogItemType.enum_INSTRUMNET_INFO, lngConnectionHandle, Nothing, _
                       "Vendor : Agilent Technologies", Nothing, Nothing, Nothing)
            AddLogItem(AgtLogObject.LogBook.LOGBOOK_Instrument_Log, enumRunLogItemType.enum_INSTRUMNET_INFO, lngConnectionHandle, Nothing, _
                      String.Format("Name : {0}", strModelName), Nothing, Nothing, Nothing)
            AddLogItem(AgtLogObject.LogBook.LOGBOOK_Instrument_Log, enumRunLogItemType.enum_INSTRUMNET_INFO, lngConnectionHandle, Nothing, _
                      String.Format("Product Number : {0}", strProductNumber), Nothing, Nothing, Nothing)
        End If
        ' A blank item goes to both logbooks for every pane, demo ones included.
        AddLogItem(AgtLogObject.LogBook.LOGBOOK_Both, enumRunLogItemType.enum_INSTRUMNET_INFO, lngConnectionHandle, Nothing, " ", Nothing, Nothing, Nothing)

    End Sub
    Private Function OnAfterRunStart(ByVal clsInstInfo As CInstPaneInfoClass, ByVal ifcSignatureDOMNode As Interop.msxml4.IXMLDOMNode) As Boolean
        AddLogEntriesForRun(clsInstInfo)

        With clsInstInfo.IAssayPtr.AgtVespucciDC
            ' In secure mode transaction 3 is opened if needed, given a "Started Chip Run"
            ' comment, committed with the signature node and saved. Otherwise an open transaction
            ' is committed unsigned, saved and reopened, and a closed one is only saved.
            If m_ifcAppContext.IsSecureMode() Then
                If (Not (.TransactionStarted(3))) Then
                    .BeginTransaction(3, True)
                End If
                .BeginCommentBlock(3, "Started Chip Run")
                .EndCommentBlock(3)
                .CommitTransaction(3, ifcSignatureDOMNode)

                .Save()
            Else
                If .TransactionStarted(3) Then
                    .CommitTransaction(3, Nothing)
                    .Save()
                    .BeginTransaction(3, False)
                Else
                    .Save()
                End If
            End If
        End With

        'notify other ui components that a file has been started
        Dim arrOpens As System.Array
        ' One two-element array serves both updates. The add-file update receives {file, assay},
        ' and then slot 1 is replaced with UIFW_RUNNING for the run-state update.
        arrOpens = Array.CreateInstance(GetType(Object), 2)
        arrOpens(0) = clsInstInfo.DataFile
        arrOpens(1) = clsInstInfo.IAssayPtr

        m_ifcAppContext.Update(m_lngContextCookie, AgtVespucciEventTypes.eUIFW_EVENT_ADD_FILE_IN_DATACONTEXT, arrOpens)
        ' IsAnyOnGoingInstRun reports this flag for connected panes.
        clsInstInfo.IsOnGoingInstRun = True
        'disable AssayRun menu in DoRunTitleToolbar
        m_ifcAgtUIFWInteraction.Menu.Enable(55) = False
        arrOpens(0) = clsInstInfo.DataFile
        arrOpens(1) = AgtVespucciRunTypes.UIFW_RUNNING

        m_ifcAppContext.Update(m_lngContextCookie, AgtVespucciEventTypes.eUIFW_EVENT_UPDATE_FILE_RUN_STATE, arrOpens)
        With clsInstInfo
            If (.IAssayPtr.AgtVespucciDC.Chipset IsNot Nothing) Then

                With .IAssayPtr.AgtVespucciDC.Chipset

                    ' A chipset of Type 1 sets the real-time intersect on m_Assay, the context's
                    ' assay field, not on the pane's assay.
                    If .Type = 1 Then
                        'This should just be applied to the Analysis object
                        'and then it will self-record?
                        m_Assay.RealTimeAnalysisIntersect = AgtAssayManagement.AgtAnalysisIntersectType.AgtCircleNewTrace
                    End If
                End With

                ' Port 0 is stored as -1, and any other port as itself, so port 4 stores 4. A
                ' stored -1 fails AddEntryRecovery's DefaultPort > 0 test.
                .DefaultPort = CInt(IIf(.Port = 0, -1, .Port))
                .DefaultAssay = .AssayFile
            End If
        End With

        ' The diagnostics tab is disabled only when the started pane is the selected one.
        If clsInstInfo.ConnectionHandle = m_clsCurrentInstPaneInfo.ConnectionHandle Then
            DisableDiagTab(True)
        End If


        Return True
    End Function


End Class
