' Hosts one tree-driven context of a UI framework: it implements the framework's context calls
' (Init, Enter, Update, Leave, Terminate), keeps the open assay files in a shared CContextState
' and shows UI components in the container's body and dialog areas for whichever tree node or tab
' is chosen. Framework events reach Update, which hands them to the menu handler, the tab switch
' or the context state, and both tree clicks and tab switches end in InvokeUIComp, which builds
' the one-based event and argument arrays the container takes. Init must run before Enter, because
' Enter and the Name property dereference the app context that Init stores. Enter registers the
' method features with the RS manager, Leave disables them and Terminate unregisters them. Tree
' node keys take the forms "Root", "Root/<fileId>" and "Root/<fileId>/<sample>", where sample 0
' stands for the grid display of all samples.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Exposed to COM as a licensed control with no generated class interface; its events go out
''' through the __CtrMethodContext source interface, and the ProgId and Guid here are what
''' ComRegister and ComUnregister write and remove under the class id key.
''' </summary>
<Runtime.InteropServices.ComVisible(True), Runtime.InteropServices.ComSourceInterfaces(GetType(Interfaces.__CtrMethodContext)), Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None), Runtime.InteropServices.TypeLibType(Runtime.InteropServices.TypeLibTypeFlags.FControl Or Runtime.InteropServices.TypeLibTypeFlags.FLicensed), Runtime.InteropServices.ProgId("AgtMethodContext.CtrMethodContext"), Runtime.InteropServices.Guid("82eca69d-e0d3-4eef-86a7-cdc2423aa27a")> Public NotInheritable Class CtrMethodContext
    Implements Interop.AgtUIFramework.IAgtUIContext
    Implements Interfaces._CtrMethodContext
    Implements Interfaces.__CtrMethodContext_Event

    Const ERROR_TEXT_METHOD_CONTEXT As String = "Error in Method Context: "

    '******************************************************************************
    '** Specifies SubBand Ids acording to the Tab No
    '******************************************************************************
    Private Const METHOD_CONTEXT_TAB_METHOD_PROPERTIES As Short = 0
    ''' <summary>
    ''' Tab indexes are positions in the pipe-separated caption strings below, counted from zero, so
    ''' index 2 is the third caption ("Chip Summary" or "Patient Summary") and index 4 is "Log
    ''' Books".
    ''' </summary>
    Private Const METHOD_CONTEXT_TAB_ASSAY_PROPERTIES As Short = 1
    Private Const METHOD_CONTEXT_TAB_CHIP_SUMMARY As Short = 2
    Private Const METHOD_CONTEXT_TAB_MOL_RFUI As Short = 3
    ''' <summary>
    ''' Shares index 3 with the molecular result-flagging tab: one tab slot shows "Result Flagging"
    ''' for molecular files and "Dummy" for cellular files, and ProcessTreeNodeClick hides that slot
    ''' for cellular files and shows it for molecular ones.
    ''' </summary>
    Private Const METHOD_CONTEXT_TAB_CELL_DUMMY As Short = 3
    Private Const METHOD_CONTEXT_TAB_LOGBOOK As Short = 4

    '******************************************************************************
    '** Specifies the Tab Captions for Molecular file.
    '******************************************************************************
    Private Const METHOD_CONTEXT_TAB_CAPTION_MOLECULAR As String = "General Properties|Assay Properties|Chip Summary|Result Flagging|Log Books"

    ''' <summary>
    ''' Sent instead of the plain molecular captions when the first chip's assay header class is
    ''' clsAssay2500AutoExpert; only the third caption differs, and that tab still maps to the chip
    ''' summary component.
    ''' </summary>
    Private Const METHOD_CONTEXT_TAB_CAPTION_MOLECULAR_2500_EXPERT As String = "General Properties|Assay Properties|Patient Summary|Result Flagging|Log Books"

    '******************************************************************************
    '** Specifies the Tab Captions for Cellular file.
    '******************************************************************************
    Private Const METHOD_CONTEXT_TAB_CAPTION_CELL As String = "General Properties|Assay Properties|Chip Summary|Dummy|Log Books"

    ''' <summary>
    ''' Context-menu item id for Method Properties; ProgIdToMenuId maps the method-properties prog
    ''' id to it, HandleMenuItemClick answers it with a switch to tab 0, and
    ''' UpdateContextToolBarInUIFramework shows and checks it.
    ''' </summary>
    Private Const AGT_CONTEXT_MENU_ITEM_METHOD_PROPERTIES As Short = 551

    '******************************************************************************
    '** Link to Assay and File Header functions
    '******************************************************************************
    Private WithEvents mclsContextState As CContextState

    ''' <summary>
    ''' The Name property returns the "Method" name in secure mode and the "Assay" name otherwise;
    ''' the same secure-mode split picks the help topic in Init and the help page in InvokeUIComp.
    ''' </summary>
    Private Const NON_SECURE_MODE_CONTEXT_NAME As String = "Assay"
    Private Const SECURE_MODE_CONTEXT_NAME As String = "Method"
    '******************************************************************************
    '** UI Framework Variable
    '******************************************************************************
    Private m_clsRSManager As Interop.RSManager.RSM
    ''' <summary>
    ''' Set in Init and cleared in Terminate; Name, Enter, OpenFile and InvokeUIComp read
    ''' IsSecureMode through it, so none of them may run before Init.
    ''' </summary>
    Private m_ifcAppContext As Interop.AgtUIFramework.IAgtAppContext
    ''' <summary>
    ''' Created in Init, registered with the RS manager on the first Enter, enabled on each Enter,
    ''' disabled on Leave, and cleared and unregistered in Terminate.
    ''' </summary>
    Private WithEvents m_clsMethodFeatures As Interop.AgtFSProviderUtils.CDataMethodFeatures
    ''' <summary>
    ''' Raised only in Terminate, so that ProcessCloseAllFiles skips its root-node click while the
    ''' context is being torn down.
    ''' </summary>
    Private m_blnTerminating As Boolean

    <System.Diagnostics.DebuggerNonUserCode()> _
    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        UserControl_Initialize()

    End Sub

    ''' <summary>
    ''' Runs from the constructor, before the framework calls Init, so the context state exists by
    ''' the time Init passes the tree, bars and timer to it. Both default prog ids start as assay
    ''' properties, so the first window node clicked in a file of either type opens that component.
    ''' </summary>
    Private Sub UserControl_Initialize()

        Try
            m_blnTerminating = False

            mclsContextState = New CContextState

            mclsContextState.mstrDefaultUICompProgIdForCellularFile = "agtuicompassayprop.agtassayproperties"
            mclsContextState.mstrDefaultUICompProgIdForMolecularFile = "agtuicompassayprop.agtassayproperties"
        Catch ex As Exception
            ' Errors go to ShowError rather than escaping, so a failure here does not abort
            ' construction of the control.
            ShowError(ex)
        End Try

    End Sub

    '***********************************************************************************************
    '** CtrMethodContext_Resize
    '***********************************************************************************************
    Private Sub CtrMethodContext_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
        ' Keeps the tree filling the whole client area whenever the control is resized.
        treDataContext.SetBounds(0, 0, Me.ClientRectangle.Width, Me.ClientRectangle.Height)
    End Sub

    ''' <summary>
    ''' Called by the framework each time the user switches into this context; it rebuilds menus,
    ''' replays the focused node and turns the RS manager back on for this context.
    ''' </summary>
    Private Sub Interop_AgtUIFramework_IAgtUIContext_Enter() Implements Interop.AgtUIFramework.IAgtUIContext.Enter
        Try
            InitializeMenuForContext()

            ' Shows up to 5 recent files kept under the "RecentAssay" list, starting at the first
            ' recent-file menu slot.
            mclsContextState.UpdateRecentFileMenu(modAppConstants.AGT_UI_FW_MENU_ITEM_RECENTFILE1, "RecentAssay", 5)

            '****************************************************************************************
            '** Fire a tree node expand on the root node for silent open scenario case.
            '** If the root node is not expanded, all plate files are attempted to be loaded during
            '** expansion of the root node.
            '****************************************************************************************
            ProcessTreeNodeClick(treDataContext.FocusedNode)

            ' Marked in context only after the node replay above, so code in the context state
            ' that checks this flag still sees the previous state during that replay.
            mclsContextState.mblnInContext = True

            '****************************************************************************************
            '** Enable menu item only if files are open
            '****************************************************************************************
            mclsContextState.mifcAgtUIFWInteraction.Menu.Enable(modAppConstants.AGT_UI_FW_MENU_WINDOWS) = IIf(mclsContextState.mcollOpenFiles.Count <> 0, True, False)

            ' The RS manager is fetched from the app context lazily on the first Enter, and the
            ' method features are registered with it only then; later Enters skip this block and
            ' only re-enable the client.
            If m_clsRSManager Is Nothing Then
                m_clsRSManager = m_ifcAppContext.RSManager
                m_clsRSManager.Register(m_clsMethodFeatures)
            End If
            ' Checked separately because the app context may hand back no RS manager; in that case
            ' the features are never enabled here.
            If Not m_clsRSManager Is Nothing Then
                m_clsRSManager.SetClientEnabled(m_clsMethodFeatures, True)
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Called once by the framework after it created the control. The context state gets the
    ''' framework objects, the tree, both ActiveBars (ActiveBar21 holds the tree's popup menu,
    ''' AxActiveBar21 the context's menus and toolbar, whose tools the framework shows by id) and
    ''' the node-click timer. The help control gets the registry's help file and the context's topic.
    ''' </summary>
    Private Sub Interop_AgtUIFramework_IAgtUIContext_Init(ByVal lngCookie As Integer, ByVal pAppContext As Interop.AgtUIFramework.IAgtAppContext, ByVal pAgtUIContainer As Interop.AgtUIFramework.IAgtUIContainer, ByVal pAgtUIFramework As Interop.AgtUIFramework.IAgtUIFramework) Implements Interop.AgtUIFramework.IAgtUIContext.Init
        Dim strHelpFile As String = ""
        Try
            ' Must be stored before Initialize below, which reads the Name property, and Name
            ' dereferences m_ifcAppContext to choose between the secure and non-secure names.
            m_ifcAppContext = pAppContext
            mclsContextState.UIContextInit(lngCookie, pAppContext, pAgtUIContainer, pAgtUIFramework)
            mclsContextState.Initialize(pAppContext.hWnd, Interop_AgtUIFramework_IAgtUIContext_Name, treDataContext, ActiveBar21, AxActiveBar21, tmrProcessNodeClick)
            mclsContextState.InitializeTreeview()
            ' Created here and not in the constructor, so Enter, which registers this object with
            ' the RS manager, depends on Init having run first.
            m_clsMethodFeatures = New Interop.AgtFSProviderUtils.CDataMethodFeatures

            ' The registry value fills strHelpFile by reference; if it is missing, the help file
            ' stays the empty string set above.
            mclsContextState.mclsAppRegistry.GetValue(modAppConstants.REGVAL_STR_HELP, strHelpFile)
            HtmlHelpControl1.HelpFile = strHelpFile
            ' Secure mode opens the method-context help topic, otherwise the assay-context topic;
            ' the topic ids are converted to strings because the help control takes a string
            ' topic.
            If pAppContext.IsSecureMode Then
                HtmlHelpControl1.HelpTopic = CStr(modAppConstants.IDH_UI_FRAMEWORK_METHOD_CONTEXT)
            Else
                HtmlHelpControl1.HelpTopic = CStr(modAppConstants.IDH_UI_FRAMEWORK_ASSAY_CONTEXT)
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private ReadOnly Property Interop_AgtUIFramework_IAgtUIContext_Image() As Object Implements Interop.AgtUIFramework.IAgtUIContext.Image
        Get
            ' The first image of contextImageList is converted to an OLE picture, the form the COM
            ' framework expects for the context's icon.
            Return VB6.ImageToIPicture(contextImageList.Images.Item(0))
        End Get
    End Property

    Private ReadOnly Property Interop_AgtUIFramework_IAgtUIContext_MenuItems() As Object Implements Interop.AgtUIFramework.IAgtUIContext.MenuItems
        Get
            Dim vntSubBand As Object

            vntSubBand = Nothing
            ' GetSubBands fills vntSubBand by reference with the "AGT_CONTEXT_MENU" band of
            ' AxActiveBar21; the variable starts as Nothing so the property has a defined value to
            ' return when nothing is filled in.
            GetSubBands(AxActiveBar21, "AGT_CONTEXT_MENU", vntSubBand)

            Return vntSubBand
        End Get
    End Property

    Private ReadOnly Property Interop_AgtUIFramework_IAgtUIContext_Name() As String Implements Interop.AgtUIFramework.IAgtUIContext.Name
        Get
            ' Throws if read before Init, since m_ifcAppContext is still Nothing then.
            If (m_ifcAppContext.IsSecureMode) Then
                Interop_AgtUIFramework_IAgtUIContext_Name = SECURE_MODE_CONTEXT_NAME
            Else
                Interop_AgtUIFramework_IAgtUIContext_Name = NON_SECURE_MODE_CONTEXT_NAME
            End If
        End Get
    End Property

    Private ReadOnly Property Interop_AgtUIFramework_IAgtUIContext_ToolBarItems() As Object Implements Interop.AgtUIFramework.IAgtUIContext.ToolBarItems
        Get
            Dim vntSubBand As Object

            vntSubBand = Nothing
            ' Same pattern as MenuItems, reading the "AGT_CONTEXT_TOOLBAR" band from the same
            ' ActiveBar control.
            GetSubBands(AxActiveBar21, "AGT_CONTEXT_TOOLBAR", vntSubBand)

            Return vntSubBand
        End Get
    End Property

    '***********************************************************************************************
    '** ProgIdToTabId
    '***********************************************************************************************
    Private Shared ReadOnly Property ProgIdToTabId(ByVal strProgID As String) As Integer
        Get
            Dim lngRetVal As Integer

            lngRetVal = 0

            ' Maps a component prog id to the tab that shows it. Prog ids without a case, such as
            ' the HTML page, the chip image or the data views, fall through and return 0, the
            ' method properties tab; ProcessTreeNodeClick relies on this when it selects a tab
            ' after invoking a component.
            Select Case strProgID
                Case "agtuicompassayprop.agtassayproperties"
                    lngRetVal = METHOD_CONTEXT_TAB_ASSAY_PROPERTIES
                Case "agtuicompchipsummary.agtchipsummary"
                    lngRetVal = METHOD_CONTEXT_TAB_CHIP_SUMMARY
                Case "AgtUICompMethodProps.MethodPropsCtr"
                    lngRetVal = METHOD_CONTEXT_TAB_METHOD_PROPERTIES
                Case "agtuicomprfui.agtrfui"
                    lngRetVal = METHOD_CONTEXT_TAB_MOL_RFUI
                Case "agtuicomplogbook.agtlogbook"
                    lngRetVal = METHOD_CONTEXT_TAB_LOGBOOK
            End Select

            Return lngRetVal
        End Get
    End Property

    '***********************************************************************************************
    '** ProgIdToMenuId - VS 7.5 Compliance
    '***********************************************************************************************
    Private Shared ReadOnly Property ProgIdToMenuId(ByVal strProgID As String) As Integer
        Get
            Dim lngRetVal As Integer

            ' Returns 0 for every prog id except the method-properties component;
            ' UpdateContextToolBarInUIFramework treats 0 as no menu item to check.
            Select Case strProgID
                Case "AgtUICompMethodProps.MethodPropsCtr"
                    lngRetVal = AGT_CONTEXT_MENU_ITEM_METHOD_PROPERTIES
            End Select

            Return lngRetVal
        End Get
    End Property

    ''' <summary>
    ''' Called when the user tries to leave this context; setting blnCancel keeps the user here. In
    ''' secure mode with an open assay only the current component is offered for saving; otherwise
    ''' the multi-file save dialog of ProcessSaveAllFiles is shown.
    ''' </summary>
    Private Sub Interop_AgtUIFramework_IAgtUIContext_Leave(ByRef blnCancel As Boolean) Implements Interop.AgtUIFramework.IAgtUIContext.Leave
        Try
            '****************************************************************************************
            '** Check for changes and save if needed.
            '****************************************************************************************
            If (mclsContextState.mifcAppContext.IsSecureMode And Not mclsContextState.CurrentAssay Is Nothing) Then
                If (Not mclsContextState.PromptForSaveOfCurrentUIComp()) Then
                    blnCancel = True
                    Exit Sub
                End If
            Else
                If Not ProcessSaveAllFiles() Then
                    blnCancel = True
                    Exit Sub
                End If
            End If

            ' The active component may veto leaving, for example while it is being edited; it
            ' reports the veto through the same ByRef flag.
            mclsContextState.mifcAgtUIContainer.PrepareForExitOfCurrentUIComp(blnCancel)
            If blnCancel Then
                Exit Sub
            End If

            ' Resetting the remembered type and file type forces the next tree click after
            ' re-entry to resend the tab captions and tab visibility, because ProcessTreeNodeClick
            ' sends them only when these values change.
            mclsContextState.meCurrType = 0
            mclsContextState.meCurrFileType = 0

            Dim vntArgs() As Object
            Dim lngEvents() As Integer
            lngEvents = Nothing
            vntArgs = Nothing

            ' The application lock is held while both container areas are emptied and the
            ' context's tracking state is reset, so these steps run as one unit.
            Using clsLock As New CAppLock(mclsContextState.mifcAppContext)

                ' An empty prog id clears a container area; the body is cleared before the dialog.
                mclsContextState.mifcAgtUIContainer.InvokeUIComp("", lngEvents, vntArgs, Interop.AgtUIFramework.AgtUIContainerTypes.UIFW_CONTAINER_TYPE_BODY)
                mclsContextState.mifcAgtUIContainer.InvokeUIComp("", lngEvents, vntArgs, Interop.AgtUIFramework.AgtUIContainerTypes.UIFW_CONTAINER_TYPE_DIALOG)
                ' Clearing the current prog id and the previous node means the first click after
                ' re-entry is neither treated as a repeat of the last node nor skipped as an
                ' already shown component.
                mclsContextState.mstrCurrentProgId = ""
                mclsContextState.mnodPreviouslyClickedTreeNode = Nothing

                ' File id 0 makes the next click on any file node take the file-change branch in
                ' ProcessTreeNodeClick, which rebinds the RS manager and refreshes the save menu
                ' items.
                mclsContextState.CurrentFileId = 0
                ' DO NOT call SetChipImage(...) with What = 1, since it will
                ' cause a TreeView to rebuild. If this has already been done,
                ' the node which was active when leaving will not be restored. Keep
                ' in mind that InvokeUIComp("", ... ) will also rebuild the TreeView.
                ' Also, the argument forceRebuild is ignored in case 1
                mclsContextState.mifcAgtUIFWInteraction.ContextBar.SetChipImage(0, "")

                ' Resetting the node-click timer stops a queued click from being replayed after
                ' the context has been left.
                mclsContextState.ResetProcessNodeClickTimer()

                mclsContextState.mblnInContext = False

                ' Disables the features but keeps them registered; the next Enter only re-enables
                ' them.
                If Not m_clsRSManager Is Nothing Then
                    m_clsRSManager.SetClientEnabled(m_clsMethodFeatures, False)
                End If
            End Using
        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Called once when the framework shuts the context down; files are closed first, then the
    ''' framework objects are released.
    ''' </summary>
    Private Sub Interop_AgtUIFramework_IAgtUIContext_Terminate() Implements Interop.AgtUIFramework.IAgtUIContext.Terminate
        Try
            '****************************************************************************************
            '** Try to close all files. This will also call the Terminate method of active
            '** UI components.
            '****************************************************************************************
            mclsContextState.isTerminating = True
            ' Both flags are set before closing so that the close path knows it is a shutdown;
            ' m_blnTerminating makes ProcessCloseAllFiles skip its root-node click.
            m_blnTerminating = True
            ProcessCloseAllFiles()

            '****************************************************************************************
            '** Release assay objects
            '****************************************************************************************
            m_ifcAppContext = Nothing
            ' The feature list is cleared before the RS manager releases its DC and unregisters
            ' the object; the manager exists only if Enter ran at least once, hence the check.
            m_clsMethodFeatures.Clear()
            If Not m_clsRSManager Is Nothing Then
                m_clsRSManager.ReleaseDC()
                m_clsRSManager.UnRegister(m_clsMethodFeatures)
                m_clsRSManager = Nothing
            End If
            m_clsMethodFeatures = Nothing
        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Central dispatcher for framework events; args is passed ByRef because some events return
    ''' their answer in it.
    ''' </summary>
    Private Sub Interop_AgtUIFramework_IAgtUIContext_Update(ByVal lngEventType As Integer, ByRef args As Array) Implements Interop.AgtUIFramework.IAgtUIContext.Update
        Try
            Select Case lngEventType
                Case modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_MENU_ITEM_CLICKED
                    HandleMenuItemClick(args)
                Case modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_INFO_CHANGED
                    mclsContextState.OnSampleInfoChange()
                Case modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_DISPLAYMODE_CHANGED
                    mclsContextState.OnDisplayModeChange(CType(args(0), modAppConstants.AgtVespucciDisplayModeTypes))
                Case modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_CHANGED
                    ' The framework's sample index is zero-based while mlngCurrentSample is
                    ' one-based, hence the +1; for example args(0) = 0 selects sample 1. A second
                    ' element in args is passed on as True.
                    If args.Length = 2 Then
                        mclsContextState.OnSampleChange(args(0) + 1, True)
                    Else
                        mclsContextState.OnSampleChange(args(0) + 1, False)
                    End If
                Case modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SILENT_IMPORT
                    ' Silent import, print and export pass their arguments straight to the context
                    ' state without touching the tree or the tabs.
                    mclsContextState.SilentImport(args(0), args(1))
                Case modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SILENT_PRINT
                    mclsContextState.SilentPrint(args(0))
                Case modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SILENT_EXPORT
                    mclsContextState.SilentExport(args(0))
                Case modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_TAB_SWITCH
                    ' args(0) holds the current tab and args(1) the requested one; when
                    ' OnTabSwitch refuses, the requested tab is overwritten with the current one
                    ' so the framework stays where it was.
                    If Not OnTabSwitch(CShort(args(1))) Then
                        args(1) = args(0)
                    End If
                Case modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_WINDOWS_LIST
                    mclsContextState.SendWindowsList(args(0), args(1))
                Case modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_CURRENT_KEY
                    ' Query events: the answer is written back into args(0) for the caller to
                    ' read.
                    args(0) = mclsContextState.CurrentFileName
                Case modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_CURRENT_OBJECT
                    args(0) = mclsContextState.CurrentAssay
                Case modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_ADD_ASSAY_IN_METHOD_CONTEXT
                    ' Lets another context ask this one to show an assay by file name, opening it
                    ' first when needed.
                    AddSelectFileInContext(args(0))
                Case modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_EMERGENCY_USER_SWITCH
                    ProcessUserSwitch()
                Case modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_IS_DIRTY
                    args(0) = mclsContextState.IsContextDirty()
                Case modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_MSGBOX_OPEN
                    ' The tree is disabled while a framework message box is open and re-enabled
                    ' when it closes, so the user cannot click nodes behind the box.
                    treDataContext.Enabled = False
                Case modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_MSGBOX_CLOSE
                    treDataContext.Enabled = True
            End Select
        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the named assay when it is not yet open; otherwise simulates a click on its file node
    ''' "Root/&lt;fileId&gt;".
    ''' </summary>
    Private Sub AddSelectFileInContext(ByVal strFileName As String)
        '********************************************************************************
        '** Open the assay if it is not already open.
        '********************************************************************************
        Dim lngFileId As Integer

        ' LookupFileIdUsingFileName returns 0 when no open file has this name; real file ids are
        ' nonzero.
        lngFileId = mclsContextState.LookupFileIdUsingFileName(strFileName)
        '********************************************************************************
        '** Assay file has not been opened yet. Opening the file
        '********************************************************************************
        If lngFileId = 0 Then
            OpenFile(strFileName)
        Else
            ProcessTreeNodeClick(CContextState.FindNode(treDataContext, "Root/" & lngFileId))
        End If
    End Sub

    ''' <summary>
    ''' Runs when the context state's node-click timer fires; the stored node may be Nothing, in
    ''' which case nothing is replayed.
    ''' </summary>
    Private Sub mclsContextState_ProcessNodeClickTimer() Handles mclsContextState.ProcessNodeClickTimer

        Try
            If Not mclsContextState.mnodProcessClick Is Nothing Then
                ProcessTreeNodeClick(mclsContextState.mnodProcessClick)
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Event forwarders from the context state: each one calls the matching method here inside a
    ''' Try so that errors are shown instead of going back to the raising object.
    ''' </summary>
    Private Sub mclsContextState_ProcessTreeNodeClick(ByVal node As DevExpress.XtraTreeList.Nodes.TreeListNode) Handles mclsContextState.ProcessTreeNodeClick

        Try
            ProcessTreeNodeClick(node)
        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    Private Sub mclsContextState_InvokeUIComp(ByVal strProgID As String) Handles mclsContextState.InvokeUIComp
        Try
            InvokeUIComp(strProgID)
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the context state open a file with a ready-made assay object or in silent mode; see
    ''' OpenFile for how those arguments change the steps.
    ''' </summary>
    Private Sub mclsContextState_OpenFile(ByVal strFileName As String, ByVal blnReadOnly As Boolean, ByVal clsAssay As Interop.AgtAssayManagement.Assay, ByVal blnSilentMode As Boolean) Handles mclsContextState.OpenFile
        Try
            OpenFile(strFileName, blnReadOnly, clsAssay, blnSilentMode)
        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    Private Sub mclsContextState_UpdateFileBand() Handles mclsContextState.UpdateFileBand
        Try
            UpdateFileBand()
        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' args(0) carries the clicked menu id; for the named-file command args(1) carries the file
    ''' name. Ids not listed below are ignored.
    ''' </summary>
    Private Sub HandleMenuItemClick(ByRef args As Array)
        '***************************************************************************
        '** Sub Scope Variables
        '***************************************************************************
        Dim lngId As Integer
        Dim strFileName As String
        Dim clsDCTransaction As CDCTransactn

        '***************************************************************************
        '** Retrieve the Menu item to handle
        '***************************************************************************
        lngId = args(0)

        '***************************************************************************
        '** Handle Menu Items that pertain to Molecular File Operations
        '***************************************************************************
        Select Case lngId
            Case modAppConstants.AGT_UI_FW_MENU_ITEM_OPEN
                '***********************************************************************
                '** Open File
                '***********************************************************************
                ProcessOpenFile()
            Case modAppConstants.AGT_UI_FW_MENU_ITEM_SAVE
                '***********************************************************************
                '** Prompt for save of the current component
                '***********************************************************************
                mclsContextState.PromptForSaveOfCurrentUIComp()
            ' Save-as goes through the same prompt with its third flag set; only when it succeeds
            ' is the RS manager refreshed, which requires that Enter has already obtained it.
            Case modAppConstants.AGT_UI_FW_MENU_ITEM_SAVEAS
                '*****************************************************
                '** Save Upper Dirty Panel to file.
                '*****************************************************
                If mclsContextState.PromptForSaveOfCurrentUIComp("", False, True) Then
                    m_clsRSManager.Refresh()
                End If
            Case modAppConstants.AGT_UI_FW_MENU_ITEM_CLOSE
                '***********************************************************************
                '** Close Current File
                '***********************************************************************
                If Not mclsContextState.PromptForSaveOfCurrentUIComp("", True) Then
                    MessageBox.Show(mclsContextState.m_strErrMsgOnCancelChanges, "2100 Expert", _
                                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    mclsContextState.ProcessCloseFile(mclsContextState.CurrentFileName, False)
                End If
            Case modAppConstants.AGT_UI_FW_MENU_ITEM_ASSAYFILE
                '***********************************************************************
                '** Open the given file
                '***********************************************************************
                strFileName = args(1)
                ' Opening a file that is already open shows a notice instead; otherwise the user
                ' may be asked whether to open it read-only.
                If mclsContextState.LookupFileIdUsingFileName(strFileName) <> 0 Then
                    MessageBox.Show(String.Format("{0} is already open.", strFileName), "2100 Expert", _
                                                         MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    OpenFile(strFileName, DoOpenFileInReadOnlyMode(strFileName))
                End If
            Case modAppConstants.AGT_UI_FW_MENU_ITEM_CLOSEALL
                '*****************************************************
                '** Close all files
                '*****************************************************
                ProcessCloseAllFiles()
            Case modAppConstants.AGT_UI_FW_MENU_ITEM_IMPORT
                '*****************************************************
                '** Import a scan file
                '*****************************************************
                If (mclsContextState.mifcAppContext.IsSecureMode) Then
                    If (Not mclsContextState.PromptForSaveOfCurrentUIComp()) Then
                        MessageBox.Show(mclsContextState.m_strErrMsgOnCancelChanges, "2100 Expert", _
                                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If

                mclsContextState.ProcessImport(Interop.AgtDataContainer.FileTypeConstants.FILE_TYPE_ASSAY)
            Case modAppConstants.AGT_UI_FW_MENU_ITEM_PAGESETUP
                '*****************************************************
                '** Page Setup
                '*****************************************************
                mclsContextState.LaunchPageSetupDialog()
            Case modAppConstants.AGT_UI_FW_MENU_ITEM_PRINT
                If (mclsContextState.mifcAppContext.IsSecureMode) Then
                    If (Not mclsContextState.PromptForSaveOfCurrentUIComp()) Then
                        MessageBox.Show(mclsContextState.m_strErrMsgOnCancelChanges, "2100 Expert", _
                                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If
                mclsContextState.LaunchPrintDialog()
            Case modAppConstants.AGT_UI_FW_MENU_ITEM_EXPORT
                '*****************************************************
                '** Show export dialog
                '*****************************************************
                If Not (mclsContextState.PromptForSaveOfCurrentUIComp("", True)) Then
                    MessageBox.Show(mclsContextState.m_strErrMsgOnCancelChanges, "2100 Expert", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                Else
                    '  Commit any changes on current file
                    clsDCTransaction = mclsContextState.mcollOpenFiles(mclsContextState.CurrentFileId).DCTransaction
                    If Not clsDCTransaction Is Nothing Then
                        clsDCTransaction.Rollback()
                    End If

                    mclsContextState.LaunchExportDialog()
                    ' An implied commit was done on the Close under the MiscExportBefore()
                    ' method. Must begin a new transaction since the file is still open.
                    If Not clsDCTransaction Is Nothing Then
                        clsDCTransaction.Initialize(mclsContextState.CurrentAssay.AgtVespucciDC, Interop.AgtDataContainer.DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT)
                        clsDCTransaction.Begin(mclsContextState.mifcAppContext.IsSecureMode)
                    End If
                End If

            Case modAppConstants.AGT_UI_FW_MENU_ITEM_EXPORTTODB
                If (mclsContextState.mifcAppContext.IsSecureMode) Then
                    If (Not mclsContextState.PromptForSaveOfCurrentUIComp()) Then
                        MessageBox.Show(mclsContextState.m_strErrMsgOnCancelChanges, "2100 Expert", _
                                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If
                mclsContextState.ExportToDB()

            Case AGT_CONTEXT_MENU_ITEM_METHOD_PROPERTIES
                '*****************************************************
                '** Show method properties
                '*****************************************************
                If Not OnTabSwitch(METHOD_CONTEXT_TAB_METHOD_PROPERTIES) Then
                    Exit Sub
                Else
                    Dim vntArgs As Array

                    ' A zero-based one-element array here, unlike the one-based arrays that
                    ' InvokeUIComp passes to the container.
                    vntArgs = Array.CreateInstance(GetType(Object), 1)

                    vntArgs(0) = METHOD_CONTEXT_TAB_METHOD_PROPERTIES
                    mclsContextState.mifcAgtUIFramework.Update(modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SET_CURRENT_TAB, vntArgs)
                End If

            Case modAppConstants.AGT_UI_FW_MENU_ITEM_UNDO_SAVE

                ProcessUndoSave()

        End Select
    End Sub

    ''' <summary>
    ''' Makes the file commands visible when the context is entered; whether they are enabled is
    ''' decided separately by UpdateFileBand and ProcessTreeNodeClick.
    ''' </summary>
    Private Sub InitializeMenuForContext()
        With mclsContextState.mifcAgtUIFWInteraction.Menu
            .Visible(modAppConstants.AGT_UI_FW_MENU_ITEM_OPEN) = True
            .Visible(modAppConstants.AGT_UI_FW_MENU_ITEM_CLOSE) = True
            .Visible(modAppConstants.AGT_UI_FW_MENU_ITEM_CLOSEALL) = True
            .Visible(modAppConstants.AGT_UI_FW_MENU_ITEM_SAVE) = True
            .Visible(modAppConstants.AGT_UI_FW_MENU_ITEM_UNDO_SAVE) = True
            .Visible(modAppConstants.AGT_UI_FW_MENU_ITEM_SAVEAS) = True
            .Visible(modAppConstants.AGT_UI_FW_MENU_ITEM_IMPORT) = True
            .Visible(modAppConstants.AGT_UI_FW_MENU_ITEM_EXPORT) = True
            .Visible(modAppConstants.AGT_UI_FW_MENU_ITEM_PAGESETUP) = True
            .Visible(modAppConstants.AGT_UI_FW_MENU_ITEM_PRINT) = True
        End With
    End Sub

    ''' <summary>
    ''' Shows the component for a prog id in the body and picks the matching dialog component: empty
    ''' clears both areas, the HTML page clears the dialog, the data views get a chip image or
    ''' minigel dialog with sample and display mode events, and any other component gets a chip
    ''' image dialog before the body is set.
    ''' </summary>
    Private Sub InvokeUIComp(ByVal strProgID As String)
        Dim clsAssay As Interop.AgtDataContainer.IAgtVespucciDC
        ' The container takes one-based arrays of event ids and matching argument arrays; length 0
        ' means no events are delivered with the invocation.
        Dim vntArgs As Array = CreateOneBasedArray(GetType(Object), 0)
        Dim lngEvents As Array = CreateOneBasedArray(GetType(System.Int32), 0)
        Dim vntValue(0) As Object
        Dim clsChipset As Interop.AgtDataContainer.IChipset
        Dim strFullHtmlHelpPath As String

        strFullHtmlHelpPath = ""
        ' An empty prog id clears the dialog and then the body, leaving both areas empty.
        If Len(strProgID) = 0 Then
            mclsContextState.mifcAgtUIContainer.InvokeUIComp("", lngEvents, vntArgs, Interop.AgtUIFramework.AgtUIContainerTypes.UIFW_CONTAINER_TYPE_DIALOG)
            mclsContextState.mifcAgtUIContainer.InvokeUIComp("", lngEvents, vntArgs, Interop.AgtUIFramework.AgtUIContainerTypes.UIFW_CONTAINER_TYPE_BODY)
        ElseIf strProgID = "gartevia.agtdisplayhtml" Then
            mclsContextState.mifcAgtUIContainer.InvokeUIComp("", lngEvents, vntArgs, Interop.AgtUIFramework.AgtUIContainerTypes.UIFW_CONTAINER_TYPE_DIALOG)

            vntArgs = CreateOneBasedArray(GetType(Object), 1)
            mclsContextState.mclsAppRegistry.GetValue("InstallDirectory", strFullHtmlHelpPath)

            If (m_ifcAppContext.IsSecureMode) Then
                strFullHtmlHelpPath = strFullHtmlHelpPath & "\Configuration\Method_Context_Help_Page.htm"
            Else
                strFullHtmlHelpPath = strFullHtmlHelpPath & "\Configuration\Assay_Context_Help_Page.htm"
            End If

            lngEvents = CreateOneBasedArray(GetType(Int32), 1)
            lngEvents(1) = modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_DISPLAY_HTML_PAGE
            vntValue(0) = strFullHtmlHelpPath
            vntArgs(1) = VB6.CopyArray(vntValue)

            mclsContextState.mifcAgtUIContainer.InvokeUIComp(strProgID, lngEvents, vntArgs, Interop.AgtUIFramework.AgtUIContainerTypes.UIFW_CONTAINER_TYPE_BODY)
        ElseIf (strProgID = "agtuicompdotplot.agtdotplot" _
            Or strProgID = "agtuicomphistogram.agthistogram" _
            Or strProgID = "agtuicomprawdata.agtrawdata" _
            Or strProgID = "agtuicompgelcontrol.agtuicompgel" _
            Or strProgID = "agtuicompelectropherogram.agtuicompepg" _
            Or strProgID = "agtuicomprfui.agtrfui") Then
            '****************************************************************************************
            '** Check whether to show the minigel or not
            '****************************************************************************************
            clsAssay = mclsContextState.CurrentAssay

            ' The data-view components need an open assay, since its chipset decides between the
            ' cellular and molecular dialog component.
            clsChipset = clsAssay.Chipset

            '****************************************************************************************
            '** Allocate Arrays
            '****************************************************************************************
            vntArgs = CreateOneBasedArray(GetType(Object), 3)
            ' Three slots: sample changed, display mode changed and, for two components only, the
            ' comparison-context flag.
            lngEvents = CreateOneBasedArray(GetType(Int32), 3)

            '****************************************************************************************
            '** Initialize Sample Changed
            '****************************************************************************************
            lngEvents(1) = modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_CHANGED
            ' Converts the one-based current sample back to the zero-based index components use:
            ' sample 3 is sent as 2.
            vntValue(0) = mclsContextState.mlngCurrentSample - 1
            vntArgs(1) = VB6.CopyArray(vntValue)

            '****************************************************************************************
            '** Initialize Display Mode Changed
            '****************************************************************************************
            lngEvents(2) = modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_DISPLAYMODE_CHANGED
            vntValue(0) = mclsContextState.meCurrDisplayMode
            vntArgs(2) = VB6.CopyArray(vntValue)

            '****************************************************************************************
            '** IF electropherogram or file is cellular.
            '** Invoke the minigel in the dialog if it is not already present. Minigel will
            '** handle the dialog receiving the sample changed message.
            '****************************************************************************************
            If (strProgID = "agtuicompelectropherogram.agtuicompepg" And _
                clsChipset.FileType = Interop.AgtDataContainer.FileTypeConstants.FILE_TYPE_CELLULAR) Then
                ' A cellular electropherogram gets the minigel as its dialog, with the sample and
                ' display mode events; slot 3 is still empty at this point, since it is filled
                ' only after the dialog is invoked.
                mclsContextState.mifcAgtUIContainer.InvokeUIComp("agtuicompminigel.minigel", lngEvents, vntArgs, Interop.AgtUIFramework.AgtUIContainerTypes.UIFW_CONTAINER_TYPE_DIALOG)
            ElseIf (strProgID = "agtuicomprfui.agtrfui" And _
                clsChipset.FileType = Interop.AgtDataContainer.FileTypeConstants.FILE_TYPE_CELLULAR) Then
                ' A cellular result-flagging view also gets the minigel dialog, but the arrays are
                ' then set to Nothing so the body below is invoked with no events; the comparison
                ' step cannot index them because this prog id is not one of the two it handles.
                mclsContextState.mifcAgtUIContainer.InvokeUIComp("agtuicompminigel.minigel", lngEvents, vntArgs, Interop.AgtUIFramework.AgtUIContainerTypes.UIFW_CONTAINER_TYPE_DIALOG)
                'Clear out arg arrays since rfui has no dialog component
                lngEvents = Nothing
                vntArgs = Nothing
            Else
                '****************************************************************************************
                '** Invoke the chip image in the dialog. The image will also handle the sample and
                '** displaymode events. Do nothing if the chip image is already an active dialog
                '** component.
                '****************************************************************************************
                mclsContextState.mifcAgtUIContainer.InvokeUIComp("agtuicompchipimage.agtchipimage", lngEvents, vntArgs, Interop.AgtUIFramework.AgtUIContainerTypes.UIFW_CONTAINER_TYPE_DIALOG)
            End If

            '****************************************************************************************
            '** Initialize the Is Comparison Context Event for the dialog components
            '****************************************************************************************
            If (strProgID = "agtuicompelectropherogram.agtuicompepg" Or strProgID = "agtuicompgelcontrol.agtuicompgel") Then
                ' Only the electropherogram and gel components receive the comparison flag, set to
                ' False here; it is added after the dialog call, so only the body invocation
                ' carries it, and for the other views slot 3 stays empty.
                lngEvents(3) = modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_IS_COMPARISON_CONTEXT
                vntValue(0) = False
                vntArgs(3) = VB6.CopyArray(vntValue)
            End If

            '****************************************************************************************
            '** Invoke the body component
            '** Note that we are passing in the events for the sample and displaymode changed messages
            '** If the component is already active, no needless do while loop will occur.
            '****************************************************************************************
            mclsContextState.mifcAgtUIContainer.InvokeUIComp(strProgID, lngEvents, vntArgs, Interop.AgtUIFramework.AgtUIContainerTypes.UIFW_CONTAINER_TYPE_BODY)
        Else
            '****************************************************************************************
            '** Invoke the chip image UI component.
            '** This prevents the problem at call manager where the chipimage is not running in the
            '** quick view mode.
            '****************************************************************************************
            If Len(strProgID) <> 0 Then
                vntArgs = CreateOneBasedArray(GetType(Object), 1)
                lngEvents = CreateOneBasedArray(GetType(Int32), 1)
                lngEvents(1) = modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_CHANGED
                vntValue(0) = -1
                vntArgs(1) = VB6.CopyArray(vntValue)
                mclsContextState.mifcAgtUIContainer.InvokeUIComp("agtuicompchipimage.agtchipimage", lngEvents, vntArgs, Interop.AgtUIFramework.AgtUIContainerTypes.UIFW_CONTAINER_TYPE_DIALOG)
            End If
            '****************************************************************************************
            '****************************************************************************************
            vntArgs = CreateOneBasedArray(GetType(Object), 0)
            lngEvents = CreateOneBasedArray(GetType(Int32), 0)
            ' The log book takes a prepared info object, so it has its own invocation path.
            If strProgID = "agtuicomplogbook.agtlogbook" Then
                InvokeUICompLogbook()
            Else
                mclsContextState.mifcAgtUIContainer.InvokeUIComp(strProgID, lngEvents, vntArgs, Interop.AgtUIFramework.AgtUIContainerTypes.UIFW_CONTAINER_TYPE_BODY)
            End If
        End If

        ' make sure tool bars is setup properly
        UpdateContextToolBarInUIFramework(strProgID)

        ' Recorded last, after the toolbar update; OnTabSwitch and ProcessTreeNodeClick compare
        ' against this value to skip re-invoking the component already shown.
        mclsContextState.mstrCurrentProgId = strProgID
    End Sub

    ''' <summary>
    ''' Builds the info object the log book component receives through its single event slot: the
    ''' help file always, and in secure mode the assay's audit trail and signature log as well.
    ''' </summary>
    Private Sub InvokeUICompLogbook()
        Dim vntValue(0) As Object
        Dim clsAssay As Interop.AgtDataContainer.IAgtVespucciDC
        Dim vntArgs As Array
        Dim lngEvents As Array = CreateOneBasedArray(GetType(System.Int32), 1)
        Dim objAuditTrail As Interop.msxml4.IXMLDOMNode
        Dim objAUInfo As Interop.ObvaLin.AgtUICompLogBookInfo
        Dim objSignatureLog As Interop.msxml4.IXMLDOMNode
        Dim objDCVerInfo As Interop.ObvaLin.DCVersionInfo

        vntArgs = CreateOneBasedArray(GetType(Object), 1)
        '****************************************************************************************
        '** Initialize Display Mode Changed
        '****************************************************************************************
        lngEvents(1) = modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_DISPLAYMODE_CHANGED
        ' The current assay must be set; the log book reads its data container for the audit trail
        ' and signature log.
        clsAssay = mclsContextState.CurrentAssay.AgtVespucciDC
        objAUInfo = New Interop.ObvaLin.AgtUICompLogBookInfo
        objAUInfo.HelpFile = HtmlHelpControl1.HelpFile
        ' Outside secure mode neither log is attached, so the log book receives only the help
        ' file.
        If m_ifcAppContext.IsSecureMode Then
            objDCVerInfo = New Interop.ObvaLin.DCVersionInfo
            objAuditTrail = objDCVerInfo.GetAuditTrail(clsAssay, Interop.ObvaLin.DC_TYPE.DC_TYPE_UNKNOWN)
            objAUInfo.SetAuditTrail("Audit Trail", modAppConstants.IDH_LOGBOOK_GENERAL, objAuditTrail)
            objSignatureLog = objDCVerInfo.GetSignatureLog(clsAssay, Interop.ObvaLin.DC_TYPE.DC_TYPE_UNKNOWN)
            objAUInfo.SetSignatureLog("Signature Log", modAppConstants.IDH_LOGBOOK_GENERAL, objSignatureLog)
        End If
        vntValue(0) = objAUInfo
        vntArgs(1) = VB6.CopyArray(vntValue)

        mclsContextState.mifcAgtUIContainer.InvokeUIComp("agtuicomplogbook.agtlogbook", lngEvents, vntArgs, Interop.AgtUIFramework.AgtUIContainerTypes.UIFW_CONTAINER_TYPE_BODY)
    End Sub

    ''' <summary>
    ''' Returns True only after a component has been invoked for the tab; every early exit leaves
    ''' the default False, which makes Update put the previous tab back into args(1).
    ''' </summary>
    Private Function OnTabSwitch(ByVal lngTabId As Integer) As Boolean
        On Error GoTo ErrHandler

        '********************************************************************************
        '** Valid assay open check
        '********************************************************************************
        If (mclsContextState.mifcAppContext.IsSecureMode And Not mclsContextState.CurrentAssay Is Nothing) Then
            ' In secure mode with an open assay the user must save or discard the current
            ' component first; a cancel refuses the switch.
            If Not (mclsContextState.PromptForSaveOfCurrentUIComp) Then
                Exit Function
            End If
        End If

        '********************************************************************************
        '** Check if conponent is in edit mode or not
        '********************************************************************************
        Dim blnCancelled As Boolean
        ' The active component can veto leaving, for example while it is in edit mode.
        mclsContextState.mifcAgtUIContainer.PrepareForExitOfCurrentUIComp(blnCancelled)
        If (blnCancelled = True) Then
            Exit Function
        End If

        '****************************************************************************************
        '** Invoke the UI component
        '****************************************************************************************
        Dim strNodeKey As String
        Dim strProgID As String

        ' An unmapped tab gives an empty prog id; that still proceeds unless the current prog id
        ' is also empty.
        strProgID = TabIdToProgId(lngTabId)

        ' Asking for the tab whose component is already shown exits without action and returns
        ' False.
        If StrComp(strProgID, mclsContextState.mstrCurrentProgId) = 0 Then
            Exit Function
        End If

        ' The node to focus starts as the current file's node, for example "Root/5".
        strNodeKey = String.Format("{0}/{1}", "Root", CStr(mclsContextState.CurrentFileId))

        ' For assay properties, and for any tab not listed here, the prog id becomes the default
        ' for the current file type and the node key moves down to a window node: grid mode gives
        ' "Root/5/0", single mode on sample 2 gives "Root/5/2".
        If lngTabId <> METHOD_CONTEXT_TAB_METHOD_PROPERTIES _
            And lngTabId <> METHOD_CONTEXT_TAB_CHIP_SUMMARY _
            And lngTabId <> METHOD_CONTEXT_TAB_MOL_RFUI _
            And lngTabId <> METHOD_CONTEXT_TAB_LOGBOOK Then
            '****************************************************************************************
            '** Assay Properties or Chip Image was selected. The specific assay UIComponent
            '** should be activated.
            '** First, set the dialog/body default UIComp.
            '************************************************************
            If mclsContextState.meCurrType = Interop.AgtDataContainer.TypeConstants.TYPE_CA Then
                mclsContextState.mstrDefaultUICompProgIdForCellularFile = strProgID
            ElseIf mclsContextState.meCurrType = Interop.AgtDataContainer.TypeConstants.TYPE_MO Then
                mclsContextState.mstrDefaultUICompProgIdForMolecularFile = strProgID
            End If

            If mclsContextState.meCurrDisplayMode = modAppConstants.AgtVespucciDisplayModeTypes.UIFW_DISPLAY_MODE_GRID Then
                strNodeKey = String.Format("{0}/0", strNodeKey)
            Else
                strNodeKey = String.Format("{0}/{1}", strNodeKey, CStr(mclsContextState.mlngCurrentSample))
            End If
        End If

        ' The node is stored as the previous click before the tree focus moves, so if moving the
        ' focus leads to ProcessTreeNodeClick for this node, the key matches and that click is
        ' skipped.
        Using clsAppLock As New CAppLock(mclsContextState.mifcAppContext)
            mclsContextState.mnodPreviouslyClickedTreeNode = CContextState.FindNode(treDataContext, strNodeKey)
            treDataContext.MakeNodeVisible(CContextState.FindNode(treDataContext, strNodeKey))
            treDataContext.FocusedNode = CContextState.FindNode(treDataContext, strNodeKey)
            '****************************************************************************************
            '** Invoke the UIComp.
            '****************************************************************************************
            InvokeUIComp(strProgID)

            '****************************************************************************************
            '** This is needed to set the current Display Mode. If the prior Display Mode was
            '** Grid Display,when the UI comps are either present or invoked it will ensure that the latest
            '** Display Mode is set
            '****************************************************************************************
            Dim vntArgs(0) As Object

            ' Only the assay-properties tab gets an extra display-mode notice, so it reflects a
            ' grid or single mode set while another component was shown.
            If lngTabId = METHOD_CONTEXT_TAB_ASSAY_PROPERTIES Then
                vntArgs(0) = mclsContextState.meCurrDisplayMode
                mclsContextState.mifcAgtUIContainer.NotifyUIComp(mclsContextState.ContextCookie, modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_DISPLAYMODE_CHANGED, vntArgs)
            End If

            ' The chip image in the context bar follows the node that was focused above.
            mclsContextState.UpdateChipImageForNode(strNodeKey)
            OnTabSwitch = True
        End Using
        Exit Function

' Error 35601 refuses the switch silently; any other error is shown with its number, description
' and source, and the function still returns False.
ErrHandler:
        '********************************************************************************
        '** Disable user selected invalid tab from gaining focus
        '********************************************************************************
        If Err.Number = 35601 Then
            OnTabSwitch = False
        Else
            MessageBox.Show( _
                String.Format("Error in procedure OnTabSwitch of User Control CtrMethodContext{0}" & _
                 "The error code was: {1}{0}" & _
                 "The error description was: {2}{0}" & _
                 "The source of error was: {3}", _
                ControlChars.CrLf, Err.Number, _
                Err.Description, Err.Source), _
            "2100 Expert", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Function

    ''' <summary>
    ''' Opens an assay file and adds it to the context: checks the extension and duplicates, creates
    ''' and opens the assay unless one is supplied, begins its transaction, adds it to the open-file
    ''' collection and the tree, and, unless silent, binds it to the RS manager and selects it.
    ''' </summary>
    Private Sub OpenFile(ByVal strFileName As String, Optional ByVal blnReadOnly As Boolean = False, Optional ByVal clsAssay As Interop.AgtAssayManagement.Assay = Nothing, Optional ByVal blnSilentMode As Boolean = False)
        On Error GoTo ErrorExit

        Dim clsVespucciDC As Interop.AgtDataContainer.IAgtVespucciDC
        Dim clsFileInfo As CFileInfo
        Dim lngFileId As Integer
        Dim strPath As String
        Dim vntValue As Object
        Dim strExt As String

        strExt = GetFileExtension(strFileName)

        ' Only files with the extension "xsy", compared without regard to case, are accepted;
        ' anything else gets a message and is not opened.
        If StrComp(strExt, "xsy", CompareMethod.Text) <> 0 Then
            mclsContextState.mifcAppContext.Msgbox(String.Format("{0}{1}The specified file cannot be opened.", strFileName, Environment.NewLine), "", Interop.AgtUIFramework.AgtMsgBoxStyle.vbExclamation)
            Exit Sub
        End If

        Using myHourglass As New Hourglass
            '****************************************************************************************
            '** If the assay is already open, bail out now
            '****************************************************************************************
            If mclsContextState.LookupFileIdUsingFileName(strFileName) <> 0 Then
                MessageBox.Show(String.Format("{0} is already open.", strFileName), "2100 Expert", _
                                     MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            '****************************************************************************************
            '** Get the appropriate path
            '****************************************************************************************
            vntValue = Nothing

            ' A caller-supplied assay is used as given, without setting the save path, opening the
            ' file or checking it for outside changes.
            If clsAssay Is Nothing Then
                '****************************************************************************************
                '** Create assay object here
                '****************************************************************************************
                clsAssay = New Interop.AgtAssayManagement.Assay

                clsAssay.SetSDAL(mclsContextState.mifcAppContext.SDAL)
                Dim strCurrentUserID As String
                ' The current user id is the logged-on user's id in secure mode and empty
                ' otherwise.
                strCurrentUserID = IIf(m_ifcAppContext.IsSecureMode, mclsContextState.mifcAppContext.CurrentUserInfo.UserID, "")
                clsAssay.SetCurrentUserID(strCurrentUserID)
                clsAssay.AppVersion = mclsContextState.mifcAppContext.AppVersion

                clsVespucciDC = clsAssay

                ' The default save path is the secure area root plus "\Method" in secure mode, or
                ' the install directory plus "\Assays" otherwise; when the base path is empty no
                ' default is set.
                If mclsContextState.mifcAppContext.IsSecureMode Then
                    '****************************************************************************************
                    '** SEC: look-up from Cab Config
                    '****************************************************************************************

                    strPath = mclsContextState.mifcAppContext.SecCabConfig.SecuredAreaRootDir
                    If Len(strPath) Then
                        clsVespucciDC.DefaultSavePath = strPath & "\" & "Method"
                    End If
                Else
                    '****************************************************************************************
                    '** Non-SEC: look-up from Registry
                    '****************************************************************************************

                    mclsContextState.mclsAppRegistry.GetValue("InstallDirectory", vntValue)
                    ' The trailing separator is removed first so joining with "\" does not double
                    ' it.
                    strPath = CContextState.RemoveTrailingSlash(vntValue)
                    If Len(strPath) Then
                        clsVespucciDC.DefaultSavePath = strPath & "\" & "Assays"
                    End If
                End If

                ' A file with the read-only flag is always opened read-only, whatever the caller
                ' passed.
                If HasReadOnlyFlag(strFileName) Then
                    blnReadOnly = True
                End If
                '****************************************************************************************
                '** Open the file
                '****************************************************************************************
                clsVespucciDC.Open(strFileName, blnReadOnly)

                '******************************************************************************************
                '** Sanity check for manipulated file here. If file manipulated but we can apply note then 
                '** allow effect open.Only when we cannot apply note, do we have to give error.
                '******************************************************************************************
                If clsVespucciDC.IsFileModified Then
                    ' A file changed outside the program is refused unless the common features
                    ' allow opening manipulated files; in that case the open continues normally.
                    If Not mclsContextState.mifcAppContext.CommonFeatures.CanOpenManipulatedFile Then
                        MessageBox.Show("Unable to open file because it was modified externally.", "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        clsAssay = Nothing
                        Exit Sub
                    End If
                End If
            Else
                clsVespucciDC = clsAssay
            End If

            Using clsLock As New CAppLock(mclsContextState.mifcAppContext)
                '****************************************************************************************
                '** Create file info object and initialize it
                '****************************************************************************************
                lngFileId = mclsContextState.GenerateUniqueFileId
                clsFileInfo = New CFileInfo With {.Name = strFileName, .Assay = clsAssay}
                ' Since the file is opened, initialize the transaction for the file
                With clsFileInfo
                    ' The transaction is begun as soon as the file is open, so later rollbacks
                    ' from undo save, the close dialog or a user switch return to this state.
                    .DCTransaction.Initialize(clsVespucciDC, Interop.AgtDataContainer.DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT)
                    .DCTransaction.Begin(m_ifcAppContext.IsSecureMode)
                    '****************************************************************************************
                    '** Add it to the collection
                    '****************************************************************************************
                    mclsContextState.mcollOpenFiles.Add(lngFileId, clsFileInfo)
                    '****************************************************************************************
                    '** Create tree view node(s). Expand root node if it is not a silent open file scenario.
                    '** Inserting Root/0 and expanding the root node in silent mode leads to opening up
                    '** all the open files.
                    '****************************************************************************************
                    mclsContextState.CreateTreeView(clsAssay, strFileName, lngFileId, Not blnSilentMode)
                End With
                '****************************************************************************************
                '** Set the RSM if it is not in silent mode. This being the second file loaded brings
                '** the sequence of loading the file and updating recent file list. Updating recent
                '** file list should be the last step in opening file.
                '****************************************************************************************
                If Not blnSilentMode Then
                    If Not m_clsRSManager Is Nothing Then
                        ' The RS manager is deactivated while its data container is swapped and
                        ' reactivated after; m_lFileIDInRSM records which file it now serves.
                        m_clsRSManager.Active = False
                        m_clsRSManager.SetDC(clsVespucciDC)
                        m_clsRSManager.Active = True
                        mclsContextState.m_lFileIDInRSM = lngFileId
                    End If

                    mclsContextState.meCurrDisplayMode = modAppConstants.AgtVespucciDisplayModeTypes.UIFW_DISPLAY_MODE_GRID
                    ' The current sample is the first sample key of the first file of the first
                    ' chip plus one; a first key of 0 gives sample 1.
                    mclsContextState.mlngCurrentSample = clsVespucciDC.Chipset.Chips.First().Files.First().Samples.Keys()(0) + 1
                    '****************************************************************************************
                    '** Select the root node. The OnTreeViewNodeClick event will be fired automatically.
                    '** The Onclick will expand the root node on a silent open file scenario. USe of old.
                    '** Not setting the current file id to 0 helps it.
                    '****************************************************************************************
                    ProcessTreeNodeClick(treDataContext.FocusedNode)
                    '****************************************************************************************
                    '** If opening the 1st file then enable save Current File menu item
                    '****************************************************************************************
                    If mclsContextState.mcollOpenFiles.Count <> 0 Then
                        ' Once a file is open the Windows menu is enabled; Enter applies the same
                        ' rule when it re-enters the context.
                        mclsContextState.mifcAgtUIFWInteraction.Menu.Enable(modAppConstants.AGT_UI_FW_MENU_WINDOWS) = True
                    End If
                Else
                    ' This variable cleared to zero indicated that when a file is closed and operation attempts to 
                    ' canceled , the focus reverts to another node. This needs to be cleared when a silent open file
                    ' occurs for the silent open file operation to proceed correctly. Note that the CurrentFileId
                    ' variable is initialized whenever a silent file is opened.
                    mclsContextState.CurrentFileId = 0
                End If

                ' Added to the recent-file list last, after the tree and RS manager are set up;
                ' the final flag is the reverse of silent mode.
                mclsContextState.AddToRecentFileList(modAppConstants.AGT_UI_FW_MENU_ITEM_RECENTFILE1, "RecentAssay", 5, strFileName, Not blnSilentMode)
            End Using
        End Using

        Exit Sub
ErrorExit:
        ' Error -2147481544 resumes at the next statement so the open continues; any other error
        ' is shown with its description and ends the open.
        If Err.Number = -2147481544 Then
            Resume Next
        End If
        MessageBox.Show(Err.Description, "2100 Expert", _
                                             MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    '******************************************************************************
    '** Close all open files.
    '** Returns TRUE if the user answered "YES" or "NO" to save changes.
    '** Returns FALSE if the user answered "CANCEL" to save changes.
    '******************************************************************************
    Private Function ProcessCloseAllFiles() As Boolean
        Dim clsFileInfo As CFileInfo
        Dim arrFiles() As String
        Dim lngIndex As Integer
        Dim strFileName As String

        ProcessCloseAllFiles = True
        '****************************************************************************************
        '** Currently open dialog component may be a UIComp that has been edited and not yet saved.
        '** For example, the user has changed zscore threshold value for the log2 ratio dotplot.
        '** Ask the user if he wants to save it.
        '****************************************************************************************
        ' Outside secure mode the save-all dialog below offers every changed file, the current one too.
        If mclsContextState.mifcAppContext.IsSecureMode AndAlso Not mclsContextState.PromptForSaveOfCurrentUIComp(, True) Then
            MessageBox.Show(mclsContextState.m_strErrMsgOnCancelChanges, "2100 Expert", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Function
        End If

        ' Outside secure mode the save-all dialog runs instead; a cancel there leaves every file
        ' open.
        If Not mclsContextState.mifcAppContext.IsSecureMode AndAlso Not ProcessSaveAllFiles() Then
            Exit Function
        End If
        Using myHourglass As New Hourglass
            '****************************************************************************************
            '** Exit if there are no open files!
            '****************************************************************************************

            If mclsContextState.mcollOpenFiles.Count = 0 Then
                ' With nothing open there is nothing to close; the function returns True.
                Exit Function
            End If
            '****************************************************************************************
            '** Create array of filenames
            '****************************************************************************************
            ReDim arrFiles(mclsContextState.mcollOpenFiles.Count - 1)

            ' Names are copied into an array first so the close loop does not enumerate
            ' mcollOpenFiles while files are being closed.
            ReDim arrFiles(mclsContextState.mcollOpenFiles.Count - 1)
            lngIndex = 0
            For Each clsFileInfo In mclsContextState.mcollOpenFiles.Values
                arrFiles(lngIndex) = clsFileInfo.Name
                lngIndex = lngIndex + 1
            Next

            Using clsLock As New CAppLock(mclsContextState.mifcAppContext)
                '****************************************************************************************
                '** Fire a tree node click on the Root to set the active chip image in the context bar.
                '** The OnFileChange message on the chip image , which releases the lock on this file
                '** may not be fired otherwise due to absence of a tree node click on a "valid"
                '** file entry.
                '****************************************************************************************
                If Not m_blnTerminating Then
                    ' The root click is skipped during Terminate, when the tree and framework are
                    ' being torn down.
                    ProcessTreeNodeClick(treDataContext.Nodes(0))
                End If

                '****************************************************************************************
                '** Close all open files
                '****************************************************************************************
                For Each strFileName In arrFiles
                    ' Each file is closed by name with the second flag set.
                    mclsContextState.ProcessCloseFile(strFileName, True)
                Next

            End Using
        End Using

    End Function

    '******************************************************************************
    '** Save all files to the disk and does not deselect the node. Returns False
    '** if at least one save failed or user canceled
    '******************************************************************************
    Private Function ProcessSaveAllFiles() As Boolean
        Dim clsFileInfo As CFileInfo
        Dim arrFiles() As String
        Dim lngIndex As Integer
        Dim lngNewSize As Integer
        Dim lngFileId As Integer
        Dim dlgClose As frmClose
        Dim lngResult As System.Windows.Forms.DialogResult

        ProcessSaveAllFiles = True
        ' No open files means nothing to save, and the function returns True.
        If mclsContextState.mcollOpenFiles.Count = 0 Then Exit Function

        ' create array of dirty files
        ReDim arrFiles(mclsContextState.mcollOpenFiles.Count - 1)

        lngIndex = 0
        ' Only dirty files are collected; with 4 open and 2 dirty the array is trimmed to 2
        ' entries below.
        For Each clsFileInfo In mclsContextState.mcollOpenFiles.Values
            If mclsContextState.IsFileDirty(clsFileInfo.Name) Then
                arrFiles(lngIndex) = clsFileInfo.Name
                lngIndex = lngIndex + 1
            End If
        Next

        ' When no file is dirty the dialog is not shown at all and the function returns True.
        If lngIndex = 0 Then Exit Function

        ReDim Preserve arrFiles(lngIndex - 1)

        dlgClose = New frmClose
        dlgClose.HelpFile = HtmlHelpControl1.HelpFile
        dlgClose.Initialize(arrFiles)
        ' The modal dialog returns its answer through UserResponse; DoEvents lets pending window
        ' messages run before that answer is read.
        dlgClose.ShowDialog()
        System.Windows.Forms.Application.DoEvents()

        lngResult = dlgClose.UserResponse

        ' Yes saves each file the user left selected in the dialog; GetSelectedFiles replaces
        ' arrFiles and gives the count.
        If lngResult = System.Windows.Forms.DialogResult.Yes Then
            dlgClose.GetSelectedFiles(lngNewSize, arrFiles)
            For lngIndex = 0 To lngNewSize - 1
                mclsContextState.ProcessSaveFile(arrFiles(lngIndex))
            Next
        ElseIf lngResult = System.Windows.Forms.DialogResult.No Then
            ' No discards changes on each selected file that is still open by rolling back its
            ' transaction.
            dlgClose.GetSelectedFiles(lngNewSize, arrFiles)
            For lngIndex = 0 To lngNewSize - 1
                lngFileId = mclsContextState.LookupFileIdUsingFileName(arrFiles(lngIndex))
                If lngFileId <> 0 Then
                    mclsContextState.RollbackChanges(lngFileId)
                End If
            Next
            ProcessSaveAllFiles = True
        Else
            ' Any other answer counts as cancel and returns False, which keeps Leave and Close All
            ' from going ahead.
            ProcessSaveAllFiles = False
        End If
        ' The dialog is disposed on every path that reaches the dialog.
        dlgClose.Dispose()
    End Function

    '******************************************************************************
    '** ProcessTreeNodeClick
    '******************************************************************************
    Private Sub ProcessTreeNodeClick(ByVal node As DevExpress.XtraTreeList.Nodes.TreeListNode)
        On Error GoTo ErrorHandler

        '********************************************************************************
        '** Don't do anything if you are exiting context. This would fix the problems
        '** happening because of the diff of odm/mouse interactions
        '********************************************************************************/
        Dim clsAssay As Interop.AgtDataContainer.IAgtVespucciDC
        Dim clsChipset As Interop.AgtDataContainer.IChipset
        Dim vntArrValues As Array
        Dim vntTabValues As Array
        Dim lngFileType As Interop.AgtDataContainer.FileTypeConstants
        Dim lngType As Interop.AgtDataContainer.TypeConstants
        Dim lngClass As Interop.AgtDataContainer.ClassConstants
        Dim blnSameFile, blnCancel, blnSameNode As Boolean
        Dim nodTemp As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim strProgID As String
        Dim arrSplitCurrent() As String
        Dim arrSplitPrevious() As String
        Dim vntArgs() As Object
        Dim arrParsedNodeKey() As String
        Dim vntArgument As Array
        Dim retTypeToSet As Boolean = True

        ' The whole click runs under the application lock, released when the Using block ends on
        ' any exit.
        Using clsLock As New CAppLock(mclsContextState.mifcAppContext)

            ' Re-entrancy guard: a click that arrives while another is being processed only puts
            ' the focus back on the previous node, or the root if there is none, and does nothing
            ' else.
            If mclsContextState.mblnIsNodeClickIgnore Then
                If Not mclsContextState.mnodPreviouslyClickedTreeNode Is Nothing Then
                    nodTemp = mclsContextState.mnodPreviouslyClickedTreeNode
                Else
                    nodTemp = treDataContext.Nodes(0)
                End If
                treDataContext.FocusedNode = nodTemp
                Exit Sub
            End If

            ' Set for the duration of the click; every exit below, including the error handler,
            ' clears it again so later clicks are not ignored.
            mclsContextState.mblnIsNodeClickIgnore = True

            '********************************************************************************
            '** Find out if user clicked on the same node as previous clicked node.
            '********************************************************************************
            If Not mclsContextState.mnodPreviouslyClickedTreeNode Is Nothing Then
                ' Column 1 of a node holds its key; clicking the node already shown does nothing.
                If StrComp(mclsContextState.mnodPreviouslyClickedTreeNode(1), node(1), CompareMethod.Text) = 0 Then
                    mclsContextState.mblnIsNodeClickIgnore = False
                    Exit Sub
                Else
                    ' Two window nodes belong to the same file when both keys have three parts
                    ' with equal first two parts, for example "Root/5/0" and "Root/5/3".
                    arrSplitCurrent = Split(node(1), "/", -1, CompareMethod.Text)
                    arrSplitPrevious = Split(mclsContextState.mnodPreviouslyClickedTreeNode(1), "/", -1, CompareMethod.Text)
                    If UBound(arrSplitCurrent) = 2 And UBound(arrSplitPrevious) = 2 Then
                        If StrComp(arrSplitCurrent(0), arrSplitPrevious(0), CompareMethod.Text) = 0 _
                            And StrComp(arrSplitCurrent(1), arrSplitPrevious(1), CompareMethod.Text) = 0 Then
                            blnSameFile = True
                        End If
                    End If
                End If
            End If

            '********************************************************************************
            '** If new file is clicked then save the UI comp data or cancel operating on it.
            '********************************************************************************
            If Not blnSameFile Then
                ' Leaving a file in secure mode requires saving or discarding the current
                ' component; on cancel the focus goes back to the previous node.
                If Not mclsContextState.CurrentAssay Is Nothing AndAlso mclsContextState.mifcAppContext.IsSecureMode AndAlso Not mclsContextState.PromptForSaveOfCurrentUIComp() Then
                    mclsContextState.mblnIsNodeClickIgnore = False
                    treDataContext.FocusedNode = mclsContextState.mnodPreviouslyClickedTreeNode
                    Exit Sub
                End If
                ' The active component can also veto leaving; the focus reverts the same way.
                mclsContextState.mifcAgtUIContainer.PrepareForExitOfCurrentUIComp(blnCancel)
                If (blnCancel = True) Then
                    mclsContextState.mblnIsNodeClickIgnore = False
                    treDataContext.FocusedNode = mclsContextState.mnodPreviouslyClickedTreeNode
                    Exit Sub
                End If
            End If

            ' The clicked node becomes both the focused node and the remembered previous node
            ' before any component is invoked.
            treDataContext.FocusedNode = node
            mclsContextState.mnodPreviouslyClickedTreeNode = node

            ' The root node shows the HTML help page, clears the current file and empties the chip
            ' image in the context bar.
            If StrComp(node(1), "Root", CompareMethod.Text) = 0 Then
                InvokeUIComp("gartevia.agtdisplayhtml")

                mclsContextState.CurrentFileId = 0
                mclsContextState.mifcAgtUIFWInteraction.ContextBar.SetChipImage(0, "")
                mclsContextState.mblnIsNodeClickIgnore = False
                Exit Sub
            End If

            '********************************************************************************
            '** Split NodeId, find file id and category
            '********************************************************************************
            arrParsedNodeKey = Split(node(1), "/", -1, CompareMethod.Text)

            '****************************************************************************************
            '** Activate steps that deal with file changes ONLY IF the
            '** user clicks on a node belonging to another file
            '****************************************************************************************

            If mclsContextState.CurrentFileId <> CInt(arrParsedNodeKey(1)) Then
                ' Set only when the click moves to a different file, which later forces the
                ' component to be invoked again instead of only notified.
                blnSameNode = True

                mclsContextState.CurrentFileId = CInt(arrParsedNodeKey(1))

                Dim ifcCurrentAssay As Interop.AgtDataContainer.IAgtVespucciDC
                ifcCurrentAssay = mclsContextState.CurrentAssay
                ' A new file starts on the first sample of its first chip's first file, converted
                ' to one-based.
                mclsContextState.mlngCurrentSample = ifcCurrentAssay.Chipset.Chips.First().Files.First().Samples.Keys()(0) + 1

                With mclsContextState.mifcAgtUIFWInteraction.Menu
                    ' Save and undo save are enabled only while the new current file has unsaved
                    ' changes.
                    .Enable(modAppConstants.AGT_UI_FW_MENU_ITEM_SAVE) = retTypeToSet And mclsContextState.IsFileDirty(mclsContextState.CurrentFileName)
                    .Enable(modAppConstants.AGT_UI_FW_MENU_ITEM_UNDO_SAVE) = retTypeToSet And mclsContextState.IsFileDirty(mclsContextState.CurrentFileName)
                End With

                ' This is to update the current file on the agtOLAP for the merge tool bar
                vntArgument = Array.CreateInstance(GetType(Object), 2)
                ' Two flags sent with the comparison-context mode event; the first is False and
                ' the second True.
                vntArgument(0) = False
                vntArgument(1) = True
                mclsContextState.mifcAppContext.Update(mclsContextState.ContextCookie, modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SET_COMPARISON_CONTEXT_MODE, vntArgument)

                '****************************************************************************************
                '** NOTE: If the chip associated with the clicked node is in the undo cache
                '** (i.e. Import operated on this window), then the SetDC here removes all
                '** undoable information.
                '****************************************************************************************
                m_clsRSManager.Active = False
                ' The RS manager is switched to the newly current file, deactivated while its data
                ' container is swapped.
                m_clsRSManager.SetDC(ifcCurrentAssay)
                m_clsRSManager.Active = True
                mclsContextState.m_lFileIDInRSM = mclsContextState.CurrentFileId

            End If

            '****************************************************************************************
            '** Check if Minigel supported for file
            '****************************************************************************************
            clsAssay = mclsContextState.CurrentAssay
            ' File type, assay type and class come from the chipset and its first chip's assay
            ' header.
            clsChipset = clsAssay.Chipset

            lngFileType = clsChipset.FileType
            lngType = clsChipset.Chips.First().AssayHeader.Type
            lngClass = clsChipset.Chips.First().AssayHeader.Class

            '****************************************************************************************
            '** Update tabbed dialog back if need to.
            '****************************************************************************************
            If Not (lngType = mclsContextState.meCurrType And lngFileType = mclsContextState.meCurrFileType And lngClass = mclsContextState.meCurrClass) Then
                ' Tab captions and tab visibility are resent only when type, file type or class
                ' differ from the last file shown.
                mclsContextState.meCurrFileType = lngFileType
                mclsContextState.meCurrType = lngType
                mclsContextState.meCurrClass = lngClass

                vntArrValues = Array.CreateInstance(GetType(Object), 1)

                If mclsContextState.meCurrType = Interop.AgtDataContainer.TypeConstants.TYPE_CA Then
                    vntArrValues(0) = METHOD_CONTEXT_TAB_CAPTION_CELL
                    mclsContextState.mifcAgtUIFramework.Update(modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SET_TAB_CAPTION, vntArrValues)

                    vntArrValues(0) = METHOD_CONTEXT_TAB_CELL_DUMMY
                    mclsContextState.mifcAgtUIFramework.Update(modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_HIDE_TAB, vntArrValues)
                ElseIf mclsContextState.meCurrType = Interop.AgtDataContainer.TypeConstants.TYPE_MO Then
                    ' Molecular files of the 2500 expert class get the caption set with "Patient
                    ' Summary" as the third tab.
                    If lngClass = Interop.AgtDataContainer.ClassConstants.clsAssay2500AutoExpert Then
                        vntArrValues(0) = METHOD_CONTEXT_TAB_CAPTION_MOLECULAR_2500_EXPERT
                        mclsContextState.mifcAgtUIFramework.Update(modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SET_TAB_CAPTION, vntArrValues)
                    Else
                        vntArrValues(0) = METHOD_CONTEXT_TAB_CAPTION_MOLECULAR
                        mclsContextState.mifcAgtUIFramework.Update(modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SET_TAB_CAPTION, vntArrValues)
                    End If

                    ' Molecular files show tab 3 for result flagging; cellular files hide the same
                    ' slot above.
                    vntArrValues(0) = METHOD_CONTEXT_TAB_MOL_RFUI
                    mclsContextState.mifcAgtUIFramework.Update(modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SHOW_TAB, vntArrValues)
                End If

                ' Outside secure mode the method properties and log book tabs are hidden; in
                ' secure mode both are shown.
                If Not m_ifcAppContext.IsSecureMode Then
                    '****************************************************************************************
                    '** Hide Method Properties and Log Books tabs
                    '****************************************************************************************
                    vntArrValues(0) = METHOD_CONTEXT_TAB_METHOD_PROPERTIES
                    mclsContextState.mifcAgtUIFramework.Update(modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_HIDE_TAB, vntArrValues)

                    vntArrValues(0) = METHOD_CONTEXT_TAB_LOGBOOK
                    mclsContextState.mifcAgtUIFramework.Update(modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_HIDE_TAB, vntArrValues)
                Else
                    '****************************************************************************************
                    '** Show Method Properties and Log Books tabs
                    '****************************************************************************************
                    vntArrValues(0) = METHOD_CONTEXT_TAB_METHOD_PROPERTIES
                    mclsContextState.mifcAgtUIFramework.Update(modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SHOW_TAB, vntArrValues)
                    vntArrValues(0) = METHOD_CONTEXT_TAB_LOGBOOK
                    mclsContextState.mifcAgtUIFramework.Update(modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SHOW_TAB, vntArrValues)
                End If
            End If

            '********************************************************************************
            '** Switching to different window
            '********************************************************************************
            strProgID = ""

            ' A two-part key such as "Root/5" is the file node: it shows assay properties outside
            ' secure mode and method properties in secure mode.
            If UBound(arrParsedNodeKey) = 1 Then
                '********************************************************
                '** User clicked on root of window.
                '** If not first time and user is coming from calling
                '** UIComponent chip image then get current tab no.
                '** and bring up the dialog of that UIComp
                '********************************************************
                If Not m_ifcAppContext.IsSecureMode Then
                    strProgID = "agtuicompassayprop.agtassayproperties"
                Else
                    strProgID = "AgtUICompMethodProps.MethodPropsCtr"
                End If
            Else
                ' A three-part key is a window node and uses the default component for the current
                ' type; when the type is neither cellular nor molecular the prog id stays empty.
                If UBound(arrParsedNodeKey) = 2 Then
                    '********************************************************
                    '*** User clicked on a specific window
                    '********************************************************
                    ' New node defaults to the last known active UIComp for the file.
                    If mclsContextState.meCurrType = Interop.AgtDataContainer.TypeConstants.TYPE_CA Then
                        strProgID = mclsContextState.mstrDefaultUICompProgIdForCellularFile
                    Else
                        If mclsContextState.meCurrType = Interop.AgtDataContainer.TypeConstants.TYPE_MO Then
                            strProgID = mclsContextState.mstrDefaultUICompProgIdForMolecularFile
                        End If
                    End If

                    '***************************************************
                    '** Set display mode enum to current window mode
                    '***************************************************
                    If CInt(arrParsedNodeKey(2)) = 0 Then
                        '********************************************************
                        '** display mode is grid
                        '********************************************************
                        mclsContextState.meCurrDisplayMode = modAppConstants.AgtVespucciDisplayModeTypes.UIFW_DISPLAY_MODE_GRID
                    Else
                        '********************************************************
                        '** display mode is single
                        '********************************************************
                        mclsContextState.meCurrDisplayMode = modAppConstants.AgtVespucciDisplayModeTypes.UIFW_DISPLAY_MODE_SINGLE
                        ' A nonzero third part is a single sample, and its number becomes the
                        ' one-based current sample; for example "Root/5/3" selects sample 3.
                        mclsContextState.mlngCurrentSample = CInt(arrParsedNodeKey(2))
                    End If
                End If
            End If

            '********************************************************************************
            '** Switch to a tab only if user clicks on a node OR if tab values not set before.
            '********************************************************************************
            vntTabValues = Array.CreateInstance(GetType(Object), 1)
            ' The tab is derived from the chosen prog id; an unmapped prog id selects tab 0.
            vntTabValues(0) = ProgIdToTabId(strProgID)
            mclsContextState.mifcAgtUIFramework.Update(modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SET_CURRENT_TAB, vntTabValues)

            '********************************************************************************
            '** Change display mode all UIComps are notified
            '** Only if not switching to a different window
            '********************************************************************************
            ReDim vntArgs(0)

            'If we aren't clicking on a different node AND
            'our current UI Comp is the same as our previous
            'UI Comp.. Then we need to make sure our context
            'is in sync 
            If Not blnSameNode And (mclsContextState.mstrCurrentProgId = strProgID) Then

                ' Same file and same component: the component is kept, and only the sample and
                ' display mode derived from the key are sent to it.
                If UBound(arrParsedNodeKey) = 1 Then
                    mclsContextState.meCurrDisplayMode = modAppConstants.AgtVespucciDisplayModeTypes.UIFW_DISPLAY_MODE_GRID
                Else
                    If CInt(arrParsedNodeKey(2)) = 0 Then
                        mclsContextState.meCurrDisplayMode = modAppConstants.AgtVespucciDisplayModeTypes.UIFW_DISPLAY_MODE_GRID
                    Else
                        mclsContextState.meCurrDisplayMode = modAppConstants.AgtVespucciDisplayModeTypes.UIFW_DISPLAY_MODE_SINGLE
                        mclsContextState.mlngCurrentSample = CInt(arrParsedNodeKey(2))
                    End If
                End If

                ' The sample is sent zero-based, so current sample 3 goes out as 2.
                vntArgs(0) = mclsContextState.mlngCurrentSample - 1
                mclsContextState.mifcAgtUIContainer.NotifyUIComp(mclsContextState.ContextCookie, modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_CHANGED, vntArgs)

                vntArgs(0) = mclsContextState.meCurrDisplayMode
                mclsContextState.mifcAgtUIContainer.NotifyUIComp(mclsContextState.ContextCookie, modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_DISPLAYMODE_CHANGED, vntArgs)
                '****************************************************************************************
                '** Invoke the UIComp.
                '****************************************************************************************
            Else
                ' Otherwise the component is invoked again and then told the current display mode.
                InvokeUIComp(strProgID)
                vntArgs(0) = mclsContextState.meCurrDisplayMode
                mclsContextState.mifcAgtUIContainer.NotifyUIComp(mclsContextState.ContextCookie, modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_DISPLAYMODE_CHANGED, vntArgs)
            End If
            '*****************************************************
            '** Update the chip image to point to the selected
            '** file and sample.
            '*****************************************************

            mclsContextState.UpdateChipImageForNode(node(1))

            ' Cleared after the chip image update so a click arriving during that update is still
            ' ignored.
            mclsContextState.mblnIsNodeClickIgnore = False
        End Using

        Exit Sub

ErrorHandler:
        ' Error -2147481544 resumes at the next statement; any other error clears the guard flag
        ' and shows its description.
        If Err.Number = -2147481544 Then
            Resume Next
        End If
        mclsContextState.mblnIsNodeClickIgnore = False
        MessageBox.Show(Err.Description, "2100 Expert", _
                                             MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Reverse of ProgIdToTabId, except that tab 3 gives the result-flagging component only for
    ''' molecular files; for cellular files, and for any unknown tab, it returns an empty string.
    ''' </summary>
    Private Function TabIdToProgId(ByVal lngTabId As Integer) As String
        Dim strRetVal As String

        strRetVal = ""

        If (lngTabId = METHOD_CONTEXT_TAB_ASSAY_PROPERTIES) Then
            strRetVal = "agtuicompassayprop.agtassayproperties"
        ElseIf (lngTabId = METHOD_CONTEXT_TAB_CHIP_SUMMARY) Then
            strRetVal = "agtuicompchipsummary.agtchipsummary"
        ElseIf (lngTabId = METHOD_CONTEXT_TAB_METHOD_PROPERTIES) Then
            strRetVal = "AgtUICompMethodProps.MethodPropsCtr"
        ElseIf (lngTabId = METHOD_CONTEXT_TAB_LOGBOOK) Then
            strRetVal = "agtuicomplogbook.agtlogbook"
        ElseIf (mclsContextState.meCurrType = Interop.AgtDataContainer.TypeConstants.TYPE_MO) Then
            If (lngTabId = METHOD_CONTEXT_TAB_MOL_RFUI) Then
                strRetVal = "agtuicomprfui.agtrfui"
            End If
        ElseIf (mclsContextState.meCurrType = Interop.AgtDataContainer.TypeConstants.TYPE_CA) Then
            '********************************************************
            '** Intentional COde
            '********************************************************
        End If

        TabIdToProgId = strRetVal
    End Function

    ''' <summary>
    ''' Shows the Method Properties menu item only on non-root nodes in secure mode, and checks it
    ''' only when the method-properties component is the one shown.
    ''' </summary>
    Private Sub UpdateContextToolBarInUIFramework(ByVal strProgID As String)
        Dim objMenu As Interop.AgtUIFramework.IAgtMenu
        Dim lngMenuId As Integer

        objMenu = mclsContextState.mifcAgtUIFWInteraction.Menu

        ' The previously clicked node must already be set; callers set it before invoking a
        ' component.
        If mclsContextState.mnodPreviouslyClickedTreeNode(1) = "Root" Then
            objMenu.Visible(AGT_CONTEXT_MENU_ITEM_METHOD_PROPERTIES) = False
        Else
            objMenu.Visible(AGT_CONTEXT_MENU_ITEM_METHOD_PROPERTIES) = m_ifcAppContext.IsSecureMode
            objMenu.Checked(AGT_CONTEXT_MENU_ITEM_METHOD_PROPERTIES) = False

            lngMenuId = ProgIdToMenuId(strProgID)
            ' A zero menu id means the component has no menu item, so nothing is checked.
            If lngMenuId Then
                objMenu.Checked(lngMenuId) = True
            End If
        End If

        objMenu = Nothing
    End Sub

    ''' <summary>
    ''' Enables the file commands when a file is current; export, export to database and save
    ''' selected sample are enabled only when the current file is cellular.
    ''' </summary>
    Private Sub UpdateFileBand()
        Dim objUIFW As Interop.AgtUIFramework.IAgtUIFWInteraction
        Dim objMenu As Interop.AgtUIFramework.IAgtMenu
        Dim blnEnabled As Boolean
        Dim blnCellTypeEnabled As Boolean
        Dim clsAssay As Interop.AgtDataContainer.IAgtVespucciDC

        If mclsContextState.CurrentFileId <> 0 Then
            blnEnabled = True
        Else
            blnEnabled = False
        End If

        objUIFW = mclsContextState.mifcAgtUIFWInteraction
        objMenu = objUIFW.Menu

        With objMenu
            .Enable(modAppConstants.AGT_UI_FW_MENU_ITEM_CLOSE) = blnEnabled
            .Enable(modAppConstants.AGT_UI_FW_MENU_ITEM_SAVEAS) = blnEnabled
            .Enable(modAppConstants.AGT_UI_FW_MENU_ITEM_PRINT) = blnEnabled
            .Enable(modAppConstants.AGT_UI_FW_MENU_ITEM_SAVE) = blnEnabled
            .Enable(modAppConstants.AGT_UI_FW_MENU_ITEM_UNDO_SAVE) = blnEnabled

            '*****************************************************
            '** Enable export commands.
            '*****************************************************
            If blnEnabled Then
                clsAssay = mclsContextState.CurrentAssay
                blnCellTypeEnabled = blnEnabled And clsAssay.Chipset.FileType = Interop.AgtDataContainer.FileTypeConstants.FILE_TYPE_CELLULAR

                .Enable(modAppConstants.AGT_UI_FW_MENU_ITEM_EXPORT) = blnCellTypeEnabled
                .Enable(modAppConstants.AGT_UI_FW_MENU_ITEM_EXPORTTODB) = blnCellTypeEnabled
                .Enable(modAppConstants.AGT_UI_FW_MENU_ITEM_SAVESELECTEDSAMPLE) = blnCellTypeEnabled
            Else
                .Enable(modAppConstants.AGT_UI_FW_MENU_ITEM_EXPORT) = blnEnabled
                .Enable(modAppConstants.AGT_UI_FW_MENU_ITEM_EXPORTTODB) = blnEnabled
                .Enable(modAppConstants.AGT_UI_FW_MENU_ITEM_SAVESELECTEDSAMPLE) = blnEnabled
            End If

            ' Close All depends only on whether any file is open, not on which node is selected.
            .Enable(modAppConstants.AGT_UI_FW_MENU_ITEM_CLOSEALL) = (mclsContextState.mcollOpenFiles.Count > 0)
        End With
    End Sub

    Private Sub ProcessUserSwitch()
        ' Discards the current file's unsaved changes by rolling back its transaction.
        mclsContextState.RollbackChanges(mclsContextState.CurrentFileId)
    End Sub

    ''' <summary>
    ''' Lets the user choose an assay file in the file dialog, which previews the selected file
    ''' through CContextState, and opens it as the named-file command 13001 does. The dialog starts
    ''' in the folder of the last file opened this way.
    ''' </summary>
    Private Sub ProcessOpenFile()
        Dim vntPath As Object = Nothing
        Dim strFileName As String

        ' The dialog starts in the folder remembered in the registry from the last open.
        mclsContextState.mclsAppRegistry.GetValue(modAppConstants.REGVAL_SZ_INST_CONTEXT_OPEN_FILE_PATH, vntPath)
        mclsContextState.mclsFileOpenDlg = New Interop.AgtFileOpenDialog.CAgtFileDialog
        Try
            With mclsContextState.mclsFileOpenDlg
                .Title = "Open"
                .Filter = modSharedMethodDataContext.VESPUCCI_ASSAY_FILES_FILTER
                .InitialDir = CStr(vntPath)
                If Not .ShowOpen() Then
                    Exit Sub
                End If
                strFileName = .FileName
            End With
        Finally
            ' The dialog reference on the context state is cleared on every path, including
            ' cancel, so it exists only while the dialog is showing.
            mclsContextState.mclsFileOpenDlg = Nothing
        End Try

        ' The chosen file's folder is stored before opening, so the next dialog starts there.
        mclsContextState.mclsAppRegistry.SetValue(modAppConstants.REGVAL_SZ_INST_CONTEXT_OPEN_FILE_PATH, System.IO.Path.GetDirectoryName(strFileName))
        HandleMenuItemClick(New Object() {modAppConstants.AGT_UI_FW_MENU_ITEM_ASSAYFILE, strFileName})
    End Sub

    Private Sub ProcessUndoSave()
        mclsContextState.RollbackChanges(mclsContextState.CurrentFileId)
        ' After the rollback, components are told the sample information changed so they show the
        ' restored values.
        mclsContextState.OnSampleInfoChange()
    End Sub

    Private Shared Function DoOpenFileInReadOnlyMode(ByVal fileName As String) As Boolean
        ' The user is asked only when IsFileOpen reports the file as open; answering Yes opens it
        ' read-only, and any other case opens it normally.
        If IsFileOpen(fileName) AndAlso _
            System.Windows.Forms.DialogResult.Yes = MessageBox.Show(String.Format("The file{0}{1}{0}is a read-only file or already opened by another application.{0}Do you want to open it (and all others) in read-only mode?", ControlChars.CrLf, fileName), _
                                                "2100 Expert", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Builds a one-dimensional array whose first index is 1: length 3 gives indices 1 to 3 and
    ''' length 0 gives an empty array.
    ''' </summary>
    Private Shared Function CreateOneBasedArray(ByVal type As Type, ByVal length As Integer) As Array
        Dim indexes As Array
        Dim lengths As Array

        indexes = Array.CreateInstance(GetType(Integer), 1)
        indexes(0) = 1

        lengths = Array.CreateInstance(GetType(Integer), 1)
        lengths(0) = length

        CreateOneBasedArray = Array.CreateInstance(type, lengths, indexes)
    End Function


    '******************************************************************************
    '** Registry functions to disable Version Compatibility for Visula Basic Ax Host Objects
    '******************************************************************************
    <Runtime.InteropServices.ComRegisterFunction()> _
    Private Shared Sub ComRegister(ByVal t As Type)
        ' The key is built from the type's GUID in braces form.
        Dim key As String = "CLSID\\" + t.GUID.ToString("B")
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim subKey As Microsoft.Win32.RegistryKey
        Dim typelibGuid As Guid

        ' Opened writable so the extra subkeys that mark the class as an ActiveX control can be
        ' added under it.
        regKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(key, True)
        ' create sub key
        regKey.CreateSubKey("Control").Close()
        ' VB6 adds these extra values when registering an ActiveX
        ' control so let's do the same
        subKey = regKey.CreateSubKey("MiscStatus")
        ' The MiscStatus default value is written as the fixed string "131457".
        subKey.SetValue("", "131457")
        subKey.Close()
        subKey = regKey.CreateSubKey("TypeLib")
        ' The TypeLib subkey points at the type library GUID generated for this assembly.
        typelibGuid = System.Runtime.InteropServices.Marshal.GetTypeLibGuidForAssembly(t.Assembly)
        subKey.SetValue("", typelibGuid.ToString("B"))
        subKey.Close()
        subKey = regKey.CreateSubKey("Version")
        Dim v As System.Version = t.Assembly.GetName.Version
        Dim s As String = String.Format("{0}.{1}", v.Major, v.Minor)
        If s = "0.0" Then
            '  avoid bogus "0.0" when VS.NET generates the assembly
            s = "1.0"
        End If
        subKey.SetValue("", s)
        subKey.Close()
        regKey.Close()
    End Sub

    <Runtime.InteropServices.ComUnregisterFunction()> _
    Private Shared Sub ComUnregister(ByVal t As Type)
        Dim key As String = "CLSID\\" + t.GUID.ToString("B")
        ' Unregistering removes the whole class id key, including the subkeys ComRegister added.
        Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree(key)
    End Sub

End Class
