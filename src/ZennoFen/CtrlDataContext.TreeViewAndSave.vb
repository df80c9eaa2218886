' Builds the tree that lists each open file with its samples, and runs the save, save-as and
' rollback flow for those files. Each file node keeps its path, its assay and a Transaction.
' CreateTreeView starts that transaction. The save and rollback paths commit it or roll it back,
' then call BeginTransaction so later edits run inside a new one. PromptForSaveOfCurrentUIComp
' leads to PromptForSignature, which decides whether to save, asks for a confirmation or an
' electronic signature, commits, and hands the write to ProcessSaveFile. That method updates the
' recent-file registry list, the menu and the title. The focused tree node decides which file,
' assay and caption count as current.
Option Strict Off
Option Explicit On

Imports System.IO
Imports ZennoFen.Interfaces
Imports DevExpress.XtraTreeList.Nodes
Imports Interop.AgtAssayManagement
Imports Interop.AgtDataAccess
Imports Interop.AgtDataContainer

Partial Public NotInheritable Class CtrlDataContext
    Inherits UserControl
    Implements _CtrlDataContext, __CtrlDataContext_Event, Interop.AgtUIFramework.IAgtUIContext

#Region "Private member variables"

    'entries for the Filename Root node

    'Member variables

#End Region

#Region "Create and fill the TreeView"

    ''' <summary>
    ''' Adds a file node under the root with an "All Samples" child and one child per sample, and
    ''' picks the icon from the chipset type and the assay class. It starts a transaction that is
    ''' stored on the file node. Passing blnSelectNode False suppresses selection only while this
    ''' control is the current context.
    ''' </summary>
    Friend Sub CreateTreeView(ByVal assay As Assay, ByVal filePath As String, Optional ByVal blnSelectNode As Boolean = True)

        Dim assayImageIndex As Int16

        ' The assay is read through its data container interface. Since Option Strict is Off, this
        ' assignment converts implicitly.
        Dim agtVespucciDC As Interop.AgtDataContainer.IAgtVespucciDC = assay

        Dim chipset As IChipset = agtVespucciDC.Chipset
        With chipset
            ' Plate chipsets get icon 6 whatever their class. Other chipsets go by the first
            ' chip's class: for example, a DNA class gives 3, and an RNA or GX class gives 5.
            If .Type() = TypeConstants.CHIPSET_TYPE_PLATE Then
                assayImageIndex = 6
            Else
                'Select TimeAnalysis AssayManagement Icons based on the analysis class and sub class.
                Select Case chipset.Chips.First().AssayHeader.Class
                    Case ClassConstants.CLASS_DNA
                        assayImageIndex = 3
                    Case ClassConstants.CLASS_RNA, ClassConstants.CLASS_GX
                        assayImageIndex = 5
                    Case ClassConstants.CLASS_PROTEIN
                        assayImageIndex = 4
                    Case ClassConstants.CLASS_ADULTERATION_ASSAY
                        assayImageIndex = 8
                End Select

                ' This runs after the class Select Case, so this subclass overrides the
                ' class-based icon. If no case matches, assayImageIndex stays 0. Only the first chip's
                ' header is checked.
                If chipset.Chips.First().AssayHeader.SubClass = _
                    SubClassConstants.SUBCLASS_LIPID_NSC Then
                    assayImageIndex = 7
                End If
            End If
        End With

        ' The transaction is begun before the node exists because it is stored in the node's data
        ' array. PromptForSignature, ProcessSaveFile and RollbackChanges read it back from there
        ' through fileNode.Transaction.
        Dim trans As New Transaction()
        BeginTransaction(agtVespucciDC, trans)

        'Create the filename root node
        Dim fileNode As TreeListNode = Me.DataContextTree.AppendNode(New Object() {Path.GetFileName(filePath), filePath, Path.GetFileName(filePath), filePath, assay, trans}, dataContextTreeRootNode.Id, assayImageIndex, assayImageIndex, assayImageIndex)

        'Create a node for the first sample
        Dim firstSampleNode As TreeListNode = Me.DataContextTree.AppendNode(New Object() {"All Samples", -1}, fileNode.Id, Node_IMG_ALL_SAMPLE, Node_IMG_ALL_SAMPLE, 0)
        'Create the sample nodes
        Dim sampleData As Interop.AgtDataContainer.ISample
        ' Samples come from the first file of the first chip only. Each sample node stores its
        ' Index as its second value, while the "All Samples" node stores -1 in that place.
        For Each sampleData In chipset.Chips.First.Files.First.Samples
            Me.DataContextTree.AppendNode(New Object() {CreateSampleNodeName(sampleData), sampleData.Index, CreateSampleNodeName(sampleData)}, fileNode.Id, Node_IMG_SINGLE_SAMPLE, Node_IMG_SINGLE_SAMPLE, 0)
        Next sampleData

        ' A newly loaded file switches the control to the grid display mode.
        CurrentDisplayMode = ApplicationConstants.AgtVespucciDisplayModeTypes.UIFW_DISPLAY_MODE_GRID

        'expand the filename Node
        fileNode.Expanded = True

        ' The node following "All Samples" is the first sample node, and its key becomes the file
        ' node's active sample before "All Samples" is selected.
        If Not isCurrentContext Or blnSelectNode Then
            fileNode.ActiveSampleKey(CInt(firstSampleNode.NextNode.Key))
            SelectNode(firstSampleNode)
        End If

    End Sub

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Moves strFileName to slot 1 of a most-recently-used list. The list is held in registry
    ''' values named strBaseRegistryVal followed by 1 to lngCount. An existing entry, matched
    ''' without regard to case, is removed first. Then every entry moves down one slot, dropping the
    ''' entry at lngCount. Example with count 3 holding A,B,C, adding B: removal gives A,C,"", the
    ''' shift gives A,A,C, and the final write gives B,A,C.
    ''' </summary>
    Private Sub AddToRecentFileList(ByVal lngBaseMenuItem As Integer, ByVal strBaseRegistryVal As String, _
                                   ByVal lngCount As Integer, ByVal strFileName As String, Optional ByVal blnUpdateMenu As Boolean = True)

        Dim lngListEntry As Integer

        For lngListEntry = 1 To lngCount
            If StrComp(Convert.ToString(GetRegistryValue(String.Format("{0}{1}", strBaseRegistryVal, lngListEntry))), strFileName, CompareMethod.Text) = 0 Then

                ' Closes the gap left by the matching entry by copying each later slot into the
                ' slot before it, then blanks the last slot.
                For i As Integer = lngListEntry + 1 To lngCount
                    SetRegistryValue(String.Format("{0}{1}", strBaseRegistryVal, i - 1), (GetRegistryValue(String.Format("{0}{1}", strBaseRegistryVal, i))))
                Next

                SetRegistryValue(String.Format("{0}{1}", strBaseRegistryVal, lngCount), "")
                Exit For
            End If
        Next lngListEntry

        ' Walks downward so each value is copied before its own slot is overwritten. An upward
        ' walk would repeat the first entry in every slot.
        For lngListEntry = lngCount - 1 To 1 Step -1
            SetRegistryValue(String.Format("{0}{1}", strBaseRegistryVal, lngListEntry + 1), _
                GetRegistryValue(String.Format("{0}{1}", strBaseRegistryVal, lngListEntry)))
        Next lngListEntry

        SetRegistryValue(String.Format("{0}{1}", strBaseRegistryVal, 1), strFileName)

        ' The menu is redrawn only when this control is the active context and the caller has not
        ' turned the update off.
        If blnUpdateMenu And isCurrentContext Then
            UpdateRecentFileMenu(lngBaseMenuItem, strBaseRegistryVal, lngCount)
        End If
    End Sub

    ''' <summary>
    ''' Menu item lngBaseMenuItem + n - 1 shows registry slot n, so with base 100, slot 3 drives
    ''' item 102. A filled slot gets a shortened caption (limit 40) and the full path as its
    ''' tooltip. An empty slot hides its item.
    ''' </summary>
    Private Sub UpdateRecentFileMenu(ByVal lngBaseMenuItem As Integer, ByVal strBaseRegistryVal As String, ByVal lngCount As Integer)

        Dim lngListEntry As Integer
        Dim strFileName As String

        With appContext.UIFWInteraction.Menu
            For lngListEntry = 1 To lngCount
                strFileName = Convert.ToString(GetRegistryValue(String.Format("{0}{1}", strBaseRegistryVal, lngListEntry)))
                If Not String.IsNullOrEmpty(strFileName) Then
                    .Caption(lngBaseMenuItem + (lngListEntry - 1)) = ApplicationConstants.TruncatePath(strFileName, 40)
                    .ToolTipText(lngBaseMenuItem + (lngListEntry - 1)) = strFileName
                    .Visible(lngBaseMenuItem + (lngListEntry - 1)) = True
                Else
                    .Visible(lngBaseMenuItem + (lngListEntry - 1)) = False
                End If
            Next lngListEntry
        End With
    End Sub

    ''' <summary>
    ''' Level 1 nodes are file nodes under the root, and level 2 nodes are sample nodes whose parent
    ''' is the file. Nothing, the root, or any other level yields Nothing.
    ''' </summary>
    Public Function GetFileNode(ByRef node As TreeListNode) As TreeListNode

        GetFileNode = Nothing

        If Not node Is Nothing Then
            Select Case node.Level
                Case 1
                    GetFileNode = node

                Case 2
                    GetFileNode = node.ParentNode

            End Select
        End If
    End Function

    Public ReadOnly Property CurrentFileNode() As TreeListNode
        Get
            ' The current file follows the focused node, whether that node is a file or one of its
            ' samples.
            Return GetFileNode(DataContextTree.FocusedNode)
        End Get
    End Property

