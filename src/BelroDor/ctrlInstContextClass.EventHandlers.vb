' Wires a user control for instrument connections to instrument, data-acquisition server, license,
' file-dialog and tree events, and turns them into progress, status-bar, tab, preview and log
' updates. A two-second timer checks the acquisition server's process ID. When that process is
' gone, RecoveryFromDAQCrash creates a new server, broadcasts it, logs and saves any run in
' progress on each connection, and hands the new server to every connection pane. AddLogItem
' builds the run and instrument log entries. The m_blnIsCurrentContext flag limits most UI changes
' to when this context is shown, and m_blnDAQcrashed tells the recovery log entries which kind of
' crash they follow.
Partial Public NotInheritable Class ctrlInstContextClass
    Inherits System.Windows.Forms.UserControl

    Private Overloads Sub m_Assay_EnterSampleRun(ByVal WellID As Integer) Handles m_Assay.EnterSampleRun
        Try
            ' The data-point and event counters are reset before the context check, so every
            ' context starts counting again at each well, even when its UI is not shown.
            m_lngOldNumDataPoints = 0
            m_lngOldNumEvents = 0
            If Not m_blnIsCurrentContext Then Exit Sub
            UpdateUIOnSampleChange(Interop.DataAcqServer.DAQS_RUN_STATE.DAQS_RUNNING, WellID)
        Catch ex As Exception
            Codesite.TraceWarning(ex.ToString)
        End Try
    End Sub

    Private Overloads Sub m_Assay_EnterSampleVisibleRange(ByVal WellID As Integer)
    End Sub

    Private Overloads Sub m_Assay_ExitSampleRun(ByVal WellID As Integer) Handles m_Assay.ExitSampleRun
        ' Only the connection shown in the current UI and context drives the progress bar, so runs
        ' on other connections never move it.
        Try
            If Not IsCurrentConnectionUIAndContext(m_clsCurrentInstPaneInfo.ConnectionHandle) Then Exit Sub
            Dim chip As Interop.AgtDataContainer.IChip =
                m_clsCurrentInstPaneInfo.IAssayPtr.AgtVespucciDC.Chipset.Chips.First()
            Dim NumOfChannels As Integer = chip.AssayBody.DAAssaySetpoints.DAMAssayInfoCommon.CustomMeasureNumOfChannels
            With m_ifcAgtUIFWInteraction.ProgressBar
                ' The bar's maximum is twice the channel count, and each well exit adds one step.
                ' For example, 8 custom-measure channels give a maximum of 16, and the first exit
                ' moves the value from 0 to 1.
                .Max = NumOfChannels * 2
                .Min = 0
                .Value = .Value + 1
            End With
            ' This blanks the chip image, as ClearUI does, once the well has been acquired.
            m_ifcAgtUIFWInteraction.ContextBar.SetChipImage(0, " ")
        Catch ex As Exception
            Codesite.TraceWarning(ex.ToString)
        End Try

    End Sub

    Private Overloads Sub m_Assay_ExitSampleVisibleRange(ByVal WellID As Integer)
    End Sub

    Private Overloads Sub m_Assay_ProgessTask(ByVal Value As Integer, ByVal Max As Integer)
    End Sub

    Private Sub m_clsAssayInstrument_ScriptStepChanged(ByRef pVal As Interop.AgtAssayManagement.ScriptStep) Handles m_clsAssayInstrument.ScriptStepChanged
        Try
            ' A script step on a hidden context is ignored, so the status bar only shows steps
            ' from the shown instrument.
            If m_blnIsCurrentContext Then
                m_ifcAgtUIFWInteraction.StatusBar.Text = pVal.Description
            End If
        Catch ex As Exception
            Codesite.TraceWarning(ex.ToString)
        End Try
    End Sub

    Private Sub m_clsEDSListner_LicenseDeleted(ByVal varModuleName As Object)
        Try
            ' With blnIsTerminateAll set, every connection is closed when the user may not run
            ' without a license and no pack is installed. When a license or pack remains, nothing
            ' happens.
            If CheckWhetherToTerminateConnection(hconn:=0, blnIsTerminateAll:=True) Then
                Exit Sub

            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
    Private Sub m_clsFileOpenDlg_OnFileChange(ByVal strNewFileName As String) Handles m_clsFileOpenDlg.OnFileChange
        Try
            Dim clsDCPreview As New Interop.AgtDCPreview.CDCPreview
            Dim ifcAgtDataAccess As New Interop.AgtDataManager.AgtDataAccess
            ' The file is read through the data manager and rendered as HTML for the whole
            ' document before the dialog's HTML document is checked.
            Dim strPreview As String = clsDCPreview.HTMLPreview(
                                                ifcAgtDataAccess.Preview(strNewFileName),
                                                Interop.AgtDCPreview.PreviewInfo.agtEntireDocument)
            Dim ifcHTMLDoc As Interop.mshtml.IHTMLDocument2 = m_clsFileOpenDlg.HTMLDoc
            If ifcHTMLDoc Is Nothing Then
                Codesite.TraceWarning("No HTMLDocument available. Preview will not be created!")
                Exit Sub
            End If
            ifcHTMLDoc.body.innerHTML = strPreview
            ' A style sheet is only created when the page has none, so changing the selection many
            ' times does not stack extra sheets.
            If ifcHTMLDoc.styleSheets.length = 0 Then
                ifcHTMLDoc.createStyleSheet(Convert.ToString(GetRegistryValue("AppStyleSheet")))
            End If
            Return
        Catch exc As Exception
            ShowError(exc)
        End Try
    End Sub

    Private Sub m_clsInstFeature_SetFeatures(ByVal pFSAccess As Interop.RSManager.IFSAccess) Handles m_clsInstFeature.SetFeatures
        Try
            ' When diagnostics are not allowed and the diagnostics component is the one shown, the
            ' view first moves to the single-instrument tab. This way the tab is not disabled
            ' while it is in use.
            If Not m_clsInstFeature.CanSeeDiagnosticsTab() Then
                'Disable and switch from Active DiagTab to Config tab
                If StrComp(m_strCurrentProgId, "agtuicompinstrdiag.agtinstrdiag", CompareMethod.Text) = 0 Then
                    HandleTabSwitchEvent(ContextTabConstants.TAB_SINGLE)
                End If
            End If
            ' The tab state is worked out again on every feature update, whether diagnostics are
            ' allowed or not.
            DisableDiagTab(True)
        Catch ex As Exception
            Codesite.TraceWarning(ex.ToString)
        End Try
    End Sub

    Private Sub tmrPollProcess_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrPollProcess.Tick
        Try
            ' This runs every 2000 ms, as set in UserControl_Initialize, against the PID saved by
            ' CreateDAQ.
            If Not IsProcessRunnningByPID(m_lDAQPID) Then
                Codesite.TraceWarning("DAQ is crashed! Start recovery")
                RecoveryFromDAQCrash()
            End If

        Catch ex As Exception
            ' The timer is stopped before the error is shown, so a lasting failure does not raise
            ' a new error box every two seconds.
            tmrPollProcess.Enabled = False
            ShowError(ex)
        End Try
    End Sub
    Private Sub RecoveryFromDAQCrash()
        ' The process is checked again here, so a second call after the server is back does
        ' nothing.
        If IsProcessRunnningByPID(m_lDAQPID) Then Exit Sub


        ' This flag is never assigned, so CheckAndDoRecovery always gets False.
        Dim blnIsApplicationClosing As Boolean
        ' A forced create replaces m_DAQ and its saved PID even though the old object still
        ' exists, so the next timer tick polls the new process.
        CreateDAQ(True)

        Dim arrItem As System.Array = System.Array.CreateInstance(GetType(System.Object), 1)
        arrItem(0) = m_DAQ

        ' Other parts of the application learn of the new server through this one-item array.
        m_ifcAppContext.Update(m_lngContextCookie, AgtVespucciEventTypes.eUIFW_EVENT_NEW_DAQ_CREATED, arrItem)

        m_clsInstUtils.Init(m_DAQ, m_ifcAppContext, m_clsInstFeature)

        ' While this is True, the crash-recovery log texts in AddLogItem say "DAQ crash" instead
        ' of "UI crash". It is cleared again at the end of this method.
        m_blnDAQcrashed = True

        Dim clsAssayDataCont As Interop.AgtDataContainer.IAgtVespucciDC = Nothing
        For Each clsInstPaneInfo As CInstPaneInfoClass In m_collInstrumentInfo.Values
            Dim lngHandle As Integer = clsInstPaneInfo.ConnectionHandle
            If clsInstPaneInfo.IAssayPtr IsNot Nothing Then
                ' The variable keeps the last non-null assay pointer met so far in the loop, so a
                ' pane without one uses the one from an earlier pane for the chipset in its log
                ' entry.
                clsAssayDataCont = clsInstPaneInfo.IAssayPtr
            End If

            ' A handle of 0 is skipped. Only panes with a run still in progress are logged as
            ' aborted, saved and marked UIFW_RUN_ABORTED.
            If lngHandle <> 0 AndAlso clsInstPaneInfo.IsOnGoingInstRun Then
                ' Run is over start recovery
                Dim strLogString As String = IIf(lngHandle > 0,
                                                 String.Format("Run aborted on port {0}",
                                                               lngHandle), "Demo run aborted ")

                strLogString += ",after DAQ crash"
                AddLogItem(Interop.AgtLogObject.LogBook.LOGBOOK_Run_Log, enumRunLogItemType.enum_RUN_ABORTED, lngConnHandle:=lngHandle, cs:=clsAssayDataCont.Chipset, strLogItemDesc:=strLogString)
                clsInstPaneInfo.IAssayPtr.AgtVespucciDC.Save()

                arrItem = System.Array.CreateInstance(GetType(System.Object), 2)
                arrItem(0) = clsInstPaneInfo.DataFile
                arrItem(1) = AgtVespucciRunTypes.UIFW_RUN_ABORTED

                m_ifcAppContext.Update(m_lngContextCookie, AgtVespucciEventTypes.eUIFW_EVENT_UPDATE_FILE_RUN_STATE, arrItem)
            End If

            ' Every pane gets the new server, whether or not it had a run, before its UI is reset.
            clsInstPaneInfo.DAQ = m_DAQ
            ResetUIAfterDAQCrash(clsInstPaneInfo)
        Next

        CheckAndDoRecovery(blnIsApplicationClosing)

        m_blnDAQcrashed = False

    End Sub

    Private Sub ExecuteBoardCmd(ByVal clsInstPaneInfo As CInstPaneInfoClass)
        Dim blnRead As Boolean

        ' Only the listed read commands fetch data from the instrument, and any other command does
        ' nothing. A retrieval failure is traced with its message only and does not stop the
        ' caller.
        Select Case clsInstPaneInfo.BoardCmd
            Case enumBoardCmds.PM_RDMAINPS_IT,
                    enumBoardCmds.PM_RDCOOLPS_IT,
                    enumBoardCmds.PM_RDMBPSSPY_IT,
                    enumBoardCmds.PM_RDMBTEMPSPY_IT,
                    enumBoardCmds.PM_RDINLTPSSPY_IT,
                    enumBoardCmds.PM_RDCHIPTEMPSPY_IT,
                    enumBoardCmds.PM_RDCHIPPRESSPY1_IT,
                    enumBoardCmds.PM_RDCHIPPRESSPY2_IT,
                    enumBoardCmds.PM_RDPUMPACTUATORSPY_IT,
                    enumBoardCmds.PM_RDCASSTEMPSPY_IT
                Try
                    RetrieveData(clsInstPaneInfo.ConnectionHandle, blnRead,
                                        CType(clsInstPaneInfo.IAssayPtr, Interop.AgtDataContainer.IAgtVespucciDC))
                Catch ex As Exception
                    Codesite.TraceError(ex.Message)
                End Try
        End Select
    End Sub

    Private Sub instrumentsTree_BeforeFocusNode(ByVal sender As Object, ByVal e As DevExpress.XtraTreeList.BeforeFocusNodeEventArgs) Handles instrumentsTree.BeforeFocusNode
        Dim blnDenyExit As Boolean

        ' While node clicks are being ignored, focus cannot move at all.
        If m_blnIsIgnoreNodeClick Then
            e.CanFocus = False
            Exit Sub
        End If
        ' The UI container may veto leaving the current component, for example to keep unsaved
        ' input. A veto keeps the old node focused.
        m_ifcAgtUIContainer.PrepareForExitOfCurrentUIComp(blnDenyExit)
        e.CanFocus = Not blnDenyExit
    End Sub

    Private Sub instrumentsTree_FocusedNodeChanged(ByVal sender As Object, ByVal e As DevExpress.XtraTreeList.FocusedNodeChangedEventArgs) Handles instrumentsTree.FocusedNodeChanged
        Try
            ' Tree changes in a hidden context are ignored.
            If Not m_blnIsCurrentContext Then Exit Sub
            ProcessTreeNodeClick(e.Node)
            Exit Sub
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
    Private Sub UserControl_Initialize()
        Try

            ' The order matters: the port list and the instrument dictionary exist before the
            ' server is created, and the crash timer starts only after CreateDAQ has stored a PID
            ' to poll.
            m_blnConnectionToAllInstrumentsDone = False

            LoadLabelsFromResourceDLL()

            DetectAvailableComPorts()
            m_collInstrumentInfo = New Dictionary(Of Integer, CInstPaneInfoClass)
            m_lngCurrentInst = 0
            m_strDefaultUIComp = "agtuicompsingleinstrument.agtsingleinst"
            CreateDAQ(False)

            tmrPollProcess.Interval = 2000
            tmrPollProcess.Enabled = True
        Catch ex As Exception
            ShowError(ex)
        End Try


    End Sub

    Private Sub CreateDAQ(Optional ByRef blnForced As Boolean = False)
        ' Without the forced flag, an existing server is kept, so repeated calls create only one.
        ' m_ifcInstrumentState is the same object seen through its instrument-state interface.
        If m_DAQ Is Nothing Or blnForced Then
            m_DAQ = New Interop.DataAcqServer.InstrumentControl
            m_ifcInstrumentState = m_DAQ
            m_lDAQPID = m_DAQ.PID
        End If
    End Sub
    Private Sub DetectAvailableComPorts()
        Dim strPorts() As String = IO.Ports.SerialPort.GetPortNames
        availableCOMPorts.Clear()
        ' Port 0 always comes first. Elsewhere, port 0 marks a demo run in the log texts.
        availableCOMPorts.Add(0)
        For Each strPortName As String In strPorts
            Try
                ' A name such as "COM3" becomes 3. A name that does not convert to an integer
                ' after "COM" is removed is traced and left out.
                availableCOMPorts.Add(Convert.ToInt32(strPortName.Replace("COM", "")))
            Catch exc As Exception
                Codesite.TraceError(String.Format("Unusable COM port name detected: {0} [{1}]", strPortName, exc.Message))
            End Try
        Next
        availableCOMPorts.Sort()

        ' The pane count is the number of names the system reported, including ones that failed to
        ' convert, but not the extra 0 entry.
        m_lngPaneCount = strPorts.Length
    End Sub

    Private Sub ctrlInstContext_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
        ' The tree always fills the whole client area.
        instrumentsTree.SetBounds(0, 0, Me.ClientRectangle.Width, Me.ClientRectangle.Height)
    End Sub


    Private Sub AddLogItem(ByVal eLogBook As Interop.AgtLogObject.LogBook, ByVal lngRunLogItemType As enumRunLogItemType,
                           ByVal lngConnHandle As Integer,
                           Optional ByRef cs As Interop.AgtDataContainer.IChipset = Nothing,
                           Optional ByRef strLogItemDesc As String = "", Optional ByRef lngErrorNumber As Integer = 0,
                           Optional ByRef errorLevel As Object = Nothing,
                           Optional ByRef HelpId As Integer = 0)

        Try

            Dim strLogText As String = ""
            Dim strDataFile As String
            Dim esCategory As Interop.SystemDataAccess.Category
            Dim esSubCategory As Interop.SystemDataAccess.SubCategory
            Dim esChannelSubCategory As Interop.SystemDataAccess.SubCategory
            Dim esEventType As Interop.SystemDataAccess.EventType
            Dim lngTotalChannels As Integer, lngChipType As Interop.AgtDataContainer.TypeConstants,
                lngCurentChannel As Integer, lngNoOfCustomMeasChansPerAssay As Integer, lngPort As Integer

            ' Without a log object the entry is dropped and only traced.
            If m_ifcAppContext.Log Is Nothing Then
                Codesite.TraceError("Log Empty")
                Exit Sub
            End If
            Dim clsInstPaneInfo As CInstPaneInfoClass = Nothing

            Dim cst As Interop.AgtDataContainer.IChipset = Nothing
            ' Item types below 8 take their chipset, channel and port from the pane registered for
            ' lngConnHandle. Higher types use only the cs argument and leave the port at 0.
            If lngRunLogItemType < 8 Then
                'update instrument log

                clsInstPaneInfo = GetInstPaneInfo(lngConnHandle)
                If clsInstPaneInfo.IAssayPtr IsNot Nothing Then
                    cst = clsInstPaneInfo.IAssayPtr.AgtVespucciDC.Chipset
                    lngCurentChannel = clsInstPaneInfo.IAssayPtr.WellIDAcquiring
                    lngChipType = cst.Type

                    lngTotalChannels = cst.Chips.First().AssayBody.DAAssaySetpoints.DAMAssayInfoCommon.NumOfChannels
                    lngNoOfCustomMeasChansPerAssay =
                        cst.Chips.First().AssayBody.DAAssaySetpoints.DAMAssayInfoCommon.CustomMeasureNumOfChannels

                    ' The acquiring well ID is zero-based, and -1 means no well, which gives
                    ' subcategory 0. For example, well 3 gives subcategory 4. On a TYPE_CA chip
                    ' the last channel is mapped to 13 instead: with 4 channels, well 3 gives 13.
                    If lngCurentChannel <> -1 Then
                        If lngChipType = Interop.AgtDataContainer.TypeConstants.TYPE_CA And lngCurentChannel + 1 = lngTotalChannels Then
                            esChannelSubCategory = 13
                        Else
                            esChannelSubCategory = lngCurentChannel + 1
                        End If
                    Else
                        esChannelSubCategory = 0
                    End If
                End If


                ' Entries meant for the instrument log are moved to the run log when that pane has
                ' no run in progress.
                If (eLogBook = Interop.AgtLogObject.LogBook.LOGBOOK_Instrument_Log Or
                    eLogBook = Interop.AgtLogObject.LogBook.LOGBOOK_Both) AndAlso Not clsInstPaneInfo.IsOnGoingInstRun Then
                    eLogBook = Interop.AgtLogObject.LogBook.LOGBOOK_Run_Log
                End If
                lngPort = clsInstPaneInfo.Port
            Else
                cst = cs
            End If

            Select Case lngRunLogItemType
                Case enumRunLogItemType.enum_RUN_STARTED

                    ' Port 0 stands for a demo run in this and the following texts.
                    strLogText = IIf(lngPort = 0, "Demo run started", String.Format("Run started on port {0}", lngPort))

                    strDataFile = clsInstPaneInfo.DataFile
                    strLogText = String.Format("{0} (File: {1})", strLogText, strDataFile)
                    esEventType = Interop.SystemDataAccess.EventType.EventType_Information
                    esCategory = Interop.SystemDataAccess.Category.Category_Run
                    esSubCategory = 0

                Case enumRunLogItemType.enum_RUN_COMPLETE
                    strLogText = IIf(lngPort = 0, "Demo run ended", String.Format("Run ended on port {0}", lngPort))

                    ' The well count shown here is the custom-measure channel count from the
                    ' setpoints, not a tally of wells that were acquired.
                    strLogText =
                        String.Format("{0} (Number of wells acquired: {1})", strLogText,
                                      lngNoOfCustomMeasChansPerAssay)
                    esEventType = Interop.SystemDataAccess.EventType.EventType_Information
                    esCategory = Interop.SystemDataAccess.Category.Category_Run
                    esSubCategory = 0

                Case enumRunLogItemType.enum_RUN_ABORTED
                    strLogText = IIf(lngPort = 0, "Demo run aborted", String.Format("Run aborted on port {0}", lngPort))
                    esEventType = Interop.SystemDataAccess.EventType.EventType_Error
                    esCategory = Interop.SystemDataAccess.Category.Category_Run
                    esSubCategory = 0

                Case enumRunLogItemType.enum_ERROR_IN_STARING_RUN
                    strLogText = IIf(lngPort = 0, "Error in starting demo run",
                                     String.Format("Error in starting run on port {0}", lngPort))
                    esEventType = Interop.SystemDataAccess.EventType.EventType_Error
                    esCategory = Interop.SystemDataAccess.Category.Category_Run
                    esSubCategory = 0

                Case enumRunLogItemType.enum_ERROR_INSTRUMENT

                    If lngPort > 0 Then
                        strLogText = String.Format("Instrument error occurred on port {0}, ", lngPort)
                    Else
                        strLogText = "Error occurred during Demo run, "
                    End If

                    ' With no error level the entry is an error. Level 0 gives event type 0, 1
                    ' gives information, 2 gives warning, and any other value gives error.
                    If IsNothing(errorLevel) Then
                        esEventType = Interop.SystemDataAccess.EventType.EventType_Error
                    ElseIf errorLevel = 0 Then
                        esEventType = 0
                    ElseIf errorLevel = 1 Then
                        esEventType = Interop.SystemDataAccess.EventType.EventType_Information
                    ElseIf errorLevel = 2 Then
                        esEventType = Interop.SystemDataAccess.EventType.EventType_Warning
                    Else
                        esEventType = Interop.SystemDataAccess.EventType.EventType_Error

                    End If
                    esCategory = Interop.SystemDataAccess.Category.Category_Run
                    ' Only instrument errors carry the channel subcategory worked out above, and
                    ' every other type uses 0.
                    esSubCategory = esChannelSubCategory

                Case enumRunLogItemType.enum_INSTRUMNET_INFO
                    strLogText = " "
                    esEventType = Interop.SystemDataAccess.EventType.EventType_Information
                    esCategory = Interop.SystemDataAccess.Category.Category_Run
                    esSubCategory = 0

                Case enumRunLogItemType.enum_CRASH_RECOVERY_STARTED

                    ' m_blnDAQcrashed is True only inside RecoveryFromDAQCrash, so an entry logged
                    ' from any other path reads as a UI crash.
                    strLogText = IIf(m_blnDAQcrashed = False, "Recovery started after UI crash",
                                     "Recovery started after DAQ crash")

                    esEventType = Interop.SystemDataAccess.EventType.EventType_Information
                    esCategory = Interop.SystemDataAccess.Category.Category_Run
                    esSubCategory = 0

                Case enumRunLogItemType.enum_CRASH_RECOVERY_ENDED

                    strLogText = IIf(m_blnDAQcrashed = False, "Recovery ended after UI crash",
                                     "Recovery ended after DAQ crash")

                    esEventType = Interop.SystemDataAccess.EventType.EventType_Information
                    esCategory = Interop.SystemDataAccess.Category.Category_Run
                    esSubCategory = 0

                Case enumRunLogItemType.enum_CRASH_RECOVERY_RUN_OVER

                    esEventType = Interop.SystemDataAccess.EventType.EventType_Information
                    esCategory = Interop.SystemDataAccess.Category.Category_Run
                    esSubCategory = 0

                Case Else
                    Codesite.TraceWarning("No matching case for log item")


            End Select

            Dim instrumentLogBook As Interop.AgtDataAccess.IDCStorage = Nothing
            If cst IsNot Nothing Then
                instrumentLogBook = cst.LogBook
            End If
            ' The caller's description is added directly after the generated text, so it needs its
            ' own leading separator. The chipset's log book gets the entry only when a chipset was
            ' found.
            m_ifcAppContext.Log.AddLogItem2(strLogText & strLogItemDesc, lngErrorNumber, HelpId, "Instrument Context",
                                            esEventType, 2,
                                            esCategory, esSubCategory, instrumentLogBook, eLogBook, lngConnHandle)

        Catch ex As Exception
            Codesite.TraceWarning(ex.ToString)
        End Try
    End Sub

    Private Sub CheckRawDataLimit()
        ' The registry flag is read as an integer, and any nonzero value turns on the limit.
        If Convert.ToBoolean(Convert.ToInt32(GetRegistryValue("LimitPacketFilesSize"))) = True Then
            ' The configured size is multiplied by 1024 to get the limit, so 50 becomes 51200.
            Dim lngLimitInKB = Convert.ToInt32(GetRegistryValue("PacketFilesSize")) * 1024
            Dim CollabInstDir As String = Convert.ToString(GetRegistryValue("InstallDirectory"))
            Dim PacketDir As String = System.IO.Path.Combine(CollabInstDir, "Data")
            PacketDir = System.IO.Path.Combine(PacketDir, "Packets")
            LimitDirectorySize(PacketDir, lngLimitInKB)
        End If
    End Sub

    Private Shared Sub LimitDirectorySize(ByRef path As String, ByVal maxSize As Integer)
        Try
            ' The folder size is divided by 1024 before it is compared with maxSize. Each pass
            ' deletes one file and then measures the folder again, until the folder fits.
            While modAppConstants.FolderSize(path) / 1024 > (maxSize)

                Dim oldestCreationTime As DateTime = DateTime.MaxValue
                Dim strOldestFile As String = ""

                Dim arrFiles() As String = System.IO.Directory.GetFiles(path)
                For Each strFile As String In arrFiles
                    Dim fi As New System.IO.FileInfo(strFile)
                    ' Read-only files are skipped so nothing important is deleted by accident.
                    If Not fi.IsReadOnly And fi.CreationTime < oldestCreationTime Then
                        oldestCreationTime = fi.CreationTime
                        strOldestFile = strFile
                    End If
                Next

                ' The oldest file by creation time goes first. If no file qualifies, the path
                ' stays empty, and the resulting exception is traced and ends the trimming.
                IO.File.Delete(strOldestFile)

            End While
        Catch ex As Exception
            Codesite.TraceWarning(ex.ToString)
        End Try

    End Sub

    Private Function CheckWhetherToTerminateConnection(ByVal hconn As Integer, Optional ByVal blnIsTerminateAll As Boolean = False) As Boolean
        ' Connections are closed only when both conditions hold: the user may not run without a
        ' license, and no pack is installed.
        If Not m_clsInstFeature.CanUserRunWithOutLicense() And Not IsAnyPackInstalled() Then
            If Not blnIsTerminateAll Then
                ' With a single handle, only a positive handle is closed and returns True. A
                ' handle of 0 or below returns the default False.
                If hconn > 0 Then
                    CheckWhetherToTerminateConnection = True
                    Dim clsInstPaneInfo As CInstPaneInfoClass = GetInstPaneInfo(hconn)
                    If clsInstPaneInfo IsNot Nothing Then
                        TerminateConnection(clsInstPaneInfo)
                    End If
                End If

            Else
                CheckWhetherToTerminateConnection = True
                TerminateAllConnections()
            End If
        Else
            CheckWhetherToTerminateConnection = False
        End If
    End Function

    Private Sub ClearUI()
        With m_ifcAgtUIFWInteraction
            .ProgressBar.Value = 0

            .StatusBar.InstrumentState = ""
            .StatusBar.Text = ""

            .ContextBar.Context = ""
            .ContextBar.DocumentState = ""
            .ContextBar.SetEventState(Interop.AgtUIFramework.AgtEventLevel.EventLevel_None, "", "")
            .ContextBar.SetChipImage(0, " ")
        End With
    End Sub

    ''' <summary>
    ''' The port is opened for read and write with share mode 0, which asks for exclusive access.
    ''' The open fails when another handle already holds the port, and a successful open is closed
    ''' right away.
    ''' </summary>
    Private Shared Function IsComPortFree(ByVal nPort As Short, ByRef strErrDesc As String) As Boolean
        Try
            Dim hDevice As Integer
            Const INVALID_HANDLE_VALUE As Integer = -1
            Dim strPortName As String = String.Format("COM{0}", nPort)
            Const GENERIC_READ As Integer = &H80000000
            Const GENERIC_WRITE As Integer = &H40000000
            Const OPEN_EXISTING As Integer = 3

            hDevice = CreateFile(strPortName, GENERIC_READ Or GENERIC_WRITE, 0,
                                    0, OPEN_EXISTING, 0, 0)

            If hDevice = INVALID_HANDLE_VALUE Then _
                   Throw New System.ComponentModel.Win32Exception

            CloseHandle(hDevice)

            IsComPortFree = True

        Catch exc As Exception
            ' On any failure the function keeps its default False, and the reason comes back
            ' through strErrDesc.
            strErrDesc = exc.Message
        End Try
    End Function
    ''' <summary>
    ''' Returns True when the diagnostics tab should be disabled, and it changes the tab only for
    ''' the shown context when blnIsMakeUIChange is set. With no current pane it returns False and
    ''' changes nothing.
    ''' </summary>
    Private Function DisableDiagTab(Optional ByVal blnIsMakeUIChange As Boolean = True) As Boolean
        Dim blnRetVal As Boolean
        If m_clsCurrentInstPaneInfo Is Nothing Then
            Exit Function
        End If
        Dim lngConnHandle As Integer = m_clsCurrentInstPaneInfo.ConnectionHandle

        If lngConnHandle > 0 Then ' Connected Instr
            ' A connected instrument that is not ready always disables the tab. A ready one
            ' disables it only when diagnostics are not allowed, as the inline expression comes
            ' out True exactly when CanSeeDiagnosticsTab is False.
            Dim blnIsDeviceReady As Boolean = m_ifcInstrumentState.GetReadyState(lngConnHandle)
            If Not blnIsDeviceReady Then
                blnRetVal = True
            Else
                blnRetVal = CBool(CBool(0) Or (If(m_clsInstFeature.CanSeeDiagnosticsTab, 0, 1)))
            End If
            ' A run in progress on any instrument also disables the tab, whatever this
            ' instrument's own state is.
            blnRetVal = blnRetVal Or (IsAnyOnGoingInstRun())

        Else
            ' A handle of 0 or below uses only the feature check and the run check, with no
            ' ready-state query.
            blnRetVal = Not (m_clsInstFeature.CanSeeDiagnosticsTab) Or IsAnyOnGoingInstRun()
        End If
        If m_blnIsCurrentContext And blnIsMakeUIChange Then
            HandleEnableDisableTab(Not blnRetVal, ContextTabConstants.TAB_DIAGNOSTICS)
        End If
        DisableDiagTab = blnRetVal

    End Function
End Class
