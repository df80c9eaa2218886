' Holds the state of one framework UI context: a table of open files keyed by integer ids, the
' current file and sample, and a tree with a node for each file and each of its samples. It also
' drives save, close, rollback, print, export and import for those files. The host calls
' Initialize with the tree, menu bar and click timer, then UIContextInit with the framework
' objects, then InitializeTreeview before CreateTreeView adds file nodes. Tree keys have the form
' "Root/<fileId>" for a file and "Root/<fileId>/<n>" for its samples, where n = 0 is the All
' Samples node, and most handlers split these keys to find the file. Focus changes are debounced
' by a timer that locks the application until its tick raises ProcessNodeClickTimer. Saving and
' closing pass through PromptForSaveOfCurrentUIComp, PromptForSignature and ProcessSaveFile, which
' commit or roll back each file's property transaction and then begin a new one when none is
' running.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Interop.AgtDataContainer
Imports Interop.AgtReportManager
Imports Interop.AgtCellularExport
Imports Interop.AgtDataAccess
Imports Interop.AgtMolecularExport
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.Nodes.Operations

Imports Interop.AgtAssayManagement
Imports Interop.AgtUIFramework
Imports Interop.AgtRegAccess
Imports AxInterop.Actbar2
Imports Interop.Actbar2

Imports Interop.AgtFileOpenDialog
Imports Interop.AgtESigDialog
Imports Interop.msxml4
Imports Interop.ObvaLin
Imports System.Runtime.InteropServices

''' <summary>
''' One instance serves one UI context. The context name given to Initialize is compared with "Data"
''' and "Method" in the save paths, and those comparisons change how Save As and secure saves
''' behave.
''' </summary>
Friend Class CContextState
    Inherits Object

    ''' <summary>
    ''' Keys of the tools and band on the context-menu bar. BandOpen enables these tools and
    ''' ToolClick dispatches on them by name, so they must match the keys defined on that bar.
    ''' </summary>
    Const menuItemSave As String = "AGT_CONTEXT_MENU_ITEM_SAVE"
    Const menuItemClose As String = "AGT_CONTEXT_MENU_ITEM_CLOSE"
    Const menuItemPrint As String = "AGT_CONTEXT_MENU_ITEM_PRINT"
    Const menuItemContext As String = "AGT_CONTEXT_MENU"

    ''' <summary>
    ''' Passed back on every framework Update, NotifyUIComp and SendEvent call so the framework can
    ''' tell which context is calling. Only UIContextInit sets it.
    ''' </summary>
    Private mlngCookie As Integer 'contains cookie for registration with framework
    ''' <summary>
    ''' These framework references stay Nothing until UIContextInit runs, so any method that talks
    ''' to the framework, the registry or the UI container must be called after it.
    ''' </summary>
    Public mifcAppContext As Interop.AgtUIFramework.IAgtAppContext 'reference to framework appcontext sub-object
    Public mifcAgtUIContainer As Interop.AgtUIFramework.IAgtUIContainer  'reference to framework ui container
    Public mifcAgtUIFramework As Interop.AgtUIFramework.IAgtUIFramework  'reference to framework
    Public mifcAgtUIFWInteraction As Interop.AgtUIFramework.IAgtUIFWInteraction  'reference to framework's UIFWInteraction
    Public mclsAppRegistry As Interop.AgtRegAccess.CRegAccess 'reference to registry object of framework's appcontext

    'Used to control when the Process Node Click code is run, Problem is that when you click quickly on
    'tree nodes, VB seems to queue and process every focused node which creates toolbar "Flicker".
    'Secondly the node click code is really slow. Therefore by using a timer you avoid processing the
    'node clicks until the last one has been clicked and the timer expires.
    Private WithEvents mtmrProcessNodeClick As Timer

    ''' <summary>
    ''' FocusedNodeChanged sets this to the latest focused node. The timer tick clears it after
    ''' raising ProcessNodeClickTimer, so it holds a node only while a debounced click is pending.
    ''' </summary>
    Public mnodProcessClick As TreeListNode  'Node to process Node Click Event Code on

    'flag to prevent doing any fw interactions (enable/disable/text updates) when calling any event
    'procs for implicit click management (like when trying to get to the current cellular well in a data file
    'after opening it or switching contexts to a data file)
    Public mblnIsNodeClickIgnore As Boolean

    ''' <summary>
    ''' Backing field of mnodPreviouslyClickedTreeNode. OnDisplayModeChange and OnSampleChange set
    ''' it; ProcessCloseFile reuses it as the node to focus after closing another file, and clears
    ''' it when it belongs to the file being closed.
    ''' </summary>
    Private m_nodPreviouslyClickedTreeNode As TreeListNode 'Node containing the previous ClickedTreeNode after a click on the  new node
    'typed to full component ProgId
    Public mstrDefaultUICompProgIdForCellularFile As String
    Public mstrDefaultUICompProgIdForMolecularFile As String

    'flag to indicate whether or not in a context
    Public mblnInContext As Boolean

    ''' <summary>
    ''' OnDisplayModeChange writes this and OnSampleChange reads it. Grid mode maps to the All
    ''' Samples node (sample key 0), and single mode maps to the node of the current sample.
    ''' </summary>
    Public meCurrDisplayMode As AgtVespucciDisplayModeTypes
    Public meCurrFileType As FileTypeConstants
    ''' <summary>
    ''' Passed as the chip type to ContextBar.SetChipImage when a sample node or sample run is
    ''' shown.
    ''' </summary>
    Public meCurrType As TypeConstants
    Public meCurrClass As ClassConstants
    ''' <summary>
    ''' ProgId of the active UI component. In secure mode, rollback and check-for-save events go
    ''' only to this component instead of to all of them.
    ''' </summary>
    Public mstrCurrentProgId As String

    ''' <summary>
    ''' Backing field of CurrentFileId; 0 means no current file. SilentExport and SilentPrint write
    ''' this field directly, which switches the current file for the span of one call without the
    ''' setter's caption, progress and assay-event updates.
    ''' </summary>
    Private mlngCurrentFileId As Integer
    ''' <summary>
    ''' Last id handed out by GenerateUniqueFileId. LookupFileIdUsingFileName scans ids 1 up to this
    ''' value, so every key in mcollOpenFiles must come from this counter.
    ''' </summary>
    Public mlngFileIdCounter As Integer

    ''' <summary>
    ''' Maps each file id to its CFileInfo: name, assay and property transaction. Ids start at 1
    ''' because the counter starts at 0, so the value 0 can mean "not found" or "no file"
    ''' throughout.
    ''' </summary>
    Friend mcollOpenFiles As Dictionary(Of Integer, CFileInfo)
    ''' <summary>
    ''' Assay of the current file, watched for analysis and sample-run events. It is assigned only
    ''' through SetAssayMember, so a lock taken for a running analysis is released when the current
    ''' file changes.
    ''' </summary>
    Private WithEvents mclsAssay As Assay
    ''' <summary>
    ''' The OnFileChange event of this dialog fills its HTML preview pane with the selected file's
    ''' contents.
    ''' </summary>
    Public WithEvents mclsFileOpenDlg As CAgtFileDialog
    Public mstrAppName As String
    ''' <summary>
    ''' While set, FocusedNodeChanged ignores focus changes, so tree updates made during shutdown do
    ''' not start the click timer.
    ''' </summary>
    Public isTerminating As Boolean

    ''' <summary>
    ''' Rebuilt for the new assay each time CurrentFileId is set to a nonzero id and dropped when it
    ''' is set to 0. LaunchExportDialog disables it while the export runs.
    ''' </summary>
    Public mclsAnalysisProgress As CAssayAnalysisProgress
    ''' <summary>
    ''' Window handle from Initialize, passed to the export components as the owner of their
    ''' dialogs.
    ''' </summary>
    Private m_hWnd As Integer

    ''' <summary>
    ''' Tree whose column 0 is the display text and column 1 the node key; FindNode and every key
    ''' parse below read column 1.
    ''' </summary>
    Private WithEvents m_TreeView As TreeList
    Private m_strUIContextName As String
    Private WithEvents m_ifcContextMenuActiveBar As AxActiveBar2

    ''' <summary>
    ''' Win32 call that reads the asynchronous state of a virtual key.
    ''' </summary>
    <DllImport("user32", SetLastError:=True)> _
    Private Shared Function GetAsyncKeyState(ByVal vKey As Integer) As Short
    End Function

    ''' <summary>
    ''' Calls GetAsyncKeyState twice and discards the first result. It returns True when the second
    ''' result has any bit set, which covers a key that is down now or was pressed since the
    ''' previous query. The callers here ignore the result and use the call only to consume the
    ''' pending key state.
    ''' </summary>
    Private Shared Function KeyPress(ByRef Key As Keys) As Boolean
        GetAsyncKeyState(Key)
        KeyPress = (GetAsyncKeyState(Key) And &HFFFF) <> 0
    End Function

    ''' <summary>
    ''' Raised from the click timer's tick once rapid focus changes have settled; mnodProcessClick
    ''' holds the node to act on while the event runs.
    ''' </summary>
    Public Event ProcessNodeClickTimer()

    ''' <summary>
    ''' Raised each time CurrentFileId is set and after a file is closed, so the host can redraw its
    ''' list of open files.
    ''' </summary>
    Public Event UpdateFileBand()
    ''' <summary>
    ''' A 100 ms timer created in Class_Initialize_Renamed. MouseUp starts it, its Tick opens the
    ''' context band, and BandOpen stops it, so the popup opens after the right-button release has
    ''' been handled.
    ''' </summary>
    Private WithEvents m_tmrPopupMenu As Timer

    ''' <summary>
    ''' Raised for programmatic node selections (collapse, file close, sample change with node
    ''' click) so the host handles them at once, without waiting for the click timer.
    ''' </summary>
    Public Event ProcessTreeNodeClick(ByVal node As TreeListNode)

    Public Event InvokeUIComp(ByVal strProgID As String)

    ''' <summary>
    ''' Raised by ProcessImport so the host opens the newly written file, not read-only and not
    ''' silent.
    ''' </summary>
    Public Event OpenFile(ByVal strFileName As String, ByVal blnReadOnly As Boolean, ByVal clsAssay As Assay, ByVal blnSilentMode As Boolean)

    Property mnodPreviouslyClickedTreeNode() As TreeListNode
        Get
            mnodPreviouslyClickedTreeNode = m_nodPreviouslyClickedTreeNode
        End Get
        Set(ByVal Value As TreeListNode)
            m_nodPreviouslyClickedTreeNode = Value
        End Set
    End Property

    ''' <summary>
    ''' Cookie received in UIContextInit; it is 0 until that call.
    ''' </summary>
    Public ReadOnly Property ContextCookie() As Integer
        Get
            ContextCookie = mlngCookie
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when there is no current file. When the current id is missing from the
    ''' table, it shows an error box and sets CurrentFileId to 0, which runs that setter: the assay
    ''' member and progress are cleared, the caption is emptied and UpdateFileBand is raised.
    ''' </summary>
    Public ReadOnly Property CurrentAssay() As Assay
        Get
            If Me.CurrentFileId = 0 Then
                CurrentAssay = Nothing
            ElseIf Me.mcollOpenFiles.ContainsKey(CurrentFileId) Then
                CurrentAssay = Me.mcollOpenFiles.Item(CurrentFileId).Assay
            Else
                MessageBox.Show(String.Format("Sorry for the inconvenience, but an unrecoverable application error has occurred.{0}Please close the application now.", System.Environment.NewLine), "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.CurrentFileId = 0
                CurrentAssay = Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Setting this property refreshes the framework caption, the watched assay and the progress
    ''' object, and raises UpdateFileBand on every set, even when the value is unchanged.
    ''' </summary>
    Public Property CurrentFileId() As Integer
        Get
            CurrentFileId = Me.mlngCurrentFileId
        End Get
        Set(ByVal Value As Integer)
            Me.mlngCurrentFileId = Value
            If Me.CurrentFileId <> 0 Then
                ' Only the current file's assay is watched for analysis events. SetAssayMember
                ' also releases an application lock still held from the previous assay's analysis.
                SetAssayMember(Me.CurrentAssay)
                ' For a read-only file "C:\runs\a.xsy" the caption item becomes " - C:\runs\a.xsy
                ' (Read-Only)"; TruncatePath shortens paths past 100 characters.
                Dim strReadOnly As String = IIf(Me.CurrentAssay.ReadOnlyMode, " (Read-Only)", "")
                Dim varCaption(0) As Object
                With varCaption
                    .SetValue(String.Format(" - {0}{1}", modAppConstants.TruncatePath(Me.CurrentFileName, 100), strReadOnly), 0)
                End With
                ' The caption goes to the framework as a one-element object array under the
                ' SUPPORTED_ACTIONS item; the else branch sends an empty string there to clear it.
                mifcAgtUIFramework.Update(AgtFWAppContextItems.AGT_FW_APCONTEXT_SUPPORTED_ACTIONS, varCaption)
                ' A new progress object is bound to the new assay and file name, so progress
                ' reports follow the file that just became current.
                mclsAnalysisProgress = New CAssayAnalysisProgress(Me.CurrentAssay, Me.CurrentFileName, mifcAgtUIFWInteraction, Me.mifcAgtUIFramework)
            Else
                SetAssayMember(Nothing)
                mclsAnalysisProgress = Nothing
                Dim varCaption(0) As Object
                With varCaption
                    .SetValue("", 0)
                End With
                mifcAgtUIFramework.Update(AgtFWAppContextItems.AGT_FW_APCONTEXT_SUPPORTED_ACTIONS, varCaption)
            End If
            RaiseEvent UpdateFileBand()
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string when there is no current file or its id is not in the table.
    ''' PromptForSaveOfCurrentUIComp treats that empty string as "nothing to save".
    ''' </summary>
    Public ReadOnly Property CurrentFileName() As String
        Get
            If Me.mcollOpenFiles.ContainsKey(CurrentFileId) Then
                CurrentFileName = Me.mcollOpenFiles.Item(CurrentFileId).Name
            Else
                CurrentFileName = ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' ProcessCloseFile releases the RSManager's data container only when the file being closed has
    ''' this id.
    ''' </summary>
    Public m_lFileIDInRSM As Integer

    ''' <summary>
    ''' Shown when the save prompt is cancelled before a close or print from the context menu.
    ''' </summary>
    Public m_strErrMsgOnCancelChanges As String

    Dim m_lngCurrentSample As Integer
    ''' <summary>
    ''' Current sample index, with -1 meaning none. Initialize sets -1, OnSampleChange updates it,
    ''' and OnDisplayModeChange uses it to build the single-mode node key.
    ''' </summary>
    Public Property mlngCurrentSample() As Integer
        Get
            mlngCurrentSample = m_lngCurrentSample
        End Get
        Set(ByVal Value As Integer)
            m_lngCurrentSample = Value
        End Set
    End Property

    Private Const WM_SETREDRAW As Integer = 11

    ''' <summary>
    ''' Creates the popup timer disabled, with a 100 ms delay, and sets the default texts and flags.
    ''' Previews in secure mode therefore use the audit-toggled flags until FileOpenDlg_ShowVersions
    ''' is cleared.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        m_tmrPopupMenu = New Timer
        m_tmrPopupMenu.Enabled = False
        m_tmrPopupMenu.Interval = 100

        m_strErrMsgOnCancelChanges = "Cannot proceed with desired operation, please save or revert to last saved version."
        m_blnFileOpenDlg_ShowVersions = True
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' For each open file whose property transaction is running, analysis is switched off and the
    ''' transaction is rolled back. Then the file's data container and the RSManager's container are
    ''' released. A single Try wraps the whole loop, so an exception on one file skips the files
    ''' after it and is only traced.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        Dim clsFileInfo As CFileInfo
        Try
            m_tmrPopupMenu = Nothing

            If Not mcollOpenFiles Is Nothing Then
                For Each clsFileInfo In mcollOpenFiles.Values
                    With clsFileInfo
                        If Not .Assay Is Nothing Then
                            ' As in ProcessCloseFile, analysis is disabled before the rollback so
                            ' the rollback does not start AnalysisStarted on an assay that is
                            ' being released.
                            If .Assay.AgtVespucciDC.TransactionStarted(DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT) Then
                                .Assay.AnalysisEnabled = False
                                .DCTransaction.Rollback()
                            End If
                            .DCTransaction = Nothing
                            .Assay.ReleaseDC()
                            If Not mifcAppContext.RSManager Is Nothing Then
                                mifcAppContext.RSManager.ReleaseDC()
                            End If
                        End If
                    End With
                Next
            End If

            ' Clearing the watched assay also releases any application lock still held from a
            ' running analysis.
            SetAssayMember(Nothing)
        Catch ex As Exception
            modAppConstants.Codesite.TraceWarning(ex.ToString())

        End Try


    End Sub

    ''' <summary>
    ''' The ignore flag was set on right-button down. Clearing it when the menu closes lets focus
    ''' changes start the click timer again.
    ''' </summary>
    Private Sub m_ifcContextMenuActiveBar_BandClose(ByVal eventSender As System.Object, ByVal eventArgs As AxInterop.Actbar2.IActiveBar2Events_BandCloseEvent) Handles m_ifcContextMenuActiveBar.BandClose
        mblnIsNodeClickIgnore = False
    End Sub

    ''' <summary>
    ''' Sets the menu state for the focused node. Node "Root/3/2" splits into {"Root","3","2"}, so
    ''' element 1 gives file id 3. For a file other than the current one, Save follows IsFileDirty;
    ''' for the current file it mirrors the framework's Save menu state. Print is enabled only for
    ''' the current file and Close always. On the root node, Save and Print keep their earlier
    ''' state.
    ''' </summary>
    Private Sub m_ifcContextMenuActiveBar_BandOpen(ByVal eventSender As System.Object, ByVal eventArgs As AxInterop.Actbar2.IActiveBar2Events_BandOpenEvent) Handles m_ifcContextMenuActiveBar.BandOpen
        Dim strFileName As String
        Dim arrParsedNodeKey() As String
        Dim saveNode As DevExpress.XtraTreeList.Nodes.TreeListNode

        On Error GoTo errHandler

        ' The popup timer keeps ticking every 100 ms until it is stopped here; without this the
        ' band would be popped up again on each tick.
        m_tmrPopupMenu.Enabled = False

        saveNode = m_TreeView.FocusedNode
        If Not StrComp(CType(saveNode.Item(1), String), "Root", CompareMethod.Text) = 0 Then
            arrParsedNodeKey = Split(CType(saveNode.Item(1), String), "/", , CompareMethod.Text)
            If CInt(arrParsedNodeKey(1)) <> mlngCurrentFileId Then
                strFileName = mcollOpenFiles.Item(CInt(arrParsedNodeKey(1))).Name
                m_ifcContextMenuActiveBar.Tools.Item(menuItemSave).Enabled = IsFileDirty(strFileName)
            Else
                ' For the current file, the framework's Save menu item already reflects what its
                ' UI components report, so that state is copied instead of recounting changes.
                m_ifcContextMenuActiveBar.Tools.Item(menuItemSave).Enabled = mifcAgtUIFWInteraction.Menu.Enable(ContextMenuItems.UIFW_MENU_ITEM_SAVE)
            End If

            m_ifcContextMenuActiveBar.Tools.Item(menuItemPrint).Enabled = (CInt(arrParsedNodeKey(1)) = mlngCurrentFileId)
        End If
        m_ifcContextMenuActiveBar.Tools.Item(menuItemClose).Enabled = True
        ' Focus is put back on the node saved above, so the node the menu was opened for stays
        ' focused while the menu is shown.
        m_TreeView.FocusedNode = saveNode

        Exit Sub