#End Region

#Region "Property Procedures"

    ''' <summary>
    ''' Nothing when no file or sample node has focus. Otherwise this is the assay stored on the
    ''' file node when the tree was built.
    ''' </summary>
    Private ReadOnly Property CurrentAssay() As Assay
        Get
            Dim fileNode As TreeListNode = CurrentFileNode
            If fileNode Is Nothing Then
                CurrentAssay = Nothing
            Else
                CurrentAssay = fileNode.Assay()
            End If
        End Get
    End Property

    Private ReadOnly Property CurrentFileType() As FileTypeConstants
        Get
            ' When there is no current assay the Get never assigns a value, so the property
            ' returns the enum's default value.
            Dim agtVespucciDC As Interop.AgtDataContainer.IAgtVespucciDC = CType(CurrentAssay, Interop.AgtDataContainer.IAgtVespucciDC)
            If Not agtVespucciDC Is Nothing Then
                CurrentFileType = agtVespucciDC.Chipset.FileType
            End If
        End Get
    End Property

    Private ReadOnly Property CurrentType() As TypeConstants
        Get
            Dim agtVespucciDC As Interop.AgtDataContainer.IAgtVespucciDC = CType(CurrentAssay, Interop.AgtDataContainer.IAgtVespucciDC)
            If Not agtVespucciDC Is Nothing Then
                CurrentType = agtVespucciDC.Chipset.Type()
            End If
        End Get
    End Property

    ''' <summary>
    ''' Empty when no file is focused. PromptForSaveOfCurrentUIComp reads an empty name as nothing
    ''' to save.
    ''' </summary>
    Public ReadOnly Property CurrentFileName() As String
        Get
            Dim fileNode As TreeListNode = CurrentFileNode
            If fileNode Is Nothing Then
                CurrentFileName = ""
            Else
                CurrentFileName = fileNode.FilePath()
            End If
        End Get
    End Property

