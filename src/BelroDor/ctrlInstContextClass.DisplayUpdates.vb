' Starts and stops instrument runs, tears down data-acquisition connections, and keeps the tree
' node, context bar, status bar, menus and progress bar in step with each instrument pane's run
' state. Every method works from a CInstPaneInfoClass, either passed in or the shared
' m_clsCurrentInstPaneInfo, and reads live state from m_ifcInstrumentState using that pane's
' ConnectionHandle. Context bar and status updates act only on the currently viewed pane, and
' UpdateContextBarEvent also does nothing unless this context is active. Tree node updates apply
' to any pane. Teardown runs in a fixed order: unadvise and terminate the connection in m_DAQ,
' reset the pane, redraw its node, then refresh the context bar and diagnostics tab when it was
' the current pane.
Option Strict Off
Option Explicit On

Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports System.ComponentModel
Imports System.IO

Partial Public NotInheritable Class ctrlInstContextClass
    Inherits System.Windows.Forms.UserControl

#Region "class level variable declarations"
    'application level
    'assay
    '

    'defines the instrument node

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Returns True only when the DAQ run and OnAfterRunStart both succeed. A missing assay or a
    ''' veto from OnBeforeRunStart returns False without logging or a message. Errors from setup
    ''' through m_clsAssayInstrument.StartRun are caught at ErrHandler. Errors after that are sent
    ''' to StartRunErr, which shows them and re-raises them to the caller.
    ''' </summary>
    Private Function StartRun(ByVal clsInstInfo As CInstPaneInfoClass) As Boolean
        On Error GoTo ErrHandler

        Dim strErrDescription As String

        Dim ifcXmlDOM As MSXML2.IXMLDOMNode = Nothing

        If clsInstInfo.IAssayPtr Is Nothing Then
            Codesite.TraceError("ctrlInstContext::StartRun - clsInstInfo.IAssayPtr Is Nothing")
            Exit Function
        End If

        'allow the user to modify the method before the run begins...either via e-ticket, notes...etc
        If Not OnBeforeRunStart(clsInstInfo, ifcXmlDOM) Then
            Exit Function
        End If

        '--------------- Establish the current assay
        m_Assay = clsInstInfo.IAssayPtr
        m_clsAssayInstrument = m_Assay.AssayInstrument
        ' The run flag is set before the commit and the DAQ call, so a failure in either must
        ' clear it again; ErrHandler does this.
        clsInstInfo.IsOnGoingInstRun = True
        m_Assay.AgtVespucciDC.CommitTransaction(3, ifcXmlDOM) ' saving  e-tickets/notes

        Call m_clsAssayInstrument.StartRun(m_DAQ, clsInstInfo.ConnectionHandle, clsInstInfo.DataFile)

        ' Redirects later errors so that one raised by OnAfterRunStart does not re-enter the
        ' start-failure cleanup. On success, execution falls through into ErrHandler with
        ' Err.Number at 0 and continues to OnAfterRunStart.
        On Error GoTo StartRunErr