' Errors are traced only, and the menu still opens with whatever enable states were set before the
' failure.
errHandler:
        modAppConstants.Codesite.TraceError(String.Format("Error in CContextState::m_ifcContextMenuActiveBar_BandOpen: {0}", Err.Description))
    End Sub

    ''' <summary>
    ''' Runs the chosen menu command for the file of the focused node while an hourglass and an
    ''' application lock are held. The command is ignored when that file is neither current nor
    ''' open.
    ''' </summary>
    Private Sub m_ifcContextMenuActiveBar_ToolClick(ByVal eventSender As System.Object, ByVal eventArgs As AxInterop.Actbar2.IActiveBar2Events_ToolClickEvent) Handles m_ifcContextMenuActiveBar.ToolClick
        Dim lngFileId As Integer
        Dim arrParsedNodeKey() As String
        Dim strFileName As String
        Dim clsDCTransaction As CDCTransactn
        Try
            Using clsHourglass As New Hourglass, _
            clsAppLock As New CAppLock(mifcAppContext)

                arrParsedNodeKey = Split(CType(m_TreeView.FocusedNode.Item(1), String), "/", , CompareMethod.Text)
                lngFileId = CInt(arrParsedNodeKey(1))

                'display context file name in Messagebox if Clicked on file node != current file in context
                If lngFileId = mlngCurrentFileId Then
                    strFileName = Me.CurrentFileName
                Else
                    If Not mcollOpenFiles.ContainsKey(lngFileId) Then
                        Exit Sub
                    End If
                    strFileName = mcollOpenFiles.Item(lngFileId).Name
                End If

                Select Case eventArgs.tool.Name
                    ' Both branches save the file of the node that was clicked.
                    Case menuItemSave
                        ' In secure mode a save must go through the signature dialog in
                        ' PromptForSignature; otherwise ProcessSaveFile commits pending changes
                        ' and saves directly.
                        If mifcAppContext.IsSecureMode Then
                            PromptForSaveOfCurrentUIComp(strFileName)
                        Else
                            ProcessSaveFile(strFileName)
                        End If
                    Case menuItemClose
                        ' With bClosing set, answering No in the prompt skips the rollback there,
                        ' because ProcessCloseFile rolls the file back itself through
                        ' RollbackChanges.
                        If Not PromptForSaveOfCurrentUIComp(strFileName, True, , True) Then
                            MessageBox.Show(m_strErrMsgOnCancelChanges, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                        ' The name is read again because a Save As inside the prompt can rename
                        ' the entry for this id.
                        If mcollOpenFiles.ContainsKey(lngFileId) Then
                            strFileName = mcollOpenFiles.Item(lngFileId).Name
                            ProcessCloseFile(strFileName)
                        End If

                    Case menuItemPrint
                        ' Printing is offered only for the current file, matching BandOpen, which
                        ' enables Print only for it.
                        If lngFileId <> mlngCurrentFileId Then
                            Exit Sub
                        End If
                        If Not PromptForSaveOfCurrentUIComp(strFileName, True) Then
                            MessageBox.Show(m_strErrMsgOnCancelChanges, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If

                        'rollback current file to undo any unsaved changes
                        clsDCTransaction = mcollOpenFiles.Item(mlngCurrentFileId).DCTransaction
                        ' After the prompt, any changes still in the transaction are rolled back
                        ' so the printout matches the saved file.
                        If Not clsDCTransaction Is Nothing Then
                            clsDCTransaction.Rollback()
                        End If

                        If mcollOpenFiles.ContainsKey(lngFileId) Then
                            strFileName = mcollOpenFiles.Item(lngFileId).Name
                            LaunchPrintDialog(strFileName)
                        End If

                        ' A fresh property transaction is begun on the current assay after
                        ' printing, so later edits are tracked again.
                        If Not clsDCTransaction Is Nothing Then
                            clsDCTransaction.Initialize(CurrentAssay.AgtVespucciDC, DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT)
                            clsDCTransaction.Begin(mifcAppContext.IsSecureMode)
                        End If
                End Select
            End Using
        Catch oException As Exception
            modAppConstants.ShowError(oException)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the context band at the cursor. The timer stays enabled until BandOpen stops it, and a
    ''' failure to pop up is only traced.
    ''' </summary>
    Private Sub m_tmrPopupMenu_Timer() Handles m_tmrPopupMenu.Tick
        'display menu
        Try
            m_ifcContextMenuActiveBar.Bands.Item(menuItemContext).PopupMenu()
        Catch ex As Exception
            modAppConstants.Codesite.TraceWarning(ex.ToString())

        End Try

    End Sub

    ''' <summary>
    ''' Focuses the collapsed node and raises ProcessTreeNodeClick for it at once. Setting the focus
    ''' also passes through FocusedNodeChanged, which starts the click timer unless the ignore flag
    ''' is set.
    ''' </summary>
    Private Sub m_treeView_AfterCollapse(ByVal eventSender As System.Object, ByVal eventArgs As DevExpress.XtraTreeList.NodeEventArgs) Handles m_TreeView.AfterCollapse
        Dim nodClick As TreeListNode
        Try
            'This will prevent adrupt jumping of selected files in the tree on collapse/expand operation.
            nodClick = eventArgs.Node
            m_TreeView.FocusedNode = nodClick
            RaiseEvent ProcessTreeNodeClick(nodClick)

        Catch ex As Exception
            modAppConstants.Codesite.TraceWarning(ex.ToString())

        End Try
    End Sub


    ''' <summary>
    ''' The integer division maps .NET MouseButtons to VB6 bits: Right (&amp;H200000) becomes 2, the
    ''' VB6 RightButton, and Left (&amp;H100000) becomes 1. Setting the ignore flag on right-down
    ''' stops FocusedNodeChanged from starting a node click while the context menu is being opened.
    ''' </summary>
    Private Sub m_treeView_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles m_TreeView.MouseDown
        Dim intRButtonState As Short
        Try
            intRButtonState = eventArgs.Button \ &H100000
            'If Right mouse button is pressed
            If intRButtonState And VB6.MouseButtonConstants.RightButton Then
                Me.mblnIsNodeClickIgnore = True
            End If


        Catch ex As Exception

            modAppConstants.Codesite.TraceWarning(ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' On right-button release, file nodes ("Root/&lt;id&gt;", upper bound 1) and sample nodes
    ''' (upper bound 2) start the popup timer. Any other node, such as the bare root, opens no menu,
    ''' so BandClose will not run and the flag is cleared here.
    ''' </summary>
    Private Sub m_treeView_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles m_TreeView.MouseUp
        Dim intRButtonState As Short
        Dim arrParsedNodeKey() As String
        Try
            intRButtonState = eventArgs.Button \ &H100000
            'If Right mouse button is pressed
            If intRButtonState And VB6.MouseButtonConstants.RightButton Then
                arrParsedNodeKey = Split(CType(m_TreeView.FocusedNode.Item(1), String), "/", , CompareMethod.Text)
                'Display Popup Menu only for file node
                If UBound(arrParsedNodeKey) = 1 Then
                    m_tmrPopupMenu.Enabled = True
                ElseIf UBound(arrParsedNodeKey) = 2 Then
                    m_tmrPopupMenu.Enabled = True
                Else
                    mblnIsNodeClickIgnore = False
                End If

            End If
        Catch ex As Exception
            modAppConstants.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing while the ignore flag is set or the context is terminating. Otherwise it
    ''' records the node and restarts the timer, so a burst of focus changes leads to one
    ''' ProcessNodeClickTimer for the last node.
    ''' </summary>
    Private Sub m_TreeView_FocusedNodeChanged(ByVal sender As Object, ByVal e As DevExpress.XtraTreeList.FocusedNodeChangedEventArgs) Handles m_TreeView.FocusedNodeChanged
        Dim nodClick As TreeListNode
        Try
            nodClick = e.Node

            If mblnIsNodeClickIgnore Or isTerminating Then
                Exit Sub
            End If

            ' read key states to reset the key state queue.
            KeyPress(Keys.ControlKey)
            ' Both modifier keys are read only to consume their pending key state; the results are
            ' discarded.
            KeyPress(Keys.ShiftKey)

            ' 'Set mnodProcessClick to node containing the ClickedTreeNode and set the timer to process the click only after 500 ms
            ' If multiple nodeClicks come in within this interval, only the last one will be processed.
            mnodProcessClick = nodClick
            Call StartProcessNodeClickTimer()

        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Holds the ignore flag while it works so its own UI changes are not processed as clicks. The
    ''' reset balances an earlier LockApp before the new LockApp is taken, so a running timer owns
    ''' exactly one lock, which the tick or a later reset releases. The flag is cleared at the end
    ''' even after an error.
    ''' </summary>
    Private Sub StartProcessNodeClickTimer()
        Try
            'Disable any UI activity since starting a new timer
            Me.mblnIsNodeClickIgnore = True

            'Make sure old timer is turned off 
            Call ResetProcessNodeClickTimer()

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Me.mifcAppContext.LockApp()

            mtmrProcessNodeClick.Enabled = True
        Catch ex As Exception
            ShowError(ex)
        End Try

        Me.mblnIsNodeClickIgnore = False

    End Sub
    ''' <summary>
    ''' Stops the click timer. It unlocks and restores the cursor only when the timer was running,
    ''' because only a running timer holds the lock taken in StartProcessNodeClickTimer. Calling it
    ''' when the timer is idle changes nothing else.
    ''' </summary>
    Public Sub ResetProcessNodeClickTimer()
        Try
            'Set mnodProcessClick to node containing the ClickedTreeNode and Reset the timer so that
            'we get to process the last node in succession that was clicked by the user
            Dim blnWasEnabled As Boolean = mtmrProcessNodeClick.Enabled

            mtmrProcessNodeClick.Enabled = False

            'if the timer wasn't running then don't bother executing the stuff inside the conditional.
            If blnWasEnabled = True Then
                mifcAppContext.UnlockApp()
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try


    End Sub
    ''' <summary>
    ''' The timer is stopped first so a slow ProcessNodeClickTimer handler cannot get a second tick.
    ''' The unlock and cursor reset sit outside the Try, so the lock from StartProcessNodeClickTimer
    ''' is released even when the handler throws.
    ''' </summary>
    Private Sub mtmrProcessNodeClick_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mtmrProcessNodeClick.Tick
        Try
            'disable timer until click is complete
            mtmrProcessNodeClick.Enabled = False
            RaiseEvent ProcessNodeClickTimer()
            'done processing node click
            mnodProcessClick = Nothing
        Catch ex As Exception
            ShowError(ex)
        End Try
        mifcAppContext.UnlockApp()
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' True between AnalysisStarted and AnalysisFinished of the watched assay. SetAssayMember uses
    ''' it to release that lock when the current file changes mid-analysis.
    ''' </summary>
    Dim m_blnLockedByAssayAnalysisStarted As Boolean

    ''' <summary>
    ''' Releases the lock taken when the analysis started, then clears the flag even if UnlockApp
    ''' failed.
    ''' </summary>
    Private Sub mclsAssay_AnalysisFinished(ByVal WellID As Integer) Handles mclsAssay.AnalysisFinished
        Try
            mifcAppContext.UnlockApp()
        Catch ex As Exception
            modAppConstants.Codesite.TraceWarning(ex.ToString())

        End Try
        m_blnLockedByAssayAnalysisStarted = False

    End Sub

    ''' <summary>
    ''' Every change of the watched assay goes through here. A lock still held for the old assay's
    ''' analysis is released first, because the new assay will never raise AnalysisFinished for it.
    ''' </summary>
    Private Sub SetAssayMember(ByRef clsAssay As Assay)
        If m_blnLockedByAssayAnalysisStarted Then
            mifcAppContext.UnlockApp()
            m_blnLockedByAssayAnalysisStarted = False
        End If

        mclsAssay = clsAssay


    End Sub

    ''' <summary>
    ''' Locks the application for the length of the analysis; the flag is set before locking so
    ''' SetAssayMember can release the lock even if LockApp throws.
    ''' </summary>
    Private Sub mclsAssay_AnalysisStarted(ByVal WellID As Integer) Handles mclsAssay.AnalysisStarted
        Try
            m_blnLockedByAssayAnalysisStarted = True
            mifcAppContext.LockApp()
        Catch ex As Exception
            modAppConstants.Codesite.TraceWarning(ex.ToString())

        End Try
    End Sub

    Private Sub mclsAssay_EnterSampleRun(ByVal WellID As Integer) Handles mclsAssay.EnterSampleRun
        Try
            ' Well ids are zero-based, while the chip image shows one-based numbers: WellID 0
            ' displays "1".
            mifcAgtUIFWInteraction.ContextBar.SetChipImage(Me.meCurrType, CStr(WellID + 1), True)
        Catch ex As Exception
            modAppConstants.Codesite.TraceWarning(ex.ToString())

        End Try
    End Sub

    Private Sub mclsAssay_ExitSampleRun(ByVal WellID As Integer) Handles mclsAssay.ExitSampleRun

    End Sub

    Private Sub mclsAssay_ProgessTask(ByVal Value As Integer, ByVal Max As Integer) Handles mclsAssay.ProgessTask

    End Sub

    Dim m_blnFileOpenDlg_ShowVersions As Boolean
    ''' <summary>
    ''' Controls the preview flags used in secure mode; it defaults to True in
    ''' Class_Initialize_Renamed.
    ''' </summary>
    Public Property FileOpenDlg_ShowVersions() As Boolean
        Get
            FileOpenDlg_ShowVersions = m_blnFileOpenDlg_ShowVersions
        End Get
        Set(ByVal Value As Boolean)
            m_blnFileOpenDlg_ShowVersions = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds an HTML preview of the file just selected in the open dialog and puts it in the
    ''' dialog's document body. In secure mode with ShowVersions set, Xor toggles the preAudit bit
    ''' in the agtEntireDocument flags. The stylesheet named by the "AppStyleSheet" registry value
    ''' is added only when the document has none, so repeated selections do not stack sheets.
    ''' Failures are traced and leave the preview as it was.
    ''' </summary>
    Private Sub mclsFileOpenDlg_OnFileChange(ByVal strNewFileName As String) Handles mclsFileOpenDlg.OnFileChange
        Dim clsDCPreview As Interop.AgtDCPreview.CDCPreview
        Dim clsAgtDataAccess As Interop.AgtDataManager.AgtDataAccess
        Dim strPreviewAsHTML As String
        Dim ifcHTMLDoc As Interop.mshtml.IHTMLDocument2
        Dim varAppStyleSheet As Object

        Try
            clsDCPreview = New Interop.AgtDCPreview.CDCPreview
            clsAgtDataAccess = New Interop.AgtDataManager.AgtDataAccess

            If mifcAppContext.IsSecureMode And Me.FileOpenDlg_ShowVersions Then
                strPreviewAsHTML = clsDCPreview.HTMLPreview(clsAgtDataAccess.Preview(strNewFileName), Interop.AgtDCPreview.PreviewInfo.agtEntireDocument Xor Interop.AgtDCPreview.PreviewInfo.preAudit)
            Else
                strPreviewAsHTML = clsDCPreview.HTMLPreview(clsAgtDataAccess.Preview(strNewFileName), Interop.AgtDCPreview.PreviewInfo.agtEntireDocument)
            End If

            ifcHTMLDoc = Me.mclsFileOpenDlg.HTMLDoc
            If ifcHTMLDoc Is Nothing Then Exit Sub

            ifcHTMLDoc.body.innerHTML = strPreviewAsHTML

            varAppStyleSheet = Nothing
            If ifcHTMLDoc.styleSheets.length = 0 Then
                mclsAppRegistry.GetValue("AppStyleSheet", varAppStyleSheet)
                ifcHTMLDoc.createStyleSheet(CStr(varAppStyleSheet))
            End If

        Catch ex As Exception
            modAppConstants.Codesite.TraceWarning(ex.ToString())

        End Try

    End Sub

    ''' <summary>
    ''' Stores the tree, context menu bar, click timer, window handle and context name, creates an
    ''' empty file table, and resets the sample to -1 and the current file to 0. Every tool of the
    ''' UI-component bar is hidden and applied one at a time. This must run before
    ''' InitializeTreeview, CreateTreeView and any tree or menu event.
    ''' </summary>
    Public Sub Initialize(ByVal hWnd As Integer, ByVal strUIContextName As String, ByRef TreeView As TreeList, ByRef ifcContextMenuActiveBar As AxActiveBar2, ByRef ifcUICompActiveBar As AxActiveBar2, ByRef tmrProcessNodeClick As Timer)
        Dim clsTool As Tool
        m_strUIContextName = strUIContextName
        m_hWnd = hWnd
        m_TreeView = TreeView
        m_ifcContextMenuActiveBar = ifcContextMenuActiveBar
        mtmrProcessNodeClick = tmrProcessNodeClick
        mtmrProcessNodeClick.Enabled = False

        'initialize hash table containing file path as "value" hashed by integer file index as "key"
        'used on windows open file operations, keeps track of open files for each class
        mcollOpenFiles = New Dictionary(Of Integer, CFileInfo)
        mlngCurrentSample = -1
        mlngCurrentFileId = 0
        mblnIsNodeClickIgnore = False
        For Each clsTool In ifcUICompActiveBar.Tools
            clsTool.Visible = False
            ifcUICompActiveBar.ApplyAll((clsTool))
        Next
    End Sub

    ''' <summary>
    ''' Stores the framework cookie and objects and reads the interaction object, registry and
    ''' application name from the app context. Methods that call the framework depend on this having
    ''' run.
    ''' </summary>
    Public Sub UIContextInit(ByVal lngCookie As Integer, ByVal pAppContext As Interop.AgtUIFramework.IAgtAppContext, ByVal pAgtUIContainer As Interop.AgtUIFramework.IAgtUIContainer, ByVal pAgtUIFramework As Interop.AgtUIFramework.IAgtUIFramework)
        mlngCookie = lngCookie
        mifcAgtUIContainer = pAgtUIContainer
        mifcAgtUIFWInteraction = pAppContext.UIFWInteraction
        mifcAppContext = pAppContext
        Me.mifcAgtUIFramework = pAgtUIFramework
        mclsAppRegistry = pAppContext.Registry
        mstrAppName = pAppContext.AppName
    End Sub
    Dim rootNode As TreeListNode

    ''' <summary>
    ''' Caches the tree's root node (id 0), which CreateTreeView uses as the parent of every file
    ''' node, so the tree must already hold its root when this runs.
    ''' </summary>
    Public Sub InitializeTreeview()
        rootNode = m_TreeView.FindNodeByID(0)
    End Sub


    ''' <summary>
    ''' Returns 1 on the first call, then 2, 3 and so on. Ids of closed files are never reused,
    ''' which keeps tree keys unique across the session.
    ''' </summary>
    Public Function GenerateUniqueFileId() As Integer
        Me.mlngFileIdCounter = Me.mlngFileIdCounter + 1
        GenerateUniqueFileId = Me.mlngFileIdCounter
    End Function

    ''' <summary>
    ''' Scans ids 1 up to the counter and returns the first open file whose name matches
    ''' strFileName, ignoring case, or 0 when none matches. With counter 3, id 2 closed and id 3
    ''' named "C:\A.xsy", looking up "c:\a.xsy" returns 3.
    ''' </summary>
    Public Function LookupFileIdUsingFileName(ByVal strFileName) As Integer
        Dim i As Integer

        For i = 1 To Me.mlngFileIdCounter
            If Me.mcollOpenFiles.ContainsKey(i) AndAlso StrComp(strFileName, mcollOpenFiles.Item(i).Name, CompareMethod.Text) = 0 Then
                LookupFileIdUsingFileName = i
                Exit Function
            End If
        Next i
    End Function

    ''' <summary>
    ''' Keeps a most-recent-first list in registry values named strBaseRegistryVal1 to
    ''' strBaseRegistryValN. An existing entry is removed first by moving later entries up and
    ''' blanking the last slot. Then every entry moves down one slot, dropping the last, and the new
    ''' name goes into slot 1. With count 3 holding A, B, C, adding B gives A, C, "" then A, A, C,
    ''' and finally B, A, C.
    ''' </summary>
    Public Sub AddToRecentFileList(ByVal lngBaseMenuItem As Integer, ByVal strBaseRegistryVal As String, ByVal lngCount As Integer, ByVal strFileName As String, Optional ByVal blnUpdateMenu As Boolean = True)
        Dim i, j As Integer
        Dim varOldFileName As String = ""

        For i = 1 To lngCount
            mclsAppRegistry.GetValue((strBaseRegistryVal & i), varOldFileName)
            If StrComp(varOldFileName, strFileName, CompareMethod.Text) = 0 Then
                For j = i + 1 To lngCount
                    mclsAppRegistry.GetValue((strBaseRegistryVal & j), varOldFileName)
                    mclsAppRegistry.SetValue((strBaseRegistryVal & (j - 1)), varOldFileName)
                Next j
                mclsAppRegistry.SetValue((strBaseRegistryVal & lngCount), "")
                Exit For
            End If
        Next i

        For i = lngCount - 1 To 1 Step -1
            mclsAppRegistry.GetValue((strBaseRegistryVal & i), varOldFileName)
            mclsAppRegistry.SetValue((strBaseRegistryVal & (i + 1)), varOldFileName)
        Next i
        mclsAppRegistry.SetValue((strBaseRegistryVal & 1), strFileName)

        If blnUpdateMenu Then
            UpdateRecentFileMenu(lngBaseMenuItem, strBaseRegistryVal, lngCount)
        End If
    End Sub

    ''' <summary>
    ''' Menu item lngBaseMenuItem + i - 1 shows registry entry i. Empty entries hide their item, and
    ''' the others show the path cut to 40 characters with the full path as tooltip.
    ''' </summary>
    Public Sub UpdateRecentFileMenu(ByVal lngBaseMenuItem As Integer, ByVal strBaseRegistryVal As String, ByVal lngCount As Integer)
        Dim ifcMenu As Interop.AgtUIFramework.IAgtMenu
        Dim i As Integer
        Dim varOldFileName As String = ""

        'Assign To ifcMenu local variable and update menu files list
        ifcMenu = mifcAgtUIFWInteraction.Menu
        With ifcMenu
            For i = 1 To lngCount
                mclsAppRegistry.GetValue((strBaseRegistryVal & i), varOldFileName)
                If Len(varOldFileName) Then
                    .Caption(lngBaseMenuItem + i - 1) = modAppConstants.TruncatePath(varOldFileName, 40)
                    .ToolTipText(lngBaseMenuItem + i - 1) = varOldFileName
                    .Visible(lngBaseMenuItem + i - 1) = True
                Else
                    .Visible(lngBaseMenuItem + i - 1) = False
                End If
            Next i
        End With
    End Sub

    ''' <summary>
    ''' Adds a file node keyed "Root/&lt;id&gt;" under the cached root node. The node image comes
    ''' from the chipset type and the first chip's class and subclass. Under the file node go an
    ''' "All Samples" node keyed ".../0" and one node per sample. An assay file then focuses its
    ''' file node and a data file focuses All Samples. With blnSelectNode False, the file node is
    ''' expanded and focused only when the context is not active.
    ''' </summary>
    Public Sub CreateTreeView(ByVal clsAssay As Assay, ByVal strFileName As String, ByVal lngFileID As Integer, Optional ByVal blnSelectNode As Boolean = True)
        Dim strFileKey As String
        Dim strKey As String
        Dim ifcChipset As IChipset

        Dim vdcAgtVespucci As IAgtVespucciDC
        Dim lngEBIndex As Integer
        Dim intFileNodeIndex As Short
        Dim ifcSamples As ISamples
        Dim ifcSample As ISample
        Dim strSampleName As String
        Dim eClass As ClassConstants
        Dim eSubClass As SubClassConstants

        strFileKey = String.Format("{0}/{1}", "Root", lngFileID)

        vdcAgtVespucci = CType(clsAssay, IAgtVespucciDC)
        ifcChipset = vdcAgtVespucci.Chipset

        ' Class matters only for chipsets that are not TYPE_CA; an unmatched class leaves the
        ' image index at 0.
        If ifcChipset.Type = TypeConstants.TYPE_CA Then
            intFileNodeIndex = AgtNodeIndexes.FILE_INDEX_CA_ASSAY
        Else
            eClass = ifcChipset.Chips.First.AssayHeader.Class()
            If eClass = ClassConstants.CLASS_GX Then
                intFileNodeIndex = AgtNodeIndexes.FILE_INDEX_GX_PROTOCOL
            ElseIf eClass = ClassConstants.CLASS_CV Or eClass = ClassConstants.CLASS_EM Then
                intFileNodeIndex = AgtNodeIndexes.FILE_INDEX_GX_INSTRUMENT
            ElseIf eClass = ClassConstants.CLASS_ONECHIP Then
                intFileNodeIndex = AgtNodeIndexes.FILE_INDEX_CA_PROTOCOL
            ElseIf eClass = ClassConstants.CLASS_DATAPROFILING Then
                intFileNodeIndex = AgtNodeIndexes.FILE_INDEX_DP_ASSAY
            End If

            ' A QT subclass overrides the class-based image.
            eSubClass = ifcChipset.Chips.First.AssayHeader.SubClass()
            If eSubClass = SubClassConstants.SUBCLASS_QT Then
                intFileNodeIndex = AgtNodeIndexes.FILE_INDEX_QT_ASSAY
            End If
        End If

        Call m_TreeView.AppendNode(New Object() {System.IO.Path.GetFileName(strFileName), strFileKey}, rootNode.Id, intFileNodeIndex, intFileNodeIndex, -1)

        strKey = String.Format("{0}/{1}", strFileKey, "0")
        ' FindNode searches the whole tree for the file key to get the parent id; the file id
        ' inside each key keeps keys unique across files.
        Call m_TreeView.AppendNode(New Object() {"All Samples", strKey}, FindNode(m_TreeView, strFileKey).Id, Node_IMG_ALL_SAMPLE, Node_IMG_ALL_SAMPLE, -1)

        ifcSamples = ifcChipset.Chips.First.Files.First.Samples
        For Each ifcSample In ifcSamples
            ' The sample key plus one gives the node key, so samples keyed 0, 1, 2 in file 4
            ' become "Root/4/1", "Root/4/2" and "Root/4/3", leaving "Root/4/0" for All Samples.
            strKey = String.Format("{0}/{1}", strFileKey, ifcSamples.Keys()(lngEBIndex) + 1)
            strSampleName = CreateSampleNodeName(ifcSample)

            Call m_TreeView.AppendNode(New Object() {strSampleName, strKey}, FindNode(m_TreeView, strFileKey).Id, Node_IMG_SINGLE_SAMPLE, Node_IMG_SINGLE_SAMPLE, -1)
            lngEBIndex = lngEBIndex + 1
        Next

        If blnSelectNode Then
            If ifcChipset.FileType = FileTypeConstants.FILE_TYPE_ASSAY Then
                strKey = strFileKey
            ElseIf ifcChipset.FileType = FileTypeConstants.FILE_TYPE_DATA Then
                strKey = String.Format("{0}/{1}", strFileKey, "0")
            End If
            FindNode(m_TreeView, strKey).Expanded = True
            m_TreeView.FocusedNode = FindNode(m_TreeView, strKey)
        Else
            FindNode(m_TreeView, strFileKey).Expanded = True
            If Me.mblnInContext = False Then
                m_TreeView.FocusedNode = FindNode(m_TreeView, strFileKey)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Produces "&lt;label&gt;: &lt;sample name&gt;", where the label is the name of the sample's
    ''' short-label enum member with the "enumSampleTypeShortLabel_Constants_" prefix removed.
    ''' </summary>
    Private Shared Function CreateSampleNodeName(ByRef ifcSample As ISample) As String
        CreateSampleNodeName = String.Format("{0}: {1}", System.Enum.GetName(GetType(Interop.AgtDataContainer.SampleTypeShortLabel_Constants), CType(ifcSample.SampleTypeShortLabel(), Interop.AgtDataContainer.SampleTypeShortLabel_Constants)), CType(ifcSample.Name(), String)).Replace("enumSampleTypeShortLabel_Constants_", "")

    End Function

    ''' <summary>
    ''' Tries to open the file for appending and closes it again; a missing file is not opened. The
    ''' success path also falls through into ErrorHandler with Err.Number 0 and returns False. Error
    ''' 70 shows a warning and returns True. Any other error sets True and then re-raises it to the
    ''' caller.
    ''' </summary>
    Public Function IsFileAlreadyOpenedInWriteMode(ByVal strFileName As String)
        Dim fs As Interop.scrrun.FileSystemObject
        Dim txtStream As Interop.scrrun.TextStream


        On Error GoTo ErrorHandler
        On Error GoTo ErrorHandler

        If System.IO.File.Exists(strFileName) Then
            fs = New Interop.scrrun.FileSystemObject

            txtStream = fs.OpenTextFile(strFileName, Interop.scrrun.IOMode.ForAppending, False)
            txtStream.Close()
        End If