#End Region

#Region "Save Changes Methods"

    ''' <summary>
    ''' Sends the main title as a one-element Object array: " - ", then the current path shortened
    ''' to 100, then " (Read-Only)" for a read-only assay. With no file focused an empty string is
    ''' sent instead.
    ''' </summary>
    Private Sub UpdateApplicationCaption()

        Dim captionData As Array

        If Not CurrentFileNode Is Nothing Then
            Dim roString As String = If(CType(CurrentAssay, IAssay).ReadOnlyMode = True, " (Read-Only)", "")
            captionData = Array.CreateInstance(GetType(Object), 1)
            captionData.SetValue(String.Format(" - {0}{1}", ApplicationConstants.TruncatePath(CurrentFileName, 100), roString), 0)
            uiFramework.Update(Interop.AgtUIFramework.UIFMenuNotifyID.MainTitle, captionData)
        Else
            captionData = Array.CreateInstance(GetType(Object), 1)
            captionData.SetValue("", 0)
            uiFramework.Update(Interop.AgtUIFramework.UIFMenuNotifyID.MainTitle, captionData)
        End If
    End Sub

    ''' <summary>
    ''' A file counts as dirty when its properties transaction has been started and holds at least
    ''' one change. For the shown assay in the active tab, the components are told apply was clicked
    ''' first, so the count is taken after they have handled that event.
    ''' </summary>
    Private Function IsFileDirty(ByRef assay As Assay) As Boolean

        If assay Is Nothing Then
            Return False
        End If

        Dim outArgs() As Object = New Object() {Nothing}
        ' Checks that the assay is in the active tab
        If assay Is CurrentAssay AndAlso isCurrentContext Then 'Checks that the data context control is in the active tab
            uiContainer.NotifyUIComp(cookie, ApplicationConstants.EventTypes.eUIFW_EVENT_APPLY_CLICKED, outArgs)
            'prepare the UI Components so it will not interfere with the events that will be fired by
            'the vespucciDataContext events
        End If

        ' Uses the non-short-circuit And, so both container calls run every time.
        Return assay.AgtVespucciDC.GetNumOfChangesInTransaction(DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT) > 0 And assay.AgtVespucciDC.TransactionStarted(DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT)
    End Function

    ''' <summary>
    ''' Fills captionNames with each open file's path in tree order, and sets selectedItem to the
    ''' 1-based position of the current file. With no files open, both ByRef arguments are left as
    ''' they came in.
    ''' </summary>
    Private Sub SendWindowsList(ByRef captionNames As Object, ByRef selectedItem As Object)

        If dataContextTreeRootNode.Nodes.Count() = 0 Then
            Exit Sub
        End If

        captionNames = New Object(dataContextTreeRootNode.Nodes.Count() - 1) {}
        Dim i As Integer
        Dim fileNode As TreeListNode
        For i = 0 To dataContextTreeRootNode.Nodes.Count() - 1
            fileNode = dataContextTreeRootNode.Nodes.Item(i)
            captionNames(i) = fileNode.FilePath()
            If (CurrentFileNode Is fileNode) Then
                selectedItem = i + 1
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Returns True when there is no name to act on. Otherwise it returns the result of
    ''' PromptForSignature and refreshes RSManager. The prompt acts on the current file node, not on
    ''' a node looked up by strFileName.
    ''' </summary>
    Friend Function PromptForSaveOfCurrentUIComp(Optional ByVal strFileName As String = "", Optional ByVal bAskConfirmation As Boolean = False, Optional ByVal bSaveAs As Boolean = False, Optional ByVal bClosing As Boolean = False) As Boolean

        If String.IsNullOrEmpty(strFileName) Then
            strFileName = CurrentFileName()
        End If

        If (Not String.IsNullOrEmpty(strFileName)) Then
            PromptForSaveOfCurrentUIComp = PromptForSignature(CurrentFileNode, bAskConfirmation, bSaveAs, bClosing)
            appContext.RSManager.Refresh()
        Else
            PromptForSaveOfCurrentUIComp = True
        End If

    End Function

