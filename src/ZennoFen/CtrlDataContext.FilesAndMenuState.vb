' Handles the file-level work of the data context control: opening data files into the tree,
' closing and saving them, tracking which files are in an acquisition run, and keeping the
' framework's menus, toolbar items and tabs in step with the focused file. OpenFile checks a file,
' loads it into an Assay and adds a tree node. The running-file collection mcollRunningFiles is
' filled and emptied by UpdateFileRunState, and the close, list and menu-update code reads it to
' skip running files or disable their commands. When a run ends, the file is logged, versioned and
' saved, then handed to ProcessEndOfRunAutoFunctions for silent printing and exporting. The
' menu-state methods read CurrentType, CurrentAssay, currentProgId and the focused tree node, so
' their results are only as current as those values.
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public NotInheritable Class CtrlDataContext
    Inherits System.Windows.Forms.UserControl



#Region " Private members "


    ''' <summary>
    ''' Opens an .xad file into the data context tree unless it is already in the tree or the user
    ''' declines read-only access to a file held elsewhere. A caller may pass an already prepared
    ''' Assay; then the container set-up and file-type checks are skipped, and only the tree node,
    ''' Windows menu and recent list are updated. Being a Sub that catches every exception, it
    ''' reports no outcome to its caller. blnSilentMode is passed inverted to CreateTreeView and
    ''' AddToRecentFileList.
    ''' </summary>
    Private Sub OpenFile(ByVal strFileName As String, _
                         Optional ByVal blnReadOnly As Boolean = False, _
                         Optional ByVal lVersion As Integer = -1, _
                         Optional ByVal clsAssay As Interop.AgtAssayManagement.Assay = Nothing, _
                         Optional ByVal blnSilentMode As Boolean = False)
        Try
            Dim strErrMsg As String = ""

            'Check to see if this file extension is valid
            Dim strFileExt As String = GetFileExtension(strFileName)
            ' The comparison is case-insensitive, so "XAD" passes as well as "xad"; any other
            ' extension stops here with a message.
            If StrComp(strFileExt, "xad", CompareMethod.Text) <> 0 Then
                MessageBox.Show(String.Format("{0}{1}The specified file cannot be opened.", strFileName, Environment.NewLine), "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            'See if already open
            Dim tempFileNode As DevExpress.XtraTreeList.Nodes.TreeListNode
            ' A path already shown in the tree is refused outright rather than loaded a second
            ' time.
            tempFileNode = FindFileNode(strFileName)
            If Not tempFileNode Is Nothing Then
                MessageBox.Show(String.Format("{0} is already open.", strFileName), "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            'If the file is already opened by another instance of the application, then ask the user if
            'he/she wants to open it in read-only mode; if the user doesn't want to open in read-only mode
            'then exit the function
            If IsFileOpen(strFileName, FileAccess.Read) And Not blnReadOnly _
                And Not HasReadOnlyFlag(strFileName) And clsAssay Is Nothing Then
                ' The read-only prompt appears only when another process holds the file, the
                ' caller did not already ask for read-only, HasReadOnlyFlag reports no read-only
                ' flag and no Assay was supplied; answering No abandons the open.
                If MessageBox.Show(String.Format("The file{1}{0}{1}is already opened by another application.{1}Do you want to open it in read-only mode?", strFileName, Environment.NewLine), "2100 Expert", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    blnReadOnly = True
                Else
                    Return
                End If
            End If

            ' Because the hourglass sits in a Using block, its Dispose runs on every Return below
            ' and on exceptions, as well as at the normal end.
            Using New Hourglass(Me)

                'clsAssay should always be Nothing unless this is a method data file
                If clsAssay Is Nothing Then
                    clsAssay = New Interop.AgtAssayManagement.Assay
                    Using New AssayAnalysisProgress(clsAssay, strFileName, appContext.UIFWInteraction, uiFramework)
                        'Initialize the DC
                        Dim agtDC As Interop.AgtDataContainer.IAgtVespucciDC = clsAssay
                        ' The data access layer, user, application version and default save path
                        ' are all set on the Assay before agtDC.Open reads the file.
                        clsAssay.SetSDAL(appContext.SDAL)
                        ' Outside secure mode the user ID passed is the empty string.
                        clsAssay.SetCurrentUserID(If(appContext.IsSecureMode, appContext.CurrentUserInfo.UserID, ""))
                        clsAssay.AppVersion = appContext.AppVersion

                        Dim sPath As String
                        ' The save-path root is the secured area root in secure mode, otherwise
                        ' the InstallDirectory registry value; an empty root leaves
                        ' DefaultSavePath untouched, and a non-empty one gets CONTEXT_NAME
                        ' appended as a subfolder.
                        If appContext.IsSecureMode Then
                            sPath = appContext.SecCabConfig.SecuredAreaRootDir
                        Else
                            sPath = Convert.ToString(GetRegistryValue("InstallDirectory"))

                        End If
                        If sPath.Length > 0 Then
                            agtDC.DefaultSavePath = System.IO.Path.Combine(sPath, CONTEXT_NAME)
                        End If

                        ' This is checked again here because the earlier check only decided
                        ' whether to prompt; a file with the read-only flag is opened read-only
                        ' even when nobody asked for it.
                        If HasReadOnlyFlag(strFileName) Then blnReadOnly = True


                        appContext.UIFWInteraction.StatusBar.Text = String.Format("Opening {0}...", TruncatePath(strFileName, 30))

                        agtDC.Open(strFileName, blnReadOnly, lVersion)

                        appContext.UIFWInteraction.StatusBar.Text = ""

                        ' Files reported as modified outside the application are refused unless
                        ' CanOpenManipulatedFile allows them; the Assay releases the container and
                        ' closes it before the early return.
                        If agtDC.IsFileModified AndAlso Not appContext.CommonFeatures.CanOpenManipulatedFile() Then
                            MessageBox.Show(String.Format("Unable to open file as it is manipulated outside {0} application", appContext.AppName), "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            clsAssay.ReleaseDC()
                            clsAssay.AgtVespucciDC.Close()
                            clsAssay = Nothing
                            Return
                        End If


                        ' Only data files may live in this context. Assay or method, comparison
                        ' and unknown types are refused with a type-specific message, and the
                        ' container is released and closed the same way as above.
                        If (agtDC.Chipset.FileType <> Interop.AgtDataContainer.FileTypeConstants.FILE_TYPE_DATA) Then
                            Select Case agtDC.Chipset.FileType
                                Case Interop.AgtDataContainer.FileTypeConstants.FILE_TYPE_ASSAY
                                    If appContext.IsSecureMode Then
                                        strErrMsg = "Method file found. Can not open Method file in data context."
                                    Else
                                        strErrMsg = "Assay file found. Can not open Assay file in data context."
                                    End If
                                Case Interop.AgtDataContainer.FileTypeConstants.FILE_TYPE_COMPARISON
                                    strErrMsg = "Can not open Comparison file in data context."
                                Case Interop.AgtDataContainer.FileTypeConstants.FILE_TYPE_UNKNOWN
                                    strErrMsg = "Unknown file type."
                            End Select
                            MessageBox.Show(strErrMsg, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Codesite.TraceError(strErrMsg)
                            clsAssay.ReleaseDC()
                            clsAssay.AgtVespucciDC.Close()
                            clsAssay = Nothing
                            Return
                        End If
                    End Using
                End If

                ' Tree creation, the Windows menu and the recent-file update run under the
                ' application lock, after the progress display has been disposed. The Windows menu
                ' is enabled whenever the root has at least one file node once the new one is
                ' added.
                Using New ApplicationLock(appContext)

                    CreateTreeView(clsAssay, strFileName, Not blnSilentMode)

                    appContext.UIFWInteraction.Menu.Enable(TALLALOR_UI_FW_MENU_WINDOWS) = dataContextTreeRootNode.Nodes.Count > 0

                    'Add this file to the "Recent Files" list
                    AddToRecentFileList(Interop.AgtUIFramework.UIFMenuID.RecentFile, "RecentFile", 10, strFileName, Not blnSilentMode)

                End Using

            End Using

        Catch ex As Exception
            ' Failures from any step, including Open and CreateTreeView, end here and are shown,
            ' not rethrown.
            ShowError(ex)
        End Try

    End Sub

    'Description: Prompts user to save if dirty, if user selects cancel
    '             then processing stops, shuts down 2100 Expert app.
    Private Function ProcessCloseAllFiles() As Boolean

        ' Returns False only when the user declines to save; otherwise it returns True, including
        ' when only running files are open and nothing is done. Running files are not passed to
        ' ProcessCloseFile, though the final Clear removes every node under the root.
        Dim dataFileCount As Integer

        Dim notRunningFileCount As Integer

        Dim retFlag As Boolean = True

        Dim blnUserSavesIfReq As Boolean

        dataFileCount = dataContextTreeRootNode.Nodes.Count

        ' Example: 5 file nodes with 2 running gives 3, the size of the path array built below.
        notRunningFileCount = (dataFileCount - mcollRunningFiles.Count)

        'If there is something open then save it
        If notRunningFileCount > 0 Then

            ' Outside secure mode every file goes through ProcessSaveAllFiles. In secure mode only
            ' the current UI component is prompted, and cancelling shows
            ' errorMessageOnCancelChanges before returning False.
            If Not appContext.IsSecureMode Then
                blnUserSavesIfReq = Me.ProcessSaveAllFiles(True)
                If Not blnUserSavesIfReq Then
                    Return False

                End If
            Else
                blnUserSavesIfReq = Me.PromptForSaveOfCurrentUIComp("", False, False, False)
                If Not blnUserSavesIfReq Then
                    MessageBox.Show(errorMessageOnCancelChanges, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If

            End If

            Try
                Using New Hourglass(Me)

                    ' The paths are gathered before any file is closed, so the closing loop does
                    ' not walk the node collection that closing may change.
                    Dim allFiles(0 To notRunningFileCount - 1) As String
                    ' The index starts at -1, so the first increment fills index 0.
                    Dim allFilesIndex As Integer = -1

                    For Each fileNode As DevExpress.XtraTreeList.Nodes.TreeListNode In dataContextTreeRootNode.Nodes

                        If Not mcollRunningFiles.ContainsKey(fileNode.FilePath) Then
                            allFilesIndex = allFilesIndex + 1
                            allFiles(allFilesIndex) = fileNode.FilePath

                        End If

                    Next fileNode

                    Using New ApplicationLock(appContext)

                        ' The root is selected first, so no file node stays focused while files
                        ' are closed.
                        SelectNode(dataContextTreeRootNode)

                        ' The RS manager is off for the whole close loop; the Finally turns it
                        ' back on even if a close throws.
                        appContext.RSManager.Active = False

                        For index As Integer = 0 To allFiles.Length - 1
                            ProcessCloseFile(FindFileNode(allFiles(index)), False)
                        Next

                        dataContextTreeRootNode.Nodes.Clear()
                    End Using
                End Using
            Finally
                appContext.RSManager.Active = True
            End Try

        End If

        Return retFlag

    End Function

    ''' <summary>
    ''' Saves the chosen sample of an open file through the SaveSelSample component. Outside secure
    ''' mode a dirty file is first saved under its own name after an OK/Cancel prompt, and Cancel
    ''' stops before anything is saved. A path not in the tree is only traced.
    ''' </summary>
    Private Sub ProcessSaveSelectedSample(ByVal strFileName As String)

        Dim agtSaveSelSample As Interop.AgtSaveSelectSample.SaveSelSample

        'Get the file node
        Dim fileNode As DevExpress.XtraTreeList.Nodes.TreeListNode
        fileNode = Me.FindFileNode(strFileName)

        If fileNode Is Nothing Then
            Codesite.TraceError("File not present in Data Context, ProcessSaveSelectedSample")
            Exit Sub
        End If

        ' The container reference is taken before the optional save, and its Chipset is what
        ' SaveSelectSample2 receives.
        Dim dcAcqClass As Interop.AgtDataContainer.IAgtVespucciDC = fileNode.DataContainer()
        Dim docState As System.Windows.Forms.DialogResult
        Dim strNewFileName As String = ""

        If Me.IsFileDirty(fileNode.Assay) And Not appContext.IsSecureMode Then
            'App is Dirty, ask user if they want to save, as essential files need to be saved
            'and ensure that sdf exists to sve page size interactivly from main menu.

            docState = MessageBox.Show(String.Format("Please save changes you made to {0} ?", TruncatePath(strFileName, 70)), "2100 Expert", MessageBoxButtons.OKCancel, MessageBoxIcon.Information)
            ' DoEvents lets pending window messages, such as repaints after the dialog closes, run
            ' before the save starts.
            Application.DoEvents()

            If docState = Windows.Forms.DialogResult.Cancel Then
                Exit Sub

            End If

            Me.ProcessSaveFile(strFileName, False, strNewFileName)
        End If

        'With 2.1, from 2.0 converted files user can select an experiment file and again
        'save this selected sample to get sdf created
        agtSaveSelSample = New Interop.AgtSaveSelectSample.SaveSelSample

        ' A failure here is only traced; the user sees no message.
        If Not agtSaveSelSample.SaveSelectSample2(dcAcqClass.Chipset, HtmlHelpControl1.HelpFile, appContext) Then
            Codesite.TraceError("SaveSelectSample failed")
        End If

    End Sub

    ''' <summary>
    ''' Maps a data context tab ID to the prog ID of the component hosted in that tab. Five tabs map
    ''' the same way for every type; the others depend on CurrentType being TYPE_MO or TYPE_CA. An
    ''' unknown ID, or a type-specific ID under the other type, returns an empty string.
    ''' </summary>
    Private Function TabIdToProgId( _
    ByVal lngTabId As Integer) As String

        Dim strProgId As String = ""
        Select Case lngTabId
            Case DATA_CONTEXT_TAB_ASSAY_PROPERTIES
                strProgId = "agtuicompassayprop.agtassayproperties"

            Case DATA_CONTEXT_TAB_CHIP_SUMMARY
                strProgId = "agtuicompchipsummary.agtchipsummary"

            Case DATA_CONTEXT_TAB_METHOD_PROPERTIES
                strProgId = "AgtUICompMethodProps.MethodPropsCtr"

            Case DATA_CONTEXT_TAB_LOGBOOK
                strProgId = "agtuicomplogbook.agtlogbook"

            Case DATA_CONTEXT_TAB_RECORDER
                strProgId = "AgtUICompRecorder.AgtRecorder"

            Case Else
                If CurrentType = Interop.AgtDataContainer.TypeConstants.TYPE_MO Then
                    Select Case lngTabId
                        Case DATA_CONTEXT_TAB_MOL_GEL
                            strProgId = "agtuicompgelcontrol.agtuicompgel"

                        Case DATA_CONTEXT_TAB_MOL_ELECTROPHEROGRAM
                            strProgId = "agtuicompelectropherogram.agtuicompepg"

                        Case DATA_CONTEXT_TAB_MOL_RFUI
                            strProgId = "agtuicomprfui.agtrfui"

                    End Select

                ElseIf CurrentType = Interop.AgtDataContainer.TypeConstants.TYPE_CA Then
                    Select Case lngTabId
                        Case DATA_CONTEXT_TAB_CEL_HISTOGRAM
                            strProgId = "agtuicomphistogram.agthistogram"

                        Case DATA_CONTEXT_TAB_CEL_DOTPLOT
                            strProgId = "agtuicompdotplot.agtdotplot"

                        Case DATA_CONTEXT_TAB_RAW_DATA
                            strProgId = "agtuicomprawdata.agtrawdata"

                    End Select

                End If

        End Select
        Return strProgId

    End Function

    ''' <summary>
    ''' Sets the visibility and check marks of the six View menu items from the focused node and
    ''' CurrentType. In the non-root branch the item whose ID ProgIdToMenuId returns for
    ''' currentProgId is checked, and a result of 0 leaves none checked.
    ''' </summary>
    Private Sub UpdateContextToolBarInUIFramework()

        Const MAIN_MENU_ID_VIEW_METHOD_PROPERTIES As Integer = 459

        Const MAIN_MENU_ID_VIEW_ELECTROPHEROGRAM As Integer = 454

        Const MAIN_MENU_ID_VIEW_GEL As Integer = 455

        Const MAIN_MENU_ID_VIEW_RAW_DATA As Integer = 453

        Const MAIN_MENU_ID_VIEW_DOTPLOT As Integer = 452

        Const MAIN_MENU_ID_VIEW_HISTOGRAM As Integer = 451

        Dim assayControlType As Boolean

        Dim tempMenuItemId As Integer

        With appContext.UIFWInteraction.Menu

            ' With the root focused, all six view items are hidden. Otherwise raw data
            ' visibility is left to UpdateFeaturesWRTUserRole.
            If DataContextTree.FocusedNode Is dataContextTreeRootNode Then
                .Visible(MAIN_MENU_ID_VIEW_ELECTROPHEROGRAM) = False
                .Visible(MAIN_MENU_ID_VIEW_GEL) = False
                .Visible(MAIN_MENU_ID_VIEW_HISTOGRAM) = False
                .Visible(MAIN_MENU_ID_VIEW_DOTPLOT) = False
                .Visible(MAIN_MENU_ID_VIEW_RAW_DATA) = False
                .Visible(MAIN_MENU_ID_VIEW_METHOD_PROPERTIES) = False

            Else
                ' TYPE_CA shows histogram and dot plot; any other type shows electropherogram and
                ' gel instead.
                assayControlType = (CurrentType = Interop.AgtDataContainer.TypeConstants.TYPE_CA)
                .Visible(MAIN_MENU_ID_VIEW_ELECTROPHEROGRAM) = Not assayControlType
                .Visible(MAIN_MENU_ID_VIEW_GEL) = Not assayControlType
                .Visible(MAIN_MENU_ID_VIEW_HISTOGRAM) = assayControlType
                .Visible(MAIN_MENU_ID_VIEW_DOTPLOT) = assayControlType
                ' Method properties is shown only in secure mode.
                .Visible(MAIN_MENU_ID_VIEW_METHOD_PROPERTIES) = appContext.IsSecureMode

                ' All checks are cleared first, so at most one item ends up checked.
                .Checked(MAIN_MENU_ID_VIEW_METHOD_PROPERTIES) = False
                .Checked(MAIN_MENU_ID_VIEW_ELECTROPHEROGRAM) = False
                .Checked(MAIN_MENU_ID_VIEW_GEL) = False
                .Checked(MAIN_MENU_ID_VIEW_HISTOGRAM) = False
                .Checked(MAIN_MENU_ID_VIEW_DOTPLOT) = False
                .Checked(MAIN_MENU_ID_VIEW_RAW_DATA) = False

                tempMenuItemId = ProgIdToMenuId(currentProgId)

                If tempMenuItemId <> 0 Then
                    .Checked(tempMenuItemId) = True

                End If

            End If

        End With

    End Sub

    ''' <summary>
    ''' Enables file menu items for the current file. Only a file that is not running and is a data
    ''' file gets export, export to database, save selected sample, close, save as and print. Save
    ''' and Undo Save also need the file to be dirty. Close All needs at least one open file and no
    ''' running file at all.
    ''' </summary>
    Private Sub UpdateFileBand()

        Dim fileNotRunning As Boolean = Not mcollRunningFiles.ContainsKey(CurrentFileName)

        Dim isDirty As Boolean = IsFileDirty(CurrentAssay)

        With appContext.UIFWInteraction.Menu

            If fileNotRunning Then

                Dim agtDC As Interop.AgtDataContainer.IAgtVespucciDC
                agtDC = CurrentAssay

                Dim blnEnable As Boolean

                ' With no current assay, the band is disabled just as it is for a non-data file.
                If agtDC Is Nothing = False Then
                    blnEnable = (agtDC.Chipset.FileType = Interop.AgtDataContainer.FileTypeConstants.FILE_TYPE_DATA)

                Else
                    blnEnable = False

                End If

                .Enable(TALLALOR_UI_FW_MENU_ITEM_EXPORT) = blnEnable
                .Enable(TALLALOR_UI_FW_MENU_ITEM_EXPORTTODB) = blnEnable
                .Enable(TALLALOR_UI_FW_MENU_ITEM_SAVESELECTEDSAMPLE) = blnEnable

                .Enable(TALLALOR_UI_FW_MENU_ITEM_CLOSE) = blnEnable
                .Enable(TALLALOR_UI_FW_MENU_ITEM_SAVEAS) = blnEnable
                .Enable(TALLALOR_UI_FW_MENU_ITEM_PRINT) = blnEnable

                .Enable(TALLALOR_UI_FW_MENU_ITEM_SAVE) = blnEnable And isDirty
                .Enable(TALLALOR_UI_FW_MENU_ITEM_UNDO_SAVE) = blnEnable And isDirty
            Else
                .Enable(TALLALOR_UI_FW_MENU_ITEM_EXPORT) = False
                .Enable(TALLALOR_UI_FW_MENU_ITEM_EXPORTTODB) = False
                .Enable(TALLALOR_UI_FW_MENU_ITEM_SAVESELECTEDSAMPLE) = False

                .Enable(TALLALOR_UI_FW_MENU_ITEM_CLOSE) = False
                .Enable(TALLALOR_UI_FW_MENU_ITEM_SAVEAS) = False
                .Enable(TALLALOR_UI_FW_MENU_ITEM_PRINT) = False

                .Enable(TALLALOR_UI_FW_MENU_ITEM_SAVE) = False
                .Enable(TALLALOR_UI_FW_MENU_ITEM_UNDO_SAVE) = False

            End If

            .Enable(TALLALOR_UI_FW_MENU_ITEM_CLOSEALL) = dataContextTreeRootNode.Nodes.Count > 0 And mcollRunningFiles.Count = 0

        End With

    End Sub

    ''' <summary>
    ''' Called as a file's run state changes. RUNNING adds the file to mcollRunningFiles and starts
    ''' the blink timer when this context is current. ABORTED or COMPLETED removes it, refreshes the
    ''' file band, versions and saves the file, and then runs the end-of-run auto functions. Any
    ''' other state only updates the tree node. Exceptions clear the status bar and are rethrown.
    ''' </summary>
    Private Sub UpdateFileRunState(ByVal strFileName As String, ByVal eRunState As AgtVespucciRunTypes, Optional ByVal ifcSignatureNode As Interop.msxml4.IXMLDOMNode = Nothing)


        Try
            'Get the file node
            Dim fileNode As DevExpress.XtraTreeList.Nodes.TreeListNode
            fileNode = FindFileNode(strFileName)

            If fileNode Is Nothing Then
                Codesite.TraceError(String.Format("File {0},not present in Data Context, UpdateFileRunState", strFileName))
                Exit Sub
            End If

            UpdateTreeViewNodeRunState(fileNode, eRunState)

            If eRunState = AgtVespucciRunTypes.UIFW_RUNNING Then

                mcollRunningFiles.Add(strFileName, fileNode)

                If isCurrentContext Then AcquistionBlinkTimer.Enabled = True

            ElseIf (eRunState = AgtVespucciRunTypes.UIFW_RUN_ABORTED) Or _
            (eRunState = AgtVespucciRunTypes.UIFW_RUN_COMPLETED) Then

                mcollRunningFiles.Remove(strFileName)

                ' The timer stops only once no file is running, so one finished run does not stop
                ' the blinking for another run still in progress.
                If isCurrentContext And mcollRunningFiles.Count = 0 Then AcquistionBlinkTimer.Enabled = False

                ' The band is refreshed after the removal, so if the finished file is current, its
                ' commands are enabled again.
                UpdateFileBand()

                appContext.UIFWInteraction.StatusBar.Text = String.Format("Saving file ""{0}"" after run complete ...", TruncatePath(strFileName, 20))

                Using New Hourglass(Me)

                    Dim clsAssay As Interop.AgtAssayManagement.Assay = fileNode.Assay
                    Dim objTransaction As Transaction = fileNode.Transaction

                    ' In secure mode an aborted run with a signature node gets an "Aborted Chip
                    ' Run" tool logbook entry. The open transaction is then committed with that
                    ' signature, and a new transaction is begun on the same assay.
                    If (eRunState = AgtVespucciRunTypes.UIFW_RUN_ABORTED) And _
        appContext.IsSecureMode AndAlso ifcSignatureNode Is Nothing = False Then
                        clsAssay.AgtVespucciDC.BeginCommentBlock(Interop.AgtDataContainer.LogBookEntryType.agtLogbookEntryTypeTool, "Aborted Chip Run")
                        clsAssay.AgtVespucciDC.EndCommentBlock(Interop.AgtDataContainer.LogBookEntryType.agtLogbookEntryTypeTool)
                        objTransaction.Commit(ifcSignatureNode)
                        Me.BeginTransaction(clsAssay, objTransaction)
                    End If

                    'Indicate that a new version has been created
                    clsAssay.AgtVespucciDC.CreateVersion("Run Finished")

                    'Save the file
                    Me.ProcessSaveFile(strFileName, False, "")

                End Using

                appContext.UIFWInteraction.StatusBar.Text = ""

                ' The node's FilePath is read after the save, and the UI is given both the old and
                ' the new path; the auto functions below read the path from the node too.
                UpdateUIOnChangingFileLocation(strFileName, fileNode.FilePath)

                strFileName = fileNode.FilePath()

                ProcessEndOfRunAutoFunctions(fileNode)

            End If

        Catch excep As Exception
            appContext.UIFWInteraction.StatusBar.Text = ""
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' At the end of a run the file is printed and exported without dialogs as the registry's
    ''' AutoPrint, AutoExport and AutoExportDB switches ask; display mode changes wait meanwhile.
    ''' </summary>
    Private Sub ProcessEndOfRunAutoFunctions(ByVal fileNode As DevExpress.XtraTreeList.Nodes.TreeListNode)
        Dim strFileName As String = fileNode.FilePath
        ' The flag stays set for the whole silent print and export, and the Finally clears it even
        ' if either one throws.
        m_bIsAutoPrintExport = True
        Try
            ' Registry values are read as text and parsed with Val, so a non-numeric value gives 0
            ' and leaves the switch off; for example, "1" turns it on.
            If Val(Convert.ToString(GetRegistryValue(ApplicationConstants.REGVAL_DW_AUTOPRINT))) <> 0 Then
                SilentPrint(strFileName)
            End If
            ' One SilentExport call serves both the file-export switch and the database-export
            ' switch.
            If Val(Convert.ToString(GetRegistryValue(ApplicationConstants.REGVAL_DW_AUTOEXPORT))) <> 0 _
                Or Val(Convert.ToString(GetRegistryValue(ApplicationConstants.REGVAL_DW_AUTOEXPORTDB))) <> 0 Then
                SilentExport(strFileName)
            End If
        Finally
            m_bIsAutoPrintExport = False
        End Try
    End Sub

    Private Sub UpdateTreeViewNodeRunState(ByVal fileNode As DevExpress.XtraTreeList.Nodes.TreeListNode, ByVal eRunState As AgtVespucciRunTypes)

        ' Tag holds True while the file is running and False for every other state.
        fileNode.Tag() = eRunState = AgtVespucciRunTypes.UIFW_RUNNING

        If (eRunState = AgtVespucciRunTypes.UIFW_RUN_ABORTED) Or _
        (eRunState = AgtVespucciRunTypes.UIFW_RUN_COMPLETED) Then

            'Remove the run spinner
            fileNode.ImageIndex() = fileNode.StateImageIndex

            fileNode.SelectImageIndex() = fileNode.StateImageIndex

            ' Child nodes get the same False tag, but only in this abort or complete branch.
            For Each subFileNode As DevExpress.XtraTreeList.Nodes.TreeListNode In fileNode.Nodes
                'Indicate that the file is no longer running
                subFileNode.Tag = eRunState = AgtVespucciRunTypes.UIFW_RUNNING

            Next subFileNode

            ' For a level 1 focus the context bar chip image is reset. For level 2 it shows the
            ' current type with position Key + 1, so Key 0 shows position 1, and Key -1 resets the
            ' image.
            If Not DataContextTree.FocusedNode Is Nothing AndAlso Not DataContextTree.FocusedNode Is dataContextTreeRootNode Then

                If DataContextTree.FocusedNode.Level = 1 Then
                    appContext.UIFWInteraction.ContextBar.SetChipImage(0, "", False)

                ElseIf DataContextTree.FocusedNode.Level = 2 Then

                    If DataContextTree.FocusedNode.Key <> -1 Then
                        appContext.UIFWInteraction.ContextBar.SetChipImage( _
                        CType(CurrentType, Integer), DataContextTree.FocusedNode.Key + 1, False)

                    Else
                        appContext.UIFWInteraction.ContextBar.SetChipImage(0, "", False)

                    End If

                End If

            End If

        End If

    End Sub

    'Input : datafiles handles and datafiles that is currently opened in treeview and not running in scan
    'Action: method loops through treeview opened file, if it is not running in scan then 
    '        populates the datafile and datafile handles array and returns it back to UIFW.
    Private Sub GetDataFiles(ByRef vntDataFiles As Object, ByRef vntDataFileHandles As Object)

        Dim strFileName As String

        Dim dcAcqClass As Interop.AgtDataContainer.IAgtVespucciDC

        Dim clsAssay As Interop.AgtAssayManagement.Assay

        Dim lngDataFileCount As Integer

        Dim lngFileCount As Integer

        ' The arrays are sized for every non-running node and then trimmed to the number actually
        ' collected. Example: 4 nodes with 1 running gives arrays of 3; if 2 of those are data
        ' files, they are trimmed to 2.
        lngFileCount = (dataContextTreeRootNode.Nodes.Count - mcollRunningFiles.Count)

        ' When no node is open, or every node is running, the ByRef arguments are left as the
        ' caller passed them.
        If lngFileCount = 0 Then Exit Sub

        Dim strDataFiles(0 To lngFileCount - 1) As String

        Dim vntDataFileHandlesTemp(0 To lngFileCount - 1) As Object

        lngDataFileCount = -1

        For Each fileNode As DevExpress.XtraTreeList.Nodes.TreeListNode In dataContextTreeRootNode.Nodes

            clsAssay = fileNode.Assay
            strFileName = fileNode.FilePath
            dcAcqClass = clsAssay

            If dcAcqClass.Chipset.FileType = Interop.AgtDataContainer.FileTypeConstants.FILE_TYPE_DATA Then

                If Not mcollRunningFiles.ContainsKey(strFileName) Then

                    lngDataFileCount = lngDataFileCount + 1
                    strDataFiles(lngDataFileCount) = strFileName
                    vntDataFileHandlesTemp(lngDataFileCount) = clsAssay

                End If

            End If

        Next fileNode

        ' If no non-running data file was found, neither output argument is assigned.
        If lngDataFileCount >= 0 Then

            ReDim Preserve strDataFiles(0 To lngDataFileCount)

            ReDim Preserve vntDataFileHandlesTemp(0 To lngDataFileCount)

            vntDataFiles = Support.CopyArray(strDataFiles)

            vntDataFileHandles = Support.CopyArray(vntDataFileHandlesTemp)

        End If

    End Sub

    Private Sub UpdateMenuItemsWRTUserRole()

        ' The Export to database item is shown only when dataFeature.CanExportToDB allows it.
        appContext.UIFWInteraction.Menu.Visible(TALLALOR_UI_FW_MENU_ITEM_EXPORTTODB) = dataFeature.CanExportToDB

    End Sub

    ''' <summary>
    ''' Shows or hides tabs through uiFramework.Update, passing a show or hide event and a
    ''' one-element Object array that holds the tab ID. The raw data, recorder and result flagging
    ''' tabs are shown only when the role permits them and the current file is a data file. The
    ''' assay properties tab follows the role alone, and hiding it while it is displayed switches
    ''' the view to the chip summary.
    ''' </summary>
    Private Sub UpdateFeaturesWRTUserRole()

        Dim rawDataToggle As Boolean
        Dim recorderToggle As Boolean
        Dim resultFlaggingToggle As Boolean

        ' The same one-slot array is reused for every Update call, with its element overwritten
        ' before each call.
        Dim vntEnable As System.Array = System.Array.CreateInstance(GetType(Object), 1)
        Const UIFW_UPDATE_GROUP_STATE_INDEX As Integer = 0

        Dim tempFileType As Interop.AgtDataContainer.FileTypeConstants = CurrentFileType

        Dim rawDataTabGroup As Integer
        If dataFeature.CanSeeRawDataTab Then
            rawDataToggle = tempFileType = Interop.AgtDataContainer.FileTypeConstants.FILE_TYPE_DATA
            rawDataTabGroup = ApplicationConstants.EventTypes.eUIFW_EVENT_HIDE_TAB
            If rawDataToggle Then
                rawDataTabGroup = ApplicationConstants.EventTypes.eUIFW_EVENT_SHOW_TAB
            End If
        Else
            rawDataToggle = False
            rawDataTabGroup = ApplicationConstants.EventTypes.eUIFW_EVENT_HIDE_TAB
        End If

        Dim recorderTabGroup As Integer
        If dataFeature.CanSeeRecorderTab Then
            recorderToggle = tempFileType = Interop.AgtDataContainer.FileTypeConstants.FILE_TYPE_DATA
            recorderTabGroup = ApplicationConstants.EventTypes.eUIFW_EVENT_HIDE_TAB
            If recorderToggle Then
                recorderTabGroup = ApplicationConstants.EventTypes.eUIFW_EVENT_SHOW_TAB
            End If
        Else
            recorderToggle = False
            recorderTabGroup = ApplicationConstants.EventTypes.eUIFW_EVENT_HIDE_TAB
        End If

        Dim resultFlaggingTabGroup As Integer
        If dataFeature.CanSeeResultFlaggingTab Then
            resultFlaggingToggle = tempFileType = Interop.AgtDataContainer.FileTypeConstants.FILE_TYPE_DATA
            resultFlaggingTabGroup = ApplicationConstants.EventTypes.eUIFW_EVENT_HIDE_TAB
            If resultFlaggingToggle Then
                resultFlaggingTabGroup = ApplicationConstants.EventTypes.eUIFW_EVENT_SHOW_TAB
            End If
        Else
            resultFlaggingToggle = False
            resultFlaggingTabGroup = ApplicationConstants.EventTypes.eUIFW_EVENT_HIDE_TAB
        End If

        If dataFeature.CanSeeAssayPropertiesTab Then
            vntEnable(UIFW_UPDATE_GROUP_STATE_INDEX) = DATA_CONTEXT_TAB_ASSAY_PROPERTIES
            uiFramework.Update(ApplicationConstants.EventTypes.eUIFW_EVENT_SHOW_TAB, vntEnable)
            appContext.UIFWInteraction.Menu.Visible(TALLALOR_CONTEXT_MENU_ITEM_METHOD_PROPERTIES) = appContext.IsSecureMode

        Else
            vntEnable(UIFW_UPDATE_GROUP_STATE_INDEX) = DATA_CONTEXT_TAB_ASSAY_PROPERTIES
            uiFramework.Update(ApplicationConstants.EventTypes.eUIFW_EVENT_HIDE_TAB, vntEnable)
            appContext.UIFWInteraction.Menu.Visible(TALLALOR_CONTEXT_MENU_ITEM_METHOD_PROPERTIES) = False

            If (currentProgId = "agtuicompassayprop.agtassayproperties") Then

                OnTabSwitch(DATA_CONTEXT_TAB_CHIP_SUMMARY)

            End If
        End If

        ' Under TYPE_CA the tab with ID 5 is always hidden and the raw data context menu item
        ' follows rawDataToggle. Under TYPE_MO the RFUI tab follows the result flagging permission
        ' and the raw data item is hidden. Any other type changes no type-specific tab.
        Select Case CurrentType

            Case Interop.AgtDataContainer.TypeConstants.TYPE_CA

                appContext.UIFWInteraction.Menu.Visible(TALLALOR_CONTEXT_MENU_ITEM_RAWDATA) = rawDataToggle

                'Results Flagging tab
                vntEnable(UIFW_UPDATE_GROUP_STATE_INDEX) = CShort(5)
                uiFramework.Update(ApplicationConstants.EventTypes.eUIFW_EVENT_HIDE_TAB, vntEnable)

                'Raw Data tab
                vntEnable(UIFW_UPDATE_GROUP_STATE_INDEX) = DATA_CONTEXT_TAB_RAW_DATA
                uiFramework.Update(rawDataTabGroup, vntEnable)

                'Recorder tab
                vntEnable(UIFW_UPDATE_GROUP_STATE_INDEX) = DATA_CONTEXT_TAB_RECORDER
                uiFramework.Update(recorderTabGroup, vntEnable)

            Case Interop.AgtDataContainer.TypeConstants.TYPE_MO

                'Results Flagging tab
                vntEnable(UIFW_UPDATE_GROUP_STATE_INDEX) = DATA_CONTEXT_TAB_MOL_RFUI
                uiFramework.Update(resultFlaggingTabGroup, vntEnable)

                'Recorder tab
                vntEnable(UIFW_UPDATE_GROUP_STATE_INDEX) = DATA_CONTEXT_TAB_RECORDER
                uiFramework.Update(recorderTabGroup, vntEnable)

                appContext.UIFWInteraction.Menu.Visible(TALLALOR_CONTEXT_MENU_ITEM_RAWDATA) = False

        End Select

    End Sub

    Private Sub ProcessUndoSave()

        ' The current file node's changes are rolled back first, so OnSampleInfoChange runs
        ' against the rolled-back data.
        Call Me.RollbackChanges(Me.CurrentFileNode())

        Call Me.OnSampleInfoChange()

    End Sub


#End Region

End Class
