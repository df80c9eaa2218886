' Implements the data-context control's workflow e-signature flow, workflow menu enabling,
' save-all prompting, COM control registration and the event handlers of the data-context tree.
' The tree's top-level children are file nodes, and their children are sample nodes.
' mcollRunningFiles, keyed by file path, keeps running files out of saving and out of workflow
' actions. Selection handling runs in order: it normalises the selection, refreshes captions and
' tabs, and then focuses through SelectNode. In secure mode a focus change can be refused by
' BeforeFocusNode's save prompt, and SelectNode restores the previous focus when that happens. A
' workflow signature generates a PDF, links it into the chipset and commits the current
' transaction before the file is versioned and saved.
Imports System.IO
Imports System.Runtime.InteropServices
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.ViewInfo
Imports Interop.AgtUIFramework
Imports Interop.AgtAssayManagement
Imports Interop.AgtDataContainer
Imports Interop.AgtESigDialog
Imports Interop.AgtReportManager
Imports Interop.AgtFSProviderUtils
Imports Interop.RSManager

Partial Public NotInheritable Class CtrlDataContext
    Inherits UserControl

#Region "Private Constants"
    ''' <summary>
    ''' Pipe-separated tab captions for molecular data, one per tab slot. UpdateTabCaptions sends
    ''' the whole string at once, so the order of entries fixes which caption lands on which tab.
    ''' </summary>
    Private Const DATA_CONTEXT_TAB_CAPTION_MOLECULAR As String = _
    "General Properties|Assay Properties|Chip Summary|Gel|Electropherogram|Result Flagging|Log Book|Raw Data|Recorder"

    ''' <summary>
    ''' Cell-analysis counterpart of the list above, with the same nine slots. Its sixth entry is a
    ''' placeholder caption where the molecular list has Result Flagging.
    ''' </summary>
    Private Const DATA_CONTEXT_TAB_CAPTION_CELL As String = _
    "General Properties|Assay Properties|Chip Summary|Histogram|Dot Plot|Dummy|Log Book|Raw Data|Recorder"
#End Region

