Imports Interop.ObvaLin
Imports Interop.AgtDataContainer
Imports Interop.AgtUIFramework
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public NotInheritable Class CtrlDataContext
    Inherits System.Windows.Forms.UserControl

    'Message shown when the user cancels saving pending changes

    'The current display mode. This will be used to preserve the display mode
    'when switching UI components

    ' Application Context object

    'Current program id - stores the current prog id so that when we have to switch context modes (on-line/off-line)
    'We can re-invoke the current UI component with the right naming.

    ''' <summary>
    ''' Updates the active sample on the agt chip image or the mini gel to reflect the
    ''' acquiring sample.  The acquiring samples key is determined by calling into the assay
    ''' level to determine which well is acquiring.  Once that has been determined the
    ''' treelist node's tag property is updated to indicate whether it is the active node or not.
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub AcquistionBlinkTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AcquistionBlinkTimer.Tick
        Try
            Dim childNode As DevExpress.XtraTreeList.Nodes.TreeListNode
            Dim activeWellKey As Integer
            Dim rootNode As DevExpress.XtraTreeList.Nodes.TreeListNode

            For Each rootNode In mcollRunningFiles.Values
                ' Each tick swaps the root icon between image 9 and the node's state image, so a
                ' running file alternates between the two every interval.
                If rootNode.ImageIndex = rootNode.StateImageIndex Then
                    rootNode.ImageIndex = 9
                    rootNode.SelectImageIndex = 9
                Else
                    rootNode.ImageIndex = rootNode.StateImageIndex
                    rootNode.SelectImageIndex = rootNode.StateImageIndex
                End If
                activeWellKey = rootNode.Assay().WellIDAcquiring
                For Each childNode In rootNode.Nodes
                    ' Tag is True only for the child whose key equals the acquiring well.
                    ' WellIDAcquiring of -1 means no well is acquiring, and then every child gets
                    ' False.
                    childNode.Tag = (activeWellKey <> -1) AndAlso (childNode.Key = activeWellKey)
                Next
            Next

            ' Refresh repaints the tree so the new icons and Tags show up right away.
            Me.DataContextTree.Refresh()
        Catch ex As Exception
            ApplicationConstants.Codesite.TraceError(ex.ToString)
            ' Any failure stops the timer, so the error is traced once rather than on every tick,
            ' and blinking stops for every running file, not just the one that failed.
            AcquistionBlinkTimer.Enabled = False
        End Try
    End Sub
    ''' <summary>
    ''' Handles the invocation of the various menu items that the data context handles natively
    ''' </summary>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub HandleMenuItemClick(ByRef args As Array)
        Dim menuItemId As Integer
        Dim printTransaction As Transaction
        Dim exportTransaction As Transaction

        ' args(0) is the menu item id. For 13001, args(1) holds the file name passed to OpenFile.
        menuItemId = CInt(args(0))
        Select Case menuItemId
            Case TALLALOR_UI_FW_MENU_ITEM_OPEN
                Me.ProcessOpenFile()
            Case TALLALOR_UI_FW_MENU_ITEM_SAVE
                Me.PromptForSaveOfCurrentUIComp("", False, False, False)
            Case TALLALOR_UI_FW_MENU_ITEM_SAVEAS
                Me.PromptForSaveOfCurrentUIComp("", False, True, False)
            Case TALLALOR_UI_FW_MENU_ITEM_SAVESELECTEDSAMPLE
                ' The save prompt is needed only in secure mode. Outside it, saving the selected
                ' sample goes ahead with pending changes untouched.
                If appContext.IsSecureMode AndAlso Not Me.PromptForSaveOfCurrentUIComp("", False, False, False) Then
                    MessageBox.Show(errorMessageOnCancelChanges, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Return
                End If
                Me.ProcessSaveSelectedSample(Me.CurrentFileName)
            Case TALLALOR_UI_FW_MENU_ITEM_CLOSE
                ' A file that is still acquiring is not closed, and no message is shown.
                If Not mcollRunningFiles.ContainsKey(Me.CurrentFileName) Then
                    If Not Me.PromptForSaveOfCurrentUIComp("", True, False, True) Then
                        MessageBox.Show(errorMessageOnCancelChanges, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        Return
                    End If
                    Me.ProcessCloseFile(Me.CurrentFileNode, True)
                End If
            Case TALLALOR_UI_FW_MENU_ITEM_ASSAYFILE
                Me.OpenFile(CStr(args(1)), False, -1, Nothing, False)
            Case TALLALOR_UI_FW_MENU_ITEM_CLOSEALL
                Me.ProcessCloseAllFiles()
            Case TALLALOR_UI_FW_MENU_ITEM_IMPORT
                ' Import, like the database export below, asks for pending changes only in secure
                ' mode.
                If appContext.IsSecureMode AndAlso Not Me.PromptForSaveOfCurrentUIComp("", False, False, False) Then
                    MessageBox.Show(errorMessageOnCancelChanges, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Return
                End If
                Me.ProcessImport(FileTypeConstants.FILE_TYPE_MINIGEL)
            Case TALLALOR_UI_FW_MENU_ITEM_PAGESETUP
                Me.LaunchPageSetupDialog()
            Case TALLALOR_UI_FW_MENU_ITEM_PRINT
                If Not Me.PromptForSaveOfCurrentUIComp("", True, False, False) Then
                    MessageBox.Show(errorMessageOnCancelChanges, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Return
                End If
                ' Rollback discards whatever is still open on this file's transaction, so the save
                ' prompt above has to run first or unsaved edits would be lost. The same
                ' transaction object is begun again on the current assay once the dialog returns.
                printTransaction = Me.CurrentFileNode.Transaction()
                printTransaction.Rollback(Nothing)
                Me.LaunchPrintDialog(Me.CurrentFileNode)
                Me.BeginTransaction(CType(Me.CurrentAssay, IAgtVespucciDC), printTransaction)
            Case TALLALOR_UI_FW_MENU_ITEM_EXPORT
                If Not Me.PromptForSaveOfCurrentUIComp("", True, False, False) Then
                    MessageBox.Show(errorMessageOnCancelChanges, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Return
                End If
                ' Same order as printing: prompt, roll back, show the dialog, then begin the
                ' transaction again on the current assay.
                exportTransaction = Me.CurrentFileNode.Transaction()
                exportTransaction.Rollback(Nothing)
                Me.LaunchExportDialog()
                Me.BeginTransaction(CType(Me.CurrentAssay, IAgtVespucciDC), exportTransaction)
            Case TALLALOR_UI_FW_MENU_ITEM_EXPORTTODB
                If appContext.IsSecureMode AndAlso Not Me.PromptForSaveOfCurrentUIComp("", False, False, False) Then
                    MessageBox.Show(errorMessageOnCancelChanges, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Return
                End If
                Me.ExportToDB()
            ' Each tab command switches the tab and then tells the framework the tab number as a
            ' Short. The framework update is sent even when OnTabSwitch returns early because the
            ' tab is already current. 451 and 455 both lead to tab 3, and 452 and 454 both lead to
            ' tab 4.
            Case TALLALOR_CONTEXT_MENU_ITEM_HISTOGRAM
                Me.OnTabSwitch(DATA_CONTEXT_TAB_CEL_HISTOGRAM)
                Dim updateArgs As Array = Array.CreateInstance(GetType(Object), 1)
                updateArgs(0) = DATA_CONTEXT_TAB_CEL_HISTOGRAM
                uiFramework.Update(ApplicationConstants.EventTypes.eUIFW_EVENT_SET_CURRENT_TAB, updateArgs)
            Case TALLALOR_CONTEXT_MENU_ITEM_DOTPLOT
                Me.OnTabSwitch(DATA_CONTEXT_TAB_CEL_DOTPLOT)
                Dim updateArgs As Array = Array.CreateInstance(GetType(Object), 1)
                updateArgs(0) = DATA_CONTEXT_TAB_CEL_DOTPLOT
                uiFramework.Update(ApplicationConstants.EventTypes.eUIFW_EVENT_SET_CURRENT_TAB, updateArgs)
            Case TALLALOR_CONTEXT_MENU_ITEM_RAWDATA
                Me.OnTabSwitch(DATA_CONTEXT_TAB_RAW_DATA)
                Dim updateArgs As Array = Array.CreateInstance(GetType(Object), 1)
                updateArgs(0) = DATA_CONTEXT_TAB_RAW_DATA
                uiFramework.Update(ApplicationConstants.EventTypes.eUIFW_EVENT_SET_CURRENT_TAB, updateArgs)
            Case TALLALOR_CONTEXT_MENU_ITEM_ELECTROPHEROGRAM
                Me.OnTabSwitch(DATA_CONTEXT_TAB_MOL_ELECTROPHEROGRAM)
                Dim updateArgs As Array = Array.CreateInstance(GetType(Object), 1)
                updateArgs(0) = DATA_CONTEXT_TAB_MOL_ELECTROPHEROGRAM
                uiFramework.Update(ApplicationConstants.EventTypes.eUIFW_EVENT_SET_CURRENT_TAB, updateArgs)
            Case TALLALOR_CONTEXT_MENU_ITEM_GEL
                Me.OnTabSwitch(DATA_CONTEXT_TAB_MOL_GEL)
                Dim updateArgs As Array = Array.CreateInstance(GetType(Object), 1)
                updateArgs(0) = DATA_CONTEXT_TAB_MOL_GEL
                uiFramework.Update(ApplicationConstants.EventTypes.eUIFW_EVENT_SET_CURRENT_TAB, updateArgs)
            Case TALLALOR_UI_FW_MENU_ITEM_UNDO_SAVE
                Me.ProcessUndoSave()
            Case TALLALOR_UI_FW_MENU_ITEM_APPROVE_WF
                ' Signing always requires pending changes to be saved or reverted first.
                ' Cancelling aborts with the standard message.
                If Not Me.PromptForSaveOfCurrentUIComp("", False, False, False) Then
                    MessageBox.Show(errorMessageOnCancelChanges, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Return
                End If
                Me.LaunchWFSignatureDialog(Interop.AgtESigDialog.WF_ESIG_MEANING.WF_ESIG_APPROVE)
            Case TALLALOR_UI_FW_MENU_ITEM_REJECT_WF
                If Not Me.PromptForSaveOfCurrentUIComp("", False, False, False) Then
                    MessageBox.Show(errorMessageOnCancelChanges, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Return
                End If
                Me.LaunchWFSignatureDialog(Interop.AgtESigDialog.WF_ESIG_MEANING.WF_ESIG_REJECT)
            Case TALLALOR_UI_FW_MENU_ITEM_REVOKE_WF
                If Not Me.PromptForSaveOfCurrentUIComp("", False, False, False) Then
                    MessageBox.Show(errorMessageOnCancelChanges, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Return
                End If
                Me.LaunchWFSignatureDialog(Interop.AgtESigDialog.WF_ESIG_MEANING.WF_ESIG_REVOKE)
            Case TALLALOR_CONTEXT_MENU_ITEM_METHOD_PROPERTIES
                Me.OnTabSwitch(DATA_CONTEXT_TAB_METHOD_PROPERTIES)
                Dim updateArgs As Array = Array.CreateInstance(GetType(Object), 1)
                updateArgs(0) = DATA_CONTEXT_TAB_METHOD_PROPERTIES
                uiFramework.Update(ApplicationConstants.EventTypes.eUIFW_EVENT_SET_CURRENT_TAB, updateArgs)
        End Select
    End Sub
    Private Sub InitializeMenuForContext()
        ' Save and undo-save are shown but start disabled. Item 10 is hidden in secure mode, and
        ' import is shown only when the feature allows biosizing imports.
        With appContext.UIFWInteraction.Menu
            .Visible(TALLALOR_UI_FW_MENU_ITEM_OPEN) = True
            .Visible(TALLALOR_UI_FW_MENU_ITEM_CLOSE) = True
            .Visible(TALLALOR_UI_FW_MENU_ITEM_CLOSEALL) = True
            .Visible(TALLALOR_UI_FW_MENU_ITEM_SAVE) = True
            .Visible(TALLALOR_UI_FW_MENU_ITEM_UNDO_SAVE) = True
            .Enable(TALLALOR_UI_FW_MENU_ITEM_SAVE) = False
            .Enable(TALLALOR_UI_FW_MENU_ITEM_UNDO_SAVE) = False
            .Visible(TALLALOR_UI_FW_MENU_ITEM_SAVEAS) = Not appContext.IsSecureMode
            .Visible(TALLALOR_UI_FW_MENU_ITEM_SAVESELECTEDSAMPLE) = True
            .Visible(TALLALOR_UI_FW_MENU_ITEM_IMPORT) = Me.dataFeature.CanSeeImportBiosizingFiles()
            .Visible(TALLALOR_UI_FW_MENU_ITEM_EXPORT) = True
            .Visible(TALLALOR_UI_FW_MENU_ITEM_PAGESETUP) = True
            .Visible(TALLALOR_UI_FW_MENU_ITEM_PRINT) = True
        End With
    End Sub


    ''' <summary>
    ''' Otherwise - create the component or displays the component if it is already created.
    ''' </summary>
    ''' <param name="sProgID"></param>
    ''' <remarks></remarks>
    Private Sub InvokeUIComp(ByVal sProgID As String)

        Dim aEventData() As Object
        Dim aEventType As Array
        Dim aValue As Array
        Dim vespucciDC As IAgtVespucciDC
        Dim currentChipset As IChipset
        Dim sampleViewInvoked As Boolean = False

        ' Set the initial values.
        aEventType = Nothing
        aValue = Nothing

        ' The corresponding data will be passed in as an array of type VARIANT.
        ReDim aEventData(0)

        ' The hourglass is disposed before the application lock, so the cursor is restored while
        ' the lock is still held.
        Using appLock As New ApplicationLock(appContext)
        Using busyCursor As New Hourglass(Me)
            ' Empty invokes the Web browser component
            If String.IsNullOrEmpty(sProgID) Then

                ' An empty prog id clears both the simple and the default container.
                Me.uiContainer.InvokeUIComp("", aEventType, aValue, AgtUIContainerTypes.eCONTAINER_SIMPLE)
                Me.uiContainer.InvokeUIComp("", aEventType, aValue, AgtUIContainerTypes.eCONTAINER_DEFAULT)
                'We want to invoke the html help enhancement but in a web browser control.
            ElseIf sProgID = "gartevia.agtdisplayhtml" Then

                Me.uiContainer.InvokeUIComp("", aEventType, aValue, AgtUIContainerTypes.eCONTAINER_SIMPLE)

                ' The corresponding data will be passed in as an array of VT_ARRAY | VT_VARIANT.
                aValue = CreateOneBasedArray(GetType(Object), 1)

                ' Each element in the array is a VARIANT with a eUIFW_EVENT_X data type. Set the 
                ' array to the appropriate data type for each event. Set the array's values to
                ' the value of each event.
                aEventType = CreateOneBasedArray(GetType(Integer), 1)

                Dim fullHelpPathAndName As String
                ' Example: an InstallDirectory of X gives
                ' X\Configuration\Data_Context_Help_Page.htm.
                fullHelpPathAndName = String.Format("{0}\{1}\{2}", GetRegistryValue("InstallDirectory"), "Configuration", "Data_Context_Help_Page.htm")
                aEventType(1) = ApplicationConstants.EventTypes.eUIFW_EVENT_DISPLAY_HTML_PAGE
                aEventData(0) = fullHelpPathAndName
                ' Each slot gets its own copy of aEventData, so writing aEventData(0) again for
                ' the next event does not change slots already filled.
                aValue(1) = CopyArray(aEventData)

                ' Invoke the displayHtml component.
                Me.uiContainer.InvokeUIComp(sProgID, aEventType, aValue, AgtUIContainerTypes.eCONTAINER_DEFAULT)
            ElseIf sProgID = "AgtUICompRecorder.AgtRecorder" Then
                ' The recorder goes into the toolbar container with the run type of the current
                ' file, so it can tell running files from static ones.
                aValue = CreateOneBasedArray(GetType(Object), 1)
                ' Each element in the array is a VARIANT with a eUIFW_EVENT_X data type. Set the 
                ' array to the appropriate data type for each event. Set the array's values to
                ' the value of each event.
                aEventType = CreateOneBasedArray(GetType(Integer), 1)
                aEventType(1) = ApplicationConstants.EventTypes.eUIFW_EVENT_SHOW_SIGNALS
                aEventData(0) = If(Me.mcollRunningFiles.ContainsKey(Me.CurrentFileName), ApplicationConstants.AgtVespucciRunTypes.eRUNNING_FILE, ApplicationConstants.AgtVespucciRunTypes.eSTATIC_FILE)
                aValue(1) = CopyArray(aEventData)
                Me.uiContainer.InvokeUIComp(sProgID, aEventType, aValue, AgtUIContainerTypes.eCONTAINER_TOOLBAR)
            Else
                ' The sample-view branches below need an open assay to read its chipset and file
                ' type.
                vespucciDC = CType(Me.CurrentAssay, IAgtVespucciDC)
                currentChipset = vespucciDC.Chipset
                ' If the component can view sample data, it requires sample key and display 
                ' mode built into the display. Create the arrays of objects and types to 
                ' send to the UI Manager.
                If (sProgID = "agtuicompdotplot.agtdotplot" Or sProgID = "agtuicomphistogram.agthistogram" _
                          Or sProgID = "agtuicomprawdata.agtrawdata" Or sProgID = "agtuicompgelcontrol.agtuicompgel" _
                          Or sProgID = "agtuicompelectropherogram.agtuicompepg" Or sProgID = "agtuicomprfui.agtrfui") Then

                    ' The corresponding data will be passed in as an array of VT_ARRAY | VT_VARIANT.
                    aValue = CreateOneBasedArray(GetType(Object), 3)
                    ' Each element in the array is a VARIANT with a eUIFW_EVENT_X data type. Set the 
                    ' array to the appropriate data type for each event. Set the array's values to
                    ' the value of each event.
                    aEventType = CreateOneBasedArray(GetType(Integer), 3)
                    aEventType(1) = ApplicationConstants.EventTypes.eUIFW_EVENT_SAMPLE_CHANGED
                    Dim leaveDisplayModeAlone As Boolean
                    leaveDisplayModeAlone = False
                    'user was on a feature node so we do not want to change the display mode.
                    If DataContextTree.FocusedNode.Level < 2 Then
                        ' Nodes above level 2 carry no sample, so -1 goes out as the sample key
                        ' and the display mode is left as it is.
                        aEventData(0) = -1

                        leaveDisplayModeAlone = True
                    Else
                        aEventData(0) = Me.CurrentFileNode.ActiveSampleKey

                        ' A sample-level node with key -1 also leaves the display mode unchanged.
                        leaveDisplayModeAlone = (Me.DataContextTree.FocusedNode.Key = -1)
                    End If
                    aValue(1) = CopyArray(aEventData)

                    'We only set the display mode for the electropherogram component.  The E-Pgram component goes thru control in the data context vs. displaying thru
                    'the uimanager.
                    If sProgID = "agtuicompelectropherogram.agtuicompepg" Then
                        ' Example: focus on a file or feature node, or on a node whose key is -1,
                        ' gives eELECTRO_MODE; focus on a sample node gives eELECTRO_SAMPLE. Other
                        ' components send CurrentDisplayMode unchanged.
                        CurrentDisplayMode = If(leaveDisplayModeAlone, ApplicationConstants.AgtVespucciDisplayModeTypes.eELECTRO_MODE, ApplicationConstants.AgtVespucciDisplayModeTypes.eELECTRO_SAMPLE)

                    End If
                    aEventType(2) = ApplicationConstants.EventTypes.eUIFW_EVENT_DISPLAYMODE_CHANGED
                    aEventData(0) = CurrentDisplayMode
                    aValue(2) = CopyArray(aEventData)

                    ' For electropherogram components in the slave mode for a mini gel file,
                    ' set the gel component to a blank file. Then, change the context for
                    ' mini gel to this Chip file.  
                    If sProgID = "agtuicompelectropherogram.agtuicompepg" And currentChipset.FileType() = FileTypeConstants.FILE_TYPE_MINIGEL Then
                        ' For a mini gel file the rfui view gets its context only through the mini
                        ' gel component. Its own invoke below then carries no event arrays.
                        Me.uiContainer.InvokeUIComp("agtuicompminigel.minigel", aEventType, aValue, AgtUIContainerTypes.eCONTAINER_SIMPLE)
                    ElseIf sProgID = "agtuicomprfui.agtrfui" And currentChipset.FileType() = FileTypeConstants.FILE_TYPE_MINIGEL Then
                        Me.uiContainer.InvokeUIComp("agtuicompminigel.minigel", aEventType, aValue, AgtUIContainerTypes.eCONTAINER_SIMPLE)
                        aEventType = Nothing
                        aValue = Nothing
                    Else
                        Me.uiContainer.InvokeUIComp("agtuicompchipimage.agtchipimage", aEventType, aValue, AgtUIContainerTypes.eCONTAINER_SIMPLE)
                    End If

                    ' For the electropherogram and mini-gel component, check if the component is in
                    ' comparison mode. If it is, shut it off. ie. send a standard context to the
                    ' mini gel component.
                    If sProgID = "agtuicompelectropherogram.agtuicompepg" _
                        Or sProgID = "agtuicompgelcontrol.agtuicompgel" Then
                        ' Slot 3 is filled only for these two components. The others leave it at
                        ' the array's default.
                        aEventType(3) = ApplicationConstants.EventTypes.eUIFW_EVENT_IS_COMPARISON_CONTEXT
                        aEventData(0) = False ' Not a Comparison context
                        aValue(3) = CopyArray(aEventData)
                    End If

                    ' The sample-view component gets sample key, display mode and, where set, the
                    ' comparison flag. The simple container was given its context just above.
                    Me.uiContainer.InvokeUIComp(sProgID, aEventType, aValue, AgtUIContainerTypes.eCONTAINER_TOOLBAR)
                    sampleViewInvoked = True

                Else
                    ' No other control currently needs parameters
                    If Len(sProgID) <> 0 Then
                        If sProgID = "agtuicompchipsummary.agtchipsummary" And _
                            vespucciDC.Chipset().Type() = TypeConstants.TYPE_DIRECT And _
                                    currentChipset.FileType() = FileTypeConstants.FILE_TYPE_MINIGEL Then

                            vespucciDC.Chipset().Type() = TypeConstants.TYPE_DIRECT

                            ' The corresponding data will be passed in as an array of VT_ARRAY | VT_VARIANT.
                            aValue = CreateOneBasedArray(GetType(Object), 2)

                            ' Each element in the array is a VARIANT with a eUIFW_EVENT_X data type. Set the 
                            ' array to the appropriate data type for each event. Set the array's values to
                            ' the value of each event.
                            aEventType = CreateOneBasedArray(GetType(Integer), 2)

                            aEventType(1) = ApplicationConstants.EventTypes.eUIFW_EVENT_SAMPLE_CHANGED
                            aEventData(0) = Me.CurrentFileNode.ActiveSampleKey
                            aValue(1) = CopyArray(aEventData)

                            aEventType(2) = ApplicationConstants.EventTypes.eUIFW_EVENT_DISPLAYMODE_CHANGED
                            aEventData(0) = CurrentDisplayMode
                            aValue(2) = CopyArray(aEventData)

                            Me.uiContainer.InvokeUIComp("agtuicompminigel.minigel", aEventType, aValue, AgtUIContainerTypes.eCONTAINER_SIMPLE)

                            ' The chip summary also gets the active sample key through a direct
                            ' event, sent after the mini gel has its context.
                            aEventData(0) = Me.CurrentFileNode.ActiveSampleKey
                            ' cookie identifies this control to the UI container for direct
                            ' events.
                            Me.uiContainer.SendEventToUIComp("agtuicompchipsummary.agtchipsummary", Me.cookie, ApplicationConstants.EventTypes.eUIFW_EVENT_SAMPLE_CHANGED, aEventData)

                        Else
                            ' The corresponding data will be passed in as an array of VT_ARRAY | VT_VARIANT.
                            aValue = CreateOneBasedArray(GetType(Object), 1)

                            ' Each element in the array is a VARIANT with a eUIFW_EVENT_X data type. Set the
                            ' array to the appropriate data type for each event. Set the array's values to
                            ' the value of each event.
                            aEventType = CreateOneBasedArray(GetType(Integer), 1)
                            aEventType(1) = ApplicationConstants.EventTypes.eUIFW_EVENT_SAMPLE_CHANGED
                            aEventData(0) = -1
                            aValue(1) = CopyArray(aEventData)

                            ' To get to here, the component is the chip image which needs $CHIP as the
                            ' sample key and mode $CHIP since its open on other than Go for example a .x file
                            ' The bug was if you did a compare and the override displaymode was chip it would switch the
                            ' currentsamplekey to a well. The user does not want this.
                            Me.uiContainer.InvokeUIComp("agtuicompchipimage.agtchipimage", aEventType, aValue, AgtUIContainerTypes.eCONTAINER_SIMPLE)
                        End If
                    End If
                End If

                ' The logbook is built by its own method so the names of its controls stay fixed
                ' and its links keep working.
                If sProgID = "agtuicomplogbook.agtlogbook" Then
                    'log book has two tabs, audit trail and log book.  In order to display the audit trail under the AuditTrail tab
                    'we need each controls name to not change in order for the links to still work.  if the call was generic this would not
                    'be possible thus we make a specialized function for the call to the ui framework to display this component.
                    Me.InvokeUICompLogbook()
                ElseIf Not sampleViewInvoked Then
                    ' Components other than the sample views are invoked here without event arrays.
                    Me.uiContainer.InvokeUIComp(sProgID, Nothing, Nothing, AgtUIContainerTypes.eCONTAINER_TOOLBAR)
                End If
            End If
            ' Update the current progid.
            Me.currentProgId = sProgID
            Me.UpdateContextToolBarInUIFramework()
        End Using
        End Using
    End Sub
    Private Sub InvokeUICompLogbook()
        ''intiializing event array
        Dim aEventData() As Object
        Dim aEventType As Array
        Dim aValue As Array
        Dim dc As IAgtVespucciDC
        Dim logBookElement As Interop.AgtDataAccess.IDCDataElement
        Dim logBookNode As Interop.msxml4.IXMLDOMNode
        ' Event arrays are one-based with one slot, while aEventData is a zero-based single
        ' element.
        aEventType = CreateOneBasedArray(GetType(Integer), 1)
        ''initializing our value array
        aValue = CreateOneBasedArray(GetType(Object), 1)
        'initializing our new aEvent data
        ReDim aEventData(0)
        aEventType(1) = ApplicationConstants.EventTypes.eUIFW_EVENT_DISPLAYMODE_CHANGED
        ''give it a dc to work with

        dc = Me.CurrentAssay.AgtVespucciDC

        ' The run log is always set. The audit trail and signature log are added only in secure
        ' mode.
        Dim logBookInfo As New AgtUICompLogBookInfoClass

        logBookInfo.HelpFile = Me.HtmlHelpControl1.HelpFile

        'Sets the name of the logbook and the data we wish to display.
        logBookElement = CType(dc.Chipset.LogBook, Interop.AgtDataAccess.IDCDataElement)
        logBookNode = CType(logBookElement.XMLDOMNode, Interop.msxml4.IXMLDOMNode)
        ' The run log is shown from the first child of the chipset's logbook XML node.
        logBookInfo.SetRunOrSystemLog("Run Log", IDH_LOGBOOK_RUN_LOGBOOK, logBookNode.firstChild)
        If appContext.IsSecureMode Then
            Dim dcInfoObj As DCVersionInfo = New DCVersionInfoClass
            Dim auditTrailNode As Interop.msxml4.IXMLDOMNode
            Dim signatureLogNode As Interop.msxml4.IXMLDOMNode
            auditTrailNode = dcInfoObj.GetAuditTrail(dc, DC_TYPE.DC_TYPE_VESPUCCI_DC)
            logBookInfo.SetAuditTrail("Audit Trail", IDH_LOGBOOK_GENERAL, auditTrailNode)
            signatureLogNode = dcInfoObj.GetSignatureLog(dc, DC_TYPE.DC_TYPE_VESPUCCI_DC)
            logBookInfo.SetSignatureLog("Signature Log", IDH_LOGBOOK_GENERAL, signatureLogNode)
        End If
        aEventData(0) = logBookInfo
        aValue(1) = CopyArray(aEventData)
        Me.uiContainer.InvokeUIComp("agtuicomplogbook.agtlogbook", aEventType, aValue, AgtUIContainerTypes.eCONTAINER_TOOLBAR)

    End Sub

    Private Sub OnTabSwitch(ByVal lngTabId As Integer)
        ' Switching to the tab that is already current does nothing.
        If (lngTabId = Me.currentTabId) Then
            Return
        End If
        Me.ShowTabForSelectedFile(lngTabId)
    End Sub


    ''' <summary>
    ''' Lets the user choose a data file in the file dialog, with its preview, starting in the last
    ''' folder opened from; the chosen file is opened as a dropped file is.
    ''' </summary>
    Private Sub ProcessOpenFile()
        fileOpenDialog = New Interop.AgtFileOpenDialog.CAgtFileDialog
        With fileOpenDialog
            .Title = "Open"
            .Filter = appContext.AppName & ApplicationConstants.VESPUCCI_DATA_FILES_FILTER
            .InitialDir = Convert.ToString(GetRegistryValue(ApplicationConstants.REGVAL_SZ_OPEN_FILE_PATH))
            If .ShowOpen() Then
                SetRegistryValue(ApplicationConstants.REGVAL_SZ_OPEN_FILE_PATH, System.IO.Path.GetDirectoryName(.FileName))
                OpenFiles(New String() {.FileName}, False)
            End If
        End With
        fileOpenDialog = Nothing
    End Sub

    ''' <summary>
    ''' Imports a data file of the older format: the user picks it, starting in the last import
    ''' folder, and names the new .xad file; the import writes it as SilentImport does, and it opens.
    ''' </summary>
    Private Sub ProcessImport(ByVal fileType As FileTypeConstants)
        Dim fileDialog As New Interop.AgtFileOpenDialog.CAgtFileDialog
        Dim strOldFileName As String
        Dim strNewFileName As String = ""

        With fileDialog
            .Title = "Import"
            .Filter = ApplicationConstants.OLD_BIOANALYZER_DATA_FILES_FILTER
            .InitialDir = Convert.ToString(GetRegistryValue(ApplicationConstants.REGVAL_SZ_IMPORT_FILE_PATH))
            If Not .ShowOpen() Then Exit Sub
            strOldFileName = .FileName
        End With
        SetRegistryValue(ApplicationConstants.REGVAL_SZ_IMPORT_FILE_PATH, System.IO.Path.GetDirectoryName(strOldFileName))

        If Not SaveFileAs(System.IO.Path.ChangeExtension(strOldFileName, "xad"), strNewFileName) Then Exit Sub
        SilentImport(strOldFileName, strNewFileName)
        OpenFile(strNewFileName)
    End Sub

    ''' <summary>
    ''' Exports the current file's results without the export dialog, as the silent export event
    ''' does.
    ''' </summary>
    Private Sub ExportToDB()
        SilentExport(Me.CurrentFileName)
    End Sub

End Class 'CtrlDataContext Class 
