' Runs a verification for the currently open file and records its outcome. OnStartValidationRun
' marks the file as running, blocks node changes and the configuration tree, then starts
' diagnosis. Without an instrument connection only software diagnosis runs; otherwise it runs
' against the selected connection. The diagnose object then raises events back here.
' CurrentProgress drives the progress bar, and EndTest saves the file and marks each finished test
' in the tree. OfflineDuringRun is routed into AbortRun, which is the single completion path: it
' saves results, clears Apply flags and re-enables the UI. After a disconnect it also locks the
' app and arms a timer, whose Tick unlocks the app and calls OnInstrumentWentOffline. The methods
' share state through mcollOpenFiles(mlngCurrentFileID), marrInstruConn(mintSelectedInstruNo),
' canChangeNodes and the run flags.
Option Strict Off
Option Explicit On

Imports GalroLio.modLogUtilities
Imports GalroLio.modXMLUtilities
Imports GalroLio.modGlobal
Imports GalroLio.modInstrumentUtils
Imports GalroLio.modFileUtilities
Imports GalroLio.clsDiagWrapper
Imports System.Xml
Imports System.IO
Imports GalroLio.CValidFileInfo
Imports Interop.LtXmlComLib4

Imports Interop.msxml4
Imports System.Windows.Forms


Partial Public NotInheritable Class ctrlValidation
    Inherits System.Windows.Forms.UserControl
    Implements Interop.AgtUIFramework.IAgtUIContext
    Implements Interfaces._ctrlValidation
    Implements Interfaces.__ctrlValidation_Event


#Region "Attributes"
#End Region