#Region "Private Members"
    '********************************UI Context members***************************************

    ''' <summary>
    ''' Launch workflow signature dialog
    ''' </summary>
    Private Sub LaunchWFSignatureDialog(ByVal eWFSigType As WF_ESIG_MEANING)
        ' Shows the signature dialog for the given meaning and, if it is signed, records the
        ' signature. When a transaction exists, it renders a PDF, adds it as an external link,
        ' commits with a signature built from the meaning text and then versions and saves the
        ' data. Code 11 is sent to the UI framework with False before that work and with True
        ' after it. If anything throws, the catch block sends True and rethrows.
        Dim eventArgs() As Object
        Dim bSigned As Boolean
        Dim eSigDialog As CAgtESigDialog
        Dim vespucciDC As IAgtVespucciDC
        Dim trans As Transaction
        Dim updateArgs As Array
        Dim meaning As String
        Dim bPdfGenerated As Boolean
        Dim reporter As Reporting
        Dim reportManager As CAgtReportManager
        Dim pdfPath As String, comment As String
        Dim extLink As IExternalLink
        Dim extLinks As IExternalLinks
        Dim errorArgs As Array

        Try
            eSigDialog = New CAgtESigDialog()
            eSigDialog.Init(appContext.Registry)
            vespucciDC = CType(CurrentAssay, IAgtVespucciDC)
            ' When the dialog returns False, nothing below runs: no commit, no refresh and no
            ' framework update.
            bSigned = eSigDialog.ShowWFSignDlg(appContext.CurrentUserInfo, appContext.SDAL, CurrentAssay.AgtVespucciDC, eWFSigType, 3)
            Application.DoEvents()
            ' A single-element argument array holding Nothing, sent with the chip-summary event
            ' further down.
            eventArgs = New Object(0) {}
            If bSigned Then
                UpdateDocStateInContextBar(vespucciDC.Chipset)
                Application.DoEvents()
                ' Any meaning other than approve or reject falls through to the revoke text. The
                ' chosen string is used for the comment block and for the signature.
                If eWFSigType = WF_ESIG_MEANING.WF_ESIG_APPROVE Then
                    meaning = "Finalized workflow level"
                ElseIf eWFSigType = WF_ESIG_MEANING.WF_ESIG_REJECT Then
                    meaning = "Rejected workflow level"
                Else
                    meaning = "Revoked workflow level"
                End If
                ' This array is reused at the end of the method with True, so the same slot is
                ' toggled back.
                updateArgs = Array.CreateInstance(GetType(Object), 1)
                updateArgs(0) = False
                uiFramework.Update(11, updateArgs)
                ' Without a transaction, the PDF, commit, versioning and save steps are all
                ' skipped. Only the refresh and the UI updates below still happen.
                trans = CurrentFileNode.Transaction()
                If trans IsNot Nothing Then
                    reporter = New Reporting()
                    reporter.Init(vespucciDC, uiContainer, appContext, appContext.UIFWInteraction)
                    reportManager = New CAgtReportManager()
                    bPdfGenerated = False
                    pdfPath = ""
                    ' The Finally block releases the report manager COM object even when
                    ' GeneratePDF throws. After FinalReleaseComObject the object must not be used
                    ' again.
                    Try
                        reportManager.Initialize(reporter, appContext.Registry)
                        bPdfGenerated = reportManager.GeneratePDF(CurrentFileName, pdfPath)
                    Finally
                        If reportManager IsNot Nothing AndAlso Marshal.IsComObject(reportManager) Then Marshal.FinalReleaseComObject(reportManager)
                    End Try
                    ' The link is added between BeginCommentBlock and EndCommentBlock with the
                    ' same meaning. It points at pdfPath as it stands after GeneratePDF, marked as
                    ' a valid PDF link.
                    If bPdfGenerated Then
                        vespucciDC.BeginCommentBlock(3, meaning)
                        extLinks = vespucciDC.Chipset.ExternalLinks
                        extLink = extLinks.Add("", , , 3)
                        extLink.Path(, 3) = pdfPath
                        extLink.LinkType(, 3) = LinkType_Constants.enumLinkType_Constants_PDF
                        extLink.Status(, 3) = Status_Constants.enumStatus_Constants_Valid
                        extLinks = Nothing
                        vespucciDC.EndCommentBlock(3)
                        ' The commit comment refers to the PDF by file name only, as a relative
                        ' href.
                        comment = String.Format("Workflow signature pdf has been saved as href="".\{0}""", Path.GetFileName(pdfPath))
                        trans.Commit(eSigDialog.GetSignature(appContext.CurrentUserInfo, meaning, comment))
                    Else
                        MessageBox.Show("Failed to generate PDF file after workflow signature.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        ' The signature is still committed when the PDF fails, with the meaning
                        ' text used as the comment as well.
                        trans.Commit(eSigDialog.GetSignature(appContext.CurrentUserInfo, meaning, meaning))
                    End If
                    ' Versioning and saving come after the commit, so the saved state includes the
                    ' signature. The committed transaction is then passed to BeginTransaction.
                    vespucciDC.CreateVersion("Created version after workflow signature")
                    vespucciDC.Save("")
                    BeginTransaction(vespucciDC, trans)
                End If
                DirectCast(appContext.RSManager, IRSM).Refresh()
                ' Only approve and reject notify the chip summary component; revoke does not.
                If eWFSigType = WF_ESIG_MEANING.WF_ESIG_APPROVE Or eWFSigType = WF_ESIG_MEANING.WF_ESIG_REJECT Then
                    uiContainer.SendEventToUIComp("agtuicompchipsummary.agtchipsummary", cookie, ApplicationConstants.EventTypes.eUIFW_EVENT_WF_FINIALIZED, eventArgs)
                End If
                With appContext.UIFWInteraction
                    .StatusBar.Text = ""
                    .ProgressBar.Value = 0
                End With
                Application.DoEvents()
                updateArgs(0) = True
                uiFramework.Update(11, updateArgs)
            End If
        Catch ex As Exception
            errorArgs = Array.CreateInstance(GetType(Object), 1)
            errorArgs(0) = True
            uiFramework.Update(11, errorArgs)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Runs when a menu band opens, but only in secure mode with an assay selected, and only for
    ''' the workflow band. Approve stays enabled only if every sample that finished acquisition has
    ''' been reviewed; samples named exactly "Ladder" are exempt. For example, a finished,
    ''' not-reviewed sample "S1" disables approve, but the same sample that has not finished
    ''' acquisition is ignored. Only the samples of the first chip's first file are checked. All
    ''' three items are disabled while the current file is in mcollRunningFiles.
    ''' </summary>
    Private Sub HandleMenuBandOpenEvent(ByVal intBandID As Short)
        If Not appContext.IsSecureMode Then Return
        Dim selectedAssay As Assay = CurrentAssay
        If selectedAssay Is Nothing Then Return
        If intBandID = TALLALOR_UI_FW_MENU_WORKFLOW Then
            Dim bCanApprove As Boolean = True
            Dim bNotRunning As Boolean
            For Each dcSample As ISample In selectedAssay.AgtVespucciDC.Chipset.Chips.First().Files.First().Samples
                If dcSample.DataStatus.FinishedDataAcq Then
                    If dcSample.Review = Sample_ReviewConstants.enumSample_ReviewConstants_NotReviewed And Not (dcSample.Name = "Ladder") Then
                        bCanApprove = False
                        Exit For
                    End If
                End If
            Next dcSample
            bNotRunning = Not mcollRunningFiles.ContainsKey(CurrentFileName)
            With appContext.UIFWInteraction.Menu
                .Enable(TALLALOR_UI_FW_MENU_ITEM_APPROVE_WF) = m_clsUIFWFeature.CanApproveWFL() And bCanApprove And bNotRunning
                .Enable(TALLALOR_UI_FW_MENU_ITEM_REJECT_WF) = m_clsUIFWFeature.CanRejectWFL() And bNotRunning
                .Enable(TALLALOR_UI_FW_MENU_ITEM_REVOKE_WF) = m_clsUIFWFeature.CanRevokeWFL() And bNotRunning
            End With
        End If
    End Sub

    ''' <summary>
    ''' Offers every dirty, non-running file in a close dialog and returns True unless the user
    ''' cancels or a save fails. When nothing is dirty, no dialog is shown and the result is True.
    ''' </summary>
    Private Function ProcessSaveAllFiles(Optional ByVal bClosing As Boolean = False) As Boolean
        Dim fileIndex, candidateCount As Integer
        Dim bResult As Boolean = True
        candidateCount = dataContextTreeRootNode.Nodes.Count - mcollRunningFiles.Count
        Dim filePaths() As String
        Dim node As TreeListNode
        Dim closeForm As frmClose
        Dim selectedCount As Integer
        Dim response As DialogResult
        Dim failedCount As Integer
        Dim fileNode As TreeListNode

        If candidateCount > 0 Then
            ReDim filePaths(candidateCount - 1)
            fileIndex = -1
            For Each node In dataContextTreeRootNode.Nodes
                If Not mcollRunningFiles.ContainsKey(node.FilePath()) Then
                    If IsFileDirty(node.Assay()) Then
                        fileIndex += 1
                        filePaths(fileIndex) = node.FilePath()
                    End If
                End If
            Next node

            ' fileIndex stays -1 when no non-running file is dirty, which skips the dialog
            ' entirely.
            If fileIndex > -1 Then
                ReDim Preserve filePaths(fileIndex)
                closeForm = New frmClose()
                closeForm.HelpFile = HtmlHelpControl1.HelpFile
                closeForm.Initialize(filePaths)
                closeForm.ShowDialog()
                Application.DoEvents()
                response = closeForm.UserResponse
                If response = DialogResult.Yes Then
                    ' selectedCount and filePaths are then used as the user's selection, replacing
                    ' the candidate list.
                    closeForm.GetSelectedFiles(selectedCount, filePaths)
                    failedCount = 0
                    ' The progress bar shows files started, not finished. With three files, Value
                    ' goes 1, 2, 3 just before each save. A failed save is counted and the loop
                    ' carries on with the rest.
                    For fileIndex = 0 To selectedCount - 1
                        With appContext.UIFWInteraction.ProgressBar
                            .Min = 0
                            .Max = selectedCount
                            .Value = fileIndex + 1
                        End With
                        If Not ProcessSaveFile(filePaths(fileIndex), False, "") Then
                            failedCount += 1
                        End If
                    Next fileIndex
                    With appContext.UIFWInteraction.ProgressBar
                        .Min = 0
                        .Max = 1
                        .Value = 0
                    End With
                    ' True only when every selected save succeeded.
                    bResult = (failedCount = 0)
                ElseIf response = DialogResult.No Then
                    ' Choosing No discards changes. While the application keeps running, each
                    ' selected file is rolled back. When bClosing is True, no rollback is done.
                    closeForm.GetSelectedFiles(selectedCount, filePaths)
                    For fileIndex = 0 To selectedCount - 1
                        With appContext.UIFWInteraction.ProgressBar
                            .Min = 0
                            .Max = selectedCount
                            .Value = fileIndex + 1
                        End With
                        fileNode = FindFileNode(filePaths(fileIndex))
                        If Not fileNode Is Nothing And Not bClosing Then
                            RollbackChanges(fileNode)
                        End If
                    Next fileIndex
                    With appContext.UIFWInteraction.ProgressBar
                        .Min = 0
                        .Max = 1
                        .Value = 0
                    End With
                    bResult = True
                Else
                    ' Any other response, such as Cancel, returns False so the caller can abort
                    ' its operation.
                    bResult = False
                End If
                closeForm.Dispose()
            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Builds a one-dimensional array whose lower bound is 1 instead of 0. For example, a length of
    ''' 3 yields valid indices 1 through 3.
    ''' </summary>
    Private Shared Function CreateOneBasedArray(ByVal elementType As Type, ByVal length As Integer) As Array
        Dim indices As System.Array = System.Array.CreateInstance(GetType(System.Int32), 1)

        indices(0) = 1

        Dim Lengths As System.Array = System.Array.CreateInstance(GetType(System.Int32), 1)
        Lengths(0) = length

        Return System.Array.CreateInstance(elementType, DirectCast(Lengths, Integer()), _
                                          DirectCast(indices, Integer()))
    End Function

    ''' <summary>
    ''' Registration hook run when the assembly is registered for COM. It writes the Control,
    ''' MiscStatus, TypeLib and Version subkeys under the class's existing CLSID key. The key is
    ''' opened writable and is expected to exist already.
    ''' </summary>
    <ComRegisterFunction()> Private Shared Sub ComRegister(ByVal t As Type)
        Dim clsidKeyPath As String
        Dim key As Microsoft.Win32.RegistryKey
        Dim subKey As Microsoft.Win32.RegistryKey
        Dim typeLibGuid As Guid
        Dim asm As System.Reflection.Assembly
        Dim assemblyVersion As System.Version
        Dim versionText As String
        clsidKeyPath = "CLSID\\" & t.GUID.ToString("B")
        key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(clsidKeyPath, True)

        key.CreateSubKey("Control").Close()

        subKey = key.CreateSubKey("MiscStatus")
        subKey.SetValue("", "131457")
        subKey.Close()

        subKey = key.CreateSubKey("TypeLib")
        typeLibGuid = System.Runtime.InteropServices.Marshal.GetTypeLibGuidForAssembly(t.Assembly)
        subKey.SetValue("", typeLibGuid.ToString("B"))
        subKey.Close()
        subKey = key.CreateSubKey("Version")
        asm = t.Assembly
        assemblyVersion = asm.GetName.Version
        versionText = String.Format("{0}.{1}", assemblyVersion.Major, assemblyVersion.Minor)
        If versionText = "0.0" Then versionText = "1.0"
        subKey.SetValue("", versionText)
        subKey.Close()
        key.Close()
    End Sub

    ''' <summary>
    ''' Unregistration hook that deletes the whole CLSID subtree, including the subkeys added by
    ''' ComRegister.
    ''' </summary>
    <ComUnregisterFunction()> Private Shared Sub ComUnregister(ByVal t As Type)
        Dim clsidKeyPath As String
        clsidKeyPath = "CLSID\\" & t.GUID.ToString("B")
        Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree(clsidKeyPath)
    End Sub

    ''' <summary>
    ''' Supplies tooltips only for cells of DataContextTree, taking the text from the node under the
    ''' mouse. The cell info object identifies the node and column the tooltip belongs to.
    ''' </summary>
    Private Sub ToolTipController1_GetActiveObjectInfo(sender As Object, e As DevExpress.Utils.ToolTipControllerGetActiveObjectInfoEventArgs) Handles ToolTipController1.GetActiveObjectInfo
        Dim tree As TreeList, info As TreeListHitInfo, cellToolTipInfo As TreeListCellToolTipInfo, tooltipText As String
        If Not TypeOf e.SelectedControl Is TreeList Then Return
        tree = CType(e.SelectedControl, TreeList)
        If tree IsNot DataContextTree Then Return
        info = tree.CalcHitInfo(e.ControlMousePosition)
        If info.HitInfoType = HitInfoType.Cell Then
            cellToolTipInfo = New TreeListCellToolTipInfo(info.Node, info.Column, Nothing)
            tooltipText = info.Node.Tooltip()
            e.Info = New DevExpress.Utils.ToolTipControlInfo(cellToolTipInfo, tooltipText)
        End If
    End Sub

    ''' <summary>
    ''' A node's Tag is read as a Boolean: True draws the row bold, False or an empty Tag draws it
    ''' regular. A new Font is created on every call.
    ''' </summary>
    Private Sub DataContextTree_NodeCellStyle(sender As Object, e As GetCustomNodeCellStyleEventArgs) Handles DataContextTree.NodeCellStyle
        If CBool(e.Node.Tag) Then
            e.Appearance.Font = New System.Drawing.Font(e.Appearance.Font, FontStyle.Bold)
        Else
            e.Appearance.Font = New System.Drawing.Font(e.Appearance.Font, FontStyle.Regular)
        End If
    End Sub

    ''' <summary>
    ''' Opens dropped files for editing, not read-only. Any exception is shown to the user and not
    ''' rethrown.
    ''' </summary>
    Private Sub DataContextTree_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles DataContextTree.DragDrop
        Dim files() As String
        Try
            files = CType(e.Data.GetData(DataFormats.FileDrop), String())
            OpenFiles(files, False)
        Catch ex As Exception
            ApplicationConstants.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A null or empty list returns before the hourglass and the lock are taken. The application
    ''' lock is held across the whole batch, not per file.
    ''' </summary>
    Private Sub OpenFiles(ByRef files() As String, ByVal openReadOnly As Boolean)
        If files Is Nothing Then Return
        If files.Length = 0 Then Return
        Using New Hourglass(Me)
            Using New ApplicationLock(appContext)
                For Each fileName As String In files
                    OpenFile(fileName, openReadOnly, -1, Nothing, False)
                Next fileName
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Accepting only file drops means DragDrop is reached only with FileDrop data.
    ''' </summary>
    Private Sub DataContextTree_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs) Handles DataContextTree.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Linear search over top-level file nodes by exact string equality on FilePath. Returns the
    ''' first match, or Nothing when none matches.
    ''' </summary>
    Private Function FindFileNode(ByRef filePath As String) As TreeListNode
        For Each node As TreeListNode In dataContextTreeRootNode.Nodes
            If node.FilePath() = filePath Then
                Return node
            End If
        Next node
        Return Nothing
    End Function

    ''' <summary>
    ''' In secure mode, may veto a focus change by prompting to save the current UI component.
    ''' Moving within the same file (the file node itself or one of its samples) never prompts. The
    ''' root node and any other level keep bPrompt True and always prompt. A Nothing target is let
    ''' through without a prompt, which SelectNode relies on when it clears focus.
    ''' </summary>
    Private Sub DataContextTree_BeforeFocusNode(sender As System.Object, e As BeforeFocusNodeEventArgs) Handles DataContextTree.BeforeFocusNode
        If Not appContext.IsSecureMode Then Return
        If e.Node Is Nothing Then Return
        Dim bPrompt As Boolean = True
        Select Case e.Node.Level
            Case 1  ' File Node selected
                bPrompt = (CurrentFileNode IsNot e.Node)
            Case 2  ' Sample node selected
                bPrompt = (CurrentFileNode IsNot e.Node.ParentNode)
        End Select

        If bPrompt Then
            e.CanFocus = PromptForSaveOfCurrentUIComp("", False, False, False)
        Else
            e.CanFocus = True
        End If
    End Sub

    ''' <summary>
    ''' Does nothing unless this control is the current context. One argument array is reused for
    ''' each framework update. The caption string and the tab to hide depend on whether the type is
    ''' cell analysis. The method-properties tab is hidden outside secure mode. The logbook tab is
    ''' shown only for data files.
    ''' </summary>
    Private Sub UpdateTabCaptions()
        If Not isCurrentContext Then Return
        Dim updateArgs As Array = Array.CreateInstance(GetType(Object), 1)
        If CurrentType = TypeConstants.TYPE_CA Then
            updateArgs(0) = DATA_CONTEXT_TAB_CAPTION_CELL
            uiFramework.Update(ApplicationConstants.EventTypes.eUIFW_EVENT_SET_TAB_CAPTION, updateArgs)
            updateArgs(0) = DATA_CONTEXT_TAB_CELL_DUMMY
            uiFramework.Update(ApplicationConstants.EventTypes.eUIFW_EVENT_HIDE_TAB, updateArgs)
        Else
            updateArgs(0) = DATA_CONTEXT_TAB_CAPTION_MOLECULAR
            uiFramework.Update(ApplicationConstants.EventTypes.eUIFW_EVENT_SET_TAB_CAPTION, updateArgs)
            updateArgs(0) = DATA_CONTEXT_TAB_RAW_DATA
            uiFramework.Update(ApplicationConstants.EventTypes.eUIFW_EVENT_HIDE_TAB, updateArgs)
        End If
        If Not appContext.IsSecureMode Then
            updateArgs(0) = DATA_CONTEXT_TAB_METHOD_PROPERTIES
            uiFramework.Update(ApplicationConstants.EventTypes.eUIFW_EVENT_HIDE_TAB, updateArgs)
        End If
        If CurrentFileType = FileTypeConstants.FILE_TYPE_DATA Then
            updateArgs(0) = DATA_CONTEXT_TAB_LOGBOOK
            uiFramework.Update(ApplicationConstants.EventTypes.eUIFW_EVENT_SHOW_TAB, updateArgs)
        Else
            updateArgs(0) = DATA_CONTEXT_TAB_LOGBOOK
            uiFramework.Update(ApplicationConstants.EventTypes.eUIFW_EVENT_HIDE_TAB, updateArgs)
        End If
        UpdateFeaturesWRTUserRole()
    End Sub

    ''' <summary>
    ''' Normalises the selection and then drives focus, tabs and overlays. Events are disabled for
    ''' the duration so that the selection edits made here do not re-enter this handler. An empty
    ''' selection is filled with the focused node, and focus is moved into the selection when it
    ''' lies outside it.
    ''' </summary>
    Private Sub DataContextTree_SelectionChanged(sender As System.Object, e As System.EventArgs)
        Using New TemporaryEventDisabler(DataContextTree, Me)
            If DataContextTree.Selection.Count = 0 Then
                DataContextTree.FocusedNode.Selected = True
            End If
            If Not DataContextTree.Selection.Contains(DataContextTree.FocusedNode) Then
                DataContextTree.FocusedNode = DataContextTree.Selection(0)
            End If

            UpdateApplicationCaption()
            UpdateTabCaptions()
            SetSelectedAssay(CurrentAssay)

            Using New ApplicationLock(appContext)
                ignoreDisableOverlayEvent = True
                ' The root node shows the HTML display component, and a file node always opens the
                ' chip summary tab. Any deeper node is treated as a sample of its parent file.
                If DataContextTree.FocusedNode Is dataContextTreeRootNode Then
                    SelectNode(DataContextTree.FocusedNode)
                    InvokeUIComp("gartevia.agtdisplayhtml")
                ElseIf DataContextTree.FocusedNode.Level = 1 Then
                    SelectNode(DataContextTree.FocusedNode)
                    ShowTabForSelectedFile(DATA_CONTEXT_TAB_CHIP_SUMMARY)   'Always show Chip Summary for file nodes
                Else
                    Dim fileNode As TreeListNode = DataContextTree.FocusedNode.ParentNode
                    ' Unselect nodes belonging to another file.
                    For index As Integer = DataContextTree.Selection.Count - 1 To 0 Step -1
                        Dim node As TreeListNode
                        node = DataContextTree.Selection(index)
                        If node.ParentNode IsNot fileNode Then
                            DataContextTree.Selection.Remove(node)
                        End If
                    Next index

                    ' With more than one node selected, nodes whose Key is -1 are removed. Those
                    ' are not treated as samples, and ActiveSampleKey below is likewise skipped
                    ' for them.
                    If DataContextTree.Selection.Count > 1 Then
                        ' Un-select file level nodes.
                        For index As Integer = DataContextTree.Selection.Count - 1 To 0 Step -1
                            Dim node As TreeListNode
                            node = DataContextTree.Selection(index)
                            If node.Key() = -1 Then
                                DataContextTree.Selection.Remove(node)
                            End If
                        Next index
                    End If
                    If Not DataContextTree.Selection.Contains(DataContextTree.FocusedNode) Then
                        DataContextTree.FocusedNode = DataContextTree.Selection(0)
                    End If

                    If DataContextTree.FocusedNode.Key() <> -1 Then
                        CurrentFileNode.ActiveSampleKey(CInt(DataContextTree.FocusedNode.Key()))
                    End If

                    ShowTabForSelectedFile(lastSelectedSampleTabId)
                    ' With several samples selected, each selected child of the current file is
                    ' overlaid, in tree order.
                    If DataContextTree.Selection.Count > 1 Then
                        For Each node As TreeListNode In CurrentFileNode.Nodes
                            If DataContextTree.Selection.Contains(node) Then
                                OverlaySampleNode(node)
                            End If
                        Next node
                    End If
                End If

                UpdateFileBand()
                UpdateContextToolBarInUIFramework()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Replaces the selection with the given node and focuses it. Focus is first cleared to Nothing
    ''' so that assigning the node raises a real focus change even if it was already focused. In
    ''' secure mode that change can be refused by BeforeFocusNode. In that case the previous focused
    ''' node is restored and reselected.
    ''' </summary>
    Private Sub SelectNode(ByRef node As TreeListNode)
        Dim currentlySelectedNode As TreeListNode

        If node Is Nothing Then Return
        currentlySelectedNode = DataContextTree.FocusedNode

        Using New TemporaryEventDisabler(DataContextTree, Me)
            DataContextTree.Selection.Clear()
        End Using

        Try
            DataContextTree.BeginUpdate()
            DataContextTree.FocusedNode = Nothing
            DataContextTree.FocusedNode = node
            ' Outside secure mode the assignment is repeated if focus did not land on the node.
            If Not appContext.IsSecureMode Then
                If (DataContextTree.FocusedNode IsNot node) Then
                    DataContextTree.FocusedNode = node
                End If
            End If
        Finally
            ' EndUpdate runs in Finally so the tree is never left locked in update mode.
            DataContextTree.EndUpdate()
        End Try

        If node.Focused Then
            node.Selected = True
        Else
            DataContextTree.FocusedNode = currentlySelectedNode
            currentlySelectedNode.Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Builds "label: name" from the sample type's enum member name with its common prefix removed.
    ''' For example, member enumSampleTypeShortLabel_Constants_X and name "S1" give "X: S1". A value
    ''' with no matching member yields an empty label, giving ": S1".
    ''' </summary>
    Private Shared Function CreateSampleNodeName( _
            ByRef ifcSample As ISample _
                ) As String
        Return String.Format("{0}: {1}", _
            [Enum].GetName(GetType(SampleTypeShortLabel_Constants), ifcSample.SampleTypeShortLabel), _
            ifcSample.Name).Replace("enumSampleTypeShortLabel_Constants_", "")
    End Function

#End Region

End Class
