Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList

Imports Agilent.LifeSciences.BioToolkit.BaseExceptions

Imports Interop.AgtAssayManagement
Imports Interop.AgtDataContainer
Imports Interop.AgtDataManager
Imports Interop.AgtDCPreview
Imports Interop.AgtEDSListener
Imports Interop.AgtESigDialog
Imports Interop.AgtFSProviderUtils
Imports Interop.AgtLogObject
Imports Interop.BASecurity
Imports Interop.BPLLogMgt
Imports Interop.DataAcqServer
Imports Interop.RSManager

Partial Public NotInheritable Class ctrlInstContextClass
    Inherits System.Windows.Forms.UserControl

#Region "Declarations"
    Private m_ifcAppContext As Interop.AgtUIFramework.IAgtAppContext
    Private m_ifcAgtUIContainer As Interop.AgtUIFramework.IAgtUIContainer
    Private m_ifcAgtUIFramework As Interop.AgtUIFramework.IAgtUIFramework
    Private m_ifcAgtUIFWInteraction As Interop.AgtUIFramework.IAgtUIFWInteraction

    Private m_clsRSManager As RSM
    Private m_DAQ As IDAQInstrumentControl
    Private m_ifcInstrumentState As IDAQInstrumentState
    Private m_lngContextCookie As Int32
    Private m_lngCurrentInst As Integer
    Private m_lngDisplayMode As Integer
    Private m_lngPaneCount As Int32
    Private m_blnIsCurrentContext As Boolean

    Private m_collInstrumentInfo As Dictionary(Of Int32, CInstPaneInfoClass)
    Private m_clsCurrentInstPaneInfo As CInstPaneInfoClass

    Private m_clsInstUtils As InstrumentUtilities
    Private m_clsDialogMgr As Interop.AgtDialogMgr.CDialogManager
    Private m_clsDiagFeatures As CValidDiagFeatures

    Private rootNode As TreeListNode
    Friend WithEvents instrumentsTree As TreeList
    Friend WithEvents VisibleTextColumn As TreeListColumn
    Private WithEvents m_Assay As Assay
    Private WithEvents m_clsAssayInstrument As AssayInstrument
    Private WithEvents m_clsInstFeature As CInstrumentFeatures
#End Region

#Region " IDAQInstrumentControlNotify Events"
#Region "Local Procedures for use by Other Events"
    Private Sub EstablishDefaultConnection()

        Dim strFileList() As String

        Dim blnIsMolModuleLicensed As Boolean
        Dim blnIsCellModuleLicensed As Boolean
        Dim blnIsSuccess As Boolean
        Dim blnIsAssayOpened As Boolean

        blnIsCellModuleLicensed = CType(UpgradeSupport.AgtLicenseAccessCProductId_definst.IsCellModuleLicensed, Boolean)
        blnIsMolModuleLicensed = CType(UpgradeSupport.AgtLicenseAccessCProductId_definst.IsMolecularModuleLicensed, Boolean)
        With m_clsCurrentInstPaneInfo
            Dim i As Int32
            Dim j As Int32

            If Not .IsDefaultConnEstablished Then
                ' The flag is set before any attempt, so a pane gets one default connection try
                ' per load of the registry settings, even if that try fails.
                .IsDefaultConnEstablished = True
                blnIsSuccess = False

                'Check whether the make default info is initialized
                If .DefaultPort > 0 Then
                    ' A default port already held by another pane skips port selection.
                    ' blnIsSuccess stays False, so assays are still opened but no connection is
                    ' made.
                    If IsPortInUse(.DefaultPort) Then
                        GoTo DefaultRunBlank
                    End If

                    ' The real port is used only when a pack is installed or the user may run
                    ' without a license. Otherwise the pane falls back to simulation on port 0.
                    If IsAnyPackInstalled() Or m_clsInstFeature.CanUserRunWithOutLicense Then
                        .Port = .DefaultPort
                        blnIsSuccess = True
                    Else
                        ' Open with Simulation Mode
                        .Port = 0
                    End If
                ' A negative default port is how ProcessOpenAssay records a simulation pane, with
                ' port 0 saved as -1.
                ElseIf .DefaultPort < 0 Then
                    ' Open with Simulation mode
                    .Port = 0
                ' Default port 0 means picking the first free, nonzero port from
                ' availableCOMPorts. If none is free, Port keeps its value and no connection is
                ' made.
                ElseIf .DefaultPort = 0 Then
                    ' Open with Demo mode
                    If IsAnyPackInstalled() Then
                        For i = 0 To availableCOMPorts.Count - 1
                            If availableCOMPorts(i) <> 0 AndAlso Not IsPortInUse(availableCOMPorts(i)) Then
                                .Port = availableCOMPorts(i)
                                blnIsSuccess = True
                                Exit For
                            End If
                        Next i
                    Else
                        ' Open with Simulation Mode
                        .Port = 0
                    End If
                End If

