Imports System.IO
Imports System.Runtime.InteropServices
Imports ZennoFen.ApplicationConstants
Imports Interop.AgtDataContainer
Imports Interop.AgtAssayManagement
Imports Interop.AgtDataAccess

Partial Public NotInheritable Class CtrlDataContext
    Inherits UserControl

#Region "Friend Properties"
#End Region

#Region "Private Data members"

    Private Const menuItemSave As String = "AGT_CONTEXT_MENU_ITEM_SAVE"
    Private Const menuItemClose As String = "AGT_CONTEXT_MENU_ITEM_CLOSE"
    Private Const menuItemOverlay As String = "AGT_CONTEXT_MENU_ITEM_OVERLAY"
    Private Const menuItemPrint As String = "AGT_CONTEXT_MENU_ITEM_PRINT"

    Friend Const menuItemExpandAll As String = "AGT_CONTEXT_MENU_ITEM_EXPAND_ALL"
    Friend Const menuItemCollapseAll As String = "AGT_CONTEXT_MENU_ITEM_COLLAPSE_ALL"
    Friend Const menuItemContext As String = "AGT_CONTEXT_MENU"
    Friend Const errorMessageOnCancelChanges As String = _
        "Cannot proceed with desired operation, please save or revert to last saved version."

    'The application context

    'The UI framework
    'The UI container responsible for this usercontrol