#Region "Save"

    ''' <summary>
    ''' Returns True to let the caller go on, and False when the user cancels or a Save As is
    ''' abandoned. A missing node, transaction or assay means nothing to save. The choice to save
    ''' depends on the file state. A dirty file in secure mode saves if the signature dialog agrees.
    ''' A dirty file otherwise saves on Yes, or without asking when bAskConfirmation is False. A
    ''' clean file saves only for Save As.
    ''' </summary>
    Private Function PromptForSignature(ByRef fileNode As TreeListNode, Optional ByVal bAskConfirmation As Boolean = True, Optional ByVal bSaveAs As Boolean = False, Optional ByVal bClosing As Boolean = False) As Boolean
        If fileNode Is Nothing Then
            Return True
        End If

        'Do not log user action if not performed by the user
        Dim outArgs() As Object = Nothing
        Dim bOK As Boolean = True
        Dim bSaveDC As Boolean
        Dim bDataChanged As Boolean

        Dim trans As Transaction = fileNode.Transaction
        If trans Is Nothing Then
            Return True
        End If

        Dim assay As Assay = fileNode.Assay
        If assay Is Nothing Then
            Return True
        End If
        Dim strFilePath As String = fileNode.FilePath

        Dim pUserSignature As Interop.msxml4.IXMLDOMNode = Nothing
        If IsFileDirty(assay) = True Then
            Dim pChanges As New Interop.ObvaLin.DCVersionInfo
            Dim pSigInfo As Interop.msxml4.IXMLDOMNode
            ' The change summary taken from the container is what the signature dialog is given to
            ' show.
            pSigInfo = pChanges.GetChanges(assay.AgtVespucciDC, 3)
            bDataChanged = True
            If appContext.IsSecureMode Then
                Dim dlgSignature As Interop.AgtESigDialog.CAgtESigDialog
                dlgSignature = New Interop.AgtESigDialog.CAgtESigDialog
                dlgSignature.Init(appContext.Registry)
                ' The dialog's answer decides the save, and pUserSignature receives the signature
                ' that Commit records later.
                bSaveDC = dlgSignature.Show(pSigInfo, appContext.CurrentUserInfo, pUserSignature)

                bOK = bSaveDC
                ' Without this DoEvents, the framework doesn't notice that the dialog has been closed
                Application.DoEvents()
            Else
                If bAskConfirmation = True Then

                    Dim Result As DialogResult = MessageBox.Show(String.Format("Do you want to save changes made in file ""{0}""?{1}Note: pressing ""No"" will revert to the last saved version and your changes will be lost!", strFilePath, Environment.NewLine), _
                                "2100 Expert", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                    ' No means discard. The transaction is rolled back and the components reset
                    ' unless the file is closing. The rollback notification and tab reset happen
                    ' only for the file currently in view.
                    If Result = DialogResult.No Then
                        bOK = True
                        bSaveDC = False
                        If Not bClosing Then
                            trans.Rollback(Nothing)
                            If fileNode Is CurrentFileNode Then
                                uiContainer.SendEventToAllUIComps(cookie, ApplicationConstants.EventTypes.eUIFW_EVENT_CHANGES_ROLLEDBACK, outArgs)
                                ResetDirtyTabs()
                            End If
                        End If
                    ElseIf Result = DialogResult.Yes Then
                        bOK = True
                        bSaveDC = True
                    ElseIf Result = DialogResult.Cancel Then
                        ' Cancel skips saving and returns False, so a caller that is closing or
                        ' switching can stop.
                        bOK = False
                        bSaveDC = False
                    End If
                Else
                    bOK = True
                    bSaveDC = True
                End If
            End If
        Else
            bOK = True
            ' A clean file is written only for Save As, and its empty transaction is then rolled
            ' back rather than committed.
            bSaveDC = bSaveAs
            bDataChanged = False
        End If
        If bSaveDC Then
            Dim strNewFileName As String = ""
            ' A read-only file cannot be written in place, so it goes through the Save As dialog
            ' as well. Choosing an xsy name outside secure mode, with unsaved changes, asks first;
            ' answering No returns True without saving.
            If assay.ReadOnlyMode Or bSaveAs Then
                Dim success As Boolean = SaveFileAs(strFilePath, strNewFileName)
                If Not success And appContext.IsSecureMode And assay.ReadOnlyMode Then
                    MessageBox.Show("Your changes will not be committed. Please save the read-only file.", "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                If StrComp(ApplicationConstants.GetFileExtension(strNewFileName), "xsy", CompareMethod.Text) = 0 And Not appContext.IsSecureMode Then
                    If bDataChanged Then
                        Dim Result As DialogResult = MessageBox.Show("In order to create an assay from a data file you need to save your changes. Do you want to proceed?", "2100 Expert", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        If Result = DialogResult.No Then
                            Return True
                        End If
                    End If
                End If
                ' A cancelled dialog turns bSaveDC False. The block below is skipped, and the
                ' function keeps its default result of False.
                bSaveDC = success
            End If

            If bSaveDC Then
                If bDataChanged Then
                    ' Changes are committed with the collected signature, which is Nothing outside
                    ' secure mode, and a new container version is created.
                    trans.Commit(pUserSignature)
                    assay.AgtVespucciDC.CreateVersion()
                Else
                    trans.Rollback(Nothing)
                End If
                ' In secure mode only the component for currentProgId hears of the commit and the
                ' dirty tabs stay as they are. Otherwise every component is told and the tabs are
                ' reset.
                If appContext.IsSecureMode Then
                    If (fileNode Is CurrentFileNode) Then
                        uiContainer.SendEventToUIComp(currentProgId, cookie, ApplicationConstants.EventTypes.eUIFW_EVENT_CHANGES_COMMITTED, outArgs)
                    End If
                ElseIf (fileNode Is CurrentFileNode) Then
                    uiContainer.SendEventToAllUIComps(cookie, ApplicationConstants.EventTypes.eUIFW_EVENT_CHANGES_COMMITTED, outArgs)
                    ResetDirtyTabs()
                End If
                ' The name already chosen is passed on, so ProcessSaveFile does not show the Save
                ' As dialog a second time.
                PromptForSignature = ProcessSaveFile(strFilePath, bSaveAs, strNewFileName)
            End If
        Else
            PromptForSignature = bOK
        End If
    End Function

    ''' <summary>
    ''' The Save As dialog for strFileName: it starts in the file's folder with its name and offers
    ''' the data and the assay file type. Returns True with the chosen name in strNewFileName; on
    ''' cancel strNewFileName is empty and the result is False.
    ''' </summary>
    Private Function SaveFileAs(ByVal strFileName As String, ByRef strNewFileName As String) As Boolean
        Dim fileDialog As New Interop.AgtFileOpenDialog.CAgtFileDialog

        strNewFileName = ""
        With fileDialog
            .Title = "Save As"
            .Filter = appContext.AppName & ApplicationConstants.VESPUCCI_DATA_FILES_FILTER & "|" & appContext.AppName & ApplicationConstants.VESPUCCI_ASSAY_FILES_FILTER
            .InitialDir = Path.GetDirectoryName(strFileName)
            .FileName = Path.GetFileName(strFileName)
            If .ShowSave() Then
                strNewFileName = .FileName
            End If
        End With
        ' Cancelling leaves strNewFileName empty, and Len of an empty string is 0, so the result
        ' is False.
        Return Len(strNewFileName) > 0
    End Function

    ''' <summary>
    ''' Writes the file found by strFileName under an hourglass and an application lock. It settles
    ''' the transaction, saves in place or under a new name, updates the tree, the recent list and
    ''' the title, and starts a new transaction. Returns True once the write path finishes; any
    ''' exception is shown and gives False. The paths that leave by Exit Function skip the last two
    ''' lines, so each of them begins its own transaction first.
    ''' </summary>
    Private Function ProcessSaveFile(ByVal strFileName As String, Optional ByVal bSaveAs As Boolean = False, Optional ByRef strNewFileName As String = "") As Boolean

        Dim fileNode As TreeListNode = FindFileNode(strFileName)
        Dim assay As Assay = fileNode.Assay
        Dim trans As Transaction = fileNode.Transaction

        Try
            ' Set first so an exception caught below leaves the result False.
            ProcessSaveFile = False

            Using New Hourglass(Me)

                appContext.UIFWInteraction.StatusBar.Text = "Saving " + ApplicationConstants.TruncatePath(strFileName, 30) + "..."
                ' DoEvents lets the status text paint before the lock and the long save begin.
                Application.DoEvents()

                Using New ApplicationLock(appContext)

                    Dim outArgs() As Object = New Object() {Nothing}
                    ' A started transaction with no changes is rolled back. Pending changes are
                    ' committed here only outside secure mode; in secure mode this step leaves
                    ' them as they are.
                    If (assay.AgtVespucciDC.GetNumOfChangesInTransaction(DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT) = 0) And (assay.AgtVespucciDC.TransactionStarted(DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT) = True) Then
                        ' No changes, just roll it back to the beginning of the transaction
                        trans.Rollback(Nothing)
                    Else
                        If (assay.AgtVespucciDC.GetNumOfChangesInTransaction(DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT) > 0) Then
                            If Not appContext.IsSecureMode Then
                                ' Changes, commit them
                                trans.Commit(Nothing)
                                uiContainer.SendEventToAllUIComps(cookie, ApplicationConstants.EventTypes.eUIFW_EVENT_CHANGES_COMMITTED, outArgs)
                                ResetDirtyTabs()
                            End If
                        End If
                    End If

                    Dim agtVespucciDC As Interop.AgtDataContainer.IAgtVespucciDC = assay

                    If (assay.ReadOnlyMode Or bSaveAs) Then


                        ' When the caller supplies no new name, the Save As dialog is shown here.
                        If String.IsNullOrEmpty(strNewFileName) Then
                            SaveFileAs(strFileName, strNewFileName)
                        End If

                        'check for cancel
                        If String.IsNullOrEmpty(strNewFileName) Then
                            ' On cancel nothing is written. A new transaction is begun so the file
                            ' stays editable.
                            BeginTransaction(assay, trans)
                            ProcessSaveFile = False
                            appContext.UIFWInteraction.StatusBar.Text = ""
                            Exit Function
                        End If

                        ' For an xsy target outside secure mode, the open container is saved with
                        ' an empty name. A separate Assay then opens strFileName, has its
                        ' transactions purged, is written to the new name and is released. The
                        ' open node keeps its old path, and the new file is announced through the
                        ' add-assay event.
                        If StrComp(ApplicationConstants.GetFileExtension(strNewFileName), "xsy", CompareMethod.Text) = 0 And Not appContext.IsSecureMode Then
                            'When the user wants to create a new file, force a save!
                            Using New Hourglass(Me)
                                agtVespucciDC.Save("")

                                Dim assayCopy As Assay = New Assay
                                Dim dc As Interop.AgtDataContainer.IAgtVespucciDC = assayCopy
                                dc.Open(strFileName)
                                dc.PurgeTransactions()
                                dc.Save(strNewFileName)
                                assayCopy.ReleaseDC()

                                BeginTransaction(agtVespucciDC, trans)
                                Dim data As Array = Array.CreateInstance(GetType(Object), 1)
                                data.SetValue(strNewFileName, 0)
                                appContext.Update(cookie, ApplicationConstants.EventTypes.eUIFW_EVENT_ADD_ASSAY_IN_METHOD_CONTEXT, data)
                            End Using
                            appContext.UIFWInteraction.StatusBar.Text = ""
                            Exit Function
                        End If

                        'Admin cannot save changes in readonly file
                        ' In super secure mode, nothing can go in the existing file
                        If (appContext.IsSecureMode = False) Then
                            ' Temporary patch to fix a lab problem
                            agtVespucciDC.PurgeTransactions()
                        End If

                        Dim pCompressionTechnique$

                        ' A DataFileFormat value of "binary" or "xml", in any case, chooses the
                        ' compression. Any other value leaves the container's setting unchanged.
                        pCompressionTechnique = Convert.ToString(GetRegistryValue("DataFileFormat"))
                        If StrComp(pCompressionTechnique, "binary", vbTextCompare) = 0 Then
                            agtVespucciDC.CompressionTechnique = DM_COMPRESSION_TECHNIQUES.DM_COMPRESSION_BINARY
                        ElseIf StrComp(pCompressionTechnique, "xml", vbTextCompare) = 0 Then
                            agtVespucciDC.CompressionTechnique = DM_COMPRESSION_TECHNIQUES.DM_COMPRESSION_NONE
                        End If
                        agtVespucciDC.Save(strNewFileName)

                        If appContext.IsSecureMode Then
                            ' In secure mode the copy written under the new name is owned by the
                            ' current user.
                            assay.SetOwner(appContext.CurrentUserInfo.UserID)
                        End If

                        'correct all fields and columns in the tree
                        fileNode(FilePathColumn) = strNewFileName
                        ' The node's path, key, visible text and tooltip take the new name, so the
                        ' node and CurrentFileName now refer to the saved file.
                        fileNode(KeyColumn) = strNewFileName
                        fileNode(VisibleTextColumn) = System.IO.Path.GetFileName(strNewFileName)
                        fileNode(TooltipColumn) = System.IO.Path.GetFileName(strNewFileName)
                    Else
                        If Not appContext.IsSecureMode Then
                            ' In super secure mode, nothing can go in the existing file
                            agtVespucciDC.PurgeTransactions()
                        End If
                        ' An in-place save keeps the old name, so the rename block below is
                        ' skipped.
                        agtVespucciDC.Save()
                        strNewFileName = strFileName
                    End If

                    ' Data files go to a 10-entry "RecentFile" list and assay files to a 5-entry
                    ' "RecentAssay" list. Both use the same base menu item.
                    If (agtVespucciDC.Chipset.FileType = FileTypeConstants.FILE_TYPE_DATA) Then
                        AddToRecentFileList(Interop.AgtUIFramework.UIFMenuID.RecentFile, "RecentFile", 10, strNewFileName)
                    ElseIf (agtVespucciDC.Chipset.FileType = FileTypeConstants.FILE_TYPE_ASSAY) Then
                        AddToRecentFileList(Interop.AgtUIFramework.UIFMenuID.RecentFile, "RecentAssay", 5, strNewFileName)
                    End If


                    ' After a rename the framework gets the old name, the new name and False
                    ' through RemoveUIComp. The title is then rebuilt in the same form as
                    ' UpdateApplicationCaption.
                    If Not strFileName = strNewFileName Then
                        outArgs = Array.CreateInstance(GetType(Object), 3)
                        outArgs.SetValue(strFileName, 0) 'strOldFileName
                        outArgs.SetValue(strNewFileName, 1) 'strNewFileName
                        outArgs.SetValue(False, 2) 'bIsProcessRFCData

                        appContext.Update(cookie, Interop.AgtUIFramework.UIFMenuNotifyID.RemoveUIComp, outArgs)

                        Dim roString As String = If(CType(CurrentAssay, IAssay).ReadOnlyMode = True, " (Read-Only)", "")
                        outArgs = Array.CreateInstance(GetType(Object), 1)
                        outArgs.SetValue(String.Format(" - {0}{1}", ApplicationConstants.TruncatePath(Me.CurrentFileName, 100), roString), 0)
                        uiFramework.Update(Interop.AgtUIFramework.UIFMenuNotifyID.MainTitle, outArgs)
                    End If

                    BeginTransaction(agtVespucciDC, trans)
                    ' We managed to save...
                    ProcessSaveFile = True

                End Using
            End Using
        Catch ex As Exception
            ApplicationConstants.ShowError(ex)
        End Try

        appContext.UIFWInteraction.StatusBar.Text = ""
        ' Runs after both a finished save and a caught exception, so the file node holds an open
        ' transaction again.
        BeginTransaction(assay, trans)
    End Function

#End Region

    ''' <summary>
    ''' For the file in view, the components are told that cancel was clicked first. When changes
    ''' exist, the signature dialog collects a signature that is recorded with the rollback. In
    ''' secure mode a writable file then gets a new version and is saved at once, and a new
    ''' transaction starts. With no changes no transaction is begun. Notification follows the same
    ''' secure-mode split as in PromptForSignature.
    ''' </summary>
    Private Sub RollbackChanges(ByRef fileNode As TreeListNode)

        If fileNode Is Nothing Then
            Exit Sub
        End If

        Using New Hourglass(Me)
            Dim outArgs() As Object = Nothing    'Don't log this event
            If (fileNode Is CurrentFileNode) Then
                uiContainer.NotifyUIComp(cookie, ApplicationConstants.EventTypes.eUIFW_EVENT_CANCEL_CLICKED, outArgs)
            End If

            Dim trans As Transaction = fileNode.Transaction
            Dim assay As Assay = fileNode.Assay

            Dim numChanges As Integer = assay.AgtVespucciDC.GetNumOfChangesInTransaction(DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT)
            If (numChanges > 0) Then
                Dim dlgSignature As Interop.AgtESigDialog.CAgtESigDialog
                dlgSignature = New Interop.AgtESigDialog.CAgtESigDialog
                dlgSignature.Init(appContext.Registry)

                Dim userSignature As Interop.msxml4.IXMLDOMNode
                ' The signature's reason and text name the number of changes discarded, for
                ' example "Rolledback 3 changes".
                userSignature = dlgSignature.GetSignature(appContext.CurrentUserInfo, "Rolledback changes", String.Format("Rolledback {0} changes", numChanges))
                trans.Rollback(userSignature)
                If appContext.IsSecureMode And Not assay.ReadOnlyMode Then
                    Dim dc As Interop.AgtDataContainer.IAgtVespucciDC = assay
                    dc.CreateVersion()
                    dc.Save()
                End If
                BeginTransaction(assay, trans)
            End If

            If appContext.IsSecureMode Then
                If (fileNode Is CurrentFileNode) Then
                    uiContainer.SendEventToUIComp(currentProgId, cookie, ApplicationConstants.EventTypes.eUIFW_EVENT_CHANGES_ROLLEDBACK, outArgs)
                End If
            ElseIf (fileNode Is CurrentFileNode) Then
                uiContainer.SendEventToAllUIComps(cookie, ApplicationConstants.EventTypes.eUIFW_EVENT_CHANGES_ROLLEDBACK, outArgs)
                ResetDirtyTabs()
            End If
        End Using
    End Sub

#End Region

End Class