DefaultRunBlank:

                '===============================
                '1. Run Make Default run first
                '===============================

                '2. Run For Mol assay
                '3. Run For Cell assay
                j = -1

                ' Candidates are tried in this order: the pane's saved default assay, the
                ' molecular default, the cell default, then the demo default, which is always
                ' appended. With a saved assay and both modules licensed, j ends at 3 and four
                ' files are tried.
                If Not String.IsNullOrEmpty(.DefaultAssay) Then
                    j = j + 1
                    ReDim Preserve strFileList(j)
                    strFileList(j) = .DefaultAssay
                End If

                If blnIsMolModuleLicensed Then
                    j = j + 1
                    ReDim Preserve strFileList(j)
                    strFileList(j) = Convert.ToString(GetRegistryValue("DefaultMolAssayToRun"))
                End If
                If blnIsCellModuleLicensed Then
                    j = j + 1
                    ReDim Preserve strFileList(j)
                    strFileList(j) = Convert.ToString(GetRegistryValue("DefaultCellAssayToRun"))
                End If

                j = j + 1
                ReDim Preserve strFileList(j)
                strFileList(j) = Convert.ToString(GetRegistryValue("DefaultDemoAssayToRun"))

                'Open the default Mol Assay once instrument is initialized
                'Check if the default assay exists; If present connect that instrument using the DEFAULT_ASSAY                
                For i = 0 To j
                    ' The first file that both exists and opens wins, and the rest are skipped. If
                    ' none opens, the pane keeps no assay, but the connection below is still
                    ' attempted when a port was chosen.
                    If System.IO.File.Exists(strFileList(i)) Then

                        'Load Default File into current Instrument                     
                        blnIsAssayOpened = ProcessOpenAssay(m_clsCurrentInstPaneInfo, strFileList(i))
                        If blnIsAssayOpened Then
                            Exit For
                        Else
                            Codesite.TraceWarning("Unable to open default assay file " & strFileList(i))
                        End If
                    Else
                        Codesite.TraceWarning("File to open doesnot exist " & strFileList(i))
                    End If
                Next i

            End If
        End With

        ' Connecting only after the assay is opened matters. With no assay,
        ' HandleInitConnectionEvent goes online directly; with one, it writes the port into the
        ' opened assay's chipset.
        If blnIsSuccess Then
            HandleInitConnectionEvent(True)
        End If
    End Sub

    Private Sub GetDefaultSettingsFromRegistry()
        Dim m As Int32
        Dim n As Int32
        Dim strSettings() As String
        Dim strDefaultSettings As String
        Dim clsInstInfo As CInstPaneInfoClass
        Dim strCurrentDefault() As String


        Const INST_SEPARATOR As String = ";"
        Const SETTING_SEPARATOR As String = ","
        'Get the default settings and load the default rests
        ' Get the default make default info from the registry
        strDefaultSettings = Convert.ToString(GetRegistryValue("DefaultInstrumentPaneSettings"))

        'Do any values exist in the registry?
        If Not String.IsNullOrEmpty(strDefaultSettings) Then

            strSettings = Split(strDefaultSettings, INST_SEPARATOR)

            'The make default info array contains the connection info for each pane
            'arrDefaultSettings(0) is for pane 1, (1) for pane 2, etc.
            n = strSettings.Length - 1

            ' The registry value holds "assay,port" per pane, separated by ";". Three segments
            ' give n = 2, so panes 0 and 1 are read and the segment after the last separator is
            ' never read. n is also capped at m_lngPaneCount.
            n = CType(IIf(m_lngPaneCount < n, m_lngPaneCount, n), Int32)


            For m = 0 To n - 1
                'each element contains the default Assay, port and default value for the open function
                strCurrentDefault = Split(strSettings(m), SETTING_SEPARATOR)

                ' Keys of m_collInstrumentInfo are zero-based pane indices; a missing key throws.
                clsInstInfo = m_collInstrumentInfo.Item(m)

                With clsInstInfo
                    .DefaultAssay = strCurrentDefault(0)
                    ' Each segment needs an assay, a comma and a numeric port. A segment without a
                    ' comma or with a non-numeric port throws here, and the remaining panes are
                    ' not loaded.
                    .DefaultPort = Convert.ToInt32(strCurrentDefault(1))
                    ' Clearing the flag lets EstablishDefaultConnection run once more for this
                    ' pane.
                    .IsDefaultConnEstablished = False
                End With
            Next m

        End If

    End Sub