#End Region


    ''' <summary>
    ''' Performs the required UI related updates to be carried out on change of a data context file's location on the disk.
    ''' </summary>
    ''' <param name="strOldFileName"></param>
    ''' <param name="strNewFileName"></param>
    ''' <remarks></remarks>
    Private Sub UpdateUIOnChangingFileLocation(ByVal strOldFileName As String, ByVal strNewFileName As String)
        ' Compared case-insensitively, so a rename that only changes letter case counts as the
        ' same file and nothing in the UI is updated.
        If (StrComp(strOldFileName, strNewFileName, CompareMethod.Text) = 0) Then Exit Sub

        Dim vespucciDC As IAgtVespucciDC
        Dim assayNode As DevExpress.XtraTreeList.Nodes.TreeListNode

        ' The node is looked up by the new name, so the file node must already carry the new path
        ' when this runs.
        assayNode = Me.FindFileNode(strNewFileName)

        If (assayNode Is Nothing) Then
            Codesite.TraceError("File not present in Data Context")
            Exit Sub
        End If

        vespucciDC = assayNode.DataContainer()

        If (Not vespucciDC Is Nothing) Then
            If (vespucciDC.Chipset.FileType = FileTypeConstants.FILE_TYPE_DATA) Then
                ' Only data and assay files go into a recent-file list; any other file
                ' type is moved without being added.
                Me.AddToRecentFileList(Interop.AgtUIFramework.UIFMenuID.RecentFile, "RecentFile", 10, strNewFileName, True)
            ElseIf (vespucciDC.Chipset.FileType = FileTypeConstants.FILE_TYPE_ASSAY) Then
                Me.AddToRecentFileList(Interop.AgtUIFramework.UIFMenuID.RecentFile, "RecentAssay", 5, strNewFileName, True)
            End If
        End If

        ' Container and title updates are needed only when the moved file is the one currently
        ' shown; other open files keep the display as it is.
        If (StrComp(Me.CurrentFileName, strNewFileName, CompareMethod.Text) = 0) Then
            'the current display will hold the new file name.  Update the toolbar, the context bar.
            Dim objValues As System.Array

            ' The order is old name, new name, then False; ProcessCloseFile sends the same message
            ' as path, empty string, True.
            objValues = System.Array.CreateInstance(GetType(Object), 3)

            objValues(0) = strOldFileName
            objValues(1) = strNewFileName
            objValues(2) = False
            appContext.Update(cookie, Interop.AgtUIFramework.UIFMenuNotifyID.RemoveUIComp, objValues)

            Dim strReadOnly As String

            If CType(Me.CurrentAssay, IAssay).ReadOnlyMode Then
                strReadOnly = " (Read-Only)"
            Else
                strReadOnly = ""
            End If

            objValues = System.Array.CreateInstance(GetType(Object), 1)
            ' For a writable file the suffix is empty, so the title becomes " - " followed by the
            ' truncated path.
            objValues(0) = String.Format(" - {0}{1}", ApplicationConstants.TruncatePath(Me.CurrentFileName, 100), strReadOnly)
            Me.uiFramework.Update(Interop.AgtUIFramework.UIFMenuNotifyID.MainTitle, objValues)
        End If
    End Sub

    Private Sub OnSampleChange(ByVal lngSample As Integer)
        Dim assayNode As DevExpress.XtraTreeList.Nodes.TreeListNode

        ' The active sample key is stored before the single-sample-tab check, so it is kept even
        ' when the tree selection is left alone.
        CurrentFileNode.ActiveSampleKey(lngSample)

        If (IsSingleSampleTab = False) Then
            Exit Sub
        End If

        assayNode = CurrentFileNode
        If (assayNode Is Nothing) Then
            Exit Sub
        End If

        ' -1 is the key for the file-level entry; any display mode other than single keeps -1.
        Dim intIndex As Integer = -1

        If (Me.CurrentDisplayMode = AgtVespucciDisplayModeTypes.UIFW_DISPLAY_MODE_SINGLE) Then
            intIndex = lngSample
        ElseIf (Me.CurrentDisplayMode = AgtVespucciDisplayModeTypes.UIFW_DISPLAY_MODE_GRID) Then
            intIndex = -1
        End If

        Dim sampleNode As DevExpress.XtraTreeList.Nodes.TreeListNode

        ' If no child matches the key, the file node itself stays selected.
        sampleNode = assayNode
        For Each ChildNode As DevExpress.XtraTreeList.Nodes.TreeListNode In assayNode.Nodes
            If (ChildNode.Key = intIndex) Then
                sampleNode = ChildNode
                Exit For
            End If
        Next

        Me.SelectNode(sampleNode)
        Me.UpdateChipImageForNode()
    End Sub

    Private Sub UpdateChipImageForNode()
        ' -1 means no well is acquiring. Wells are numbered from 0 here but shown from 1, so well
        ' 0 is labelled "1".
        If (Me.CurrentAssay.WellIDAcquiring <> -1) Then
            Me.appContext.UIFWInteraction.ContextBar.SetChipImage(Convert.ToInt32(Me.CurrentType), _
                                                                  Convert.ToString(Me.CurrentAssay.WellIDAcquiring + 1), _
                                                                  True)
        Else
            Dim node As DevExpress.XtraTreeList.Nodes.TreeListNode = Me.DataContextTree.FocusedNode
            ' Level 2 holds the sample nodes. A key of -1 marks a non-sample entry and clears the
            ' chip image. A node must be focused here.
            If (node.Level = 2) AndAlso (node.Key <> -1) Then
                Me.appContext.UIFWInteraction.ContextBar.SetChipImage(Convert.ToInt32(Me.CurrentType), _
                                                                      Convert.ToString(node.Key + 1), False)
            Else
                Me.appContext.UIFWInteraction.ContextBar.SetChipImage(0, "", False)
            End If
        End If
    End Sub

    Private Sub SetSelectedAssay(ByRef clsAssay As Assay)

        ' Assigning a new object to a WithEvents field unhooks the old assay, so its
        ' AnalysisFinished will not reach this control. A lock taken for it must be released here,
        ' or the application stays locked.
        If m_blnLockedByAssayAnalysisStarted Then
            appContext.UnlockApp()
            m_blnLockedByAssayAnalysisStarted = False
        End If
        currentSelectedAssay = clsAssay
        If currentSelectedAssay Is Nothing Then
            'always release RSM DataContext first to remove live link with DataAccess
            appContext.RSManager.ReleaseDC()
        Else
            ' Active is switched off while the DC is swapped and back on afterwards; keep SetDC
            ' between the two assignments.
            appContext.RSManager.Active = False
            appContext.RSManager.SetDC(CType(clsAssay, IAgtVespucciDC))
            appContext.RSManager.Active = True
        End If

        If currentSelectedAssay Is Nothing Then
            mclsAnalysisProgress = Nothing
        Else
            ' This captures CurrentFileName as it is at this moment.
            mclsAnalysisProgress = New AssayAnalysisProgress(clsAssay, CurrentFileName, appContext.UIFWInteraction, uiFramework)
        End If
    End Sub

    ''' <summary>
    ''' The flag is cleared even when UnlockApp throws, so a failed unlock is not retried by a later
    ''' selection change.
    ''' </summary>
    Private Sub currentSelectedAssay_AnalysisFinished(ByVal WellID As Integer) Handles currentSelectedAssay.AnalysisFinished
        Try
            If m_blnLockedByAssayAnalysisStarted Then
                appContext.UnlockApp()
            End If
            m_blnLockedByAssayAnalysisStarted = False
        Catch ex As Exception
            Codesite.TraceError(ex.ToString)
        End Try

        m_blnLockedByAssayAnalysisStarted = False

    End Sub

    ''' <summary>
    ''' The flag is set before LockApp, so if locking throws, a later finish or selection change
    ''' still calls UnlockApp.
    ''' </summary>
    Private Sub currentSelectedAssay_AnalysisStarted(ByVal WellID As Integer) Handles currentSelectedAssay.AnalysisStarted
        Try
            m_blnLockedByAssayAnalysisStarted = True
            appContext.LockApp()
        Catch ex As Exception
            Codesite.TraceError(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' WellID is 0-based; the chip image shows it plus one.
    ''' </summary>
    Private Sub currentSelectedAssay_EnterSampleRun(ByVal WellID As Integer) Handles currentSelectedAssay.EnterSampleRun
        Try

            Me.appContext.UIFWInteraction.ContextBar.SetChipImage(Convert.ToInt32(Me.CurrentType), _
                                                                  Convert.ToString(WellID + 1), True)
        Catch ex As Exception
            Codesite.TraceError(ex.ToString)
        End Try

    End Sub

    Private Sub OnDisplayModeChange(ByVal eDisplayMode As AgtVespucciDisplayModeTypes)
        ' The new mode is stored before the file-node check, so it is remembered even when no file
        ' is open.
        If (Me.CurrentDisplayMode = eDisplayMode) Then
            Exit Sub
        End If
        Me.CurrentDisplayMode = eDisplayMode

        Dim assayNode As DevExpress.XtraTreeList.Nodes.TreeListNode

        assayNode = CurrentFileNode
        If (assayNode Is Nothing) Then
            Exit Sub
        End If

        Dim intIndex As Integer = -1

        If (Me.CurrentDisplayMode = AgtVespucciDisplayModeTypes.UIFW_DISPLAY_MODE_SINGLE) Then
            ' This reuses the sample key stored by OnSampleChange, so switching back to single
            ' mode restores the last active sample.
            intIndex = CurrentFileNode.ActiveSampleKey
        ElseIf (Me.CurrentDisplayMode = AgtVespucciDisplayModeTypes.UIFW_DISPLAY_MODE_GRID) Then
            intIndex = -1
        End If

        Dim sampleNode As DevExpress.XtraTreeList.Nodes.TreeListNode

        sampleNode = assayNode

        For Each ChildNode As DevExpress.XtraTreeList.Nodes.TreeListNode In assayNode.Nodes
            If (ChildNode.Key = intIndex) Then
                sampleNode = ChildNode
                Exit For
            End If
        Next

        Me.SelectNode(sampleNode)
        Me.UpdateChipImageForNode()
    End Sub

    Private Sub OnSampleInfoChange()

        Dim vespucciDC As IAgtVespucciDC = Me.CurrentAssay

        If (Not vespucciDC Is Nothing) Then
            ' Only the samples of the first file of the first chip are read. Tree children are
            ' matched to them by Key equal to sample Index, and nodes with no matching sample keep
            ' their text.
            For Each sample As ISample In vespucciDC.Chipset.Chips.First.Files.First.Samples
                For Each sampleNode As DevExpress.XtraTreeList.Nodes.TreeListNode In CurrentFileNode.Nodes
                    If (sampleNode.Key = sample.Index) Then
                        sampleNode.DisplayText(Me.CreateSampleNodeName(sample))
                        sampleNode.Tooltip(Me.CreateSampleNodeName(sample))
                    End If
                Next
            Next
        End If
    End Sub

    Private Sub SilentImport(ByVal strOldFileName As String, ByVal strNewFileName As String)
        'create new file
        Dim clsAssay As Assay
        clsAssay = New Assay()
        clsAssay.AppVersion = appContext.AppVersion

        Dim agtVespDC As IAgtVespucciDC = CType(clsAssay, IAgtVespucciDC)

        ' Compared case-insensitively; any other or missing value leaves the assay's default
        ' compression in place.
        Dim strDataFileFormat As String = Convert.ToString(GetRegistryValue("DataFileFormat"))
        If (StrComp(strDataFileFormat, "binary", CompareMethod.Text) = 0) Then
            agtVespDC.CompressionTechnique = DM_COMPRESSION_TECHNIQUES.DM_COMPRESSION_BINARY
        ElseIf (StrComp(strDataFileFormat, "xml", CompareMethod.Text) = 0) Then
            agtVespDC.CompressionTechnique = DM_COMPRESSION_TECHNIQUES.DM_COMPRESSION_NONE
        End If

        'import file
        clsAssay.Import(strOldFileName, strNewFileName, False)

        'release clsAssay while storage
        clsAssay.ReleaseDC()
    End Sub

    Private Sub SilentPrint(ByVal strFileName As String)
        'get correct file node
        Dim objFileNode As DevExpress.XtraTreeList.Nodes.TreeListNode

        objFileNode = Me.FindFileNode(strFileName)
        If (objFileNode Is Nothing) Then
            Codesite.TraceError("File not present in data Context")
            Exit Sub
        End If

        Dim report As Reporting = New Reporting

        report.Init(objFileNode.Assay(), Me.uiContainer, Me.appContext, Me.appContext.UIFWInteraction)

        Dim objReporter As Interop.AgtReportManager.CAgtReportManager = New Interop.AgtReportManager.CAgtReportManager

        Try
            objReporter.Initialize(report, appContext.Registry)
            objReporter.AutoPrint(Path.GetFileName(strFileName))
        Finally
            ' Released in Finally so the COM reporter is freed even if AutoPrint throws.
            If objReporter IsNot Nothing AndAlso Marshal.IsComObject(objReporter) Then Marshal.FinalReleaseComObject(objReporter)
        End Try
    End Sub

    Private Sub SilentExport(ByVal strFileName As String)
        'get correct file node
        Dim objFileNode As DevExpress.XtraTreeList.Nodes.TreeListNode

        objFileNode = Me.FindFileNode(strFileName)
        If (objFileNode Is Nothing) Then
            Codesite.TraceError("File not present in data Context")
            Exit Sub
        End If

        Dim vespucciDC As IAgtVespucciDC = objFileNode.DataContainer
        Dim exportCallback As Export = New Export()
        exportCallback.Init(vespucciDC, Me.uiContainer, Me.appContext, Me.appContext.UIFWInteraction)

        Dim clsExporter As Interop.AgtCellularExport.IAgtExport = Nothing

        Try
            ' Only cellular and molecular chipsets have an exporter; for any other type nothing is
            ' exported.
            If (vespucciDC.Chipset.Type = TypeConstants.TYPE_CA) Then
                'create the AgtExport object
                clsExporter = New Interop.AgtCellularExport.CAgtCellularExport
            ElseIf (vespucciDC.Chipset.Type = TypeConstants.TYPE_MO) Then
                'create the AgtMolecularExport object
                clsExporter = New Interop.AgtMolecularExport.CAgtMolecularExport
            End If

            If Not clsExporter Is Nothing Then
                'initialize clsExporter, the AgtExport object
                If (clsExporter.Initialize(exportCallback, Me.appContext, vespucciDC, Me.Handle.ToInt32)) Then
                    clsExporter.DoAutoExport()
                End If
            End If
        Finally
            'release clsExporter
            If clsExporter IsNot Nothing AndAlso Marshal.IsComObject(clsExporter) Then Marshal.FinalReleaseComObject(clsExporter)
        End Try

    End Sub

    Private Sub contextMenuBar_BandOpen(ByVal eventSender As Object, ByVal eventArgs As AxInterop.Actbar2.IActiveBar2Events_BandOpenEvent) Handles contextMenuBar.BandOpen
        Try
            Dim objTreeNode As DevExpress.XtraTreeList.Nodes.TreeListNode

            ' The Tag holds the node that was right-clicked; DataContextTree_MouseUp sets it
            ' before the menu opens.
            objTreeNode = Me.contextMenuBar.Tag

            If (Not objTreeNode Is Nothing) Then
                ' Overlay is offered only for real sample nodes: level 2 with a key other than -1.
                Me.contextMenuBar.Tools.Item(menuItemOverlay).Visible = If((objTreeNode.Level <> 2) OrElse _
                                                                           ((objTreeNode.Key = -1)), False, True)
                ' The overlay state of a node is kept in its Selected flag, so the caption toggles
                ' on it.
                Me.contextMenuBar.Tools.Item(menuItemOverlay).Caption = If(objTreeNode.Selected, "Remove Overlay", "Overlay")
                ' Save here follows the enabled state of the main Save toolbar button.
                Me.contextMenuBar.Tools.Item(menuItemSave).Enabled = Me.appContext.UIFWInteraction.Menu.Enable(Interop.AgtUIFramework.UIFToolBarID.Save)
                Me.contextMenuBar.ApplyAll(Me.contextMenuBar.Tools.Item(menuItemOverlay))
                Me.contextMenuBar.Tools.Item(menuItemPrint).Enabled = True
                Me.contextMenuBar.Tools.Item(menuItemClose).Enabled = True
            End If
        Catch ex As Exception
            Codesite.TraceError(ex.ToString)
        End Try
    End Sub

    Private Sub contextMenuBar_ToolClick(ByVal eventSender As Object, ByVal eventArgs As AxInterop.Actbar2.IActiveBar2Events_ToolClickEvent) Handles contextMenuBar.ToolClick
        Try
            Dim objTreeNode As DevExpress.XtraTreeList.Nodes.TreeListNode

            objTreeNode = Me.contextMenuBar.Tag
            If (Not objTreeNode Is Nothing) Then

                ' Both objects are disposed, in reverse order, on Exit Sub or an exception, so the
                ' cursor and the application lock are always restored.
                Using waitCursor As New Hourglass(Me), objLock As New ApplicationLock(Me.appContext)
                    Dim objFileNode As DevExpress.XtraTreeList.Nodes.TreeListNode

                    ' A click on a sample node acts on the file that owns it.
                    objFileNode = Me.GetFileNode(objTreeNode)

                    If (objFileNode Is Nothing) Then 'file is not loaded in Data Context
                        Exit Sub
                    End If

                    Select Case eventArgs.tool.Name

                        Case menuItemSave
                            If Me.appContext.IsSecureMode Then
                                ' Prompt the user for a valid signature before saving in secure mode
                                Me.PromptForSaveOfCurrentUIComp("", False, False, False)
                            Else ' Non-secure mode
                                Me.ProcessSaveFile(Me.CurrentFileName, False, "")
                            End If

                        Case menuItemClose
                            ' Closing goes ahead only when the prompt succeeds; otherwise the file
                            ' stays open and the user is told why.
                            If (Not PromptForSaveOfCurrentUIComp(objFileNode.FilePath(), True, False, True)) Then
                                MessageBox.Show(errorMessageOnCancelChanges, "2100 Expert", _
                                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Exit Sub
                            End If
                            Me.ProcessCloseFile(objFileNode, True)

                        Case menuItemPrint
                            If (Not PromptForSaveOfCurrentUIComp(objFileNode.FilePath(), True, False, False)) Then
                                MessageBox.Show(errorMessageOnCancelChanges, "2100 Expert", _
                                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Exit Sub
                            End If

                            ' The print dialog runs between the rollback and the start of a new
                            ' transaction on the same Transaction object. Keep LaunchPrintDialog
                            ' between these two calls.
                            Dim printTransaction As Transaction = objFileNode.Transaction()
                            printTransaction.Rollback(Nothing)
                            Me.LaunchPrintDialog(objFileNode)
                            Me.BeginTransaction(Me.CurrentAssay, printTransaction)

                        Case menuItemOverlay
                            objTreeNode.Selected = Not objTreeNode.Selected

                        Case menuItemExpandAll
                            Me.DataContextTree.ExpandAll()

                        Case menuItemCollapseAll
                            ' Only the direct children of the root are collapsed. The root stays
                            ' expanded and deeper nodes keep their own Expanded state.
                            For Each objChildNode As DevExpress.XtraTreeList.Nodes.TreeListNode In Me.dataContextTreeRootNode.Nodes
                                objChildNode.Expanded = False
                            Next
                    End Select 'eventArgs.tool.Name - Each menu item
                End Using 'waitCursor As New Hourglass(Me), objLock As New ApplicationLock(Me.appContext)
            End If
        Catch e As Exception
            ApplicationConstants.ShowError(e)
        End Try
    End Sub

    'Close the file related to the node, remove node from the datacontext, update UI
    Private Sub ProcessCloseFile(ByRef fileNode As DevExpress.XtraTreeList.Nodes.TreeListNode, Optional ByVal removeNodeFromTree As Boolean = True)

        Using waitCursor As New Hourglass(Me)

            'file is not loaded in Data Context
            If (fileNode Is Nothing) Then
                Codesite.TraceError("File not present in data Context")
                Exit Sub
            End If

            Dim fileAssay As Assay = fileNode.Assay
            Dim strFileName As String = fileNode.FilePath

            Dim values As System.Array = Array.CreateInstance(GetType(Object), 1)
            values(0) = strFileName
            appContext.Update(cookie, Interop.AgtUIFramework.UIFMenuNotifyID.GetAIApp, values)

            'stop all assay Analyses
            fileAssay.AnalysisEnabled = False

            RollbackChanges(fileNode)

            ' DoEvents lets queued UI messages run here, before the application lock below is
            ' taken. Other handlers can run at this point.
            System.Windows.Forms.Application.DoEvents()

            Using ltLock As New ApplicationLock(Me.appContext)
                'Send message to container(s) to close.
                Dim objValues As System.Array = Array.CreateInstance(GetType(Object), 3)
                objValues(0) = fileNode.FilePath
                objValues(1) = ""
                objValues(2) = True

                ' When a Class Object clsAssay is released by GC , Destructor is called in Class Assay clsAssay 
                ' Some of UIFrameworks-IAgtUIContext Methods are called within the destructor of clsAssay.
                ' Therefore removal of callbacks should be carried out prior to release of Class Assay by GC.
                'Release all container callbacks so the Close call doesn't attempt to close all the reporting windows
                appContext.Update(cookie, Interop.AgtUIFramework.UIFMenuNotifyID.RemoveUIComp, objValues)
                Dim fileTransaction As Transaction = fileNode.Transaction()
                fileTransaction.Rollback(Nothing)
                ' Only the file currently shown is bound to the RSManager; releasing it for
                ' another file would unbind the visible one.
                If (fileNode Is Me.CurrentFileNode) Then
                    'release current AgtVespucciDC as Active DC from RSM
                    appContext.RSManager.ReleaseDC()
                End If
                ' ReleaseDC comes before Close; keep this order.
                fileAssay.ReleaseDC()
                'close the file
                fileAssay.AgtVespucciDC.Close()

                If (removeNodeFromTree = True) Then
                    Me.RemoveTreeNode(fileNode)
                End If

            End Using 'ltLock
        End Using

        'if data context tree contains only Data Service node then refresh the 
        'data context tree and reset the Context Bar content
        If Me.DataContextTree.FocusedNode Is Me.dataContextTreeRootNode Then ' data context tree contains only Data Service node
            Me.DataContextTree.Refresh()
            Me.appContext.UIFWInteraction.ContextBar.Context = String.Empty
        End If

    End Sub

    Private Sub RemoveTreeNode(ByRef node As DevExpress.XtraTreeList.Nodes.TreeListNode)
        'remember the parent node
        Dim futureSelectedNode As DevExpress.XtraTreeList.Nodes.TreeListNode = node.ParentNode

        ' Tree events are off while the node is removed, so no selection handlers run for a node
        ' that is going away.
        Using New TemporaryEventDisabler(Me.DataContextTree, Me)

            If (node.PrevNode IsNot Nothing) Then
                futureSelectedNode = node.PrevNode
            ElseIf (node.NextNode IsNot Nothing) Then
                futureSelectedNode = node.NextNode
            End If

            node.ParentNode.Nodes.Remove(node)

        End Using

        ' Called after the disabler is disposed, so the selection events for the new node do fire.
        Me.SelectNode(futureSelectedNode)
    End Sub

    ''' <summary>
    ''' Launches the print dialog and initiates the print operation.
    ''' </summary>
    ''' <param name="fileNode"></param>
    ''' <remarks></remarks>
    Private Sub LaunchPrintDialog(ByRef fileNode As DevExpress.XtraTreeList.Nodes.TreeListNode)
        If (fileNode Is Nothing) Then
            Exit Sub 'file not selected for printing
        End If

        Dim lclsDC As IAgtVespucciDC = fileNode.DataContainer()

        If (lclsDC Is Nothing) Then
            Codesite.TraceError("File not selected for printing")
            Exit Sub
        End If
        Dim report As Reporting = New Reporting

        report.Init(lclsDC, Me.uiContainer, Me.appContext, Me.appContext.UIFWInteraction)

        Dim lclsReporter As Interop.AgtReportManager.CAgtReportManager = New Interop.AgtReportManager.CAgtReportManager


        Try
            lclsReporter.Initialize(report, appContext.Registry)
            lclsReporter.ShowPrintDialog(Path.GetFileName(fileNode.FilePath), lclsDC.Chipset.Chips.First.Files.First.HasData)
        Finally
            'release lclsReporter
            If lclsReporter IsNot Nothing AndAlso Marshal.IsComObject(lclsReporter) Then Marshal.FinalReleaseComObject(lclsReporter)
        End Try

    End Sub

    ''' <summary>
    ''' When an assay sample node is overlaid, this function is called.
    ''' This function has 2 responsibilities
    ''' 1. Overlay the specified assay sample node on the display.
    ''' 2. Make the overlaid assay sample node selected.
    ''' </summary>
    ''' <param name="sampleNode">Sample node which needs to be overlaid.</param>
    ''' <remarks></remarks>
    Private Sub OverlaySampleNode(ByRef sampleNode As DevExpress.XtraTreeList.Nodes.TreeListNode)
        'set the node as selected from the Data Context.  
        sampleNode.Selected = True

        Dim objData(0) As Object

        objData(0) = sampleNode.Key()
        'notify the uicontainer of the overlay 
        Me.uiContainer.NotifyUIComp(Me.cookie, Interop.AgtUIFramework.UIFNotifyID.InsertTraceUI, objData)
    End Sub

    ''' <summary>
    ''' When an assay sample node is un-overlaid, this function is called.
    ''' This function has 2 responsibilities
    ''' 1. Remove on the display the specified overlaid assay sample node.
    ''' 2. Make the removed assay sample node un-selected.
    ''' </summary>
    ''' <param name="sampleNode">Sample node which needs to be overlaid.</param>
    ''' <remarks></remarks>
    Private Sub RemoveOverlaySampleNode(ByRef sampleNode As DevExpress.XtraTreeList.Nodes.TreeListNode)
        'deselect the node from the data context
        sampleNode.Selected = False

        'Notify the uicontainer of the removal
        Dim objData(0) As Object

        objData(0) = sampleNode.Key()
        Me.uiContainer.NotifyUIComp(Me.cookie, Interop.AgtUIFramework.UIFNotifyID.RemoveTraceUI, objData)
    End Sub

    ''' <summary>
    ''' When all assay sample nodes which are overlaid on the display, need to be removed from the display,
    ''' this function is called.
    ''' This function has 2 responsibilities
    ''' 1. Remove on the display all overlaid sample nodes.
    ''' 2. Deselect all overlaid assay sample nodes.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RemoveAllOverlayedSampleNode()
        Dim objData(0) As Object

        ' Nothing is sent because RemoveAllTraces needs no key. This call does not change the
        ' Selected flag of any sample node.
        objData(0) = Nothing
        Me.uiContainer.NotifyUIComp(Me.cookie, Interop.AgtUIFramework.UIFNotifyID.RemoveAllTraces, objData)
    End Sub

    Private Sub DataContextTree_MouseUp(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles DataContextTree.MouseUp
        Try
            ' This tests the Right bit of the Button flags, so the menu opens whenever the right
            ' button is part of the release.
            If (eventArgs.Button And Windows.Forms.MouseButtons.Right) Then
                Dim info As DevExpress.XtraTreeList.TreeListHitInfo

                info = DataContextTree.CalcHitInfo(eventArgs.Location)

                ' The root node never gets a context menu.
                If (Not info.Node Is Nothing) AndAlso (info.Node IsNot dataContextTreeRootNode) Then
                    DataContextTree.FocusedNode = info.Node

                    If (info.Node Is DataContextTree.FocusedNode) Then
                        ' This passes the node to the BandOpen and ToolClick handlers.
                        contextMenuBar.Tag = info.Node
                        contextMenuBar.Bands.Item(CtrlDataContext.menuItemContext).PopupMenu()
                    End If
                End If
            End If

        Catch ex As Exception
            ApplicationConstants.ShowError(ex)
        End Try
    End Sub

End Class
