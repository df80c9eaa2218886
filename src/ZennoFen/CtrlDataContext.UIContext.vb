' Implements the host's UI-context contract for the data-context control. The host calls Init once
' with its app context, container and framework objects, then Enter and Leave as this context
' gains and loses focus, Update for each framework event, and Terminate at shutdown. Init and
' Enter register and enable two feature objects with the RSManager, whose SetFeatures callback
' reapplies role-dependent menu visibility. Leave and Terminate disable, release and unregister
' those features. Update is a dispatcher that maps integer event types onto the file, tab, sample
' and overlay handlers, and some of those handlers write results back into the caller's args
' array. Fields such as isCurrentContext, currentTabId, currentProgId and mcollRunningFiles carry
' state between these entry points.
Imports Interop.AgtFSProviderUtils
Imports Interop.AgtUIFramework
Imports DevExpress
Imports DevExpress.XtraTreeList.Nodes
Imports Interop.msxml4


Partial Public Class CtrlDataContext
    Inherits System.Windows.Forms.UserControl
    Implements Interfaces._CtrlDataContext
    Implements Interfaces.__CtrlDataContext_Event
    Implements IAgtUIContext


#Region " Windows Form Designer generated code "

#End Region

#Region "IAgtUIContext Interface"


    ''' <summary>
    ''' The host hands in its objects once, right after creating the control; the role features are
    ''' registered with the host's RSManager here, and the tree's root node is taken from the designer.
    ''' </summary>
    Private Sub Init(ByVal lngCookie As Integer, ByVal pAppContext As IAgtAppContext, ByVal pUIContainer As IAgtUIContainer, ByVal pUIFramework As IAgtUIFramework) Implements IAgtUIContext.Init
        ' Any exception is shown through ShowError, and fields assigned before the failure keep
        ' their values.
        Try
            cookie = lngCookie
            appContext = pAppContext
            uiContainer = pUIContainer
            uiFramework = pUIFramework
            ' Node 0 is cached as the root, and Enter later counts its children to enable the
            ' windows menu. The tree therefore needs at least one node when Init runs, or this
            ' indexing throws into the Catch below.
            dataContextTreeRootNode = DataContextTree.Nodes(0)
            ' The help file path is read from the host registry through GetRegistryValue and
            ' converted to a string.
            HtmlHelpControl1.HelpFile = Convert.ToString(GetRegistryValue(ApplicationConstants.REGVAL_STR_HELP))

            dataFeature = New CDataMethodFeatures
            m_clsUIFWFeature = New CUIFWFeatures
            ' When the host has no RSManager, neither feature object is registered with it.
            If Not appContext.RSManager Is Nothing Then
                appContext.RSManager.Register(dataFeature)
                appContext.RSManager.Register(m_clsUIFWFeature)
            End If

            ' The SelectionChanged handler is attached here at runtime rather than through a
            ' Handles clause.
            AddHandler DataContextTree.SelectionChanged, AddressOf DataContextTree_SelectionChanged
        Catch ex As Exception
            ApplicationConstants.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the data feature raises SetFeatures, and pFSAccess is not read. Role-dependent
    ''' state and menu items are refreshed first. The collapse-all and expand-all items are then
    ''' shown or hidden together from the single CanSeeCollapseExpandAll flag.
    ''' </summary>
    Private Sub dataFeature_SetFeatures(ByVal pFSAccess As Interop.RSManager.IFSAccess) Handles dataFeature.SetFeatures
        Try
            Call UpdateFeaturesWRTUserRole()
            Call UpdateMenuItemsWRTUserRole()

            contextMenuBar.Tools.Item(menuItemCollapseAll).Visible = dataFeature.CanSeeCollapseExpandAll
            ' ApplyAll is called after each Visible change, once per tool, so each item's new
            ' visibility is applied on its own.
            contextMenuBar.ApplyAll(contextMenuBar.Tools.Item(menuItemCollapseAll))
            contextMenuBar.Tools.Item(menuItemExpandAll).Visible = dataFeature.CanSeeCollapseExpandAll
            contextMenuBar.ApplyAll(contextMenuBar.Tools.Item(menuItemExpandAll))
        Catch ex As Exception
            ' Unlike Init, failures here are traced through Codesite rather than shown to the
            ' user.
            ApplicationConstants.Codesite.TraceError(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Creates the running-files dictionary, keyed by string with tree nodes as values. Enter reads
    ''' its Count, so this must have run before Enter.
    ''' </summary>
    Private Sub UserControl_Initialize()
        Try
            mcollRunningFiles = New Dictionary(Of String, TreeListNode)

            DataContextTree.Dock = System.Windows.Forms.DockStyle.Fill
        Catch ex As Exception
            ApplicationConstants.ShowError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Clears the data feature, then releases the RSManager DC and unregisters both features in the
    ''' reverse of their registration order in Init. Failures are traced, not shown.
    ''' </summary>
    Private Sub UserControl_Terminate()

        Try
            If Not dataFeature Is Nothing Then
                dataFeature.Clear()
            End If

            If Not appContext.RSManager Is Nothing Then
                appContext.RSManager.ReleaseDC()
                appContext.RSManager.UnRegister(m_clsUIFWFeature)
                appContext.RSManager.UnRegister(dataFeature)
            End If
        Catch ex As Exception
            ApplicationConstants.Codesite.TraceError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' regVal is handed to Registry.GetValue to be filled in, and it stays Nothing if the call does
    ''' not set it.
    ''' </summary>
    Private Function GetRegistryValue(ByVal key As String) As Object

        Dim regVal As Object = Nothing

        appContext.Registry.GetValue(key, regVal)
        Return regVal

    End Function

    Private Sub SetRegistryValue(ByVal key As String, ByRef value As Object)

        appContext.Registry.SetValue(key, value)

    End Sub


    ''' <summary>
    ''' Order matters here. The context is marked current and both features are enabled before the
    ''' menus are built and role-filtered. The selection handler is then replayed last, so the view
    ''' reflects the enabled features.
    ''' </summary>
    Private Sub Enter() Implements IAgtUIContext.Enter
        Try
            isCurrentContext = True
            appContext.RSManager.SetClientEnabled(dataFeature, True)
            appContext.RSManager.SetClientEnabled(m_clsUIFWFeature, True)

            Call InitializeMenuForContext()

            ' Rebuilds the RecentFile menu entry each time the context is entered.
            UpdateRecentFileMenu(Interop.AgtUIFramework.UIFMenuID.RecentFile, "RecentFile", 10)
            UpdateMenuItemsWRTUserRole()

            ' The acquisition blink timer is restarted only when files are still running; Leave
            ' turns it off.
            If mcollRunningFiles.Count <> 0 Then
                AcquistionBlinkTimer.Enabled = True
            End If

            ' Calls the selection handler directly for the current selection, so tab and view
            ' state match the tree on re-entry.
            Call DataContextTree_SelectionChanged(DataContextTree, New System.EventArgs)
            ' The windows menu is enabled only while the root has child nodes. With no open files,
            ' for example, the count is 0 and the menu is disabled.
            appContext.UIFWInteraction.Menu.Enable(TALLALOR_UI_FW_MENU_WINDOWS) = dataContextTreeRootNode.Nodes.Count > 0


        Catch ex As Exception
            ApplicationConstants.ShowError(ex)
        End Try
    End Sub

    Private ReadOnly Property Img() As Object Implements IAgtUIContext.Image
        Get
            ' Converts the first image in contextImageList to an IPicture for the COM host.
            Return Microsoft.VisualBasic.Compatibility.VB6.ImageToIPicture(contextImageList.Images.Item(0))
        End Get
    End Property

    Private ReadOnly Property MenuItems() As Object Implements IAgtUIContext.MenuItems
        Get
            Dim menus As Object = Nothing
            ' GetSubBands fills menus, passed by reference, with the sub-bands of the
            ' menuItemContext band on AxActiveBar21.
            ApplicationConstants.GetSubBands(AxActiveBar21, menuItemContext, menus)
            Return menus
        End Get
    End Property

    Private ReadOnly Property ContextName() As String Implements IAgtUIContext.Name
        Get
            ContextName = CONTEXT_NAME
        End Get
    End Property

    Private ReadOnly Property ToolBarItems() As Object Implements IAgtUIContext.ToolBarItems
        Get
            Dim toolbar As Object = Nothing
            ' Same lookup as MenuItems, but for the AGT_CONTEXT_TOOLBAR band.
            ApplicationConstants.GetSubBands(AxActiveBar21, "AGT_CONTEXT_TOOLBAR", toolbar)
            Return toolbar
        End Get
    End Property


    ''' <summary>
    ''' Maps a component prog id to its data-context tab id. Matching uses exact strings, and two
    ''' raw-data prog ids share one tab. An unknown id is traced, and the property then returns
    ''' Integer's default, 0.
    ''' </summary>
    Private Shared ReadOnly Property ProgIdToTabId(ByVal strProgID As String) As Integer
        Get
            Select Case strProgID
                Case "agtuicompassayprop.agtassayproperties"
                    Return DATA_CONTEXT_TAB_ASSAY_PROPERTIES

                Case "agtuicompchipsummary.agtchipsummary"
                    Return DATA_CONTEXT_TAB_CHIP_SUMMARY

                Case "AgtUICompMethodProps.MethodPropsCtr"
                    Return DATA_CONTEXT_TAB_METHOD_PROPERTIES

                Case "agtuicomplogbook.agtlogbook"
                    Return DATA_CONTEXT_TAB_LOGBOOK

                Case "agtuicompdotplot.agtdotplot"
                    Return DATA_CONTEXT_TAB_CEL_DOTPLOT

                Case "agtuicomphistogram.agthistogram"
                    Return DATA_CONTEXT_TAB_CEL_HISTOGRAM

                ' Both raw-data prog ids resolve to DATA_CONTEXT_TAB_RAW_DATA.
                Case "agtuicomprawdata.agtrawdata", "agtmolrawdata.molrawdatauicomp"
                    Return DATA_CONTEXT_TAB_RAW_DATA

                '############## GEL #################################################
                Case "agtuicompgelcontrol.agtuicompgel"
                    Return DATA_CONTEXT_TAB_MOL_GEL

                Case "agtuicompelectropherogram.agtuicompepg"
                    Return DATA_CONTEXT_TAB_MOL_ELECTROPHEROGRAM

                Case "agtuicomprfui.agtrfui"
                    Return DATA_CONTEXT_TAB_MOL_RFUI

                    ' Instrument Expert
                Case "AgtUICompRecorder.AgtRecorder"
                    Return DATA_CONTEXT_TAB_RECORDER
                Case Else
                    ApplicationConstants.Codesite.TraceError("Invalid ProgId")
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Maps only a subset of the prog ids to context menu items. Every other id returns 0 without
    ''' tracing, unlike ProgIdToTabId.
    ''' </summary>
    Private Shared ReadOnly Property ProgIdToMenuId(ByVal strProgID As String) As Integer
        Get
            Select Case strProgID
                ' Primary Tabs
                Case "agtuicompdotplot.agtdotplot"
                    Return TALLALOR_CONTEXT_MENU_ITEM_DOTPLOT

                Case "agtuicomphistogram.agthistogram"
                    Return TALLALOR_CONTEXT_MENU_ITEM_HISTOGRAM

                Case "agtuicomprawdata.agtrawdata", "agtmolrawdata.molrawdatauicomp"
                    Return TALLALOR_CONTEXT_MENU_ITEM_RAWDATA

                    '############## GEL #################################################
                Case "agtuicompgelcontrol.agtuicompgel"
                    Return TALLALOR_CONTEXT_MENU_ITEM_GEL
                Case "agtuicompelectropherogram.agtuicompepg"
                    Return TALLALOR_CONTEXT_MENU_ITEM_ELECTROPHEROGRAM

                Case "AgtUICompMethodProps.MethodPropsCtr"
                    Return TALLALOR_CONTEXT_MENU_ITEM_METHOD_PROPERTIES

                Case Else
                    Return 0
            End Select
        End Get
    End Property

    ''' <summary>
    ''' blnCancel is ByRef, and any step that sets it ends the method with the context still
    ''' current. In secure mode with an assay open, only the current UI component is offered for
    ''' saving. Otherwise every file goes through ProcessSaveAllFiles.
    ''' </summary>
    Private Sub Leave(ByRef blnCancel As Boolean) Implements IAgtUIContext.Leave

        Dim args() As Integer
        Dim objVals() As Object
        Try

            If appContext.IsSecureMode And Not (CurrentAssay Is Nothing) Then
                If Not PromptForSaveOfCurrentUIComp("", False, False, False) Then
                    'user clicks on the CANCEL Button
                    blnCancel = True

                    Exit Sub
                End If
            Else
                If Not (ProcessSaveAllFiles(False)) Then
                    blnCancel = True
                    Exit Sub
                End If

            End If
            'Allow The Active DocumentWindow to Prepare for Exit. GEL CAME WITH 
            'THE IDEA AND FOR OTHERS ALSO THEY CAN POP UP IF THERE IS AN UNSAFED
            'DATA AND ALLOW SAVING.
            uiContainer.PrepareForExitOfCurrentUIComp(blnCancel)

            ' The container's PrepareForExitOfCurrentUIComp may have set blnCancel, which vetoes
            ' the leave here.
            If blnCancel Then Exit Sub

            ' The context is marked as no longer current only after every save prompt has passed.
            isCurrentContext = False

            args = Nothing
            objVals = Nothing

            ' The ApplicationLock covers the whole teardown, and Using disposes it even if a step
            ' throws.
            Using New ApplicationLock(appContext)
                ' An empty prog id with Nothing arrays is sent to both the uiComp and the uiHost
                ' slots of the container.
                uiContainer.InvokeUIComp("", args, objVals, AgtUIContainerTypes.uiComp)
                uiContainer.InvokeUIComp("", args, objVals, AgtUIContainerTypes.uiHost)

                currentProgId = ""
                appContext.UIFWInteraction.ContextBar.SetChipImage(0, "", False)

                ' Stops the blink timer that Enter may have started.
                AcquistionBlinkTimer.Enabled = False

                If Not (appContext.RSManager Is Nothing) Then
                    ' Only dataFeature is disabled here, while Enter enabled both feature objects.
                    appContext.RSManager.SetClientEnabled(dataFeature, False)
                    ' Release RSM DC (due to Screen Refesh Issue)
                    appContext.RSManager.ReleaseDC()
                End If

                appContext.UIFWInteraction.ContextBar.DocumentState = ""
                ' -1 marks that no tab is current.
                currentTabId = -1

            End Using

        Catch ex As Exception
            ApplicationConstants.ShowError(ex)
        End Try
    End Sub

    Private Sub Terminate() Implements IAgtUIContext.Terminate
        Try
            Call UserControl_Terminate()
        Catch ex As Exception
            ApplicationConstants.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches framework events by lngEventType, and event types not listed are ignored. Some
    ''' branches write results into args for the caller, such as the file path, the assay or the
    ''' dirty state. Exceptions are shown through ShowError.
    ''' </summary>
    Private Sub Update(ByVal lngEventType As Integer, ByRef args As System.Array) Implements IAgtUIContext.Update
        Try
            Select Case lngEventType
                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_MENU_CLICK
                    Call HandleMenuItemClick(args)

                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_RUN_STATUS
                    'This event can be
                    'thrown by either
                    '1. MF(DataAcq Event)
                    'or via userinterface from CtrlDataContext

                    SelectNode(FindFileNode(args(0)))

                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_MENU_SAMPLEINFO_CHANGE
                    OnSampleInfoChange()

                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_TAB_CHANGE
                    ' The third argument is optional. With only two elements, Nothing is passed in
                    ' its place.
                    If args.Length = 3 Then
                        UpdateFileRunState(args.GetValue(0), args.GetValue(1), args.GetValue(2))
                    Else
                        UpdateFileRunState(args.GetValue(0), args.GetValue(1), Nothing)
                    End If

                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_DISPLAY_MODE_CHANGE
                    If Not m_bIsAutoPrintExport Then
                        ' Display-mode changes are skipped while m_bIsAutoPrintExport is set.
                        Call OnDisplayModeChange(args.GetValue(0))
                    End If

                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_SAMPLE_CHANGE
                    Call OnSampleChange(args.GetValue(0))

                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_TAB_IMPORT
                    SilentImport(args.GetValue(0), args.GetValue(1))

                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_TAB_PRINT
                    SilentPrint(args.GetValue(0))


                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_TAB_EXPORT
                    SilentExport(args.GetValue(0))

                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_TAB_SWITCH_FROM_DOCUMENTVIEW_BAR
                    OnTabSwitch(args.GetValue(1))

                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_MENU_WIN_LIST
                    Call SendWindowsList(args(0), args(1))

                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_GET_FILE_SERVER_PATH
                    ' The current file name is returned to the caller in args(0).
                    args.SetValue(CurrentFileName, 0)

                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_OPEN_FILE_BY_ASSAY
                    args.SetValue(CurrentAssay, 0)

                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_FILE_OPEN_HANDLER

                    If args.Length = 2 Then
                        ' The second element is an optional extra argument; a one-element array
                        ' passes Nothing instead.
                        OpenFile(args.GetValue(0), False, -1, args.GetValue(1), True)
                    Else
                        OpenFile(args.GetValue(0), False, -1, Nothing, True)
                    End If

                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_GET_DATA_FILES
                    GetDataFiles(args(0), args(1))

                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_GET_DATA_FILE
                    Dim file As TreeListNode
                    file = FindFileNode(args(0))

                    If Not (file Is Nothing) Then
                        ' When no node matches args(0), args(1) is left unchanged.
                        args(1) = file.Assay
                    End If

                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_MODE_SINGLE_LAYOUT

                    ' Forces single display mode and the electropherogram tab. The framework is
                    ' then told to make that tab current, all under one ApplicationLock.
                    Using New ApplicationLock(appContext)
                        'Changing to Single View is Restricted to "Instrument Diagnostics Tab Only"
                        'Tab Switching Disables the TAB Feature Set TAB RECORDER
                        CurrentDisplayMode = ApplicationConstants.AgtVespucciDisplayModeTypes.UIFW_DISPLAY_MODE_SINGLE
                        OnTabSwitch(DATA_CONTEXT_TAB_MOL_ELECTROPHEROGRAM)

                        ' Builds a one-element Object array because the framework's Update takes a
                        ' System.Array.
                        Dim modeArgs As System.Array = System.Array.CreateInstance(GetType(Object), 1)
                        modeArgs(0) = DATA_CONTEXT_TAB_MOL_ELECTROPHEROGRAM
                        uiFramework.Update(ApplicationConstants.EventTypes.eUIFW_EVENT_SET_CURRENT_TAB, modeArgs)

                    End Using


                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_GET_FILE_STATE
                    ' Returns the dirty state of the current assay to the caller in args(0).
                    args.SetValue(IsFileDirty(CurrentAssay), 0)

                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_CMD_ROLLBACK
                    RollbackChanges(CurrentFileNode)
                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_OPEN_FILE_UTILITY
                    HandleMenuBandOpenEvent(args.GetValue(0))

                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_CMD_GET_OPTIONS
                    ' Tab does not use Method Options 

                Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_NODE_SELECTION_BEGIN, _
                     ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_NODE_SELECTION_END, _
                     ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_SELECTION_OVERLAY_RESET, _
                     ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_DISABLE_OVERLAY_ACTION

                    ' All four overlay and selection events share one handler, which branches on
                    ' lngEventType.
                    HandleOverlayEvents(lngEventType, args)

            End Select
        Catch ex As Exception
            ApplicationConstants.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing unless this context is current. Its selection changes apply only to direct
    ''' children of CurrentFileNode.
    ''' </summary>
    Private Sub HandleOverlayEvents(ByVal lngEventType As Integer, ByRef args As System.Array)
        Dim sampleNode As TreeListNode = Nothing
        Dim node As TreeListNode
        Dim subnode As TreeListNode

        If Not isCurrentContext Then Return

        ' Select the node in the treeview.
        ' Select Event and sub set become highlighted on the tree.
        If lngEventType = ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_NODE_SELECTION_BEGIN Or _
           lngEventType = ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_NODE_SELECTION_END Then

            ' args(0) must be the key of a direct child of the current file node; if no child
            ' matches, sampleNode stays Nothing before Selected is set.
            For Each node In CurrentFileNode.Nodes
                ' args(0) is converted to Int32 before the comparison, so a value of "3" matches a
                ' child whose Key is 3.
                If node.Key = System.Convert.ToInt32(args.GetValue(0)) Then
                    sampleNode = node
                    Exit For
                End If
            Next

        End If

        Select Case lngEventType
            Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_NODE_SELECTION_BEGIN
                ' The selection is set inside a TemporaryEventDisabler scope over the tree and
                ' this control, and the scope is disposed when the block ends.
                Using New TemporaryEventDisabler(DataContextTree, Me)
                    sampleNode.Selected = True
                End Using
            Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_NODE_SELECTION_END
                Using New TemporaryEventDisabler(DataContextTree, Me)
                    sampleNode.Selected = True
                End Using
            Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_SELECTION_OVERLAY_RESET
                For Each subnode In CurrentFileNode.Nodes
                    ' Reset selects every child of the current file node except the one keyed -1.
                    ' For example, children keyed -1, 0 and 1 end up unselected, selected and
                    ' selected.
                    subnode.Selected = subnode.Key <> -1
                Next subnode

            Case ApplicationConstants.AgtVespucciUIFrameworkEventTypes.UIFW_DISABLE_OVERLAY_ACTION
                ' Reset unless ignore command was sent
                If Not ignoreDisableOverlayEvent Then
                    ' Reapplies selection to the tree's focused node.
                    SelectNode(DataContextTree.FocusedNode)
                End If

                ' The ignore flag is one-shot. It is cleared after every disable event, whether or
                ' not it suppressed the reset.
                ignoreDisableOverlayEvent = False
        End Select


    End Sub

#End Region

End Class