#End Region

#End Region

#Region "Local Procedures"


    ''' <summary>
    ''' Returns the first pane whose ConnectionHandle matches, or Nothing when none does.
    ''' </summary>
    Private Function GetInstPaneInfo(ByVal hconn As Int32) As CInstPaneInfoClass

        For Each instrumentpane As CInstPaneInfoClass In m_collInstrumentInfo.Values
            If instrumentpane.ConnectionHandle = hconn Then
                GetInstPaneInfo = instrumentpane
                Exit Function
            End If
        Next
    End Function

    ''' <summary>
    ''' If the run is interrupted by a method or diagnostics run, UI is locked with the runtype
    ''' </summary>
    ''' <param name="lngConnHandle"></param>
    Private Sub HandleDiagnosticsRunStartedEvent(ByVal lngConnHandle As Int32)
        Try

            If lngConnHandle < 1 Then
                Exit Sub
            End If
            ' Notifications for this handle stop for the length of the diagnostics run. The
            ' stopped handler registers them again unless the connection is being terminated.
            m_DAQ.UnAdvise(lngConnHandle, Me)


            With GetInstPaneInfo(lngConnHandle)
                .IsOnGoingDiagRun = True

                .vntDummy = True
                ' Tab and run-command changes apply only when this context is the current one. The
                ' same one-element array carries first the tab name, then False for the run
                ' command.
                If m_blnIsCurrentContext Then
                    .DefaultPort = lngConnHandle
                    .DefaultAssay = .AssayFile
                    Dim vntContextTabName(0) As Object
                    vntContextTabName(0) = ContextTabConstants.TAB_SINGLE
                    m_ifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_DISABLE_TAB, vntContextTabName)

                    vntContextTabName(0) = False
                    m_ifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_ENABLE_START_BUTTON, vntContextTabName)
                End If


            End With

        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    Private Sub HandleDiagnosticsRunStoppedEvent(ByVal lngConnHandle As Int32)
        Try
            If lngConnHandle < 1 Then
                Exit Sub
            End If

            With GetInstPaneInfo(lngConnHandle)
                .IsOnGoingDiagRun = False
            End With

            ClearUI()


            'Check whether to terminate connection
            'If we open again when run is stopped we are getting many events
            If Not CheckWhetherToTerminateConnection(lngConnHandle) Then
                m_DAQ.Advice(lngConnHandle, Me)
            End If

            Dim vntContextTabName(0) As Object
            ' True re-enables the run command that the started handler disabled.
            vntContextTabName(0) = True

            m_ifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_ENABLE_START_BUTTON, vntContextTabName)

            vntContextTabName(0) = ContextTabConstants.TAB_SINGLE

            'On Multi Document level any of the connections doing a run
            If Not IsAnyOnGoingDiagRun() Then
                ' The single-instrument tab comes back only when no pane still has a diagnostics
                ' run going.
                m_ifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_ENABLE_TAB, vntContextTabName)
            End If

        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' lngCurrSample of -1 keeps the current pane; any other value selects the pane with that key.
    ''' Node type 0 shows the root node and 1 the current instrument's node.
    ''' </summary>
    Private Sub HandleDisplayModeChangeEvent(ByRef lngNodeType As Int32, Optional ByRef lngCurrSample As Int32 = -1)
        Dim nodeInstrument As TreeListNode = Nothing

        'Set the current context's current node and current sample 
        If lngCurrSample <> -1 Then
            'need to set the current InstPaneInfoClass
            m_lngCurrentInst = lngCurrSample
            m_clsCurrentInstPaneInfo = m_collInstrumentInfo(m_lngCurrentInst)
        End If

        If lngNodeType = NODE_TYPE_ROOT Then
            m_lngDisplayMode = TALLALOR_GRID_MODE
            nodeInstrument = rootNode
        ElseIf lngNodeType = NODE_TYPE_INSTRUMENT Then
            m_lngDisplayMode = TALLALOR_SINGLE_MODE
            nodeInstrument = GetInstrumentNode(m_lngCurrentInst)
        End If
        instrumentsTree.MakeNodeVisible(nodeInstrument)
        instrumentsTree.SetFocusedNode(nodeInstrument)
    End Sub

    Private Sub HandleDownloadFirmwareEvent(ByVal strFWFile As String)
        Try
            'disable the tab
            HandleEnableDisableTab(False, ContextTabConstants.TAB_DIAGNOSTICS)
            m_DAQ.DownloadFirmware(m_clsCurrentInstPaneInfo.ConnectionHandle, strFWFile)
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub HandleGetOnlineInstrumentsEvent(ByRef param As Object)
        Try
            ' Added for Database Manipulator program to open a file.
            ' The caller will Get the list of Online Instruments from the given context.
            Dim hconn As Integer
            Dim i As Int16
            Dim instInfo As CInstPaneInfoClass

            ' Result layout: 0 is the DAQ control, 1 the dialog manager, 2 the diagnostic
            ' features, then from index 3 the handle of every connected pane that reports ready.
            ' Two ready panes give indices 0 to 4.
            param = New Object(2) {}
            param(0) = m_DAQ
            param(1) = m_clsDialogMgr
            param(2) = m_clsDiagFeatures

            i = 2

            For Each instInfo In m_collInstrumentInfo.Values
                hconn = instInfo.ConnectionHandle
                ' Handles of 0 or below mean the pane has no connection and are skipped.
                If hconn > 0 Then
                    If m_ifcInstrumentState.GetReadyState(hconn) Then
                        i = CType(i + 1, Short)
                        ReDim Preserve param(i)
                        param(i) = hconn
                    End If
                End If
            Next instInfo
            Exit Sub

        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Function HandleInitConnectionEvent(ByRef blnIsPort As Boolean) As Boolean
        Dim ret As Int32
        Dim dbgErrCode As DAQ_Initialization_State
        Dim strErrorMsg As String = ""
        Dim intProcessID As Int32
        Dim strReqdFirmware As String
        Dim strFirmwareVersion As String
        Dim strConfigDir As String
        Dim blnRet As Boolean
        Dim objDAQBR As Interop.BioReader.DAQBioReader
        Dim clsEventState As EventState
        Dim strInstallDir As String


        Try
            Using objHourglass As New Hourglass

                intProcessID = Diagnostics.Process.GetCurrentProcess.Id
                strInstallDir = Convert.ToString(GetRegistryValue("InstallDirectory"))
                strConfigDir = System.IO.Path.Combine(strInstallDir, "Configuration")
                strReqdFirmware = System.IO.Path.Combine(strConfigDir, Convert.ToString(GetRegistryValue("ReqdFirmwareFile")))
                strFirmwareVersion = Convert.ToString(GetRegistryValue("ReqdFirmwareVersion"))

                'Check whether the Com Port is available
                'I need to check this for  all the ports, so just do not call isPorOnline
                'this one also checks the licence
                If m_clsCurrentInstPaneInfo.Port > 0 Then
                    ' Only real ports are checked. A busy port reports a critical context-bar
                    ' event and returns False without trying to connect.
                    If Not IsComPortFree(CType(m_clsCurrentInstPaneInfo.Port, Int16), strErrorMsg) Then
                        'The port is attached to another instance,so no need to proceed further
                        blnRet = False

                        clsEventState = m_clsCurrentInstPaneInfo.ContextBarEventState
                        clsEventState.Description = System.String.Format("Port {0} is not available!", m_clsCurrentInstPaneInfo.Port)
                        clsEventState.Tooltip = String.Format("Port {0} is not available!{1}Please check if another application uses this port.", m_clsCurrentInstPaneInfo.Port, System.Environment.NewLine)
                        clsEventState.Level = Interop.AgtUIFramework.AgtEventLevel.EVENT_LEVEL_CRITICAL
                        GoTo TerminateLine
                    End If
                End If

                objDAQBR = Nothing


                ' Without an opened assay, a pane on a real port goes online directly. With an
                ' assay, the port is written into the first chip's settings so that InitConnection
                ' uses it.
                If m_clsCurrentInstPaneInfo.IAssayPtr Is Nothing And m_clsCurrentInstPaneInfo.Port > 0 Then
                    ret = m_DAQ.TryGoingOnline(strFirmwareVersion, strReqdFirmware, False, m_clsCurrentInstPaneInfo.Port, intProcessID, True, Nothing, dbgErrCode, strErrorMsg, objDAQBR)
                Else

                    If m_clsCurrentInstPaneInfo.Port > 0 Then

                        'plumb in the currently seleted port
                        m_clsCurrentInstPaneInfo.IAssayPtr.AgtVespucciDC.Chipset.Chips.First.ComPortSettings.ComPort = m_clsCurrentInstPaneInfo.Port

                        ' A demo-mode assay first goes online on the port, and InitConnection runs
                        ' only if that call returned 0.
                        If m_clsCurrentInstPaneInfo.IAssayPtr.AgtVespucciDC.Chipset.Chips.First.AssayHeader.DemoMode Then
                            ret = m_DAQ.TryGoingOnline(strFirmwareVersion, strReqdFirmware, False, m_clsCurrentInstPaneInfo.Port, intProcessID, True, Nothing, dbgErrCode, strErrorMsg, objDAQBR)
                        End If
                    End If
                    If ret = 0 Then
                        ret = m_DAQ.InitConnection(strFirmwareVersion, strReqdFirmware, blnIsPort, False, m_clsCurrentInstPaneInfo.IAssayPtr.AgtVespucciDC.Chipset, intProcessID, dbgErrCode, strErrorMsg)
                    End If
                End If
                If Err.Number Or ret = 0 Then
                    Codesite.TraceError("InitConnection " & Err.Description & System.Environment.NewLine & "(0x" & Hex(Err.Number) & ")")
                    GoTo TerminateLine
                Else
                    'Get the description of the assay selected
                    m_clsCurrentInstPaneInfo.ConnectionHandle = ret
                    ' The returned value becomes the pane's connection handle, which
                    ' GetInstPaneInfo matches on. The control registers for that handle's
                    ' notifications; the diagnostics handlers undo and redo this.
                    m_DAQ.Advice(ret, Me)
                    ' load an icon and text description indicating the sample is Online
                    UpdateContextBarEvent(DAQS_RUN_STATE.DAQS_ONLINE, 0, False)
                    UpdateStatusBarText(DAQS_RUN_STATE.DAQS_ONLINE)
                    UpdateInstNodeImage(m_clsCurrentInstPaneInfo, DAQS_RUN_STATE.DAQS_ONLINE)

                    HandleInitConnectionEvent = True
                    Exit Function
                End If

' Reached for a busy port, a reported error or no handle returned. The Using block still disposes the hourglass on
' these exits.
TerminateLine:
                HandleInitConnectionEvent = False
                Exit Function
            End Using
        Catch ex As Exception
            ShowError(ex)
        End Try


    End Function

    ''' <param name="lngInstConfigError"></param>
    ''' <remarks>This routine handles the InitConnection UI error messages. This routine is called after Unadvise and then Advice connection for UI</remarks>
    Private Sub HandleInstConfigError(ByVal lngInstConfigError As modInstrumentUtility.enumInstConfigError,
                                      ByVal clsInstPaneInfo As CInstPaneInfoClass)
        Dim nodeInstrument As TreeListNode
        Dim strErrorMsg As String = ""
        strErrorMsg = ""

        'It is initconnection error, hence handled only if there is error
        If lngInstConfigError <> modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_NO Then
            'The actual assay is taking time to open,so check whether the assay has been impacted and the cureent assay pane
            If m_lngDisplayMode = TALLALOR_SINGLE_MODE And clsInstPaneInfo.ConnectionHandle = m_clsCurrentInstPaneInfo.ConnectionHandle Then
                ' The message box appears only in single-sample view for the pane currently
                ' displayed. The tree icon is set to init-failed for any pane.
                InstrumentUtilities.GetErrorString(lngInstConfigError,
                                         clsInstPaneInfo.IAssayPtr.AgtVespucciDC.Chipset.Type,
                                         clsInstPaneInfo.Port, strErrorMsg)

                If Not String.IsNullOrEmpty(strErrorMsg) Then
                    ' 64 is the information icon style.
                    m_ifcAppContext.Msgbox(strErrorMsg, m_ifcAppContext.AppName, 64)
                End If
            End If

            nodeInstrument = clsInstPaneInfo.TreeNode
            SetImageKey(nodeInstrument, modAppConstants.Image_error)
        End If

    End Sub


    ''' <summary>
    ''' Shows selected ui (locates the specified context and sends the command id e.g. Select single
    ''' </summary>
    ''' <param name="intBandID"></param>
    ''' <remarks>All the UI (shows ui, containers e.g. collection, instrument panel etc..)
    ''' is handled in this routine</remarks>
    Private Sub HandleMenuBandOpenEvent(ByVal intBandID As Short)

        Dim vntParam As Object()
        vntParam = Nothing

        ' Only the instrument-panes band is handled; other band IDs do nothing.
        If intBandID = UIF_BANDID_INSTRUMENT_PANES Then
            Me.m_ifcAgtUIContainer.NotifyUIComp(m_lngContextCookie, UIF_CMDID_SELECT_INSTRUMENT_PANES, vntParam)
        End If

    End Sub

    Private Sub HandleMenuItemClick(ByRef args() As Object)
        Dim intCommand As Integer

        Try

            ' args(0) holds the command ID. The window-list command also reads a file name from
            ' args(1), and the collection command forwards the whole array.
            intCommand = CType(args(0), Int32)

            'Which UI to open e.g. Instrumnent, Source file or Collection

            Select Case intCommand
                Case modAppConstants.AGT_UI_FW_MENU_ITEM_OPEN
                    HandleOpenAssay()
                    Exit Sub

                Case modAppConstants.AGT_UI_FW_MENU_ITEM_START
                    HandleStartRun()
                    Exit Sub

                Case TALLALOR_CONTEXT_MENU_ITEM_SINGLEVIEW
                    HandleDisplayModeChangeEvent(NODE_TYPE_INSTRUMENT)

                Case TALLALOR_COMPONENT_MENU_ITEM_GRIDVIEW

                    HandleDisplayModeChangeEvent(NODE_TYPE_ROOT)

                Case modAppConstants.AGT_UI_FW_MENU_ITEM_ASSAYFILE
                    HandleOpenAssay(Convert.ToString(args(1)), True)

                Case UIF_COMMAND_SELECT_COLLECTION

                    m_ifcAgtUIContainer.NotifyUIComp(m_lngContextCookie, UIF_CMDID_SHOW_COLLECTION_VIEW, args)

                Case Else
                    Codesite.TraceWarning("No matching Case")
            End Select

        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' This procedure opens Sample or Parameter file.
    ''' It assumes that the Active Context Pane (populated as a parameter)
    ''' </summary>
    ''' <param name="strFileName"></param>
    ''' <param name="clsInstPaneInfo"></param>
    Private Function ProcessOpenAssay(ByVal clsInstPaneInfo As CInstPaneInfoClass,
                                        ByVal strFileName As String) As Boolean
        Dim clsAssay As Assay
        Dim clsAgtVespucciDC As IAgtVespucciDC
        Dim clsCurrentRunState As DAQS_RUN_STATE
        Dim blnDemoMode As Boolean
        Dim strCurrentUserID As String
        Dim strSecuredAreaDir As String

        Try

            Using objHourglass As New Hourglass
                clsAssay = New Assay
                clsAssay.SetSDAL(m_ifcAppContext.SDAL)
                ' The user ID is empty outside secure mode; it and the SDAL are set before Open.
                strCurrentUserID = CStr(IIf(m_ifcAppContext.IsSecureMode, m_ifcAppContext.CurrentUserInfo.UserID, ""))
                clsAssay.SetCurrentUserID(strCurrentUserID)
                clsAssay.AppVersion = m_ifcAppContext.AppVersion
                clsAgtVespucciDC = clsAssay
                'database name should be based on the aysay file name??? if this is the assay's DC name
                clsAgtVespucciDC.Open(strFileName)

                If m_ifcAppContext.IsSecureMode Then
                    strSecuredAreaDir = m_ifcAppContext.SecCabConfig.SecuredAreaRootDir
                Else
                    strSecuredAreaDir = Convert.ToString(GetRegistryValue("InstallDirectory"))
                End If
                If Not String.IsNullOrEmpty(strSecuredAreaDir) Then
                    ' Saves default to a Data folder under the secured area root in secure mode,
                    ' else under the install directory. An empty root leaves the path unset.
                    clsAgtVespucciDC.DefaultSavePath = System.IO.Path.Combine(strSecuredAreaDir, "Data")
                End If

                'Check whether the srouce file modified and if it is modified and manipulate permission is not given show error 
                If clsAgtVespucciDC.IsFileModified = True AndAlso _
                   m_ifcAppContext.CommonFeatures.CanOpenManipulatedFile = False Then
                    ' A file changed outside the application opens only with the manipulate
                    ' permission. Otherwise the user is told, False is returned and the pane is
                    ' left unchanged.
                    MessageBox.Show("Unable to open file because it was modified externally.", "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ProcessOpenAssay = False
                    Exit Function
                End If

                'set the transaction so as to be picked up when the file is open
                With clsAgtVespucciDC
                    .BeginTransaction(3, m_ifcAppContext.IsSecureMode) 'begun here
                End With

                With clsInstPaneInfo
                    .AssayFile = strFileName
                    ' Port 0 is saved as -1 so that EstablishDefaultConnection reopens the pane in
                    ' simulation. A saved 0 would instead mean searching for a free port.
                    .DefaultPort = CType(IIf(.Port = 0, -1, .Port), Int32)
                    .DefaultAssay = .AssayFile
                    'Release the FileHandle if same DC is being opened repeatedly
                    If ((m_clsRSManager IsNot Nothing) And m_blnIsCurrentContext) Then
                        ' The current file handle is released before the pane's assay is replaced.
                        m_clsRSManager.ReleaseDC()
                    End If

                    'Create reader 'read the header file
                    .IAssayPtr = clsAssay

                    blnDemoMode = clsAgtVespucciDC.Chipset.Chips.First.AssayHeader.DemoMode
                    ' Without a connection, a demo assay shows offline idle and any other assay
                    ' shows state 0. With a connection, an open lid takes precedence over a
                    ' detected chip, and both take precedence over the run state the instrument
                    ' reports.
                    If (.ConnectionHandle <= 0) Then
                        clsCurrentRunState = CType(IIf(blnDemoMode, DAQS_RUN_STATE.DAQS_RUN_OFFLINE_DEMO, 0), DAQS_RUN_STATE)
                    ElseIf m_clsInstUtils.IsLidOpen(.ConnectionHandle) Then
                        clsCurrentRunState = DAQS_RUN_STATE.DAQS_LID_OPEN
                    ElseIf m_clsInstUtils.IsChipDetected(.ConnectionHandle) Then
                        clsCurrentRunState = DAQS_RUN_STATE.DAQS_RUN_OFFLINE_DEMO
                    Else
                        clsCurrentRunState = m_ifcInstrumentState.GetRunState(.ConnectionHandle)
                    End If

                    'Load the icon for the current pane
                    UpdateInstNodeImage(clsInstPaneInfo, clsCurrentRunState)

                    'Set the RSManager objects and FileRef objects only for the current connection
                    If IsCurrentConnectionUIAndContext(.ConnectionHandle) Then
                        'Active setting is not working with out this
                        m_clsRSManager.Active = False
                        m_clsRSManager.SetDC(clsAgtVespucciDC)
                        m_clsRSManager.IgnoreReadOnlyFlag = True
                        m_clsRSManager.Active = True

                    End If
                End With

                UpdateContextBarText()
                ProcessOpenAssay = True
                Exit Function
            End Using

        Catch ex As Exception
            ShowError(ex)
        End Try
        ' Reached only after an exception, once the error has been shown.
        Return False

    End Function

    Private Sub HandleRunComplete(ByVal hconn As Int32)
        Dim pclsInstPaneInfo As CInstPaneInfoClass
        Dim vntParam(1) As Object

        ' The error state is cleared before the pane is looked up and reset.
        m_ifcInstrumentState.ResetErrorState(hconn)
        pclsInstPaneInfo = GetInstPaneInfo(hconn)

        ' Setting these WithEvents fields to Nothing detaches their event handlers before the
        ' assay is reopened.
        m_clsAssayInstrument = Nothing
        m_Assay = Nothing
        'Release the FileHandle if same DC is being opened repeatedly
        If ((m_clsRSManager IsNot Nothing) And m_blnIsCurrentContext) Then
            m_clsRSManager.ReleaseDC()
        End If

        If pclsInstPaneInfo IsNot Nothing Then
            With pclsInstPaneInfo
                .DataFile = ""
                .IsCustomDataPath = False
                .IAssayPtr = Nothing
                'Reset the info that a run is going on 
                .IsOnGoingInstRun = False
            End With

            ' The same assay file is reopened so the pane gets a fresh assay object after the run.
            ProcessOpenAssay(pclsInstPaneInfo, pclsInstPaneInfo.AssayFile)
        End If

        'Enable/ Disablwe the Setpressure menu based on No of instrument doing a run
        m_ifcAgtUIFWInteraction.Menu.Enable(UIF_STANDARD_MENUCMD_SetPressure) = Not IsAnyOnGoingInstRun()

        ' The single-instrument component hears of the completion only for the current connection;
        ' the multi-instrument component always does.
        vntParam(0) = m_clsInstFeature
        vntParam(1) = hconn
        If IsCurrentConnectionUIAndContext(hconn) Then
            Me.m_ifcAgtUIContainer.SendEventToUIComp("agtuicompsingleinstrument.agtsingleinst", m_lngContextCookie,
                                                       UIF_CMDID_RUNCOMPLETEDEVENT, vntParam)
        End If

        Me.m_ifcAgtUIContainer.SendEventToUIComp("agtuicompmultiinstrument.agtmultiinst", m_lngContextCookie,
                                                   UIF_CMDID_RUNCOMPLETEDEVENT, vntParam)

    End Sub

    ''' <summary>
    ''' When Tree's sample node is modified, Event will be triggered within Tree. 
    ''' This event catches that event and notifies MultiInstrument context that current sample node is changed.
    ''' </summary>
    ''' <param name="lngCurrentInstrument"></param>
    Private Sub HandleSampleChangeEvent(ByVal lngCurrentInstrument As Int32)

        m_lngCurrentInst = lngCurrentInstrument
        ' Panes are keyed by index, so a missing key throws. CType throws if IAssayPtr holds
        ' something other than an Assay.
        m_clsCurrentInstPaneInfo = m_collInstrumentInfo(m_lngCurrentInst)
        m_Assay = CType(m_clsCurrentInstPaneInfo.IAssayPtr, Assay)
        If Not m_Assay Is Nothing Then
            m_clsAssayInstrument = m_Assay.AssayInstrument
        End If

        UpdateUIOnNodeChange()

    End Sub

    '''<summary>
    ''' Disables the tab for the current connection
    ''' </summary>
    ''' <param name="blnIsEnable"></param>
    Private Sub HandleEnableDisableTab(ByVal blnIsEnable As Boolean, ByVal lngTab As Int32)
        ' When enabling, the tab index is passed with ENABLEDISABLETAB; when disabling, it is sent
        ' with DISABLEALLTABS.
        Dim vntTabIndex() As Object

        ReDim vntTabIndex(0)
        vntTabIndex(0) = lngTab
        If blnIsEnable Then
            m_ifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_ENABLE_TAB, vntTabIndex)
        Else
            m_ifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_DISABLE_TAB, vntTabIndex)
        End If
    End Sub

    Private Sub HandleSelectNodeInWindowsMenu(ByVal lngPaneIndex As Int32)
        Dim nodeInstrument As TreeListNode

        nodeInstrument = Nothing

        'Is root node selected?
        If lngPaneIndex = 0 Then
            'Is the node already selected?
            If m_lngDisplayMode = TALLALOR_GRID_MODE Then
                Exit Sub
            End If
            nodeInstrument = rootNode
        ElseIf lngPaneIndex > 0 Then
            ' Pane indices here are 1-based, with 0 for the root, so 1 selects instrument 0.
            ' Negative indices change nothing.
            m_lngCurrentInst = lngPaneIndex - 1
            nodeInstrument = GetInstrumentNode(m_lngCurrentInst)
        End If

        'Make the node visible and selected
        If nodeInstrument Is Nothing = False Then
            instrumentsTree.MakeNodeVisible(nodeInstrument)
            instrumentsTree.SetFocusedNode(nodeInstrument)
        End If

    End Sub


    Private Sub HandleSendWindowsListEvent(ByRef varCaptionNames As Object, ByRef varSelectedItem As Object)
        Dim strListItems() As String
        Dim _instrumentNode As TreeListNode
        Dim _iLoop As Integer

        'Initialize varCaptionNames and varSelectedItem
        strListItems = Nothing
        ' varSelectedItem is 1-based over the list: 1 is the root entry and instrument node i is i
        ' + 2. With three instruments and the second focused, the list has four entries and 3 is
        ' selected.
        varSelectedItem = 1

        If rootNode.Nodes.Count > 0 Then
            ' ReDim to Count gives Count + 1 slots: one for the root caption plus one per
            ' instrument.
            ReDim Preserve strListItems(rootNode.Nodes.Count())
            strListItems(0) = CStr(rootNode(Me.VisibleTextColumn.AbsoluteIndex))

            ' First load in the instrument nodes
            For _iLoop = 0 To rootNode.Nodes.Count - 1
                _instrumentNode = rootNode.Nodes.Item(_iLoop)
                strListItems(_iLoop + 1) = CStr(_instrumentNode(Me.VisibleTextColumn.AbsoluteIndex))

                If _instrumentNode.Focused Then
                    varSelectedItem = _iLoop + 2
                End If
            Next
        End If

        varCaptionNames = VB6.CopyArray(strListItems)

    End Sub
#End Region
End Class