ErrorHandler:
        Select Case Err.Number

            Case 0 'file has not been opened 
                Return False

            Case 70 ' file is open by some process
                IsFileAlreadyOpenedInWriteMode = True
                MessageBox.Show(String.Format("{0} is already in use by another process.", strFileName), "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                Err.Clear()


            Case Else
                IsFileAlreadyOpenedInWriteMode = True
                Err.Raise(Err.Number, Err.Source, Err.Description, Err.HelpContext, Err.HelpContext)

        End Select

    End Function

    ''' <summary>
    ''' Exports the current assay. A cellular exporter is used for TYPE_CA and a molecular one for
    ''' TYPE_MO; for any other type nothing is exported. The analysis progress is disabled for the
    ''' whole export and re-enabled in the outer Finally, and the exporter COM object is released in
    ''' the inner Finally.
    ''' </summary>
    Public Sub LaunchExportDialog()
        Dim clsAssay As Interop.AgtDataContainer.IAgtVespucciDC
        Dim clsExport As CExport

        Try

            clsAssay = Me.CurrentAssay
            If clsAssay Is Nothing Then Exit Sub

            clsExport = New CExport
            Call clsExport.Init(clsAssay, mifcAgtUIContainer, mifcAppContext, mifcAgtUIFWInteraction)

            Dim clsAgtExport As Interop.AgtCellularExport._IAgtExport = Nothing
            Try
                If clsAssay.Chipset.Type = Interop.AgtDataContainer.TypeConstants.TYPE_CA Then
                    clsAgtExport = New Interop.AgtCellularExport.CAgtCellularExport
                ElseIf clsAssay.Chipset.Type = Interop.AgtDataContainer.TypeConstants.TYPE_MO Then
                    clsAgtExport = New Interop.AgtMolecularExport.CAgtMolecularExport
                End If
                If Not mclsAnalysisProgress Is Nothing Then
                    mclsAnalysisProgress.Disable = True
                End If
                If Not clsAgtExport Is Nothing Then
                    ' The export dialog is shown only when Initialize succeeds, and the export
                    ' runs only when that dialog returns True.
                    If clsAgtExport.Initialize(clsExport, mifcAppContext, clsAssay, m_hWnd) Then
                        If clsAgtExport.ShowExportDialog() Then
                            clsAgtExport.DoExport()
                        End If
                    End If
                End If
            Finally
                If System.Runtime.InteropServices.Marshal.IsComObject(clsAgtExport) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(clsAgtExport)
            End Try

        Finally
            If Not mclsAnalysisProgress Is Nothing Then
                mclsAnalysisProgress.Disable = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The Save As dialog for strFileName. It starts in the file's folder with its name and offers
    ''' the assay file type. Returns True with the chosen name in strNewFileName; on cancel
    ''' strNewFileName is empty and the result is False.
    ''' </summary>
    Public Function SaveFileAs(ByVal strFileName As String, ByRef strNewFileName As String) As Boolean
        Dim clsFileDlg As New CAgtFileDialog

        strNewFileName = ""
        With clsFileDlg
            .Title = "Save As"
            .Filter = modSharedMethodDataContext.VESPUCCI_ASSAY_FILES_FILTER
            .InitialDir = System.IO.Path.GetDirectoryName(strFileName)
            .FileName = System.IO.Path.GetFileName(strFileName)
            If .ShowSave() Then
                strNewFileName = .FileName
            End If
        End With
        SaveFileAs = Len(strNewFileName) > 0
    End Function

    ''' <summary>
    ''' Imports an assay file of the older format. The user picks it in the file dialog, which
    ''' starts in the last import folder, and names the new .xsy file in the Save As dialog. The
    ''' import writes the new file as SilentImport does, and the new file then opens here.
    ''' </summary>
    Public Sub ProcessImport(ByVal eFileType As FileTypeConstants)
        Dim clsFileDlg As New CAgtFileDialog
        Dim vntPath As Object = Nothing
        Dim strOldFileName As String
        Dim strNewFileName As String = ""

        mclsAppRegistry.GetValue(modAppConstants.REGVAL_SZ_IMPORT_FILE_PATH, vntPath)
        With clsFileDlg
            .Title = "Import"
            .Filter = modSharedMethodDataContext.OLD_BIOANALYZER_ASSAY_FILES_FILTER
            .InitialDir = CStr(vntPath)
            If Not .ShowOpen() Then
                Exit Sub
            End If
            strOldFileName = .FileName
        End With
        ' The import folder is written back before the Save As dialog opens, so it is remembered
        ' even if the user then cancels.
        mclsAppRegistry.SetValue(modAppConstants.REGVAL_SZ_IMPORT_FILE_PATH, System.IO.Path.GetDirectoryName(strOldFileName))

        ' The suggested name keeps the source folder and base name with the xsy extension:
        ' "D:\in\run.old" is offered as "D:\in\run.xsy".
        If Not SaveFileAs(System.IO.Path.ChangeExtension(strOldFileName, "xsy"), strNewFileName) Then
            Exit Sub
        End If
        SilentImport(strOldFileName, strNewFileName)
        RaiseEvent OpenFile(strNewFileName, False, Nothing, False)
    End Sub

    ''' <summary>
    ''' Exports the current file's results without the export dialog, as the silent export event
    ''' does.
    ''' </summary>
    Public Sub ExportToDB()
        SilentExport(Me.CurrentFileName)
    End Sub

    ''' <summary>
    ''' Opens page setup with no report callback, owned by the application window; errors are shown
    ''' to the user and the report manager COM object is released in Finally.
    ''' </summary>
    Public Sub LaunchPageSetupDialog()

        Dim clsAgtRepMgr As Interop.AgtReportManager.CAgtReportManager

        clsAgtRepMgr = New Interop.AgtReportManager.CAgtReportManager
        Try

            clsAgtRepMgr.Initialize(Nothing, mclsAppRegistry)
            clsAgtRepMgr.PageSetup(mifcAppContext.hWnd)

        Catch ex As Exception
            modAppConstants.ShowError(ex)
        Finally
            If System.Runtime.InteropServices.Marshal.IsComObject(clsAgtRepMgr) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(clsAgtRepMgr)
        End Try
    End Sub

    ''' <summary>
    ''' An empty name prints the current assay; otherwise the name is looked up and an unknown name
    ''' is traced and ignored. The dialog title uses the current file's name, which matches
    ''' strFileName on the context-menu path because Print is allowed only for the current file. The
    ''' flag passed with it comes from HasData of the first file of the first chip.
    ''' </summary>
    Public Sub LaunchPrintDialog(Optional ByVal strFileName As String = "")

        Dim lngFileId As Integer
        Dim clsAssay As Interop.AgtDataContainer.IAgtVespucciDC
        Dim clsFileAssay As Assay
        Dim clsCallback As CReporting

        If Len(strFileName) = 0 Then
            clsAssay = Me.CurrentAssay
        Else
            lngFileId = Me.LookupFileIdUsingFileName(strFileName)
            If lngFileId = 0 Then
                modAppConstants.Codesite.TraceError(String.Format("File not present in {0} Context", m_strUIContextName))
                Exit Sub
            Else
                clsFileAssay = Me.mcollOpenFiles.Item(lngFileId).Assay
                clsAssay = CType(clsFileAssay, Interop.AgtDataContainer.IAgtVespucciDC)
            End If
        End If

        If clsAssay Is Nothing Then Exit Sub

        clsCallback = New CReporting
        Call clsCallback.Init(clsAssay, mifcAgtUIContainer, mifcAppContext, mifcAgtUIFWInteraction)

        Dim clsAgtRepMgr As Interop.AgtReportManager.CAgtReportManager

        clsAgtRepMgr = New Interop.AgtReportManager.CAgtReportManager
        Try
            Call clsAgtRepMgr.Initialize(clsCallback, mclsAppRegistry)
            clsAgtRepMgr.ShowPrintDialog(System.IO.Path.GetFileName(Me.CurrentFileName), CType(clsAssay.Chipset.Chips.First.Files.First.HasData(), Boolean))
        Finally
            If System.Runtime.InteropServices.Marshal.IsComObject(clsAgtRepMgr) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(clsAgtRepMgr)
        End Try

    End Sub

    ''' <summary>
    ''' A file key ("Root/2", upper bound 1) clears the chip image. A sample key "Root/2/3" shows
    ''' "3" for the current chip type, and the All Samples key "Root/2/0" clears it. Other key
    ''' shapes leave the image as it is.
    ''' </summary>
    Public Sub UpdateChipImageForNode(ByVal strNodeKey As String)

        'Update / enable or disable Broadcast image button icon depending whether chip node is 0 or other 
        'selected or not on Chip Node selection
        Dim keyFields() As String
        keyFields = Split(strNodeKey, "/", , CompareMethod.Text)

        If UBound(keyFields) = 1 Then
            mifcAgtUIFWInteraction.ContextBar.SetChipImage(0, "", False)
        ElseIf UBound(keyFields) = 2 Then
            If CInt(keyFields(2)) <> 0 Then
                mifcAgtUIFWInteraction.ContextBar.SetChipImage(Me.meCurrType, keyFields(2), False)
            Else
                mifcAgtUIFWInteraction.ContextBar.SetChipImage(0, "", False)
            End If
        End If

    End Sub

    '2.5.8 - enable to the proper file/sample node when a new display mode is selected.
    Public Sub OnDisplayModeChange(ByVal eDisplayMode As modAppConstants.AgtVespucciDisplayModeTypes)
        On Error GoTo ErrorHandler
        Dim strNodeKey As String

        'Ensure that the member being stored corresponds to the display mode to here to be visited in SWITCHING
        If Me.meCurrDisplayMode = eDisplayMode Then
            Exit Sub
        End If
        Me.meCurrDisplayMode = eDisplayMode
        strNodeKey = String.Format("{0}/{1}", "Root", CurrentFileId)
        If eDisplayMode = modAppConstants.AgtVespucciDisplayModeTypes.UIFW_DISPLAY_MODE_GRID Then
            strNodeKey = String.Format("{0}/{1}", strNodeKey, "0")
        Else
            'for SINGLE display mode, CURRENT sample to be visited (we're still in the
            'PrevDisplayMode)
            If Me.mlngCurrentSample = -1 Then
                Exit Sub
            Else
                strNodeKey = String.Format("{0}/{1}", strNodeKey, mlngCurrentSample)
            End If
        End If

        mnodPreviouslyClickedTreeNode = FindNode(m_TreeView, strNodeKey)
        ' This will prevent adrupt jumping of selected files in the tree when the display mode changes.
        Me.m_TreeView.MakeNodeVisible(mnodPreviouslyClickedTreeNode)
        ' Setting the focus passes through FocusedNodeChanged, so unless the ignore flag is set
        ' this also starts the debounced click.
        Me.m_TreeView.FocusedNode = mnodPreviouslyClickedTreeNode

        UpdateChipImageForNode(CStr(mnodPreviouslyClickedTreeNode.Item(1)))

        Exit Sub
ErrorHandler:
        ' Only this error number is swallowed; any other error is raised again with its original
        ' number, source and description.
        If Err.Number = 35601 Then
            'just let it go - the node has not yet been filled in, so OnSampleChange() will handle
            'this issue when it's filled in.
            Exit Sub
        Else
            Err.Raise(Err.Number, Err.Source, Err.Description, Err.HelpContext, Err.HelpContext)
        End If
    End Sub

    '2.5.8 - enable to the proper file/sample node when a new sample is selected.
    Public Sub OnSampleChange(ByVal lngSample As Integer, Optional ByVal blnIsCallNodeClick As Boolean = False)
        On Error GoTo ErrorHandler
        Dim strNodeKey As String
        Dim nodSvNode As TreeListNode
        If Me.mlngCurrentSample = lngSample And Not blnIsCallNodeClick Then
            Exit Sub
        End If

        Me.mlngCurrentSample = lngSample

        strNodeKey = String.Format("{0}/{1}", "Root", CurrentFileId)
        If meCurrDisplayMode = AgtVespucciDisplayModeTypes.UIFW_DISPLAY_MODE_SINGLE Then
            strNodeKey = String.Format("{0}/{1}", strNodeKey, mlngCurrentSample)
        ElseIf meCurrDisplayMode = AgtVespucciDisplayModeTypes.UIFW_DISPLAY_MODE_GRID Then
            strNodeKey = String.Format("{0}/{1}", strNodeKey, "0")
        End If

        If blnIsCallNodeClick Then
            nodSvNode = FindNode(m_TreeView, strNodeKey)
            m_TreeView.MakeNodeVisible(nodSvNode)
            m_TreeView.FocusedNode = nodSvNode

            RaiseEvent ProcessTreeNodeClick(FindNode(m_TreeView, strNodeKey))
        Else
            mnodPreviouslyClickedTreeNode = FindNode(m_TreeView, strNodeKey)
            ' This will prevent adrupt jumping of selected files in the tree when sample selection changes.
            Me.m_TreeView.MakeNodeVisible(mnodPreviouslyClickedTreeNode)
            Me.m_TreeView.FocusedNode = mnodPreviouslyClickedTreeNode

            UpdateChipImageForNode(CStr(mnodPreviouslyClickedTreeNode.Item(1)))
        End If

        Exit Sub
ErrorHandler:
        If Err.Number = 35601 Then
            'just let it go - the node has not yet been filled in, so OnSampleChange() will handle
            'this issue when it's filled in.
            Exit Sub
        Else
            Err.Raise(Err.Number, Err.Source, Err.Description, Err.HelpContext, Err.HelpContext)
        End If
    End Sub

    ''' <summary>
    ''' Renames each sample node of the current file from its sample's current label and name, using
    ''' the same key scheme and enumeration order as CreateTreeView. Nothing happens when no file is
    ''' current.
    ''' </summary>
    Public Sub OnSampleInfoChange()

        Dim lngEBIndex As Integer
        Dim strSampleNodeKey As String
        Dim ifcAssay As IAgtVespucciDC
        Dim ifcSamples As ISamples
        Dim ifcSample As ISample

        On Error GoTo ErrorHandler
        ifcAssay = Me.CurrentAssay
        If Not ifcAssay Is Nothing Then
            ifcSamples = ifcAssay.Chipset.Chips.First.Files.First.Samples

            For Each ifcSample In ifcSamples
                strSampleNodeKey = "Root" & "/" & Me.CurrentFileId & "/" & _
                        ifcSamples.Keys()(lngEBIndex) + 1

                FindNode(m_TreeView, strSampleNodeKey).Item(0) = CreateSampleNodeName(ifcSample)

                lngEBIndex = lngEBIndex + 1
            Next
        End If
        Exit Sub

ErrorHandler:
        'Currently On Sample Info Change is being called on a open file event, but the Sample Node is not
        'yet created. So this hack is inserted just to verify the Error Number = 35601 and swallow the exception.
        If Err.Number = 35601 Then

        Else
            ' Errors other than the swallowed number are raised again with their original details.
            Err.Raise(Err.Number, Err.Source, Err.Description, Err.HelpContext, Err.HelpContext)
        End If

    End Sub

    ''' <summary>
    ''' Closing runs in a fixed order. The framework is told first that the file is closing.
    ''' Analysis is then disabled, pending changes are rolled back, the transaction is disposed and
    ''' the data containers are released. Unless all files are being closed, another node is focused
    ''' and handled at once. The tree node and table entry are removed, the framework's open-file
    ''' list is updated, and the container is closed last.
    ''' </summary>
    Public Sub ProcessCloseFile(ByVal strFileName As String, Optional ByVal blnProcessingCloseAllFiles As Object = False)
        Dim clsHourglass As New Hourglass
        Dim lngFileId As Integer
        Dim clsAssay As Assay
        Dim varNewParams As Object
        Dim strNodeKey As String
        Dim clsDCTransaction As CDCTransactn
        Dim nodSvNode As TreeListNode
        Dim varFocusedFileOldParams As Object

        Try

            lngFileId = Me.LookupFileIdUsingFileName(strFileName)
            If lngFileId = 0 Then
                modAppConstants.Codesite.TraceError(String.Format("File not present in {0} Context", m_strUIContextName))
                Exit Sub
            End If

            clsAssay = mcollOpenFiles.Item(lngFileId).Assay
            clsDCTransaction = mcollOpenFiles.Item(lngFileId).DCTransaction

            varNewParams = New Object() {strFileName}

            mifcAppContext.Update(Me.mlngCookie, AgtFWAppContextItems.AGT_FW_APCONTEXT_CLOSING_FILE, varNewParams) 'the only reason for file closing parameter

            'Disable Analysis in order to avoid late binding AnalysisStarted event when
            'safearrays of assay property bags get destroyed
            clsAssay.AnalysisEnabled = False
            RollbackChanges(lngFileId)
            If clsDCTransaction.Active Then
                clsDCTransaction.Dispose()
            End If


            clsAssay.ReleaseDC()
            If lngFileId = m_lFileIDInRSM Then
                mifcAppContext.RSManager.ReleaseDC()
            End If

            strNodeKey = String.Format("{0}/{1}", "Root", lngFileId)

            Using clsAppLock As CAppLock = New CAppLock(mifcAppContext)
                nodSvNode = Nothing
                ' The parameter is an Object compared with False, so callers closing every file
                ' pass True to skip moving the focus for each closed file.
                If blnProcessingCloseAllFiles = False Then
                    If lngFileId <> Me.mlngCurrentFileId Then
                        If Not Me.mnodPreviouslyClickedTreeNode Is Nothing Then
                            nodSvNode = Me.mnodPreviouslyClickedTreeNode
                        End If
                    End If

                    'Need to close the requested file, not the current file
                    If nodSvNode Is Nothing Or lngFileId = Me.mlngCurrentFileId Then
                        If Not FindNode(m_TreeView, strNodeKey).NextNode Is Nothing Then
                            nodSvNode = FindNode(m_TreeView, strNodeKey).NextNode
                        ElseIf Not FindNode(m_TreeView, strNodeKey).PrevNode Is Nothing Then
                            nodSvNode = FindNode(m_TreeView, strNodeKey).PrevNode
                        Else
                            nodSvNode = Me.m_TreeView.Nodes.Item(0)
                        End If
                    End If

                    If Not Me.mnodPreviouslyClickedTreeNode Is Nothing Then
                        Dim arrstrOpenCloseNodeKey() As String
                        arrstrOpenCloseNodeKey = Split(CType(Me.mnodPreviouslyClickedTreeNode.Item(1), String), "/", , CompareMethod.Text)

                        ' A previously clicked node "Root/5/2" reduces to "Root/5"; when that
                        ' equals the closed file's key the reference is dropped, since the node is
                        ' about to be removed.
                        If (String.Format("{0}/{1}", arrstrOpenCloseNodeKey(0), arrstrOpenCloseNodeKey(1)) = strNodeKey) Then
                            Me.mnodPreviouslyClickedTreeNode = Nothing
                        End If
                    End If

                    ' This will prevent adrupt jumping of selected files in the tree when the file gets closed.
                    Me.m_TreeView.MakeNodeVisible(nodSvNode)
                    Me.m_TreeView.FocusedNode = nodSvNode

                    RaiseEvent ProcessTreeNodeClick(nodSvNode)
                End If

                m_TreeView.Nodes.Remove(FindNode(m_TreeView, strNodeKey))
                strFileName = mcollOpenFiles.Item(lngFileId).Name
                mcollOpenFiles.Remove(lngFileId)

                ' The framework receives {name, "", True} for the closed file, the same array
                ' layout that ProcessSaveFile sends as {old name, new name, False} after a rename.
                Dim varEmptyFileInfo(2) As Object
                With varEmptyFileInfo
                    .SetValue(strFileName, 0)
                    .SetValue("", 1)
                    .SetValue(True, 2)
                End With

                mifcAppContext.Update(mlngCookie, AgtFWAppContextItems.AGT_FW_APCONTEXT_OPEN_FILES, varEmptyFileInfo)

                RaiseEvent UpdateFileBand()

                ' If no more files are opened, disable the "save as" item in the file menu.
                If mcollOpenFiles.Count = 0 Then
                    mifcAgtUIFWInteraction.Menu.Enable(ContextMenuItems.UIFW_MENU_ITEM_SAVE_AS) = False
                End If

                ' The container is closed only after the node, the table entry and the framework
                ' lists no longer refer to the file.
                clsAssay.AgtVespucciDC.Close()

            End Using

        Finally
            If Not clsHourglass Is Nothing Then
                clsHourglass.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Saves one open file and returns True on success. Under an application lock, an empty running
    ''' transaction is rolled back, and in non-secure mode pending changes are committed and
    ''' announced to the UI components. The file is then saved in place, or under a new name when it
    ''' is read-only or bSaveAs is set; cancelling the name dialog restarts the transaction and
    ''' returns False. A new property transaction is begun when none is running. Errors are traced,
    ''' the transaction is restarted and the error is raised again.
    ''' </summary>
    Public Function ProcessSaveFile(ByVal strFileName As String, Optional ByVal bSaveAs As Boolean = False, Optional ByRef strNewFileName As String = "") As Boolean
        On Error GoTo ErrorHandler
        Dim lngFileId As Integer
        Dim strOldFileName As String
        Dim strOldRecentFileList As String

        Dim clsAssay As Assay
        Dim ifcAssay As IAgtVespucciDC
        Dim ifcCAAssay As Interop.AgtDataContainer.IAgtVespucciDC
        Dim varNewParams() As Object 'safearray of variants
        Dim clsDCTransaction As CDCTransactn
        Dim varTmp As Object
        Dim clsFileInfo As CFileInfo
        Dim strNodeKey As String
        Dim strReadOnly As String
        Dim varDataFileFormat As Object

        Using clsHourglass As New Hourglass
            lngFileId = Me.LookupFileIdUsingFileName(strFileName)
            If lngFileId = 0 Then
                modAppConstants.Codesite.TraceError(String.Format("File not present in {0}Context", Me.m_strUIContextName))
                Exit Function
            End If

            clsAssay = mcollOpenFiles.Item(lngFileId).Assay

            If clsAssay Is Nothing Then
                Exit Function
            End If

            mifcAppContext.UIFWInteraction.StatusBar.Text = String.Format("Saving {0}..", modAppConstants.TruncatePath(strFileName, 30))
            ' DoEvents lets the status bar repaint the "Saving" text before the long save starts.
            System.Windows.Forms.Application.DoEvents()

            Using clsAppLock As CAppLock = New CAppLock(mifcAppContext)
                clsDCTransaction = mcollOpenFiles.Item(lngFileId).DCTransaction

                ReDim varNewParams(0)

                ' In secure mode, pending changes are not committed here; PromptForSignature
                ' commits them with the signature before it calls this function.
                If clsAssay.AgtVespucciDC.GetNumOfChangesInTransaction(DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT) = 0 And clsAssay.AgtVespucciDC.TransactionStarted(DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT) Then
                    If Not clsDCTransaction Is Nothing Then
                        clsDCTransaction.Rollback()
                    End If

                ElseIf clsAssay.AgtVespucciDC.GetNumOfChangesInTransaction(DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT) > 0 AndAlso Not mifcAppContext.IsSecureMode Then
                    clsDCTransaction.Commit()
                    mifcAgtUIContainer.SendEventToAllUIComps(mlngCookie, AgtFWUIEvents.AGT_FW_UI_EVENT_CHECK_FOR_SAVE, varNewParams)

                    varTmp = New Object(1) {}
                    With varTmp
                        .SetValue(False, 0)
                        .SetValue(True, 1)
                    End With
                    mifcAppContext.Update(mlngCookie, AgtFWAppContextItems.AGT_FW_APCONTEXT_CLEAR_ALL_SEL, varTmp)
                End If


                ifcCAAssay = CType(clsAssay, Interop.AgtDataContainer.IAgtVespucciDC)
                varDataFileFormat = Nothing

                If clsAssay.ReadOnlyMode Or bSaveAs Then
                    If Len(strNewFileName) = 0 Then
                        ' A name already passed in by the caller (for example from
                        ' PromptForSignature) is used as is; the dialog opens only when none was
                        ' given.
                        SaveFileAs(strFileName, strNewFileName)
                    End If
                    If Len(strNewFileName) = 0 Then
                        If Not clsAssay.AgtVespucciDC.TransactionStarted(DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT) Then
                            clsDCTransaction.Initialize(clsAssay.AgtVespucciDC, DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT)
                            clsDCTransaction.Begin(mifcAppContext.IsSecureMode)
                        End If

                        ProcessSaveFile = False
                        mifcAppContext.UIFWInteraction.StatusBar.Text = ""

                        Exit Function
                    Else
                        'This code has to be checked out when trying to open the file in Assay context
                        clsFileInfo = Me.mcollOpenFiles.Item(lngFileId)
                        ' In the non-secure Data context, saving to an .xsy name writes a new
                        ' assay file instead of renaming the open file. The open file is saved,
                        ' reopened from its original path as a separate assay, purged of
                        ' transactions and saved under the new name. The open file keeps its old
                        ' name, and the framework is told of the new file through FILE_SAVE_AS.
                        If StrComp(modAppConstants.GetFileExtension(strNewFileName), "xsy", CompareMethod.Text) = 0 And mifcAppContext.IsSecureMode = False And StrComp(m_strUIContextName, "Data", CompareMethod.Text) = 0 Then
                            'This code is executed in non-secure 'Data' context when attempt is overwriting existing assay in 'Save As'.
                            'In this case assay must be recreated on behalf of selected data file.
                            'This is the only case when we process Assay file as Data file.

                            'It is necessary to commit before processing 'Save As'.
                            ifcCAAssay.Save()
                            Dim clsNewAssay As New Assay
                            ifcAssay = (CType(clsNewAssay, Interop.AgtDataContainer.IAgtVespucciDC))
                            ifcAssay.Open((strFileName), True, -1)
                            ifcAssay.PurgeTransactions()
                            ifcAssay.Save((strNewFileName))
                            clsNewAssay.ReleaseDC()
                            ifcAssay = Nothing
                            clsNewAssay = Nothing

                            clsDCTransaction.Initialize(clsAssay.AgtVespucciDC, DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT)
                            clsDCTransaction.Begin(mifcAppContext.IsSecureMode)

                            Dim varFileSaveAsParams(0) As Object
                            With varFileSaveAsParams
                                .SetValue(strNewFileName, 0)
                            End With
                            mifcAppContext.Update(mlngCookie, AgtFWAppContextItems.AGT_FW_APCONTEXT_FILE_SAVE_AS, varFileSaveAsParams)

                            mifcAppContext.UIFWInteraction.StatusBar.Text = ""

                            Exit Function
                        Else
                            If StrComp(m_strUIContextName, "Method", CompareMethod.Text) = 0 And ifcCAAssay.Chipset.FileType = FileTypeConstants.FILE_TYPE_ASSAY And mifcAppContext.IsSecureMode Then
                                ' In a secure Method context, an assay with Version > 0 drops its
                                ' previous version before saving (version 3 deletes version 2);
                                ' version 0 purges its transactions instead.
                                If ifcCAAssay.Version > 0 Then
                                    ifcCAAssay.DeleteVersion(ifcCAAssay.Version - 1)
                                Else
                                    ifcCAAssay.PurgeTransactions()
                                End If
                            Else
                                If Not mifcAppContext.IsSecureMode Then
                                    ifcCAAssay.PurgeTransactions()
                                End If
                            End If
                            'get current data file format regval
                            mclsAppRegistry.GetValue("DataFileFormat", varDataFileFormat)

                            ' The "DataFileFormat" registry value chooses compression: "binary"
                            ' selects binary compression and "xml" selects none, compared without
                            ' case. Any other value leaves the container's setting unchanged.
                            If StrComp(CType(varDataFileFormat, String), "binary", CompareMethod.Text) = 0 Then
                                ifcCAAssay.CompressionTechnique = DM_COMPRESSION_TECHNIQUES.DM_COMPRESSION_BINARY
                            ElseIf StrComp(CType(varDataFileFormat, String), "xml", CompareMethod.Text) = 0 Then
                                ifcCAAssay.CompressionTechnique = DM_COMPRESSION_TECHNIQUES.DM_COMPRESSION_NONE
                            End If
                            ifcCAAssay.Save(strNewFileName)
                            If mifcAppContext.IsSecureMode Then
                                clsFileInfo.Assay.SetOwner(mifcAppContext.CurrentUserInfo.UserID)
                            End If

                            ' The entry is renamed before the tree node and lists are updated, so
                            ' later lookups by the new name find this id.
                            clsFileInfo.Name = strNewFileName

                            'Update tree view general_root/file_id node's file name to newly saved file name
                            strNodeKey = String.Format("{0}/{1}", "Root", CStr(lngFileId))
                            FindNode(m_TreeView, strNodeKey).Item(0) = System.IO.Path.GetFileName(strNewFileName)

                            If ifcCAAssay.Chipset.FileType() = FileTypeConstants.FILE_TYPE_DATA Then
                                ' Data files go into the 10-entry "RecentFile" list and assay
                                ' files into the 5-entry "RecentAssay" list.
                                AddToRecentFileList(CInt(UIWindowsMenuItems.UIFW_MENU_ITEM_MRU_ASSAY), "RecentFile", 10, strNewFileName)
                            ElseIf ifcCAAssay.Chipset.FileType() = FileTypeConstants.FILE_TYPE_ASSAY Then
                                AddToRecentFileList(CInt(UIWindowsMenuItems.UIFW_MENU_ITEM_MRU_ASSAY), "RecentAssay", 5, strNewFileName)
                            End If

                            Dim varOldFilename(2) As Object

                            With varOldFilename
                                .SetValue(strFileName, 0)
                                .SetValue(strNewFileName, 1)
                                .SetValue(False, 2)
                            End With

                            mifcAppContext.Update(mlngCookie, AgtFWAppContextItems.AGT_FW_APCONTEXT_OPEN_FILES, varOldFilename)

                            'Update RO label and main form caption
                            strReadOnly = IIf(Me.CurrentAssay.ReadOnlyMode, " (Read-Only)", "")

                            Dim varCaption(0) As Object
                            With varCaption
                                .SetValue(String.Format(" - {0}{1}", modAppConstants.TruncatePath(CurrentFileName, 100), strReadOnly), 0)

                            End With
                            mifcAgtUIFramework.Update(AgtFWAppContextItems.AGT_FW_APCONTEXT_SUPPORTED_ACTIONS, varCaption)

                        End If
                    End If
                Else
                    If Not mifcAppContext.IsSecureMode Then
                        ifcCAAssay.PurgeTransactions()
                    End If

                    ifcCAAssay.Save()

                    ' For a plain save the old and new names are equal, so
                    ' UpdateUIOnChangingFileLocation returns at once.
                    UpdateUIOnChangingFileLocation(strFileName, Me.mcollOpenFiles.Item(lngFileId).Name)
                    ProcessSaveFile = True
                End If

                'Reinitialize DC dependant member data, then re-follow event stream
                If Not clsAssay.AgtVespucciDC.TransactionStarted(DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT) Then
                    clsDCTransaction.Initialize(clsAssay.AgtVespucciDC, DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT)
                    clsDCTransaction.Begin(mifcAppContext.IsSecureMode)
                End If

                ProcessSaveFile = True
            End Using
        End Using

' Reached by falling through after a normal run as well; Err.Number is 0 then and nothing else
' happens.
ErrorHandler:
        mifcAppContext.UIFWInteraction.StatusBar.Text = ""
        If Err.Number Then
            ' The error details are copied first because the trace and transaction calls below can
            ' reset Err before it is raised again.
            Dim lngErrNumber As Integer = Err.Number
            Dim strErrSource As String = Err.Source
            Dim strErrDescription As String = Err.Description

            modAppConstants.Codesite.TraceError(String.Format("Error {0} ({1}) in procedure ProcessSaveFile of Class Module CContextState", Err.Number, Err.Description))
            If Not clsDCTransaction Is Nothing And Not clsAssay Is Nothing Then
                If Not clsAssay.AgtVespucciDC.TransactionStarted(DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT) Then
                    clsDCTransaction.Initialize(clsAssay.AgtVespucciDC, DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT)
                    clsDCTransaction.Begin(mifcAppContext.IsSecureMode)
                End If
            End If

            ProcessSaveFile = False
            Err.Raise(lngErrNumber, strErrSource, strErrDescription)
        End If

    End Function


    ''' <summary>
    ''' Returns the open file names in table order in varCaptionNames, and in varSelectedItem the
    ''' 1-based position of the current file. With three files and the second current,
    ''' varSelectedItem is 2. With no open files both outputs are left unchanged.
    ''' </summary>
    Public Sub SendWindowsList(ByRef varCaptionNames As Object, ByRef varSelectedItem As Object)
        Dim i As Integer
        Dim clsFileInfo As CFileInfo
        Dim lngFileCount As Integer
        Dim strFileNames() As String

        lngFileCount = Me.mcollOpenFiles.Count

        If lngFileCount = 0 Then
            Exit Sub
        End If

        ReDim strFileNames(lngFileCount - 1)

        i = 0
        For Each clsFileInfo In Me.mcollOpenFiles.Values
            strFileNames(i) = clsFileInfo.Name
            If LookupFileIdUsingFileName(clsFileInfo.Name) = Me.CurrentFileId Then
                varSelectedItem = i + 1
            End If
            i = i + 1
        Next clsFileInfo

        varCaptionNames = VB6.CopyArray(strFileNames)

    End Sub


    ' Purpose of modification is to not display a signature dialog if we are in the mass context agent
    Public Function PromptForSaveOfCurrentUIComp(Optional ByVal strFileName As String = "", Optional ByVal bAskConfirmation As Boolean = False, Optional ByVal bSaveAs As Boolean = False, Optional ByVal bClosing As Boolean = False) As Boolean
        Dim lngFileId As Integer

        If Len(strFileName) = 0 Then
            'resolve empty file name passed to method to current filename
            strFileName = Me.CurrentFileName
        End If

        If Len(strFileName) = 0 Then
            ' Return true to indicate the save was processed and another action cannot be cancelled by the user
            PromptForSaveOfCurrentUIComp = True
            Exit Function
        Else
            lngFileId = Me.LookupFileIdUsingFileName(strFileName)
            If lngFileId = 0 Then
                lngFileId = mlngCurrentFileId
            End If

            If Me.mcollOpenFiles.ContainsKey(lngFileId) Then
                PromptForSaveOfCurrentUIComp = Me.PromptForSignature(lngFileId, bAskConfirmation, bSaveAs, bClosing)
                CType(mifcAppContext.RSManager, Interop.RSManager.IRSM).Refresh()
            End If
        End If
    End Function

    ''' <summary>
    ''' Exports the named file with the automatic export and no dialog. The current-id field is
    ''' switched to the file so CurrentAssay returns its assay, and is put back after the export.
    ''' Writing the field directly skips the CurrentFileId setter's UI updates. An unknown name is
    ''' traced and ignored.
    ''' </summary>
    Public Sub SilentExport(ByVal strFileName As String)
        'silently export file with path strFileName.  Does all the export mgr set ups
        'and only prompts for custom name if autoname is not set in the registry
        Dim clsAssay As Interop.AgtDataContainer.IAgtVespucciDC
        Dim clsExport As CExport
        Dim lngFileId As Integer
        Dim lngFocusFileId As Integer

        'resolve file name to hash table index
        lngFileId = Me.LookupFileIdUsingFileName(strFileName)
        If lngFileId = 0 Then
            modAppConstants.Codesite.TraceError(String.Format("File not present in {0} Context", m_strUIContextName))
            Exit Sub
        End If

        lngFocusFileId = Me.CurrentFileId()
        Me.mlngCurrentFileId = lngFileId
        clsAssay = Me.CurrentAssay
        clsExport = New CExport
        Dim clsAgtExport As Interop.AgtCellularExport.IAgtExport = Nothing
        Try
            Call clsExport.Init(clsAssay, mifcAgtUIContainer, mifcAppContext, mifcAgtUIFWInteraction)
            If clsAssay.Chipset.Type = Interop.AgtDataContainer.TypeConstants.TYPE_CA Then
                clsAgtExport = New Interop.AgtCellularExport.CAgtCellularExport
            ElseIf clsAssay.Chipset.Type = Interop.AgtDataContainer.TypeConstants.TYPE_MO Then
                clsAgtExport = New Interop.AgtMolecularExport.CAgtMolecularExport
            End If
            If Not clsAgtExport Is Nothing Then
                If clsAgtExport.Initialize(clsExport, mifcAppContext, clsAssay, m_hWnd) Then
                    clsAgtExport.DoAutoExport()
                End If
            End If
        Finally
            If System.Runtime.InteropServices.Marshal.IsComObject(clsAgtExport) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(clsAgtExport)
        End Try

        Me.mlngCurrentFileId = lngFocusFileId
    End Sub

    ''' <summary>
    ''' Creates a new assay stamped with the application version, applies the compression named by
    ''' the "DataFileFormat" registry value, imports the old file into strNewFileName and releases
    ''' the container. The new file is not opened here; ProcessImport raises OpenFile for it.
    ''' </summary>
    Public Sub SilentImport(ByVal strOldFileName As String, ByVal strNewFileName As String)
        Dim clsAssay As Assay = New Assay
        Dim ifcAssay As Interop.AgtDataContainer.IAgtVespucciDC
        Dim varDataFileFormat As Object = Nothing

        clsAssay.AppVersion = mifcAppContext.AppVersion

        ifcAssay = CType(clsAssay, Interop.AgtDataContainer.IAgtVespucciDC)

        Me.mclsAppRegistry.GetValue("DataFileFormat", varDataFileFormat)

        If StrComp(CType(varDataFileFormat, String), "binary", CompareMethod.Text) = 0 Then
            ifcAssay.CompressionTechnique = DM_COMPRESSION_TECHNIQUES.DM_COMPRESSION_BINARY
        ElseIf StrComp(CType(varDataFileFormat, String), "xml", CompareMethod.Text) = 0 Then
            ifcAssay.CompressionTechnique = DM_COMPRESSION_TECHNIQUES.DM_COMPRESSION_NONE
        End If

        ' we are dealing with a "typed" assay. We can optimize the call as follows by specifying 
        ' file format
        clsAssay.Import(strOldFileName, strNewFileName, False)
        clsAssay.ReleaseDC()
        ifcAssay = Nothing
        clsAssay = Nothing
    End Sub

    ''' <summary>
    ''' Prints the named file without a dialog. The current-id field is switched to the file so
    ''' CurrentAssay and CurrentFileName resolve it. The Finally block puts the field back and
    ''' releases the report manager, even if printing fails.
    ''' </summary>
    Public Sub SilentPrint(ByVal strFileName As String)
        Dim lngFileId As Integer
        Dim lngFocusFileId As Integer
        Dim clsAgtRepMgr As Interop.AgtReportManager.CAgtReportManager

        'resolve file name to hash table index
        lngFileId = Me.LookupFileIdUsingFileName(strFileName)
        If lngFileId = 0 Then
            modAppConstants.Codesite.TraceError(String.Format("File not present in {0} Context", m_strUIContextName))
            Exit Sub
        End If

        lngFocusFileId = Me.CurrentFileId
        clsAgtRepMgr = New Interop.AgtReportManager.CAgtReportManager
        Try
            Me.mlngCurrentFileId = lngFileId
            Dim clsAssay As Assay = Me.CurrentAssay
            Dim clsCallback As CReporting
            Dim ifcAssay As IAgtVespucciDC
            ifcAssay = clsAssay
            clsCallback = New CReporting
            Call clsCallback.Init(ifcAssay, mifcAgtUIContainer, mifcAppContext, mifcAgtUIFWInteraction)

            Call clsAgtRepMgr.Initialize(clsCallback, Me.mclsAppRegistry)
            clsAgtRepMgr.AutoPrint(System.IO.Path.GetFileName(Me.CurrentFileName))
        Finally
            If Not clsAgtRepMgr Is Nothing Then
                If System.Runtime.InteropServices.Marshal.IsComObject(clsAgtRepMgr) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(clsAgtRepMgr)
            End If
            Me.mlngCurrentFileId = lngFocusFileId
        End Try
    End Sub

    ''' <summary>
    ''' For the current file, the UI components are told a rollback is coming. When the transaction
    ''' holds changes, a signature record with reason "Rolledback 4 changes" (for 4 changes) is
    ''' attached to the rollback. In secure mode a writable file also gets a new version and is
    ''' saved. A new transaction is begun afterwards. The rollback event is then sent, even with no
    ''' changes: to the active component in secure mode, or to all components followed by a
    ''' clear-selection update otherwise.
    ''' </summary>
    Public Sub RollbackChanges(ByVal lFileID As Integer)

        Dim clsHourglass As New Hourglass
        Dim clsDCTransaction As CDCTransactn
        Dim clsAssay As Assay
        Dim ifcAssay As IAgtVespucciDC
        Dim varNewParams(0) As Object
        Dim clsESigDlg As CAgtESigDialog
        Dim dcMsg As IXMLDOMNode
        Dim lNumChanges As Integer
        Dim varTmp As Object

        Try
            varNewParams = Nothing
            If Not Me.mcollOpenFiles.ContainsKey(lFileID) Then Exit Sub

            If lFileID = Me.mlngCurrentFileId Then
                'Get a SafeArray of variants from all of the Agt_Method_Context's UIComps, one variant holding one property bag.

                mifcAgtUIContainer.NotifyUIComp(mlngCookie, AgtFWUIEvents.AGT_FW_UI_EVENT_ABOUT_TO_ROLLBACK, varNewParams)
            End If

            clsDCTransaction = Me.mcollOpenFiles.Item(lFileID).DCTransaction
            If clsDCTransaction Is Nothing Then
                Exit Sub
            End If

            clsAssay = Me.mcollOpenFiles.Item(lFileID).Assay

            If clsAssay Is Nothing Then
                Exit Sub
            End If

            'Get number of changes prior to calling Rollback
            lNumChanges = clsAssay.AgtVespucciDC.GetNumOfChangesInTransaction(DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT)

            If lNumChanges > 0 Then
                clsESigDlg = New CAgtESigDialog
                Call clsESigDlg.Init(mclsAppRegistry)

                dcMsg = clsESigDlg.GetSignature(mifcAppContext.CurrentUserInfo, "Rolledback changes", String.Format("Rolledback {0} changes", lNumChanges))

                clsDCTransaction.Rollback(dcMsg)

                If mifcAppContext.IsSecureMode And Not clsAssay.ReadOnlyMode Then
                    If Not clsAssay Is Nothing Then
                        ifcAssay = clsAssay
                        ifcAssay.CreateVersion()
                        ifcAssay.Save()
                    End If
                End If

                If Not clsAssay.AgtVespucciDC.TransactionStarted(DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT) Then
                    clsDCTransaction.Initialize(clsAssay.AgtVespucciDC, DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT)
                    clsDCTransaction.Begin(mifcAppContext.IsSecureMode)
                End If
            End If

            If mifcAppContext.IsSecureMode Then
                'Only send "revert to selection" events to the active UI component
                If lFileID = Me.mlngCurrentFileId Then
                    'Get a SafeArray of variants from all of the Agt_Method_Context's UIComps, one variant holding one property bag.
                    mifcAgtUIContainer.SendEventToUIComp(Me.mstrCurrentProgId, mlngCookie, AgtFWUIEvents.AGT_FW_UI_EVENT_ROLLBACK, varNewParams)
                End If
            Else
                'In non-secure mode, revert to selection needs to be handled by rollback
                If lFileID = Me.mlngCurrentFileId Then
                    'Get a SafeArray of variants from all of the Agt_Method_Context's UIComps, one variant holding one property bag.
                    mifcAgtUIContainer.SendEventToAllUIComps(mlngCookie, AgtFWUIEvents.AGT_FW_UI_EVENT_ROLLBACK, varNewParams)

                    'after a rollback all objects are unselected. To guarantee the namespace is resynchronized to reflect
                    'the object selection ( the fundamental order of events), post a ClearAllSel message
                    Dim varNewParams2(1) As Object
                    With varNewParams2
                        .SetValue(False, 0) 'first param is ObjectAdded
                        .SetValue(True, 1) 'second param is NameSpaceInfoOnly
                    End With
                    mifcAppContext.Update(mlngCookie, AgtFWAppContextItems.AGT_FW_APCONTEXT_CLEAR_ALL_SEL, varNewParams2)
                End If

            End If

        Finally
            If Not clsHourglass Is Nothing Then
                clsHourglass.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Dirty means the property transaction is running and holds at least one change. For the
    ''' current file, the UI components get the IS_DIRTY event before the count is read. An unknown
    ''' name returns False.
    ''' </summary>
    Public Function IsFileDirty(ByVal strFileName As String) As Boolean
        Dim lngFileId As Integer
        Dim lngNumOfTrans As Integer
        Dim varTemp(0) As Object
        Dim clsAssay As Assay

        lngFileId = Me.LookupFileIdUsingFileName(strFileName)
        If lngFileId = 0 Then
            Exit Function
        End If

        clsAssay = Me.mcollOpenFiles.Item(lngFileId).Assay

        If lngFileId = Me.mlngCurrentFileId Then
            'Get a SafeArray of variants from all of the Agt_Method_Context's UIComps, one variant holding one property bag.
            mifcAgtUIContainer.NotifyUIComp(mlngCookie, AgtFWUIEvents.AGT_FW_UI_EVENT_IS_DIRTY, varTemp)
        End If
        lngNumOfTrans = clsAssay.AgtVespucciDC.GetNumOfChangesInTransaction(DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT)
        If (lngNumOfTrans > 0) And (clsAssay.AgtVespucciDC.TransactionStarted(DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT)) Then
            IsFileDirty = True
        End If

    End Function

    ' PURPOSE OF MODIFICATION -- Make it so that exiting the mass context shell doesn't
    ' cause a "No Changes were detected, commit anyway?" question in cases where a
    ' concentration entry is not actually used.  Need to modify our UI comp to force a
    ' ChangeUnknownConcs to get around.
    Private Function PromptForSignature(ByVal lFileID As Integer, Optional ByVal bAskConfirmation As Boolean = True, Optional ByVal bSaveAs As Boolean = False, Optional ByVal bClosing As Boolean = False) As Boolean
        Dim clsDCTransaction As CDCTransactn
        Dim ifcParentSel As IXMLDOMNode
        Dim varTemp() As Object
        Dim strNewFileName As String
        Dim bLastOp As Boolean
        Dim bSignatureRequested As Boolean
        Dim bCommitChanges As Boolean
        Dim bFileSaved As Boolean
        Dim clsESigDlg As CAgtESigDialog
        Dim clsAssay As Assay
        Dim ifcParent As IXMLDOMNode = Nothing
        Dim eResult As DialogResult
        Dim vChangeInfo As DCVersionInfo
        Dim strFileName As String
        Dim eAns As DialogResult
        Dim strMsg As String

        PromptForSignature = True


        ' An id of 0 falls back to the current file.
        If lFileID = 0 Then
            lFileID = Me.mlngCurrentFileId
        End If

        If Not Me.mcollOpenFiles.ContainsKey(lFileID) Then
            Exit Function
        End If

        clsDCTransaction = Me.mcollOpenFiles.Item(lFileID).DCTransaction

        If clsDCTransaction Is Nothing Then
            Exit Function
        End If

        clsAssay = Me.mcollOpenFiles.Item(lFileID).Assay
        If clsAssay Is Nothing Then
            Exit Function
        End If

        strFileName = Me.mcollOpenFiles.Item(lFileID).Name

        varTemp = Nothing

        If Me.IsFileDirty(strFileName) Then
            vChangeInfo = New DCVersionInfo
            ifcParentSel = vChangeInfo.GetChanges(clsAssay.AgtVespucciDC, DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT, DC_TYPE.DC_TYPE_LOCAL)

            'Assume changes need to be committed to avoid leaving DC transaction in
            'active state which will interfere with Excel launch (don't be fooled by fact
            'that DC transaction active property seems to be a BSTR (default when
            'property is of type Boolean?)
            bCommitChanges = True

            If mifcAppContext.IsSecureMode Then
                'Display the dialog related to 21CFR part 11
                clsESigDlg = New CAgtESigDialog
                Call clsESigDlg.Init(Me.mclsAppRegistry)

                bSignatureRequested = clsESigDlg.Show(ifcParentSel, mifcAppContext.CurrentUserInfo, ifcParent)

                bLastOp = bSignatureRequested

                Application.DoEvents()
            ElseIf bAskConfirmation Then
                'Display a message to the user and give 3 responses, Yes, No and Cancel.
                eResult = MessageBox.Show(String.Format("Do you want to save changes made in file ""{0}""?{1}Note: pressing ""No"" will revert to the last saved version and your changes will be lost!", strFileName, System.Environment.NewLine), "2100 Expert", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                If eResult = DialogResult.No Then
                    bSignatureRequested = True
                    bLastOp = False 'rollback so don't propmt for filename, just save changes
                    If Not bClosing Then
                        clsDCTransaction.Rollback()
                        If lFileID = Me.mlngCurrentFileId Then
                            'Get a SafeArray of variants from all of the Agt_Method_Context's UIComps, one variant holding one property bag.
                            mifcAgtUIContainer.SendEventToAllUIComps(mlngCookie, AgtFWUIEvents.AGT_FW_UI_EVENT_ROLLBACK, varTemp)
                            'after a rollback all objects are unselected. To guarantee the namespace is resynchronized to reflect
                            'the object selection ( the fundamental order of events), post a ClearAllSel message
                            Dim varNewParams2(1) As Object
                            With varNewParams2
                                .SetValue(False, 0) 'first param is ObjectAdded
                                .SetValue(True, 1) 'second param is NameSpaceInfoOnly
                            End With
                            mifcAppContext.Update(mlngCookie, AgtFWAppContextItems.AGT_FW_APCONTEXT_CLEAR_ALL_SEL, varNewParams2)
                        End If
                    End If
                ElseIf eResult = DialogResult.Yes Then
                    'continue traversal, prompt for filename
                    bSignatureRequested = True
                    bLastOp = True
                ElseIf eResult = DialogResult.Cancel Then
                    bSignatureRequested = False
                    bLastOp = False 'but don't rollback
                End If
            Else
                bSignatureRequested = True
                bLastOp = True
            End If
        Else
            'Nothing to commit
            bSignatureRequested = True
            ' With nothing to commit, a save continues only for Save As, and the empty transaction
            ' is then rolled back instead of committed.
            bLastOp = bSaveAs
            bCommitChanges = False
        End If

        strNewFileName = ""

        If bLastOp Then
            If clsAssay.ReadOnlyMode Or bSaveAs Then
                ' save as...
                'System default handling of unknown file type will be handled by this function
                bFileSaved = SaveFileAs(strFileName, strNewFileName)
                If Not bFileSaved And mifcAppContext.IsSecureMode And clsAssay.ReadOnlyMode Then
                    System.Windows.Forms.MessageBox.Show("Your changes will not be committed. Please save the read-only file.", "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

                If StrComp(modAppConstants.GetFileExtension(strNewFileName), "xsy", CompareMethod.Text) = 0 And mifcAppContext.IsSecureMode = False And StrComp(m_strUIContextName, "Data", CompareMethod.Text) = 0 Then
                    If bCommitChanges Then
                        'Necessary since process 'save as' must be finished without changes committing step present
                        'and flag must be reset again. When assay file is created from 'data' context changes committing
                        'message weren't displayed so user doesn't expect that operation comes with changes committing
                        eAns = System.Windows.Forms.MessageBox.Show("In order to create an assay from a data file you need to save your changes. Do you want to proceed?", "2100 Expert", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        If eAns = DialogResult.No Then
                            Exit Function
                        End If
                    End If
                End If
                ' On the Save As path, the save goes ahead only when a new name was chosen.
                bSignatureRequested = bFileSaved
            End If

            If bSignatureRequested Then
                If bCommitChanges Then
                    clsDCTransaction.Commit(ifcParent)
                    clsAssay.AgtVespucciDC.CreateVersion()
                Else
                    clsDCTransaction.Rollback()
                End If

                If mifcAppContext.IsSecureMode Then

                    If lFileID = Me.mlngCurrentFileId Then
                        ' Only invoke the "AboutToPrintOrSave" method to the active UI component. Prior to AgtMethodContext 2398,
                        ' these types of events (BeginPrintOrSave-EndPrintOrSave and ProcessEvent(PropId ==14720)) had to be
                        ' sent to the active UI Component only. Do not send them to the whole AgtFramework. Note that the old
                        ' References object was substituted in 1.2.1 (1692) and exhibited the same behavior
                        'Send "before save" event to just the current UI comp
                        mifcAgtUIContainer.SendEventToUIComp(Me.mstrCurrentProgId, mlngCookie, AgtFWUIEvents.AGT_FW_UI_EVENT_CHECK_FOR_SAVE, varTemp)
                    End If
                Else
                    'Send "before save" event to all UI comps
                    If lFileID = Me.mlngCurrentFileId Then
                        'Get a SafeArray of variants from all of the Agt_Method_Context's UIComps, one variant holding one property bag.
                        mifcAgtUIContainer.SendEventToAllUIComps(mlngCookie, AgtFWUIEvents.AGT_FW_UI_EVENT_CHECK_FOR_SAVE, varTemp)
                        Dim varNewParams2(1) As Object
                        With varNewParams2
                            .SetValue(False, 0) 'first param is ObjectAdded
                            .SetValue(True, 1) 'second param is NameSpaceInfoOnly
                        End With

                        mifcAppContext.Update(mlngCookie, AgtFWAppContextItems.AGT_FW_APCONTEXT_CLEAR_ALL_SEL, varNewParams2)

                    End If
                End If

                bSignatureRequested = Me.ProcessSaveFile(strFileName, bSaveAs, strNewFileName)
            End If

        End If

        PromptForSignature = bSignatureRequested

    End Function

    ''' <summary>
    ''' True when the current file has uncommitted changes in its running transaction; False when no
    ''' file is current.
    ''' </summary>
    Public Function IsContextDirty() As Boolean
        Dim strFileName As String

        strFileName = Me.CurrentFileName
        If Me.IsFileDirty(strFileName) Then
            IsContextDirty = True
        End If

    End Function

    ''' <summary>
    ''' InStr starts at the last character, so only a final "\" or "/" is removed: "C:\data\"
    ''' becomes "C:\data" and "C:\data" is returned unchanged.
    ''' </summary>
    Public Shared Function RemoveTrailingSlash(ByVal FilePath As String) As String
        Dim l As Integer
        l = Len(FilePath)
        If InStr(l, FilePath, "\") Or InStr(l, FilePath, "/") Then
            'return filename without the last slash
            RemoveTrailingSlash = Mid(FilePath, 1, l - 1)

        Else
            'return entire filename
            RemoveTrailingSlash = FilePath

        End If
    End Function

    '2.5.8 -  perform generic ui updates on incomming event
    Public Sub UpdateUIOnChangingFileLocation(ByVal strOldFileName As String, ByVal strNewFileName As String)
        Dim varOldFilename() As Object
        Dim lngFileId As Integer
        Dim strReadOnly As String
        Dim ifcAssay As IAgtVespucciDC
        Dim varCaption() As Object

        If StrComp(strOldFileName, strNewFileName, CompareMethod.Text) = 0 Then
            Exit Sub
        End If

        lngFileId = Me.LookupFileIdUsingFileName(strNewFileName)
        If lngFileId = 0 Then
            Exit Sub
        End If

        ifcAssay = CType(mcollOpenFiles.Item(lngFileId).Assay, Interop.AgtDataContainer.IAgtVespucciDC)
        If Not ifcAssay Is Nothing Then

            If ifcAssay.Chipset.FileType() = FileTypeConstants.FILE_TYPE_DATA Then
                AddToRecentFileList(CInt(UIWindowsMenuItems.UIFW_MENU_ITEM_MRU_ASSAY), "RecentFile", 10, strNewFileName)
            ElseIf ifcAssay.Chipset.FileType() = FileTypeConstants.FILE_TYPE_ASSAY Then
                AddToRecentFileList(CInt(UIWindowsMenuItems.UIFW_MENU_ITEM_MRU_ASSAY), "RecentAssay", 5, strNewFileName)
            End If
        End If

        'Update RO label and main form caption - Required
        'if user does a save on a current RO file
        'which was already open
        If StrComp(Me.CurrentFileName, strNewFileName, CompareMethod.Text) = 0 Then
            ReDim varOldFilename(2)

            With varOldFilename
                .SetValue(strOldFileName, 0)
                .SetValue(strNewFileName, 1)
                .SetValue(False, 2)
            End With

            mifcAppContext.Update(mlngCookie, AgtFWAppContextItems.AGT_FW_APCONTEXT_OPEN_FILES, varOldFilename)
            strReadOnly = IIf(Me.CurrentAssay.ReadOnlyMode, " (Read-Only)", "")

            ReDim varCaption(0)
            With varCaption
                .SetValue(String.Format(" - {0}{1}", modAppConstants.TruncatePath(Me.CurrentFileName, 100), strReadOnly), 0)
            End With
            mifcAgtUIFramework.Update(AgtFWAppContextItems.AGT_FW_APCONTEXT_SUPPORTED_ACTIONS, varCaption)

        End If

    End Sub

    ''' <summary>
    ''' Walks every node of the tree and returns the one whose key column (column 1) equals the
    ''' value exactly, case included, or Nothing when no node has it. The file id inside every key
    ''' keeps keys unique.
    ''' </summary>
    Public Shared Function FindNode(ByVal tree As TreeList, ByVal value As String) As TreeListNode
        Dim operation As New TreeListOperationFindNodeByText(value)
        tree.NodesIterator.DoOperation(operation)
        Return operation.Node
    End Function

    ''' <summary>
    ''' Tree walk operation that records the node whose key column matches the given text.
    ''' </summary>
    Friend Class TreeListOperationFindNodeByText
        Inherits TreeListOperation

        Private foundNode As TreeListNode
        Private value As String

        Public Sub New(ByVal value As String)
            Me.value = value
        End Sub

        Public Overrides Sub Execute(ByVal currentNode As TreeListNode)
            ' Column 1 holds the node key set by CreateTreeView; column 0 is only the display
            ' text.
            If currentNode(1).ToString() = value Then
                foundNode = currentNode
            End If
        End Sub

        ''' <summary>
        ''' Once a match is found, the walk stops descending into children.
        ''' </summary>
        Public Overrides Function NeedsVisitChildren(ByVal currentNode As TreeListNode) As Boolean
            Return foundNode Is Nothing
        End Function

        Public ReadOnly Property Node() As TreeListNode
            Get
                Return foundNode
            End Get
        End Property
    End Class

End Class