#Region "Methods"
    ''' <summary>
    ''' Combines two tree-node selection images into one parent image. Equal inputs come back
    ''' unchanged. "None" mixed with "some" or "all", and "some" mixed with "all", give "some". For
    ''' example, (imgNoTestSelected, imgAllTestsSelected) gives imgSomeTestsSelected.
    ''' imgTestSelectionNotAllowed on either side yields the other value. Any other pair falls to
    ''' the larger enum value.
    ''' </summary>
    Private Shared Function GetImageStatus(ByVal imageType1 As NodeImageType, ByVal imageType2 As NodeImageType) As NodeImageType

        If imageType1 <> imageType2 Then
            If imageType1 = modGlobal.NodeImageType.imgNoTestSelected And (imageType2 = modGlobal.NodeImageType.imgSomeTestsSelected Or imageType2 = modGlobal.NodeImageType.imgAllTestsSelected) Then
                imageType1 = modGlobal.NodeImageType.imgSomeTestsSelected
            ElseIf (imageType1 = modGlobal.NodeImageType.imgSomeTestsSelected Or imageType1 = modGlobal.NodeImageType.imgAllTestsSelected) And imageType2 = modGlobal.NodeImageType.imgNoTestSelected Then
                imageType1 = modGlobal.NodeImageType.imgSomeTestsSelected
            ElseIf imageType1 = modGlobal.NodeImageType.imgSomeTestsSelected And imageType2 = modGlobal.NodeImageType.imgAllTestsSelected Then
                imageType1 = modGlobal.NodeImageType.imgSomeTestsSelected
            ElseIf imageType1 = modGlobal.NodeImageType.imgAllTestsSelected And imageType2 = modGlobal.NodeImageType.imgSomeTestsSelected Then
                imageType1 = modGlobal.NodeImageType.imgSomeTestsSelected
            ElseIf imageType1 = modGlobal.NodeImageType.imgTestSelectionNotAllowed Then
                imageType1 = imageType2
            ElseIf imageType2 = modGlobal.NodeImageType.imgTestSelectionNotAllowed Then
                imageType1 = imageType1
            Else
                ' IIf returns Object; with Option Strict Off it converts back to NodeImageType
                ' implicitly.
                imageType1 = IIf(imageType1 > imageType2, imageType1, imageType2)
            End If
        End If
        Return imageType1

    End Function

    Private Sub OnStartValidationRun()
        Dim objIDs() As Object
        Dim objValidFileInfo As CValidFileInfo
        Dim arrIDs() As Object


        ' Looks up the file being validated; with no open entry for mlngCurrentFileID there is
        ' nothing to run.
        objValidFileInfo = mcollOpenFiles.Item(mlngCurrentFileID)
        If objValidFileInfo Is Nothing Then Exit Sub

        Try
            'Before starting a run, make sure that there is atleast one transducer configuted
            'in the system.
            If Not objValidFileInfo.AtleastRanOnce Then
                ' The pre-run check only happens before a file's first run; a True result means
                ' the start is cancelled.
                If OnBeforeStartRun() = True Then Exit Sub
            End If

            Using objHourGlass As New Hourglass

                ' IsDirty is cleared here and set back to True by AbortRun once results have been
                ' written.
                objValidFileInfo.IsRunning = True
                objValidFileInfo.IsDirty = False
                ' canChangeNodes stays False for the whole run and is restored by AbortRun or by
                ' the Catch below.
                canChangeNodes = False

                'Disable the configuration tree.
                ReDim objIDs(0)
                objIDs(0) = False
                ' Sending False disables the configuration component; AbortRun sends True with the
                ' same event to re-enable it.
                mifcAgtUIContainer.SendEventToUIComp("AgtUICompValidConfig.AgtConfiguration", mlngCookie, AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_INFO_CHANGED, objIDs)

                ' The file's root key has the form "Root/<fileID>/0", e.g. file 3 gives
                ' "Root/3/0"; the subtree is switched into run mode.
                Dim objRootNode As DevExpress.XtraTreeList.Nodes.TreeListNode = FindNode(treValidationContext, "Root/" & CStr(mlngCurrentFileID) & "/0")
                UpdateTestNodesWRTRun(objRootNode, True)
                mclsDiagnose.DiagDC = objValidFileInfo.DiagDC
                ' Without a valid connection only software diagnosis runs, and no run-started
                ' event is sent to the app context.
                If marrInstruConn(mintSelectedInstruNo) = INVALID_CONNECTION Then
                    mclsDiagnose.StartSWDiagnosis()
                Else
                    ReDim arrIDs(0)
                    arrIDs(0) = marrInstruConn(mintSelectedInstruNo)
                    mifcAppContext.Update(mlngCookie, AgtVespucciEventTypes.eUIFW_EVENT_DIAGNOSTICS_RUN_STARTED, arrIDs)
                    mclsDiagnose.StartDiagnosis(m_clsDAQ, marrInstruConn(mintSelectedInstruNo))
                End If
            End Using

        Catch ex As Exception
            ' Rolls back only the running state that was actually set, then rethrows so the caller
            ' still sees the failure.
            If Not objValidFileInfo Is Nothing Then
                If objValidFileInfo.IsRunning Then
                    objValidFileInfo.IsRunning = False
                    canChangeNodes = True
                End If
            End If
            Codesite.TraceError(ex.ToString)
            Throw
        End Try
    End Sub

    Private Sub m_tmrInstrumentWentOffline_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles m_tmrInstrumentWentOffline.Tick
        Try
            ' The timer is disabled first so the offline handling runs once per arming.
            m_tmrInstrumentWentOffline.Enabled = False

            ' The run is completed and now it is time to autoinstall the instrument.
            OnInstrumentWentOffline(marrInstruConn(mintSelectedInstruNo))
        Catch ex As Exception
            ShowError(ex)
        Finally
            ' Releases the lock taken in AbortRun just before it armed this timer, even if the
            ' offline handling throws.
            mifcAppContext.UnlockApp()
        End Try
    End Sub
    ''' <summary>
    ''' A disconnect during a run is treated as an abort, so all cleanup lives in AbortRun.
    ''' </summary>
    Private Sub mclsDiagnose_OfflineDuringRun() Handles mclsDiagnose.OfflineDuringRun
        Try

            ' Abort the run
            mclsDiagnose_AbortRun()

        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles both a normal finish and an abort. The message shown depends on
    ''' m_blnInstrunetOfflineDuringRun.
    ''' </summary>
    Private Sub mclsDiagnose_AbortRun() Handles mclsDiagnose.AbortRun

        Dim objArgs() As Object

        Dim objConfigDCValid As Interop.AgtDiagDCCont.AgtVespucciDiagDC
        Dim objValFileInfo As CValidFileInfo
        Dim clsAgtESigDialog As Interop.AgtESigDialog.CAgtESigDialog
        Dim ifcDAQInstrument As Interop.DataAcqServer.IDAQInstrumentState
        Dim ifcTest As Interop.AgtDiagDCCont.ITest

        Try
            ' m_blnRunAborted is set further down, so a second AbortRun or OfflineDuringRun event
            ' does nothing until the flag is cleared.
            If m_blnRunAborted = True Then Exit Sub

            If m_blnInstrunetOfflineDuringRun Then
                MessageBox.Show("Verification run aborted due to connection termination. Verification file will no longer be active." & ControlChars.CrLf & "All results up to the last run will be saved as a read only file.", "2100 Expert", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)
                mifcAgtUIFWInteraction.ContextBar.SetEventState(Interop.AgtUIFramework.AgtEventLevel.AGTEVENT_INFO, "Verification Run Aborted.", "Verification Run Aborted.")
                mifcAgtUIFWInteraction.StatusBar.Text = "Verification Run Aborted."
                ' Records that the read-only notice has already been shown to the user.
                m_blnDisplayedOpenInReadOnlyMsgbox = True
            Else
                MessageBox.Show("Verification Run Complete.", "2100 Expert", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)
                mifcAgtUIFWInteraction.ContextBar.SetEventState(Interop.AgtUIFramework.AgtEventLevel.AGTEVENT_INFO, "Verification Run Complete.", "Verification Run Complete.")
                mifcAgtUIFWInteraction.StatusBar.Text = "Verification Run Complete."
            End If

            mifcAgtUIFWInteraction.ContextBar.SetChipImage(0, "")

            objValFileInfo = mcollOpenFiles.Item(mlngCurrentFileID)
            objValFileInfo.IsRunning = False
            ' The file now holds new results, so it is marked dirty before being saved below.
            objValFileInfo.IsDirty = True
            objConfigDCValid = objValFileInfo.DiagDC

            AddLogItem(enumLogItemType.enum_VALIDATION_RUN_COMPLETED)

            Dim objRootNode As DevExpress.XtraTreeList.Nodes.TreeListNode = FindNode(treValidationContext, "Root/" & CStr(mlngCurrentFileID) & "/0")
            UpdateTestNodesWRTRun(objRootNode, False)

            ' as we are not running the selected tests, we have to set back
            ' the selected flag im confdccol!
            clsAgtESigDialog = New Interop.AgtESigDialog.CAgtESigDialog
            clsAgtESigDialog.Init(mclsAppRegistry)

            ' Clears Apply on every test that has it set, so no selection is carried into the
            ' saved file or the next run.
            For Each ifcTest In CType(objConfigDCValid, Interop.AgtDiagDCCont.IAgtVespucciDiagDC).TestSet.Tests
                If ifcTest.Apply Then ifcTest.Apply = False
            Next ifcTest

            ' A failed save is reported but does not stop the rest of the cleanup.
            If Not SaveFile(objValFileInfo.FileName, True) Then
                Codesite.TraceError("Unable to save test results into file: " & mcollOpenFiles.Item(mlngCurrentFileID).FileName)
                MessageBox.Show("Unable to save test results into file: " & mcollOpenFiles.Item(mlngCurrentFileID).FileName, "2100 Expert", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            mifcAgtUIFWInteraction.ProgressBar.Value = 0

            canChangeNodes = True

            'Update the menu status
            UpdateMenuItems()

            'Enable the configuration tree.
            ReDim objArgs(0)
            ' True re-enables the configuration component that OnStartValidationRun disabled.
            objArgs(0) = True
            mifcAgtUIContainer.SendEventToUIComp("AgtUICompValidConfig.AgtConfiguration", mlngCookie, AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_INFO_CHANGED, objArgs)

            m_blnRunAborted = True
            If marrInstruConn(mintSelectedInstruNo) <> INVALID_CONNECTION Then
                ifcDAQInstrument = m_clsDAQ
                ' The instrument's run state is reset and the stop event is sent only when a real
                ' connection was used, matching the start event in OnStartValidationRun.
                ifcDAQInstrument.ResetRunState(marrInstruConn(mintSelectedInstruNo))
                ifcDAQInstrument = Nothing
                Dim arrIDs() As Object
                ReDim arrIDs(0)
                arrIDs(0) = marrInstruConn(mintSelectedInstruNo)
                mifcAppContext.Update(mlngCookie, AgtVespucciEventTypes.eUIFW_EVENT_DIAGNOSTICS_RUN_STOPPED, arrIDs)
                ' If an instrument was disconnected during the run then it must end up in the
                ' event scenario 7 in the test plan. That is , an messagebox appears saying
                ' that the run was aborted and all previous results until the last run, and
                ' the file will be open in readonly mode.

                ' I put this code in here so that it occurs at the very end of the run after all
                ' the events have been fired and stopped.

                If m_blnInstrunetOfflineDuringRun Then
                    ' The flag is cleared before the timer is armed, so a later run starts from
                    ' the normal completion path.
                    m_blnInstrunetOfflineDuringRun = False
                    ' The run is completed and now it is time to autoinstall the instrument.

                    mifcAppContext.LockApp() ' This is done to block "Open" menu from the menu bar.
                    ' Offline handling is deferred to the timer tick instead of being called
                    ' directly; the app stays locked until that tick's Finally.
                    m_tmrInstrumentWentOffline.Enabled = True
                End If
            End If
        Catch ex As Exception
            ' On failure node editing is restored and any app lock is released, so the UI is not
            ' left blocked.
            canChangeNodes = True
            mifcAppContext.UnlockApp()

            ShowError(ex)
        End Try
    End Sub

    ' This steps is to add an instrument node in the form an XML and return that XML in string form.
    ' This string is then inserted into the SDAL
    Private Function CreateInstrumentNode() As String
        ' Builds an instrument description from the live connection's details and returns it as
        ' raw XML with CRLF line ends.
        Dim clsInstrument As Interop.SystemInfoLibVB.Instrument
        Dim objBoard As Interop.SystemInfoLibVB.Board
        Dim strInstFirmwareVersion As String
        Dim strDiagSWVersion As String
        Dim strInstID As String
        Dim strInstHWID As String
        Dim strInstFriendlyName As String
        Dim strSerialNum As String
        Dim intInstrumentClass As INSTRUMENT_TYPE
        Dim ifcDAQInstState As Interop.DataAcqServer.IDAQInstrumentState
        Dim eCartridge As CARTRIDGE_TYPE

        clsInstrument = New Interop.SystemInfoLibVB.Instrument
        strInstID = ""
        strInstHWID = ""
        strInstFirmwareVersion = ""
        strSerialNum = ""
        strInstFriendlyName = ""
        strDiagSWVersion = ""

        ifcDAQInstState = m_clsDAQ
        ifcDAQInstState.GetDetails(marrInstruConn(mintSelectedInstruNo), strInstID, strInstFirmwareVersion, strDiagSWVersion, strSerialNum, strInstFriendlyName, strInstHWID)

        eCartridge = GetCartridgeType(marrInstruConn(mintSelectedInstruNo), m_clsDAQ, mclsAppRegistry)
        intInstrumentClass = GetInstrumentType(marrInstruConn(mintSelectedInstruNo), m_clsDAQ)

        ' An empty friendly name falls back to the serial number.
        If strInstFriendlyName = "" Then strInstFriendlyName = strSerialNum


        ' Any cartridge type other than electrode or pressure is recorded as Clamshell_UnKnown.
        Select Case eCartridge
            Case CARTRIDGE_TYPE.ELECTRODE_CARTRIDGE
                clsInstrument.Clamshell = Interop.SystemInfoLibVB.Clamshell_.Clamshell_Electrode
            Case CARTRIDGE_TYPE.PRESSURE_CARTRIDGE
                clsInstrument.Clamshell = Interop.SystemInfoLibVB.Clamshell_.Clamshell_Pressure
            Case Else
                clsInstrument.Clamshell = Interop.SystemInfoLibVB.Clamshell_.Clamshell_UnKnown
        End Select

        clsInstrument.FirmwareVersion = strInstFirmwareVersion
        clsInstrument.FriendlyName = strInstFriendlyName

        ' Classes A to H map one-to-one; any other class is traced and stored as
        ' InstrumentType_Unknown.
        Select Case intInstrumentClass
            Case INSTRUMENT_TYPE.INSTRUMENT_CLASS_A
                clsInstrument.InstrumentType = Interop.SystemInfoLibVB.InstrumentType_.InstrumentType_A
            Case INSTRUMENT_TYPE.INSTRUMENT_CLASS_B
                clsInstrument.InstrumentType = Interop.SystemInfoLibVB.InstrumentType_.InstrumentType_B
            Case INSTRUMENT_TYPE.INSTRUMENT_CLASS_C
                clsInstrument.InstrumentType = Interop.SystemInfoLibVB.InstrumentType_.InstrumentType_C
            Case INSTRUMENT_TYPE.INSTRUMENT_CLASS_D
                clsInstrument.InstrumentType = Interop.SystemInfoLibVB.InstrumentType_.InstrumentType_D
            Case INSTRUMENT_TYPE.INSTRUMENT_CLASS_E
                clsInstrument.InstrumentType = Interop.SystemInfoLibVB.InstrumentType_.InstrumentType_E
            Case INSTRUMENT_TYPE.INSTRUMENT_CLASS_F
                clsInstrument.InstrumentType = Interop.SystemInfoLibVB.InstrumentType_.InstrumentType_F
            Case INSTRUMENT_TYPE.INSTRUMENT_CLASS_G
                clsInstrument.InstrumentType = Interop.SystemInfoLibVB.InstrumentType_.InstrumentType_G
            Case INSTRUMENT_TYPE.INSTRUMENT_CLASS_H
                clsInstrument.InstrumentType = Interop.SystemInfoLibVB.InstrumentType_.InstrumentType_H
            Case Else
                Codesite.TraceError("ctrlValidation::CreateInstrumentNode - Unknown Instrument Type!")
                clsInstrument.InstrumentType = Interop.SystemInfoLibVB.InstrumentType_.InstrumentType_Unknown

        End Select

        clsInstrument.SerialNumber = strSerialNum
        ' Adds four boards with IDs 0 to 3. Each board's text fields hold its ID plus one, e.g.
        ' board ID 2 gets "3".
        objBoard = clsInstrument.Boards.Board.AddNew
        objBoard.ID = 0
        objBoard.Manufacturer = "1"
        objBoard.Revision = "1"
        objBoard.SerialNumber = "1"
        objBoard.Type_ = "1"
        objBoard = clsInstrument.Boards.Board.AddNew
        objBoard.ID = 1
        objBoard.Manufacturer = "2"
        objBoard.Revision = "2"
        objBoard.SerialNumber = "2"
        objBoard.Type_ = "2"
        objBoard = clsInstrument.Boards.Board.AddNew
        objBoard.ID = 2
        objBoard.Manufacturer = "3"
        objBoard.Revision = "3"
        objBoard.SerialNumber = "3"
        objBoard.Type_ = "3"
        objBoard = clsInstrument.Boards.Board.AddNew
        objBoard.ID = 3
        objBoard.Manufacturer = "4"
        objBoard.Revision = "4"
        objBoard.SerialNumber = "4"
        objBoard.Type_ = "4"

        Return clsInstrument.ToXml(True, Interop.LtXmlComLib4.XmlFormatting.xfRaw, Interop.LtXmlComLib4.EOLType.eolCRLF, Nothing)

    End Function

    ''' <summary>
    ''' Decides whether the instrument passed the finished run, then adds, enables or disables it in
    ''' m_SDALayer and logs the change.
    ''' </summary>
    Private Sub UpdateInstrumentsInSDAL(ByVal clsValidFileInfo As CValidFileInfo)
        Dim blnHasInstrumentPassed As Boolean
        Dim objInstrumentDescription As Interop.msxml4.IXMLDOMNode
        Dim ifcDAQInstrument As Interop.DataAcqServer.IDAQInstrumentState
        Dim ifcTest As Interop.AgtDiagDCCont.ITest
        Dim xmlDomInstruments As Interop.msxml4.DOMDocument40
        Dim intReturn As Integer
        Dim strInstruments As String

        If clsValidFileInfo Is Nothing Then
            Exit Sub
        End If

        If m_clsDAQ Is Nothing Then Exit Sub

        ' It is still possible for the m_clsDAQ object to be found missing if an instrument is disconnected
        ' when the you start the run. In this scenario the run is aborted without reporting any error/warning
        ' messages. However when the user tries to start the run again after reconnecting the instrument the
        ' clsDiagnose tries to access the m_clsDAQ object to get the instrument number. This is critical and
        ' hence for now I have put a check in here that if the am_clsDAQ object is missing then return handing
        ' the control to the sub which will handle what to do next based on the event scenarios defined
        ' in the test plan.

        blnHasInstrumentPassed = True

        ' Count the number of tests that are selected. Loop trough all the tests and find out if
        ' atleast one test is selected to run
        For Each ifcTest In CType(clsValidFileInfo.DiagDC, Interop.AgtDiagDCCont.IAgtVespucciDiagDC).TestSet.Tests
            ' Only OQ hardware tests that pass FilterSatisfied and ran at least once count; VB And
            ' does not short-circuit, so FilterSatisfied is called for every test.
            If ifcTest.Qualification() = Interop.AgtDiagDCCont.QualificationType_Constants.ctQualOQHW _
                    And FilterSatisfied(ifcTest) Then
                If ifcTest.NumberOfExecutions > 0 Then
                    ' The loopback test never affects the pass/fail decision.
                    If ifcTest.ID <> Interop.AgtDiagDCCont.DiagnoseLibID.AIO_LOOPBACK_TEST_ID Then
                        ' NotRun, Warning, Passed and Skipped are all acceptable. Any other
                        ' status, e.g. a failure, marks the instrument as failed and ends the
                        ' scan.
                        If ifcTest.Status <> Interop.AgtDiagDCCont.TestStatus_Constants.agtTestStatusNotRun _
                            And ifcTest.Status <> Interop.AgtDiagDCCont.TestStatus_Constants.agtTestStatusWarning _
                            And ifcTest.Status <> Interop.AgtDiagDCCont.TestStatus_Constants.agtTestStatusPassed _
                            And ifcTest.Status <> Interop.AgtDiagDCCont.TestStatus_Constants.agtTestStatusSkipped Then
                            blnHasInstrumentPassed = False
                            Exit For
                        End If
                    End If
                End If
            End If
        Next ifcTest

        strInstruments = m_SDALayer.GetInstruments
        xmlDomInstruments = New Interop.msxml4.DOMDocument40

        xmlDomInstruments.async = False
        ' Loads the instrument list synchronously so the lookup below can query it right away.
        xmlDomInstruments.loadXML(strInstruments)

        Dim strInstID As String
        Dim strInstFirmwareVersion As String
        Dim strDiagSWVersion As String
        Dim strSerialNum As String
        Dim strInstFriendlyName As String
        Dim strProductNumber As String

        strSerialNum = ""
        strInstID = ""
        strInstFirmwareVersion = ""
        strDiagSWVersion = ""
        strProductNumber = ""
        strInstFriendlyName = ""

        ifcDAQInstrument = m_clsDAQ
        ifcDAQInstrument.GetDetails(marrInstruConn(mintSelectedInstruNo), strInstID, strInstFirmwareVersion, strDiagSWVersion, strSerialNum, strProductNumber, strInstFriendlyName)

        ' Finds the stored ID of the instrument with this serial number, e.g. serial S gives
        ' "Instruments/Instrument[SerialNumber='S']/ID". The node is Nothing when the instrument
        ' is not listed yet.
        objInstrumentDescription = xmlDomInstruments.selectSingleNode("Instruments/Instrument[SerialNumber='" & strSerialNum & "']/ID")
        'This part is for disabling the instrument in case there are failures
        If Not (m_clsFSProvider Is Nothing) AndAlso m_clsFSProvider.OverrideInstrumentValidation = True Then
            ' When the provider allows overriding, answering Yes inverts the computed result: a
            ' pass becomes a fail and a fail becomes a pass.
            If blnHasInstrumentPassed = True Then
                ' So far no selected tests have failed. Query
                intReturn = mifcAppContext.Msgbox("Verification run passed. Do you want to override the result?.", , CType(MsgBoxStyle.Information + MsgBoxStyle.YesNo, Interop.AgtUIFramework.AgtMsgBoxStyle))
                If intReturn = MsgBoxResult.Yes Then
                    blnHasInstrumentPassed = Not blnHasInstrumentPassed
                End If
            Else
                ' Some selected test failed. Query
                intReturn = mifcAppContext.Msgbox("Verification run failed. Do you want to override the result?.", , CType(MsgBoxStyle.Information + MsgBoxStyle.YesNo, Interop.AgtUIFramework.AgtMsgBoxStyle))
                If intReturn = MsgBoxResult.Yes Then
                    blnHasInstrumentPassed = Not blnHasInstrumentPassed
                End If
            End If

        End If

        If blnHasInstrumentPassed = True Then
            ' A passing instrument that is not listed is added from CreateInstrumentNode; one that
            ' is listed is enabled by its ID text.
            If objInstrumentDescription Is Nothing Then
                'Instrument does not exist, need to add it into the SDAL
                m_SDALayer.AddInstrument(CreateInstrumentNode())
                AddLogItem(enumLogItemType.enum_ADDED_INSTRUMENT_TO_THE_CONFIG_FILE, strSerialNum)
            Else
                m_SDALayer.EnableInstrument(objInstrumentDescription.text)
                AddLogItem(enumLogItemType.enum_ENABLED_INSTRUMENT_IN_THE_CONFIG_FILE, strSerialNum)
            End If
            m_SDALayer.Save()
        Else
            ' A failing instrument is disabled only if it is already listed; an unlisted failing
            ' instrument leaves m_SDALayer unchanged and unsaved.
            If Not (objInstrumentDescription Is Nothing) Then
                m_SDALayer.DisableInstrument(objInstrumentDescription.text)
                AddLogItem(enumLogItemType.enum_DISABLED_INSTRUMENT_IN_THE_CONFIG_FILE, strSerialNum)
                m_SDALayer.Save()
            End If
        End If

    End Sub

    ''' <summary>
    ''' act is the current step and Max the total; both are sent straight to the status bar progress
    ''' bar.
    ''' </summary>
    Private Sub mclsDiagnose_CurrentProgress(ByVal act As Integer, ByVal Max As Integer) Handles mclsDiagnose.CurrentProgress
        Try
            'Set the statusbar progress accordingly
            mifcAgtUIFWInteraction.ProgressBar.Max = Max
            ' AbortRun and EndTest reset this value to 0 afterwards.
            mifcAgtUIFWInteraction.ProgressBar.Value = act

            'Because the Run takes a while and is not done in another thread
            'the Application window won't be refreshed automatically
            'so do it manually.
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Runs after each test. It saves results, marks the test in the tree and, if the last result
    ''' failed, asks the user what to do. blnRepeat is ByRef, so the choice is returned to the
    ''' diagnose object.
    ''' </summary>
    Private Sub mclsDiagnose_EndTest(ByVal ifcTest As Interop.AgtDiagDCCont.ITest, ByRef blnRepeat As Boolean) Handles mclsDiagnose.EndTest

        Dim clsValFileInfo As CValidFileInfo
        Dim objTreeNode As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim strResultNodeKey As String
        Try
            'A certain test is completed.
            clsValFileInfo = mcollOpenFiles.Item(mlngCurrentFileID)
            'Save the result events.
            If Not SaveFile(clsValFileInfo.FileName) Then
                Codesite.TraceWarning("Unable to save test results into file: " & clsValFileInfo.FileName)
                Exit Sub
            End If
            mifcAgtUIFWInteraction.ContextBar.SetEventState(Interop.AgtUIFramework.AgtEventLevel.AGTEVENT_INFO, "Finished - " & ifcTest.NiceName)

            ' Now set the resulticon accordingly depending on the status of
            ' the test, either pass or fail.

            strResultNodeKey = GetNodeKeyFromQualification(ifcTest.Qualification, ifcTest.AssayClass)

            ' The result group node is chosen by qualification and assay class. Its children are
            ' walked until one has a Tag equal to the test ID; if none match, the tree is left
            ' unchanged.
            objTreeNode = FindNode(treValidationContext, strResultNodeKey).FirstNode
            While Not objTreeNode Is Nothing
                If objTreeNode.Tag = ifcTest.ID Then
                    UpdateTestResultInTree(objTreeNode, ifcTest.Status)
                    Exit While
                End If
                objTreeNode = objTreeNode.NextNode
            End While

            mifcAgtUIFWInteraction.ProgressBar.Value = 0
            mifcAgtUIFWInteraction.StatusBar.Text = "Test " & ifcTest.NiceName & " completed."

            ' Only the most recent result decides whether the failure dialog appears.
            If Not ifcTest.Results.Last.Passed Then
                m_dlgTestFailed = New dlgTestFailed
                m_dlgTestFailed.TestCaption = ifcTest.NiceName
                m_dlgTestFailed.Text = mifcAppContext.AppName
                m_dlgTestFailed.ShowDialog()
                System.Windows.Forms.Application.DoEvents()
                ' Response 1 repeats the test, 2 stops the whole run and 3 moves on without
                ' repeating. Any other value is traced and leaves blnRepeat unchanged.
                Select Case m_dlgTestFailed.Response
                    Case 1
                        blnRepeat = True
                    Case 2
                        OnStopValidationRun()
                    Case 3
                        blnRepeat = False
                    Case Else
                        Codesite.TraceError("Shouldn't come here")
                End Select
                ' The dialog is closed and disposed only after its Response has been read.
                m_dlgTestFailed.Close()
                m_dlgTestFailed.Dispose()
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub


#End Region

End Class
