Option Strict Off
Option Explicit On

Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes

Imports Agilent.LC.UIInterfaces


Partial Public NotInheritable Class ctrlInstContextClass
    Inherits System.Windows.Forms.UserControl

    'Implementation

#Region "Private Methods"
    ''' <summary>
    ''' Asks the single-instrument UI component to start a run by sending it a menu-item-clicked
    ''' event for the Start item. It uses the same path as a user clicking Start, tagged with this
    ''' context's cookie.
    ''' </summary>
    Private Sub HandleStartRun()
        Dim vntInfo(0) As Object
        vntInfo(0) = modAppConstants.AGT_UI_FW_MENU_ITEM_START

        m_ifcAgtUIContainer.SendEventToUIComp("agtuicompsingleinstrument.agtsingleinst", m_lngContextCookie, AgtVespucciEventTypes.eUIFW_EVENT_MENU_ITEM_CLICKED, vntInfo)
    End Sub

    ''' <summary>
    ''' Maps a tab id to the prog id of the component behind it. A tab id that matches none of the
    ''' three known tabs leaves the prog id empty.
    ''' </summary>
    Private Sub HandleTabSwitchEvent(ByVal lngTabId As Integer)
        'This event will not be fired when the acquisition view is changed by the AcqContext control
        Dim strProgId As String
        strProgId = ""
        If lngTabId = ContextTabConstants.TAB_SINGLE Then
            strProgId = "agtuicompsingleinstrument.agtsingleinst"
        ElseIf lngTabId = ContextTabConstants.TAB_DIAGNOSTICS Then
            strProgId = "agtuicompinstrdiag.agtinstrdiag"
        ElseIf lngTabId = ContextTabConstants.TAB_LOGBOOK Then
            strProgId = "agtuicomplogbook.agtlogbook"
        End If

        'don't call m_clsAcqContext.InvokeUIComp(strProgID) if we already have the same progid in the acquisition view
        If StrComp(strProgId, m_strCurrentProgId, CompareMethod.Binary) = 0 Then
            Exit Sub
        End If

        InvokeUIComp(strProgId)
        ' ProcessTreeNodeClick reads this value to choose the view when the user later selects an
        ' instrument, so a tab choice carries over between instruments.
        m_strDefaultUIComp = strProgId 'update the memory of what UI comp to display.
        UpdateMenuItems()
    End Sub

    ''' <summary>
    ''' Makes the file-related menu items of the shared framework menu visible for this context, and
    ''' renames the assay item in secure mode.
    ''' </summary>
    Private Sub InitializeMenuForContext()
        Dim ifcAgtMenu As Interop.AgtUIFramework.IAgtMenu
        Dim lngCntr As Integer

        ifcAgtMenu = m_ifcAgtUIFWInteraction.Menu

        With ifcAgtMenu

            .Visible(modAppConstants.AGT_UI_FW_MENU_ITEM_OPEN) = True
            .Caption(modAppConstants.AGT_UI_FW_MENU_ITEM_OPEN) = "Open File to Run..."

            .Visible(modAppConstants.AGT_UI_FW_MENU_ITEM_ASSAYS) = True
            If m_ifcAppContext.IsSecureMode Then
                .Caption(modAppConstants.AGT_UI_FW_MENU_ITEM_ASSAYS) = "Method"
            End If


            ' The ten recent-file entries use consecutive ids starting at RECENTFILE1, so the loop
            ' offset 0..9 reaches every one of them.
            For lngCntr = 0 To 9
                .Visible(modAppConstants.AGT_UI_FW_MENU_ITEM_RECENTFILE1 + lngCntr) = True
                .Enable(modAppConstants.AGT_UI_FW_MENU_ITEM_RECENTFILE1 + lngCntr) = True
            Next lngCntr

        End With

    End Sub


    ''' <summary>
    ''' Fills the three ByRef outputs that InvokeUIComp passes on to the container for the logbook
    ''' component.
    ''' </summary>
    Private Sub InvokeUICompLogbook(ByRef events As System.Array, ByRef eventparams As System.Array, ByRef lngContainer As Interop.AgtUIFramework.AgtUIContainerTypes)
        Dim vntParam(0) As Object
        Dim objLogBookInfo As New Interop.ObvaLin.AgtUICompLogBookInfo

        ' The framework expects one-based arrays, so the single event and its parameter sit at
        ' index 1, not 0.
        events = CreateOneBasedArray(GetType(System.Int32), 1)
        eventparams = CreateOneBasedArray(GetType(System.Object), 1)
        events(1) = modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_DISPLAYMODE_CHANGED

        'Filter entries from events logs of other instruments
        Dim objSdal As New Interop.ObvaLin.SDALVersionInfo()
        ' The SDAL wrapper has to be initialized with the application's SDAL before GetSystemLog
        ' can return the log node.
        CType(objSdal, Interop.ObvaLin.ISDALVersionInfo).Initialize(m_ifcAppContext.SDAL)
        Dim nodeInstLogs As Interop.msxml4.IXMLDOMNode = CType(objSdal, Interop.ObvaLin.ISDALVersionInfo).GetSystemLog()
        ' This selects every Event whose column with id 12 differs from the current instrument's
        ' port. For example, with port 3, events with column 12 equal to 3 are kept and all others
        ' are selected for removal.
        Dim strXPath As String = String.Format("/agl:AgileLogbook/Events/Event[Column[@id=12]!={0}]", m_clsCurrentInstPaneInfo.Port)
        Dim xmlDoc As Interop.msxml4.DOMDocument40 = CType(nodeInstLogs.ownerDocument, Interop.msxml4.DOMDocument40)
        ' MSXML needs the XPath selection language and the agl prefix mapping set on the owning
        ' document before selectNodes can evaluate the expression above.
        xmlDoc.setProperty("SelectionLanguage", "XPath")
        xmlDoc.setProperty("SelectionNamespaces", "xmlns:agl='http://www.agilent.com/SharedComponents/SCAppServices/AgileLog'")
        Dim nodesEventsToFilter As Interop.msxml4.IXMLDOMNodeList = xmlDoc.selectNodes(strXPath)
        ' Each matching node is detached from its parent, which changes the log document in place.
        ' nodeInstLogs then holds only this port's entries when it is handed to the logbook info.
        For Each nodeEvent As Interop.msxml4.IXMLDOMNode In nodesEventsToFilter
            Dim nodeEvents As Interop.msxml4.IXMLDOMNode = nodeEvent.parentNode
            nodeEvents.removeChild(nodeEvent)
        Next

        'set the data to show in the logbook
        objLogBookInfo.HelpFile = Convert.ToString(GetRegistryValue("Help"))
        objLogBookInfo.SetRunOrSystemLog("Instrument", 500010010, nodeInstLogs)

        vntParam(0) = objLogBookInfo
        ' The parameter array is copied into the one-based eventparams slot, so the component
        ' receives its own array holding the logbook info object.
        eventparams(1) = Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(vntParam)
        lngContainer = Interop.AgtUIFramework.AgtUIContainerTypes.UIFW_CONTAINER_TYPE_BODY 'since we have filtered the data eUseDataViewWindow to show html in DV pane
    End Sub

    ''' <summary>
    ''' Builds the sample-changed event for the diagnostics component, with a five-element parameter
    ''' array of the DAQ object, connection handle, diagnostic data container, instrument number and
    ''' diagnostic feature set.
    ''' </summary>
    Private Sub InvokeDiagnosticsUIComp(ByRef events As System.Array, ByRef eventparams As System.Array, ByRef lngContainer As Interop.AgtUIFramework.AgtUIContainerTypes)
        Dim vntParam() As Object

        Try
            events = CreateOneBasedArray(GetType(System.Int32), 1)
            events(1) = modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_CHANGED

            ReDim vntParam(4)
            vntParam(0) = m_DAQ
            vntParam(1) = m_clsCurrentInstPaneInfo.ConnectionHandle
            vntParam(2) = m_clsCurrentInstPaneInfo.DiagDC
            ' The current instrument index plus one is passed; for example, an index of 2 is sent
            ' as 3.
            vntParam(3) = m_lngCurrentInst + 1
            vntParam(4) = m_clsDiagFeatures

            eventparams = CreateOneBasedArray(GetType(System.Object), 1)
            eventparams(1) = Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(vntParam)
            lngContainer = Interop.AgtUIFramework.AgtUIContainerTypes.UIFW_CONTAINER_TYPE_BODY
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the parameters for the multi-instrument overview, packing every known instrument into
    ''' one flat object array.
    ''' </summary>
    Private Sub InvokeMultiUIComp(ByRef events As System.Array, ByRef eventparams As System.Array, ByRef lngContainer As Interop.AgtUIFramework.AgtUIContainerTypes)
        Dim vntParam() As Object
        Dim objInstPaneInfo As CInstPaneInfoClass
        Dim lngCntr As Integer
        Dim vntInstPaneInfo() As Object

        Try
            ReDim vntInstPaneInfo(m_collInstrumentInfo.Count * 4)
            lngCntr = 0

            ' Each instrument takes three consecutive slots: port, connection handle, assay
            ' pointer. With two instruments, slots 0–2 hold the first and slots 3–5 the second.
            For Each objInstPaneInfo In m_collInstrumentInfo.Values()
                vntInstPaneInfo(lngCntr) = objInstPaneInfo.Port
                vntInstPaneInfo(lngCntr + 1) = objInstPaneInfo.ConnectionHandle
                vntInstPaneInfo(lngCntr + 2) = objInstPaneInfo.IAssayPtr
                lngCntr = lngCntr + 3
            Next objInstPaneInfo

            events = CreateOneBasedArray(GetType(System.Int32), 1)
            events(1) = modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_CHANGED

            ReDim vntParam(3)
            vntParam(0) = m_lngPaneCount
            vntParam(1) = m_lngCurrentInst + 1
            ' Parameter order is pane count, instrument number, the flat per-instrument array, and
            ' the DAQ object. The component reads them by position.
            vntParam(2) = Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(vntInstPaneInfo)
            vntParam(3) = m_DAQ

            eventparams = CreateOneBasedArray(GetType(System.Object), 1)
            eventparams(1) = Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(vntParam)
            ' Unlike the other views, the overview is hosted in the HTML container rather than the
            ' body container.
            lngContainer = Interop.AgtUIFramework.AgtUIContainerTypes.eHTML_CONTAINER
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub


    Private Sub InvokeSingleUIComp(ByRef events As System.Array, ByRef eventparams As System.Array, ByRef lngContainer As Interop.AgtUIFramework.AgtUIContainerTypes)
        ' Is passed a sample set for the selected assay
        Dim lngFreePorts() As Integer
        Dim vntParam() As Object

        Try
            lngFreePorts = Nothing
            ' GetFreePorts fills the array through its ByRef argument. It starts as Nothing so
            ' that only the callee supplies its contents.
            GetFreePorts(lngFreePorts)
            ' REFERENCE TO A SAMPLESET
            ' PASS THIS INFO IN THE EVENTPARAMS
            events = CreateOneBasedArray(GetType(System.Int32), 1)
            events(1) = modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_CHANGED
            ReDim vntParam(4)
            ' The single-instrument component receives the instrument number, the whole pane info
            ' object, the free ports, the DAQ object and the instrument feature set, in that
            ' order.
            vntParam(0) = m_lngCurrentInst + 1
            vntParam(1) = m_clsCurrentInstPaneInfo
            vntParam(2) = Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(lngFreePorts)
            vntParam(3) = m_DAQ
            vntParam(4) = m_clsInstFeature
            eventparams = CreateOneBasedArray(GetType(System.Object), 1)
            eventparams(1) = vntParam
            lngContainer = Interop.AgtUIFramework.AgtUIContainerTypes.UIFW_CONTAINER_TYPE_BODY

        Catch ex As Exception
            'This will handle error generated by unloading UI Comp when logbook is cleared
            modAppConstants.ShowError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Central dispatcher: it picks a builder by prog id, hands the built events, parameters and
    ''' container type to the UI container, and then refreshes toolbar or tab state. Prog ids are
    ''' matched case-insensitively.
    ''' </summary>
    Private Sub InvokeUIComp(ByVal strProgID As String)
        Dim eventparams As System.Array
        Dim events As System.Array
        Dim lngContainer As Interop.AgtUIFramework.AgtUIContainerTypes

        Try
            events = Nothing
            eventparams = Nothing
            ' The current prog id is recorded before dispatch, so it is already updated even when
            ' the logbook branch exits early or a builder fails.
            m_strCurrentProgId = strProgID

            If StrComp(strProgID, "agtuicompmultiinstrument.agtmultiinst", CompareMethod.Text) = 0 Then
                InvokeMultiUIComp(events, eventparams, lngContainer)
            ElseIf StrComp(strProgID, "agtuicompsingleinstrument.agtsingleinst", CompareMethod.Text) = 0 Then
                InvokeSingleUIComp(events, eventparams, lngContainer)
            ElseIf StrComp(strProgID, "agtuicompinstrdiag.agtinstrdiag", CompareMethod.Text) = 0 Then
                InvokeDiagnosticsUIComp(events, eventparams, lngContainer)
            ElseIf StrComp(strProgID, "agtuicomplogbook.agtlogbook", CompareMethod.Text) = 0 Then
                'For visual inspection we find out which instrument is selected and filter the log entries.
                If m_clsCurrentInstPaneInfo.Port Then
                    InvokeUICompLogbook(events, eventparams, lngContainer)
                Else
                    Exit Sub
                End If
            End If

            ' A prog id that matches no branch reaches this call with events and eventparams still
            ' Nothing.
            m_ifcAgtUIContainer.InvokeUIComp(strProgID, events, eventparams, lngContainer)

            'updates current context toolbar
            If StrComp(strProgID, "agtuicompsingleinstrument.agtsingleinst", CompareMethod.Text) = 0 _
                Or StrComp(strProgID, "agtuicompmultiinstrument.agtmultiinst", CompareMethod.Text) = 0 Then
                ' Only the single and multi views drive the per-node context toolbar. For other
                ' views the single tab is disabled while a diagnostic run is active, so the user
                ' cannot leave diagnostics mid-run.
                UpdateUIOnNodeChange()
            Else 'EnableDiagTabAsReqd
                If IsAnyOnGoingDiagRun() Then
                    HandleEnableDisableTab(False, ContextTabConstants.TAB_SINGLE)
                End If
            End If

        Catch ex As Exception
            'This will handle error generated by unloading UI Comp when logbook is cleared
            modAppConstants.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether any connected instrument already uses the given port. Entries with no
    ''' connection are skipped, so a disconnected pane never blocks its port.
    ''' </summary>
    Private Function IsPortInUse(ByVal lngPort As Integer) As Boolean
        Dim objInstPaneInfoClass As CInstPaneInfoClass

        For Each objInstPaneInfoClass In m_collInstrumentInfo.Values
            If (objInstPaneInfoClass.ConnectionHandle <> NO_CONNECTION) Then
                If objInstPaneInfoClass.Port = lngPort Then
                    IsPortInUse = True
                    Return IsPortInUse
                End If
            End If
        Next objInstPaneInfoClass
        Return False

    End Function

    ''' <summary>
    ''' Looks up the pane by connection handle and labels its tree node with the serial number, or
    ''' with "Demo" when the serial is null or empty.
    ''' </summary>
    Private Sub OnInstrumentWentOnline(ByVal hconn As Integer, ByVal serialNum As String)
        Dim instPaneInfo As CInstPaneInfoClass = GetInstPaneInfo(hconn)
        Dim treeNode As TreeListNode
        treeNode = instPaneInfo.TreeNode
        If String.IsNullOrEmpty(serialNum) Then
            treeNode(Me.VisibleTextColumn.AbsoluteIndex) = "Demo"
        Else
            treeNode(Me.VisibleTextColumn.AbsoluteIndex) = serialNum
        End If

        ' The tree label is updated for every context, but the context bar and diagnostics tab are
        ' only touched when this context is the active one.
        If m_blnIsCurrentContext = False Then
            Exit Sub
        End If
        UpdateContextBarText()
        DisableDiagTab(True)
    End Sub


    ''' <summary>
    ''' Sets up the assay's data container for a run and returns False only when a demo-mode
    ''' simulation file cannot be found. Other failures propagate to the caller as exceptions.
    ''' </summary>
    Private Function PrepareDCForRun(ByVal clsInstPaneInfo As CInstPaneInfoClass) As Boolean
        Dim pResDC As Interop.AgtDataContainer.IAgtVespucciDC
        Dim strDataBits As String
        Dim strSimulationFile As String
        Dim strStopBits As String
        Dim strVSDVersion As String
        Dim strParity As String
        Dim strPackFileName As String
        Dim pAssayHeader As Agilent.Bioanalyzer.DataContainer.AssayHeader
        Dim pResChipSet As Interop.AgtDataContainer.IChipSet
        Dim pResChip As Interop.AgtDataContainer.IChip
        Dim strFileName As String
        Dim strPacketDirectory As String
        Dim strTempDirectory As String
        Dim strCompressionType As String

        Try
            If (clsInstPaneInfo.ConnectionHandle = m_clsCurrentInstPaneInfo.ConnectionHandle) And m_blnIsCurrentContext Then
                ' The wait message is shown only when the instrument being prepared is the one on
                ' screen in the active context.
                m_ifcAgtUIFWInteraction.StatusBar.Text = "Please wait, preparing assay for run ..."
            End If

            pResDC = clsInstPaneInfo.IAssayPtr
            pResChipSet = pResDC.Chipset
            pResChip = pResChipSet.Chips.First()

            strTempDirectory = Convert.ToString(GetRegistryValue("InstallDirectory"))
            strPacketDirectory = System.IO.Path.Combine(System.IO.Path.Combine(strTempDirectory, "Data"), "Packets")
            System.IO.Directory.CreateDirectory(strPacketDirectory)
            ' The packet file takes the data file's base name inside the install directory's
            ' Data\Packets folder; for example, data file run1.xad gives Data\Packets\run1.pck.
            ' CreateDirectory does nothing if the folder already exists.
            strPackFileName = System.IO.Path.Combine(strPacketDirectory, String.Format("{0}.pck", System.IO.Path.GetFileNameWithoutExtension(clsInstPaneInfo.DataFile)))
            pResChip.PacketFileName = strPackFileName

            With pResChip.ComPortSettings
                ' CShort narrows the port to a 16-bit value for the COM port settings.
                .ComPort = CShort(clsInstPaneInfo.Port)
                .BaudRate = Agilent.Bioanalyzer.DataContainer.ComPort_BaudRate_Constants.Agt9600 ' these are the settings from the 1100 for daq talking to core
                .DataBits = 8 'must set data bits before stop bits
                .Cts = False
                .Dsr = False
                .DAQ_SerialFlowControl = 0 'Xon/Xoff flow control
                .DAQ_SerialParity = 0 'no parity
                .DAQ_SerialStopBits = 0 'one stop bit (formerly 2)
            End With

            pAssayHeader = pResChip.AssayHeader

            If pAssayHeader.DemoMode Then

                ' Only the file name of the stored simulation path is kept, and it is re-rooted in
                ' the assay file's folder. A header path like D:\old\sim.dat with an assay in
                ' E:\assays becomes E:\assays\sim.dat.
                strSimulationFile = System.IO.Path.GetFileName(pAssayHeader.SimulationFile)
                strSimulationFile = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(clsInstPaneInfo.AssayFile), strSimulationFile)

                If Not System.IO.File.Exists(strSimulationFile) Then
                    MessageBox.Show(String.Format("Simulation file ""{0}"" missing.{1}Cannot start run.", strSimulationFile, Environment.NewLine), "2100 Expert", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    Codesite.TraceError(String.Format("Cannot start the run missing simulation file: {0}", strSimulationFile))
                    Return False
                Else
                    ' The header is only rewritten when the relocated file exists, so a missing
                    ' file leaves the stored path unchanged.
                    pAssayHeader.SimulationFile = strSimulationFile
                End If
            End If

            strDataBits = ""
            strFileName = ""
            strStopBits = ""
            strParity = ""
            strSimulationFile = ""
            strCompressionType = ""

            ' The string variables are reset to empty first because GetDetails receives them as
            ' output arguments.
            Call m_ifcInstrumentState.GetDetails(clsInstPaneInfo.ConnectionHandle, strFileName, strStopBits, strDataBits, strParity, strSimulationFile, strCompressionType)

            strVSDVersion = Convert.ToString(GetRegistryValue("DataFileFormat"))

            ' Does nothing except assign the value of compression to the iagtdatacomtainer
            If StrComp(strVSDVersion, "binary", CompareMethod.Text) = 0 Then
                pResDC.CompressionTechnique = Interop.AgtDataAccess.DM_COMPRESSION_TECHNIQUES.DM_COMPRESSION_BINARY
            ElseIf StrComp(strVSDVersion, "xml", CompareMethod.Text) = 0 Then
                pResDC.CompressionTechnique = Interop.AgtDataAccess.DM_COMPRESSION_TECHNIQUES.DM_COMPRESSION_NONE
            End If

            m_ifcAgtUIFWInteraction.StatusBar.Text = " "
            Return True
        Finally
            ' The Finally clause clears the status bar on every exit, including the early False
            ' return and exceptions, so the wait message never stays on screen.
            m_ifcAgtUIFWInteraction.StatusBar.Text = " "
        End Try

    End Function

    ''' <summary>
    ''' Process the Node Click with the Contxt Control
    ''' </summary>
    Private Sub ProcessTreeNodeClick(ByVal Node As TreeListNode)

        Dim strProgID As String
        Dim vntTabInfo As System.Array
        Dim runState As Interop.DataAcqServer.DAQS_RUN_STATE


        Try
            If Node Is Nothing Then
                Exit Sub
            End If

            ' The flag stays set for the whole call and is cleared in Finally, even if an
            ' exception escapes.
            m_blnIsIgnoreNodeClick = True

            Using objHourglass As New Hourglass

                m_lngOldNumDataPoints = 0
                m_lngOldNumEvents = 0

                ' When there is no current pane or it is disconnected, the state defaults to
                ' online. That default counts as not completed, so error acknowledgement can still
                ' be triggered below.
                runState = Interop.DataAcqServer.DAQS_RUN_STATE.DAQS_ONLINE
                If Not m_clsCurrentInstPaneInfo Is Nothing Then
                    If Not m_clsCurrentInstPaneInfo.ConnectionHandle = modAppConstants.NO_CONNECTION Then
                        runState = m_ifcInstrumentState.GetRunState(m_clsCurrentInstPaneInfo.ConnectionHandle)
                    End If
                End If

                ' The root node switches to the grid overview but keeps the previously selected
                ' pane as current, so the assay references come from that pane.
                If rootNode Is Node Then
                    m_lngDisplayMode = TALLALOR_GRID_MODE
                    strProgID = "agtuicompmultiinstrument.agtmultiinst"
                    m_clsAssayInstrument = Nothing
                    m_Assay = Nothing
                    m_Assay = m_clsCurrentInstPaneInfo.IAssayPtr
                    If Not m_Assay Is Nothing Then
                        m_clsAssayInstrument = m_Assay.AssayInstrument
                    End If
                Else
                    m_lngDisplayMode = TALLALOR_SINGLE_MODE

                    ' The key column value selects the pane from m_collInstrumentInfo and becomes
                    ' the current instrument index.
                    m_lngCurrentInst = Node(KeyColumn.AbsoluteIndex)
                    'key is one based but column number 0-based
                    m_clsCurrentInstPaneInfo = m_collInstrumentInfo(m_lngCurrentInst)
                    m_clsAssayInstrument = Nothing
                    m_Assay = Nothing
                    m_Assay = m_clsCurrentInstPaneInfo.IAssayPtr
                    If Not m_Assay Is Nothing Then
                        m_clsAssayInstrument = m_Assay.AssayInstrument
                    End If

                    ' do not allow switching to the diagnostics view if any diagnostic run is in progress
                    ' issue only when switching instruments
                    If IsAnyOnGoingDiagRun() Then
                        strProgID = "agtuicompinstrdiag.agtinstrdiag"
                    Else
                        If IsAnyOnGoingInstRun() Then
                            strProgID = "agtuicompsingleinstrument.agtsingleinst"
                        Else
                            strProgID = m_strDefaultUIComp
                        End If
                    End If
                    ' also throw the logbook tab if in endrun (as shown by error message dialog box)
                    If m_clsCurrentInstPaneInfo.ErrorAcknowledgeRequired And Not runState = Interop.DataAcqServer.DAQS_RUN_STATE.DAQS_COMPLETED Then
                        m_strDefaultUIComp = "agtuicomplogbook.agtlogbook"
                        strProgID = m_strDefaultUIComp
                    End If

                    ' Do not allow switching to the diagnostics view if any diagnostic run is in progress
                    ' Issue only when switching instruments
                    ' This case is used if a disconnect/reconnect is done and there are 2 instruments
                    ' on different views so both cases are done.
                    If StrComp(m_strDefaultUIComp, "agtuicompinstrdiag.agtinstrdiag", CompareMethod.Text) = 0 Then
                        If DisableDiagTab(False) Then
                            m_strDefaultUIComp = "agtuicompsingleinstrument.agtsingleinst"
                        End If
                        strProgID = m_strDefaultUIComp
                    End If

                    ' The logbook needs a port, so a pane with port 0 falls back to the single
                    ' view, matching the early exit in InvokeUIComp.
                    If StrComp(m_strDefaultUIComp, "agtuicomplogbook.agtlogbook", CompareMethod.Text) = 0 And m_clsCurrentInstPaneInfo.Port = 0 Then
                        m_strDefaultUIComp = "agtuicompsingleinstrument.agtsingleinst"
                        strProgID = m_strDefaultUIComp
                    End If
                End If


                ' this line clears the browser and data acq - to this point
                Call ClearUI()

                'To handle the issue of start overlap, we have to wait for the DataAcq reconnect to be done or else after initialization event data is not delivered
                ' HistData comes with default stream
                If m_lngDisplayMode = TALLALOR_SINGLE_MODE Then
                    Call EstablishDefaultConnection()
                End If


                ' Tab caption and tab selection are only sent in single mode. The overview has no
                ' per-instrument tabs.
                If m_lngDisplayMode = TALLALOR_SINGLE_MODE Then
                    vntTabInfo = System.Array.CreateInstance(GetType(System.Object), 1)

                    'Tab caption update
                    vntTabInfo(0) = m_strTabCaption
                    Call m_ifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_SET_TAB_CAPTION, vntTabInfo)

                    'Tab selection update
                    vntTabInfo(0) = ProgIdToTabId(strProgID)
                    Call m_ifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_SET_CURRENT_TAB, vntTabInfo)
                End If

                ' Runs before InvokeUIComp so the logbook tab reflects the new pane's port by the
                ' time the component is shown.
                EnableDisableLogbookTab()
                'invokes viewer instead of editor
                InvokeUIComp(strProgID)


                If Not m_clsCurrentInstPaneInfo.IAssayPtr Is Nothing Then
                    ' The manager is deactivated before its data container is swapped and
                    ' reactivated afterwards, so it never runs against a half-switched container.
                    m_clsRSManager.Active = False
                    m_clsRSManager.SetDC(m_clsCurrentInstPaneInfo.IAssayPtr)
                    m_clsRSManager.IgnoreReadOnlyFlag = True
                    m_clsRSManager.Active = True
                End If
                ' The acknowledgement dialog is skipped once the run has completed.
                If Not runState = Interop.DataAcqServer.DAQS_RUN_STATE.DAQS_COMPLETED Then
                    OnDemandErrorAcknowledge()
                End If
            End Using
        Finally
            m_blnIsIgnoreNodeClick = False
        End Try
    End Sub

    ''' <summary>
    ''' the Dialogue will pop-up only  for single instruement
    ''' </summary>
    Private Sub OnDemandErrorAcknowledge()
        ' The flag is cleared after the dialog, so the message appears at most once per error.
        If m_clsCurrentInstPaneInfo.ErrorAcknowledgeRequired Then

            Dim dialogBoxMessage As String = String.Format("An error occured during run.{0}Please check the Instrument Logbook for more information.", Environment.NewLine)
            MessageBox.Show(dialogBoxMessage, "2100 Expert", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)

            m_clsCurrentInstPaneInfo.ErrorAcknowledgeRequired = False
        End If
    End Sub

    ''' <summary>
    ''' Disables the logbook tab for panes with port 0 and enables it otherwise, matching the port
    ''' checks in InvokeUIComp and ProcessTreeNodeClick.
    ''' </summary>
    Private Sub EnableDisableLogbookTab()
        Dim vntInfo As System.Array

        vntInfo = System.Array.CreateInstance(GetType(System.Object), 1)
        vntInfo(0) = ContextTabConstants.TAB_LOGBOOK
        If m_clsCurrentInstPaneInfo.Port = 0 Then
            m_ifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_DISABLE_TAB, vntInfo)
        Else
            m_ifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_ENABLE_TAB, vntInfo)
        End If
    End Sub

    Private Sub StartAutoRun(ByVal hconn As Integer)

        Dim instPaneInfo As CInstPaneInfoClass = GetInstPaneInfo(hconn)
        ' CanStartRun validates the pane's configuration. Any result other than the no-error value
        ' is reported through HandleInstConfigError and the run is not started.
        Dim enumConfigStatus As modInstrumentUtility.enumInstConfigError = m_clsInstUtils.CanStartRun(instPaneInfo)
        'Also ckecks if instrument is in sum interlock mode
        If (enumConfigStatus = modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_NO) Then
            ' If this instrument is the one on screen in the active context, the start goes
            ' through the UI component as a menu click. Otherwise it is started directly by
            ' connection handle.
            If IsCurrentConnectionUIAndContext(instPaneInfo.ConnectionHandle) Then
                HandleStartRun()
            Else
                Dim blnProcessStartRunSucceeded As Boolean = ProcessStartRun(instPaneInfo.ConnectionHandle)
                ' After a direct start, a context that is showing diagnostics is switched to the
                ' single tab and component so the running instrument's view is displayed.
                If (blnProcessStartRunSucceeded AndAlso StrComp(m_strCurrentProgId, "agtuicompinstrdiag.agtinstrdiag", CompareMethod.Binary) = 0) Then
                    'Changing tab when auto run started
                    Dim vntInfo As System.Array
                    vntInfo = System.Array.CreateInstance(GetType(System.Object), 1)
                    vntInfo(0) = ProgIdToTabId("agtuicompsingleinstrument.agtsingleinst")
                    m_ifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_SET_CURRENT_TAB, vntInfo)
                    InvokeUIComp("agtuicompsingleinstrument.agtsingleinst")
                End If
            End If
        Else
            HandleInstConfigError(enumConfigStatus, instPaneInfo)
            Codesite.TraceError("Cannot start the auto run. Invalid Configration")
        End If
    End Sub

#End Region ' End of Private Methods
End Class