ErrHandler:
        If Err.Number <> 0 Then
            strErrDescription = Err.Description
            ' A failed start is logged to the instrument log, treated as a completed run through
            ' HandleRunComplete, and then reported to the user, in that order.
            clsInstInfo.IsOnGoingInstRun = False
            StartRun = False
            Codesite.TraceError("StartRun failed, code=0x" & Hex$(Err.Number) & Environment.NewLine & "(" & Err.Description & ")")
            AddLogItem(AgtLogObject.LogBook.LOGBOOK_Instrument_Log, enumRunLogItemType.enum_ERROR_IN_STARING_RUN, _
                clsInstInfo.ConnectionHandle, , strErrDescription)
            HandleRunComplete(clsInstInfo.ConnectionHandle)
            MessageBox.Show(strErrDescription, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Exit Function
        End If

        OnAfterRunStart(clsInstInfo, ifcXmlDOM)
        StartRun = True
        Exit Function

StartRunErr:
        StartRun = False
        Select Case Err.Number
            Case 0
                Exit Function
            Case Else
                Codesite.TraceError("Error " & Err.Number & " (" & Err.Description & ") in procedure StartRun of User Control ctrlInstContext")
                MessageBox.Show(Err.Description, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Err.Raise(Err.Number, Err.Source, Err.Description, Err.HelpContext, Err.HelpContext)
        End Select

    End Function

    ''' <summary>
    ''' Skips panes with no positive handle, panes whose run is still in progress, and instruments
    ''' that are downloading firmware. Those connections survive this sweep.
    ''' </summary>
    Private Sub TerminateAllConnections()
        'terminate all connections from the DAQ

        Dim clsInstPaneInfo As CInstPaneInfoClass
        Dim lngConnHandle As Integer

        For Each clsInstPaneInfo In m_collInstrumentInfo.Values
            lngConnHandle = clsInstPaneInfo.ConnectionHandle
            If lngConnHandle > 0 Then
                If (Not clsInstPaneInfo.IsOnGoingInstRun) And (m_ifcInstrumentState.GetRunState(clsInstPaneInfo.ConnectionHandle) _
                    <> DataAcqServer.DAQS_RUN_STATE.DAQS_DOWNLOADING_FIRMWARE) Then
                    TerminateConnection(clsInstPaneInfo)
                End If
            End If
        Next
    End Sub

    Private Sub TerminateConnection(ByVal clsInstInfo As CInstPaneInfoClass)
        Dim vntParam(0) As Object
        Dim vntFreePorts() As Object

        Dim blnIsCurrentInstPane As Boolean

        With clsInstInfo
            ' The NO_CONNECTION test keeps two unconnected panes from matching each other as the
            ' current pane.
            blnIsCurrentInstPane = (.ConnectionHandle = m_clsCurrentInstPaneInfo.ConnectionHandle) And (.ConnectionHandle <> NO_CONNECTION)
            'if we're terminating a current connection and we're in single instrument view, then tell the single instrument
            'UI comp to release the display of the data.
            If blnIsCurrentInstPane Then
                ' The single-instrument UI component is told to release its data display before
                ' the connection disappears. This happens only when it is the default component,
                ' single mode is active and this context is current.
                If (m_blnIsCurrentContext) And (m_lngDisplayMode = TALLALOR_SINGLE_MODE) And (StrComp(m_strDefaultUIComp, "agtuicompsingleinstrument.agtsingleinst", vbTextCompare) = 0) Then
                    Call m_ifcAgtUIContainer.NotifyUIComp(m_lngContextCookie, AgtVespucciEventTypes.eUIFW_EVENT_IC_TERMINATING_CONNECTION, vntParam)
                End If
            End If

            'terminate the connection
            Call m_DAQ.UnAdvise(.ConnectionHandle, Me)
            ' Unadvise runs first, so no more DAQ events reach this control for a handle that is
            ' being terminated.
            Call m_DAQ.TerminateConnection(.ConnectionHandle)
            Call .Reset()
            ' The node image depends on whether the pane's assay is in demo mode: demo assays get
            ' the offline-demo image and everything else gets the plain offline image.
            If Not .TreeNode Is Nothing Then
                If Not clsInstInfo.IAssayPtr Is Nothing Then
                    If clsInstInfo.IAssayPtr.AgtVespucciDC.Chipset.Chips.First().AssayHeader.DemoMode() Then
                        Call UpdateInstNodeImage(clsInstInfo, DataAcqServer.DAQS_RUN_STATE.DAQS_RUN_OFFLINE_DEMO)
                    Else
                        Call UpdateInstNodeImage(clsInstInfo, DataAcqServer.DAQS_RUN_STATE.DAQS_OFFLINE)
                    End If
                Else
                    Call UpdateInstNodeImage(clsInstInfo, DataAcqServer.DAQS_RUN_STATE.DAQS_OFFLINE)
                End If

                ' Only the demo node (port 0) reads "Demo"; others keep the text that
                ' UpdateInstNodeImage has just written.
                If .Port = 0 Then .TreeNode(VisibleTextColumn.AbsoluteIndex) = "Demo"
            End If
            ' The status bar and context bar are refreshed only when the terminated pane is the
            ' one on display.
            If blnIsCurrentInstPane Then
                Call UpdateStatusBarText(DataAcqServer.DAQS_RUN_STATE.DAQS_OFFLINE)
                Call UpdateContextBarText()
                Call UpdateContextBarEvent(DataAcqServer.DAQS_RUN_STATE.DAQS_OFFLINE)
                'terminating the current instrument handle
                'if not on diagnostic tab, disable it
                If DisableDiagTab(True) Then
                    If StrComp(m_strDefaultUIComp, "agtuicompinstrdiag.agtinstrdiag", vbTextCompare) = 0 Then
                        'set focus back to the instrument node
                        Call ProcessTreeNodeClick(Me.instrumentsTree.FocusedNode)
                    Else
                        Dim lngFreePorts() As Integer
                        'must notify the current UI component connection about the free ports
                        Call GetFreePorts(lngFreePorts)
                        vntFreePorts = New Object(0) {}
                        vntFreePorts(0) = Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(lngFreePorts)
                        Call m_ifcAgtUIContainer.SendEventToUIComp("agtuicompsingleinstrument.agtsingleinst", m_lngContextCookie, AgtVespucciEventTypes.eUIFW_EVENT_RESET_UI_CONNECTION_TERMINATED, vntFreePorts)
                    End If
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Sets the context bar event for the current pane. A pending instrument error takes priority
    ''' over lngRunState. Errors 1537 and 559 are skipped unless blnNoIgnorance is True, and a
    ''' skipped error leaves the context bar unchanged. For example, a severity 2 error while the
    ''' run state is not RUNNING also sets nothing.
    ''' </summary>
    Private Sub UpdateContextBarEvent(ByVal lngRunState As DataAcqServer.DAQS_RUN_STATE, _
    Optional ByVal lngHelpID As Integer = 0, Optional ByRef blnNoIgnorance As Boolean = False)

        Dim blnFlag As Boolean
        Dim lngErrorNum As Integer
        Dim lngErrorSev As Integer
        Dim lngEventLevel As AgtUIFramework.AgtEventLevel

        Dim strErrDesc As String
        Dim strStatusMessage As String
        Dim strTooltipMsg As String

        strErrDesc = ""
        strStatusMessage = ""
        strTooltipMsg = ""

        'update the context bar event state based on the passed in run state
        ' only do this when the user is viewing this instrument and it is a active context
        If Not m_blnIsCurrentContext Then
            Exit Sub
        End If

        ' With no connection, the event is cleared to no level with help ID -1, and any lngHelpID
        ' passed in is ignored.
        If m_clsCurrentInstPaneInfo.ConnectionHandle = NO_CONNECTION Then
            m_ifcAgtUIFWInteraction.ContextBar.SetEventState(AgtUIFramework.AgtEventLevel.AGTEV_NOLEVEL, "", "", -1)
            Exit Sub
        End If

        blnFlag = m_ifcInstrumentState.GetErrorState(m_clsCurrentInstPaneInfo.ConnectionHandle, lngErrorNum, lngErrorSev, strErrDesc)
        If blnFlag Then
            blnFlag = False
            Select Case lngErrorNum
                Case 1537, 559
                    'do nothing...already given warning.

                Case Else
                    blnFlag = True
            End Select

            If blnNoIgnorance Or blnFlag Then
                ' Severity 1 is shown as normal and severity 2 as a warning only during a run. Any
                ' other severity, including 0, is shown as an error.
                Select Case lngErrorSev
                    Case 1
                        m_ifcAgtUIFWInteraction.ContextBar.SetEventState(AgtUIFramework.AgtEventLevel.AGTEV_NORMAL, strErrDesc, strErrDesc, lngHelpID)
                    Case 2
                        If m_ifcInstrumentState.GetRunState(m_clsCurrentInstPaneInfo.ConnectionHandle) = DataAcqServer.DAQS_RUN_STATE.DAQS_RUNNING Then
                            m_ifcAgtUIFWInteraction.ContextBar.SetEventState(AgtUIFramework.AgtEventLevel.AGTEV_WARNING, strErrDesc, strErrDesc, lngHelpID)
                        End If
                    Case Else
                        m_ifcAgtUIFWInteraction.ContextBar.SetEventState(AgtUIFramework.AgtEventLevel.AGTEV_ERROR, strErrDesc, strErrDesc, lngHelpID)
                End Select
            End If
        Else
            ' With no error pending, the message comes from the run state. ONLINE, STOPPING and
            ' INITIALIZING show text only when the handle is positive. The offline demo state sets
            ' nothing in its own branch, but the call below still runs with the level left at its
            ' default value and empty strings.
            Select Case lngRunState
                Case DataAcqServer.DAQS_RUN_STATE.DAQS_DOWNLOADING_FIRMWARE
                    lngEventLevel = AgtUIFramework.AgtEventLevel.AGTEV_NORMAL
                    strStatusMessage = "Downloading Firmware ..."
                    ' Only the firmware file name is shown. For example, a DownloadedFW path of
                    ' C:\fw\x.bin gives the tooltip Downloading Firmware "x.bin"...
                    strTooltipMsg = "Downloading Firmware """ & Path.GetFileName(m_clsCurrentInstPaneInfo.DownloadedFW) & """..."

                Case DataAcqServer.DAQS_RUN_STATE.DAQS_COMPLETED
                    lngEventLevel = AgtUIFramework.AgtEventLevel.AGTEV_NORMAL
                    strStatusMessage = "Run Complete"
                    strTooltipMsg = "Successfully completed run"
                Case DataAcqServer.DAQS_RUN_STATE.DAQS_ABORTED
                    lngEventLevel = AgtUIFramework.AgtEventLevel.AGTEV_ERROR
                    strStatusMessage = "Run aborted"
                    strTooltipMsg = "Run has been aborted"
                Case DataAcqServer.DAQS_RUN_STATE.DAQS_RUNNING
                    lngEventLevel = AgtUIFramework.AgtEventLevel.AGTEV_NORMAL
                    strStatusMessage = "Running"
                    strTooltipMsg = "Running"
                Case DataAcqServer.DAQS_RUN_STATE.DAQS_ONLINE, DataAcqServer.DAQS_RUN_STATE.DAQS_RUN_STOPPING
                    If m_clsCurrentInstPaneInfo.ConnectionHandle > 0 Then
                        lngEventLevel = AgtUIFramework.AgtEventLevel.AGTEV_NORMAL
                        strStatusMessage = "Online"
                        strTooltipMsg = "Instrument Online at COM " & m_clsCurrentInstPaneInfo.Port
                    Else
                        lngEventLevel = AgtUIFramework.AgtEventLevel.AGTEV_NOLEVEL
                        strStatusMessage = ""
                        strTooltipMsg = strStatusMessage
                    End If
                Case DataAcqServer.DAQS_RUN_STATE.DAQS_RUN_OFFLINE_DEMO
                    ' Do nothing

                Case DataAcqServer.DAQS_RUN_STATE.DAQS_INITIALIZING
                    If m_clsCurrentInstPaneInfo.ConnectionHandle > 0 Then
                        lngEventLevel = AgtUIFramework.AgtEventLevel.AGTEV_NORMAL
                        strStatusMessage = "Connecting to instrument ..."
                        strTooltipMsg = "Connecting to instrument at COM " & m_clsCurrentInstPaneInfo.Port
                    Else
                        lngEventLevel = AgtUIFramework.AgtEventLevel.AGTEV_NOLEVEL
                        strStatusMessage = ""
                        strTooltipMsg = strStatusMessage
                    End If
                Case Else
                    lngEventLevel = AgtUIFramework.AgtEventLevel.AGTEV_NOLEVEL
                    strStatusMessage = ""
                    strTooltipMsg = ""

            End Select
            m_ifcAgtUIFWInteraction.ContextBar.SetEventState(lngEventLevel, strStatusMessage, strTooltipMsg, lngHelpID)
        End If

    End Sub
    ''' <summary>
    ''' Builds the context bar label from the current pane and its assay title, and returns early
    ''' when either is missing. It also restores the pane's saved context bar event, and in secure
    ''' mode sets the document release status.
    ''' </summary>
    Private Sub UpdateContextBarText()
        Dim strContext As String
        Dim strAssayTitle As String
        Dim strStatus As String
        Dim strInstName As String

        Dim blnIsReleasedForUse As Boolean ' flag is based on the method's workflow level

        Dim ifcVespucciDC As AgtDataContainer.IAgtVespucciDC

        strContext = ""
        strAssayTitle = ""
        strInstName = ""
        strStatus = ""

        If m_clsCurrentInstPaneInfo Is Nothing Then
            Exit Sub
        End If
        If m_clsCurrentInstPaneInfo.IAssayPtr Is Nothing Then
            Exit Sub
        End If

        strAssayTitle = m_clsCurrentInstPaneInfo.IAssayPtr.AgtVespucciDC.Chipset.Chips.First().AssayHeader.Title()


        ' The demo pane (port 0) is labelled "Demo - <title>". A connected pane uses the
        ' instrument name that GetDetails writes to strContext. If that name is empty, the label
        ' stays empty rather than showing only the title.
        If (m_clsCurrentInstPaneInfo.Port = 0) Then
            strInstName = "Demo"
            strInstName = strInstName & " - " & strAssayTitle
        ElseIf m_clsCurrentInstPaneInfo.ConnectionHandle > 0 Then
            Call m_ifcInstrumentState.GetDetails(m_clsCurrentInstPaneInfo.ConnectionHandle, _
                "", "", "", strContext, "", "")
            strInstName = strContext
            If Not String.IsNullOrEmpty(strInstName) Then
                strInstName = strInstName & " - " & strAssayTitle
            End If
        End If

        ' A saved event state on the pane is pushed back to the context bar, so switching panes
        ' restores that pane's last event. A saved no-level state leaves the bar as it is.
        If m_clsCurrentInstPaneInfo.ContextBarEventState.Level <> AgtUIFramework.AgtEventLevel.AGTEV_NOLEVEL Then
            With m_ifcAppContext.UIFWInteraction.ContextBar
                Call .SetEventState(m_clsCurrentInstPaneInfo.ContextBarEventState.Level, m_clsCurrentInstPaneInfo.ContextBarEventState.Description, m_clsCurrentInstPaneInfo.ContextBarEventState.Tooltip, m_clsCurrentInstPaneInfo.ContextBarEventState.HelpId)
            End With
        End If

        m_ifcAgtUIFWInteraction.ContextBar.Context = strInstName

        ' In secure mode, DocumentState is always written. It is empty unless the assay has a last
        ' version above 0 and the display is in single mode.
        If m_ifcAppContext.IsSecureMode Then
            If Not m_clsCurrentInstPaneInfo.IAssayPtr Is Nothing Then
                ifcVespucciDC = m_clsCurrentInstPaneInfo.IAssayPtr
                If ifcVespucciDC.LastVersion > 0 And m_lngDisplayMode = TALLALOR_SINGLE_MODE Then
                    'do not apply state if user is restricted and the method has not been released for use
                    blnIsReleasedForUse = (ifcVespucciDC.Chipset.Method().CurrentWorkflowLevelID <> "B58C0EC662DC48b8ABFCD7755016B679")
                    ' For example, version 2 with a last version of 5 gives "Released for Use
                    ' (Version 2 of 5)".
                    strStatus = IIf(blnIsReleasedForUse, "Released for Use", "Not Released for Use") & " (Version " & ifcVespucciDC.Version & " of " & ifcVespucciDC.LastVersion & ")"
                End If
            End If
            m_ifcAgtUIFWInteraction.ContextBar.DocumentState = strStatus
        End If

    End Sub

    ''' <summary>
    ''' Redraws one pane's tree node from a run state: the image key, the visible text and the bold
    ''' flag. It applies to any pane, not only the current one.
    ''' </summary>
    Private Sub UpdateInstNodeImage(ByVal clsInstPaneInfo As CInstPaneInfoClass, _
                                    ByRef lngRunState As DataAcqServer.DAQS_RUN_STATE)

        Dim lngImageType As Integer
        Dim blnBold As Boolean
        Dim strVisText As String
        Dim lngKey As Integer
        Dim lngImageKey As Integer
        Dim ifcTreeNode As TreeListNode
        Dim lngConnHandle As Integer

        If clsInstPaneInfo Is Nothing Then Exit Sub
        ' First update the contextbar text and image
        lngConnHandle = clsInstPaneInfo.ConnectionHandle
        If lngConnHandle > 0 Then
            Call m_ifcInstrumentState.GetDetails(lngConnHandle, "", "", _
                "", "", "", "")
        End If

        'Determine the appropriate image type for the assay
        lngImageType = -1
        ' These run states draw the image from the assay's chipset, so the method returns without
        ' changing the node when the pane has no assay or no data container. For all other states,
        ' lngImageType stays -1.
        If lngRunState = DataAcqServer.DAQS_RUN_STATE.DAQS_RUN_OFFLINE_DEMO Or _
            lngRunState = DataAcqServer.DAQS_RUN_STATE.DAQS_COMPLETED Or _
            lngRunState = DataAcqServer.DAQS_RUN_STATE.DAQS_DOWNLOADING_FIRMWARE Or _
            lngRunState = DataAcqServer.DAQS_RUN_STATE.DAQS_RUN_ANALYZING Or _
            lngRunState = DataAcqServer.DAQS_RUN_STATE.DAQS_RUNNING Then

            If Not clsInstPaneInfo.IAssayPtr Is Nothing Then
                If Not clsInstPaneInfo.IAssayPtr.AgtVespucciDC Is Nothing Then
                    lngImageType = GetImageKeyForAssay(clsInstPaneInfo.IAssayPtr.AgtVespucciDC.Chipset)
                Else
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
        End If


        lngKey = -1
        ifcTreeNode = clsInstPaneInfo.TreeNode
        ' The node's key column is read before SetImageKey changes it. It is used below for the
        ' default "Instrument n" label.
        lngImageKey = CInt(ifcTreeNode(KeyColumn.AbsoluteIndex))
        ' lngKey stays -1 when the state has no case, such as DOWNLOADING_FIRMWARE. It also stays
        ' -1 when a case needs a positive handle and the handle is 0 or less.
        Select Case lngRunState
            Case DataAcqServer.DAQS_RUN_STATE.DAQS_OFFLINE
                lngKey = Image_offline
            Case DataAcqServer.DAQS_RUN_STATE.DAQS_ONLINE, DataAcqServer.DAQS_RUN_STATE.DAQS_RUN_STOPPING
                If lngConnHandle > 0 Then
                    lngKey = Image_online
                End If
            Case DataAcqServer.DAQS_RUN_STATE.DAQS_CHIP_DETECTED
                If lngConnHandle > 0 Then
                    lngKey = 0
                End If
            Case DataAcqServer.DAQS_RUN_STATE.DAQS_INITIALIZING
                If lngConnHandle > 0 Then
                    lngKey = Image_Inst
                End If
            Case DataAcqServer.DAQS_RUN_STATE.DAQS_RUN_OFFLINE_DEMO 'enmDAQS_RUN_OFFLINE_DEMO
                lngKey = lngImageType
            Case DataAcqServer.DAQS_RUN_STATE.DAQS_RUN_ANALYZING, DataAcqServer.DAQS_RUN_STATE.DAQS_RUNNING
                lngKey = lngImageType ' INST_ANALYZING
                blnBold = True
            ' For an aborted run on a live handle, an open lid takes priority over a detected
            ' chip. A negative handle, the offline or cached state, uses the assay image type, and
            ' a handle of 0 leaves the key at -1.
            Case DataAcqServer.DAQS_RUN_STATE.DAQS_ABORTED
                If lngConnHandle > 0 Then
                    If m_clsInstUtils.IsLidOpen(lngConnHandle) Then
                        lngKey = Image_lidopen
                    ElseIf m_clsInstUtils.IsChipDetected(lngConnHandle) Then
                        lngKey = lngImageType
                    Else
                        lngKey = Image_online
                    End If
                ElseIf lngConnHandle < 0 Then
                    lngKey = lngImageType
                End If
            Case DataAcqServer.DAQS_RUN_STATE.DAQS_COMPLETED
                lngKey = lngImageType
        End Select
        Call SetImageKey(ifcTreeNode, lngKey)

        ' The demo pane is always called "Demo" and a connected pane keeps its current text. An
        ' unconnected pane is renamed from its key: key 2 gives "Instrument 3".
        If clsInstPaneInfo.Port = 0 Then
            strVisText = "Demo"
        ElseIf lngConnHandle > 0 Then
            strVisText = CStr(ifcTreeNode(VisibleTextColumn.AbsoluteIndex))
        Else
            strVisText = "Instrument " & lngImageKey + 1
        End If
        ' During a run or analysis, the data file name is appended and the node is drawn bold. For
        ' example, a data file of C:\data\run1.dat on the demo pane gives "Demo: run1.dat".
        If lngRunState = DataAcqServer.DAQS_RUN_STATE.DAQS_RUNNING Or lngRunState = DataAcqServer.DAQS_RUN_STATE.DAQS_RUN_ANALYZING Then
            strVisText &= ": " & Path.GetFileName(clsInstPaneInfo.DataFile)
            blnBold = True
        End If

        ifcTreeNode(VisibleTextColumn.AbsoluteIndex) = strVisText
        ifcTreeNode(BoldFontColumn.AbsoluteIndex) = blnBold
    End Sub

    ''' <summary>
    ''' When the diagnostics component is current, the single-view and grid-view items are hidden.
    ''' Their check marks always follow m_lngDisplayMode, so at most one of them is checked.
    ''' </summary>
    Private Sub UpdateMenuItems()
        Dim ifcMenu As AgtUIFramework.IAgtMenu
        ifcMenu = m_ifcAgtUIFWInteraction.Menu
        If StrComp(m_strCurrentProgId, "agtuicompinstrdiag.agtinstrdiag", vbTextCompare) = 0 Then
            ifcMenu.Visible(TALLALOR_CONTEXT_MENU_ITEM_SINGLEVIEW) = False
            ifcMenu.Visible(TALLALOR_COMPONENT_MENU_ITEM_GRIDVIEW) = False
        Else
            ifcMenu.Visible(TALLALOR_CONTEXT_MENU_ITEM_SINGLEVIEW) = True
            ifcMenu.Visible(TALLALOR_COMPONENT_MENU_ITEM_GRIDVIEW) = True
        End If
        ifcMenu.Checked(TALLALOR_CONTEXT_MENU_ITEM_SINGLEVIEW) = CBool(m_lngDisplayMode = TALLALOR_SINGLE_MODE)
        ifcMenu.Checked(TALLALOR_COMPONENT_MENU_ITEM_GRIDVIEW) = CBool(m_lngDisplayMode = TALLALOR_GRID_MODE)

        ifcMenu = Nothing

    End Sub

    ''' <summary>
    ''' Fills recent-file menu slots 1 to 5 from the registry values RecentAssay1 to RecentAssay5.
    ''' Each caption is truncated to 40 characters by TruncatePath, and the tooltip keeps the full
    ''' path. An empty value hides its slot. For example, an empty RecentAssay3 hides slot
    ''' RECENTFILE1 + 2.
    ''' </summary>
    Private Sub UpdateMenuRecentFileList()
        Dim strItemCaption As String
        Dim i As Integer
        Dim ifcAgtMenu As AgtUIFramework.IAgtMenu

        ifcAgtMenu = m_ifcAgtUIFWInteraction.Menu

        With ifcAgtMenu
            For i = 1 To 5
                strItemCaption = System.Convert.ToString(GetRegistryValue(String.Format("{0}{1}", "RecentAssay", i)))
                If Not String.IsNullOrEmpty(strItemCaption) Then
                    .Caption(AGT_UI_FW_MENU_ITEM_RECENTFILE1 + (i - 1)) = TruncatePath(strItemCaption, 40)
                    .ToolTipText(AGT_UI_FW_MENU_ITEM_RECENTFILE1 + (i - 1)) = strItemCaption
                    .Visible(AGT_UI_FW_MENU_ITEM_RECENTFILE1 + (i - 1)) = True
                Else
                    .Visible(AGT_UI_FW_MENU_ITEM_RECENTFILE1 + (i - 1)) = False
                End If
            Next

            'make sure all other items are invisible
            For i = 6 To 10
                ' Slots 6 to 10 are hidden unconditionally, so at most five recent files are ever
                ' shown.
                .Visible(AGT_UI_FW_MENU_ITEM_RECENTFILE1 + (i - 1)) = False
            Next
        End With

    End Sub


    ''' <summary>
    ''' Called when node select is changed.  
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateUIOnNodeChange()
        'clear the UI
        Dim lngRunState As Integer

        ' The UI is cleared and the menus refreshed even when no pane is selected. The context
        ' bar, diagnostics tab and run-state displays are updated only when a pane is selected.
        ClearUI()

        'update the UI
        Call UpdateMenuItems()

        If m_clsCurrentInstPaneInfo Is Nothing Then
            Exit Sub
        End If

        'update the context bar
        Call UpdateContextBarText()

        'update the diagnostics tab
        Call DisableDiagTab(True)

        'no run is going on...hence the state
        If m_clsCurrentInstPaneInfo.Port = 0 Then
            'demo mode
            m_ifcAgtUIFWInteraction.StatusBar.InstrumentState = "Offline (Demo Mode)"
        End If

        ' Unconnected panes stop here, so they get no run-state status or progress update.
        If m_clsCurrentInstPaneInfo.ConnectionHandle <> NO_CONNECTION Then
            lngRunState = m_ifcInstrumentState.GetRunState(m_clsCurrentInstPaneInfo.ConnectionHandle)

            'in this context we don't care about the terminating states...which are handled in another function
            If lngRunState = DataAcqServer.DAQS_RUN_STATE.DAQS_ABORTED Or lngRunState = DataAcqServer.DAQS_RUN_STATE.DAQS_COMPLETED Then
                Exit Sub
            End If

            'update the status bar and context bar for the appropriate run state
            Call UpdateContextBarEvent(lngRunState)

            Call UpdateStatusBarText(lngRunState)

            If Not m_clsCurrentInstPaneInfo.IAssayPtr Is Nothing Then
                If lngRunState <> DataAcqServer.DAQS_RUN_STATE.DAQS_ABORTED Then
                    ' Sample progress is refreshed only for panes with an assay, using the well
                    ' the assay reports as currently acquiring.
                    Call UpdateUIOnSampleChange(lngRunState, m_clsCurrentInstPaneInfo.IAssayPtr.WellIDAcquiring)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns True only when a stop request was sent to the DAQ. A cancelled e-signature, a No
    ''' answer, or the connected-but-idle case all return False.
    ''' </summary>
    Private Function HandleStopRun() As Boolean

        Dim ifcVersionInfo As Interop.ObvaLin.DCVersionInfo
        Dim ifcDOMNode As MSXML2.IXMLDOMNode
        Dim ifcSignDOMNode As MSXML2.IXMLDOMNode = Nothing
        Dim booRetVal As Boolean
        Dim ifcESigDiag As AgtESigDialog.CAgtESigDialog
        Dim lngResult As System.Windows.Forms.DialogResult
        Dim vntParam() As Object
        'get the ESig from user.
        If m_ifcAppContext.IsSecureMode Then
            ifcVersionInfo = New Interop.ObvaLin.DCVersionInfoClass
            ifcDOMNode = ifcVersionInfo.GetChangesForAbortRun()

            ifcESigDiag = New AgtESigDialog.CAgtESigDialogClass
            Call ifcESigDiag.Init(m_clsAppRegistry)

            ' In secure mode, a signature is required before stopping. A successful signature node
            ' is kept in m_ifcSignatureDOMNode for later use, while a cancel leaves it unchanged.
            booRetVal = ifcESigDiag.Show(ifcDOMNode, m_ifcAppContext.CurrentUserInfo, ifcSignDOMNode, _
                AgtESigDialog.ESIG_MEANING.ESIG_MEANING_STARTRUN_COMPLETE, False)

            ' Lets pending window messages be processed after the dialog closes and before the
            ' stop proceeds.
            System.Windows.Forms.Application.DoEvents()

            If Not booRetVal Then
                Exit Function
            End If
            m_ifcSignatureDOMNode = ifcSignDOMNode
        Else
            lngResult = MessageBox.Show("Are you sure you want to stop the run?", _
                "2100 Expert", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If lngResult = Windows.Forms.DialogResult.No Then
                Exit Function
            End If
        End If

        'if not running then raise setting change to notify the single inst view to show the appropriate UI.
        If m_clsCurrentInstPaneInfo.ConnectionHandle <> NO_CONNECTION AndAlso Not m_clsCurrentInstPaneInfo.IsOnGoingInstRun Then
            ReDim vntParam(0)
            vntParam(0) = True
            Call m_ifcAppContext.Update(m_lngContextCookie, AgtVespucciEventTypes.eUIFW_EVENT_ENABLE_START_BUTTON, vntParam)
        Else
            'freezes and unfreezes (FreezeUI uses IDisposable)
            Using clsFreezeUI As New FreezeUI(m_ifcAgtUIFramework, m_ifcAgtUIContainer, m_lngContextCookie)
                clsFreezeUI.Freeze()
                'first terminate the
                '1) thread...done with call to stopmonitorstate function
                '2) connection to DAQ
                m_clsCurrentInstPaneInfo.IsManualStopRun = True
                Call m_DAQ.StopRun(m_clsCurrentInstPaneInfo.ConnectionHandle)
                HandleStopRun = True
            End Using
        End If
    End Function

    ''' <summary>
    ''' Called after a failed start. Only panes with a negative handle are terminated. The
    ''' diagnostics tab is then enabled exactly when m_clsInstFeature allows it, because booIsLaunch
    ''' is always True here.
    ''' </summary>
    Private Sub StartRunErrorHandler(ByRef clsInstPaneInfo As CInstPaneInfoClass)
        Dim booIsLaunch As Boolean

        'error occured starting the run disable the diagnostic tab if enabled
        booIsLaunch = True
        If clsInstPaneInfo Is Nothing Then
            Exit Sub
        End If
        If clsInstPaneInfo.ConnectionHandle < 0 Then
            'terminate if we're in the offline/cached state => too late to try to recover, we should just abort
            Call TerminateConnection(clsInstPaneInfo)
        End If
        Call HandleEnableDisableTab(booIsLaunch And m_clsInstFeature.CanSeeDiagnosticsTab(), ContextTabConstants.TAB_DIAGNOSTICS)
    End Sub


    ''' <summary>
    ''' Sets the context bar chip image and the progress bar from the well being acquired. Each well
    ''' counts for 2 progress steps, and the value sits at the odd midpoint of the current well. A
    ''' well ID of -1 exits unless the run is complete, in which case it is treated as the well
    ''' after the last one.
    ''' </summary>
    Private Sub UpdateUIOnSampleChange(ByVal lngRunState As DataAcqServer.DAQS_RUN_STATE, ByVal lngWellID As Object)
        Dim strWellLabel As String
        Dim lngTotalChips As Integer
        Dim lngTotalWells As Integer
        Dim ifcChip As AgtDataContainer.IChip
        Dim enmTypeConstants As AgtDataContainer.TypeConstants

        'here we need to set the progress bar upper limit
        ifcChip = m_clsCurrentInstPaneInfo.IAssayPtr.AgtVespucciDC.Chipset.Chips().First()
        lngTotalWells = ifcChip.AssayBody.DAAssaySetpoints.DAMAssayInfoCommon.CustomMeasureNumOfChannels()

        If lngWellID = -1 And lngRunState = DataAcqServer.DAQS_RUN_STATE.DAQS_COMPLETED Then 'enmDAQS_RUN_COMPLETE  ' for protein assays special hack
            lngWellID = lngTotalWells
        ElseIf lngWellID = -1 Then
            Exit Sub
        End If

        enmTypeConstants = ifcChip.AssayHeader.Type()

        ' TYPE_MO assays count as one chip and all others as two. Two-chip assays may add one
        ' extra progress well, and their last sample is labelled "L".
        lngTotalChips = IIf(enmTypeConstants = AgtDataContainer.TypeConstants.TYPE_MO, 1, 2)

        'for protein assays there is that 11th well
        strWellLabel = System.Convert.ToString(lngWellID + 1)
        If lngTotalChips = 2 Then
            If lngTotalWells <= ifcChip.Files.First().Samples.Count Then
                lngTotalWells = lngTotalWells + 1
            End If
            ' The last sample's ID is set to -1, so the +2 below makes it 1 and the progress value
            ' becomes 1.
            If (lngWellID + 1) = ifcChip.Files.First().Samples.Count Then
                strWellLabel = "L"
                lngWellID = -1
            End If
        End If

        'show the next sample since the previous sample is done.
        Call m_ifcAgtUIFWInteraction.ContextBar.SetChipImage(lngTotalChips, strWellLabel, True)

        ' Worked example with one chip and 12 wells: well ID 3 is shown as "4", becomes 4, and
        ' gives a Max of 24 and a Value of (4 - 1) * 2 + 1 = 7. For two chips, well ID 3 becomes 5
        ' and gives a Value of 9.
        If lngTotalChips = 2 Then
            lngWellID = lngWellID + 2
        ElseIf lngTotalChips = 1 Then
            lngWellID = lngWellID + 1
        End If

        With m_ifcAgtUIFWInteraction.ProgressBar
            .Max = lngTotalWells * 2
            .Min = 0
            .Value = IIf(lngWellID = 0, 0, (lngWellID - 1) * 2) + 1
        End With

    End Sub

#End Region


End Class
