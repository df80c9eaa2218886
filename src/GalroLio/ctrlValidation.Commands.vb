Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic


Partial Public NotInheritable Class ctrlValidation
    Inherits System.Windows.Forms.UserControl
    Implements Interop.AgtUIFramework.IAgtUIContext
    '--------------------------------------------------------------------------
    'Name : ctrlValidation
    'Overview: Comments in ctrlValidation.ctl. Uses ctrlBase.ctl in
    '          AgtUIContainer.dll.
    '
    'Dependencies and Resources:
    '   References
    '   Interop.AgtDiagDCCont- Package that contains Agilent services for
    '                          data capture, storage and presentation.
    '   Interop.DataAcqServer- CollectionplusDataAcquisition VB example objects
    '                          including CInstrumentCollection
    '   Interop.SystemDataAccess - Agilent access package
    '   Interop.AgtLicenseAccess - Agilent Licensing access package
    '    Forms
    '    ctrlValidation.frm
    '    Types
    '     None
    '    Files
    '     None
    '   Limitations: None
    '--------------------------------------------------------------------------

    ' A reference to the global Agilent.AgtUIFramework.AgtAppContext.IAgtAppContext object
    ' members, functions, and parameters specific to an Agilent UI Framework
    ' Access to the global menu object implemented
    ' Registry access
    ' Connected Instruments
    ' Instrument progId currently active
    ' collection holding all open validation files
    ' Selected instrument/cartridge information
    ' special members to manage activeBar objects within .ctl User control

    '-------------------------- HANDLE FUNCTIONS COMMING FROM UI FRAMEWORK  -----
    '--------------------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------
    '   Name :      HandleMenuItemClick
    '   Parameters: args() - argument is the IDM of the item clicked
    '   Comments: standard menu processing cases get handled by the ctrlBase
    '             class. This method handles the validation component specific
    '             menu items
    '--------------------------------------------------------------------------
    Private Sub HandleMenuItemClick(ByRef args() As Object)
        Dim setVersion As Interop.ObvaLin.DCVersionInfo
        'Declare a pointer to AgtESigDialog type
        Dim eSigDlg As Interop.AgtESigDialog.CAgtESigDialog
        'Declaration of xml node used to persist e-signature
        Dim node As Interop.msxml4.IXMLDOMNode = Nothing

        ' args(0) carries the menu ID. args(1) is read only for 13001, where it holds the path of
        ' the file to reopen.
        Select Case CInt(args(0)) 'extract the IDM

            Case TALLALOR_UI_FW_MENU_ITEM_NEW
                ProcessFileNew()

            Case TALLALOR_UI_FW_MENU_ITEM_OPEN
                ProcessFileOpen("")

            Case TALLALOR_UI_FW_MENU_ITEM_CLOSE
                ProcessFileClose(mlngCurrentFileID)

            Case TALLALOR_UI_FW_MENU_ITEM_CLOSEALL
                ProcessFileCloseAll()

            Case 13001   'recently opened files
                ProcessFileOpen(CStr(args(1)))

            Case TALLALOR_UI_FW_MENU_ITEM_PAGESETUP
                LaunchPageSetupDialog()

            Case TALLALOR_UI_FW_MENU_ITEM_PRINT
                LaunchPrintDialog()

            Case GALROLIO_START
                ' In secure mode the run starts only if eSigDlg.Show returns True. If no signature
                ' is given, nothing starts and only the menu states are refreshed.
                If (mifcAppContext.IsSecureMode) Then 'need to record changes in Audit Trail DB
                    ''setVersion is used solely to call member funciton GetChangesForStartValidationRun
                    setVersion = New Interop.ObvaLin.DCVersionInfo
                    eSigDlg = New Interop.AgtESigDialog.CAgtESigDialog

                    eSigDlg.Init(mclsAppRegistry)
                    'Changes are done, now need to store them in Audit Trail DB.
                    'Collect data related to the change
                    'Get electronic signature
                    'Persist everything in Audit Trail DB
                    If eSigDlg.Show(setVersion.GetChangesForStartValidationRun, mifcAppContext.CurrentUserInfo, node, Interop.AgtESigDialog.ESIG_MEANING.PerformValidation, False) Then
                        ' DoEvents lets window messages queued while the dialog was open be
                        ' processed before the run begins.
                        System.Windows.Forms.Application.DoEvents()

                        OnStartValidationRun()
                    End If

                Else 'Start the validation run without needing to record changes in Audit Trail DB
                    OnStartValidationRun()
                End If

            Case GALROLIO_STOP
                ' Same pattern as for ID 401: the run is stopped only after a successful signature
                ' with the AbortValidation meaning.
                If (mifcAppContext.IsSecureMode) Then 'need to record changes in Audit Trail DB
                    ''setVersion is used solely to call member funciton GetChangesForAbortValidationRun
                    setVersion = New Interop.ObvaLin.DCVersionInfo
                    eSigDlg = New Interop.AgtESigDialog.CAgtESigDialog

                    eSigDlg.Init(mclsAppRegistry)

                    'Changes are done, now need to store them in Audit Trail DB.
                    'Collect data related to the change
                    'Get electronic signature
                    'Persist everything in Audit Trail DB
                    If eSigDlg.Show(setVersion.GetChangesForAbortValidationRun, mifcAppContext.CurrentUserInfo, node, Interop.AgtESigDialog.ESIG_MEANING.AbortValidation, False) Then
                        System.Windows.Forms.Application.DoEvents()

                        OnStopValidationRun()
                    End If

                Else 'Stop the validation run without needing to record changes in Audit Trail DB
                    OnStopValidationRun()
                End If

        End Select

        ' Runs after every ID, handled or not, so menu and toolbar states follow any change the
        ' command made.
        UpdateMenuItems()
    End Sub

    ''' <summary>
    ''' InitializeMenuForContext
    ''' </summary>
    ''' <remarks>Set visible, caption and tooltip of MRF menu items depending on registry info</remarks>
    Private Sub InitializeMenuForContext()

        Dim lngItem As Short
        Dim strRecentValFile As String = ""
        Dim ifcAgtMenu As Interop.AgtUIFramework.IAgtMenu = mifcAgtUIFWInteraction.Menu

        ifcAgtMenu.Visible(TALLALOR_UI_FW_MENU_ITEM_NEW) = True
        ifcAgtMenu.Visible(TALLALOR_UI_FW_MENU_ITEM_OPEN) = True
        ifcAgtMenu.Enable(TALLALOR_UI_FW_MENU_ITEM_OPEN) = True

        ifcAgtMenu.Visible(TALLALOR_UI_FW_MENU_ITEM_CLOSE) = True
        ifcAgtMenu.Visible(TALLALOR_UI_FW_MENU_ITEM_CLOSEALL) = True

        ifcAgtMenu.Visible(TALLALOR_UI_FW_MENU_ITEM_PAGESETUP) = True
        ifcAgtMenu.Visible(TALLALOR_UI_FW_MENU_ITEM_PRINT) = True

        'Initialize each menue entry.
        For lngItem = 0 To 9

            ' Menu IDs 37 to 46 pair with registry values RecentVldFile1 to RecentVldFile10;
            ' lngItem 0 gives ID 37 and RecentVldFile1. Every entry is enabled, but only those
            ' with a stored path are made visible. An empty value leaves visibility as it was.
            ifcAgtMenu.Enable(TALLALOR_UI_FW_MENU_ITEM_RECENTFILE1 + lngItem) = True

            'Obtain recent file info from the registry
            mclsAppRegistry.GetValue("RecentVldFile" & CStr(lngItem + 1), strRecentValFile)

            'Catch the empty string case
            If strRecentValFile <> "" Then
                'Set caption name
                ifcAgtMenu.Visible(TALLALOR_UI_FW_MENU_ITEM_RECENTFILE1 + lngItem) = True

                ' The caption is shortened with TruncatePath to 40, while the tooltip keeps the
                ' full path.
                ifcAgtMenu.Caption(TALLALOR_UI_FW_MENU_ITEM_RECENTFILE1 + lngItem) = TruncatePath(strRecentValFile, 40)
                ifcAgtMenu.ToolTipText(TALLALOR_UI_FW_MENU_ITEM_RECENTFILE1 + lngItem) = strRecentValFile
            End If

        Next lngItem

        ifcAgtMenu = Nothing

    End Sub       'initializeMenuforContext

    '--------------------------------------------------------------------------
    '   Name:       InitializeTree
    '   Parameters: None
    '   Comments:   Initializes the tree control
    '
    '   Revision History
    '   Date       Reason
    '   11-06-00   Created
    ''' <summary>
    ''' InitializeTree
    ''' </summary>
    ''' <remarks>initialize the treeview control at startup time</remarks>
    Private Sub InitializeTree()
        canChangeNodes = True
        With treValidationContext ' this is a TreeListView object
            ' The node with ID 0 is taken as the root. rootNode is later the fallback focus when
            ' no file remains, and SendWindowsList reads the file nodes from its children.
            rootNode = treValidationContext.FindNodeByID(0)
            treValidationContext.FocusedNode = rootNode
        End With
    End Sub 'initializeTree

    '--------------------------------------------------------------------------
    '   Name:       InvokeUIComp
    '   Parameters: strProgID (String) - ProgID of the UI Component to be shown
    '   Comments:   Invokes the indicated UI Component
    '
    '   Revision History
    '   Date        Reason
    '   02-15-01    Created
    ''' <summary>
    ''' InvokeUIComp
    ''' </summary>
    ''' <param name="strProgID"></param>
    ''' <remarks>This is used to invoke the sub UI components for the validation context</remarks>
    Private Sub InvokeUIComp(ByVal strProgID As String)
        'invokes specified UI component
        Dim varOtherLinkedCtrls As System.Array = Nothing, varUIContInitStrArr As System.Array = Nothing
        Dim enumContainerType As Interop.AgtUIFramework.AgtUIContainerTypes = 0, varParamsToSendForEvent As Object()

        'set the type of UI container associated to specified UI component
        Select Case strProgID
            ' Each helper fills the linked controls, init strings and container type handed to the
            ' container. An unmatched ProgID leaves both arrays Nothing and the container type 0,
            ' and they are still passed on. Matching is case-sensitive under the default binary
            ' comparison.
            Case "gartevia.agtdisplayhtml"
                InvokeUICompHTMLDisplay(varOtherLinkedCtrls, varUIContInitStrArr, enumContainerType)
            Case "AgtUICompValidBasicCon.AgtBasicConfig"
                InvokeUICompBasicConfig(varOtherLinkedCtrls, varUIContInitStrArr, enumContainerType)
            Case "AgtUICompValidBasicCon.AgtBasicExplore"
                InvokeUICompBasicExplorer(varOtherLinkedCtrls, varUIContInitStrArr, enumContainerType)
            Case "AgtUICompValidConfig.AgtConfiguration"
                InvokeUICompConfig(varOtherLinkedCtrls, varUIContInitStrArr, enumContainerType)
            Case "AgtUICompValidResults.AgtUICompValidRes"
                InvokeUICompResult(varOtherLinkedCtrls, varUIContInitStrArr, enumContainerType)
            Case "AgtUICompValidResults.AgtUICompValidLog"
                InvokeUICompValidLog(varOtherLinkedCtrls, varUIContInitStrArr, enumContainerType)
            Case Else
                enumContainerType = 0
        End Select

        ' For the results and configuration components, the application is locked while the
        ' component is invoked and sent event 4003 with the current test. UnlockApp must stay
        ' paired with LockApp on this path.
        If strProgID = "AgtUICompValidResults.AgtUICompValidRes" Or strProgID = "AgtUICompValidConfig.AgtConfiguration" Then
            mifcAppContext.LockApp()

            mifcAgtUIContainer.InvokeUIComp(strProgID, varOtherLinkedCtrls, varUIContInitStrArr, enumContainerType)

            varParamsToSendForEvent = New System.Object() {GetCurrentTest()}

            mifcAgtUIContainer.SendEventToUIComp(strProgID, mlngCookie, AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_CHANGED, varParamsToSendForEvent)

            mifcAppContext.UnlockApp()
        Else
            mifcAgtUIContainer.InvokeUIComp(strProgID, varOtherLinkedCtrls, varUIContInitStrArr, enumContainerType)
        End If

        ' These record which file each component was last invoked for. The log book component gets
        ' no lock and no 4003 event.
        If strProgID = "AgtUICompValidConfig.AgtConfiguration" Then
            mlngCurrentFileIDConfig = mlngCurrentFileID
        End If

        If strProgID = "AgtUICompValidResults.AgtUICompValidRes" Then
            mlngCurrentFileIDResults = mlngCurrentFileID
        End If

        ' mstrCurrentProgId is updated below for any ProgID, including the empty one TabIdToProgId
        ' returns for unknown tabs.
        If strProgID = "AgtUICompValidResults.AgtUICompValidLog" Then
            mlngCurrentFileIDLogBook = mlngCurrentFileID
        End If

        'Update the information which UI component activity we are in.
        mstrCurrentProgId = strProgID

    End Sub 'invokeUIComp


    '--------------------------------------------------------------------------
    'Name : OnExplorerNodeSelected
    'Parameters : strNodeKey - String - key of the selected node in Explorer
    'Comments : Handles switch from one node to another in explorer tree
    Private Sub OnExplorerNodeSelected(ByVal strNodeKey As String)
        Dim objPreviousNode As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim objNodeToSelect As DevExpress.XtraTreeList.Nodes.TreeListNode

        objPreviousNode = treValidationContext.FocusedNode
        ' Get a node.
        objNodeToSelect = FindNode(treValidationContext, (strNodeKey))

        ' The focus-change handler is called directly with the previous and target nodes; this
        ' method does not assign FocusedNode itself.
        treValidationContext_FocusedNodeChanged(treValidationContext, New DevExpress.XtraTreeList.FocusedNodeChangedEventArgs(objPreviousNode, objNodeToSelect))

    End Sub

    '--------------------------------------------------------------------------
    'Name : OnTabSwitch
    'Parameters : ByRef args() As Object - argument list holding from index 0
    '             the event type enumerator from index 1 the tab ID.
    'Comments : Updates the UI component to show whenever a different tab
    '           is being selected by the user
    Private Sub OnTabSwitch(ByRef args() As Object)

        ' args(1) holds the tab ID. IDs other than 0, 1 and 2 map to an empty ProgID, which is
        ' still passed to InvokeUIComp.
        m_lngCurrTab = CType(args(1), Integer)

        'convert current tab ID into progID and invoke coresponding UI component
        InvokeUIComp(TabIdToProgId(CType(args(1), Integer)))

    End Sub

    '--------------------------------------------------------------------------
    'Name : OnUpdateInstruCartridges
    'Parameters : varInstruCartArray - Variant - array containing
    '                                 instrument/cartridge name pairs
    ' Comments : Takes care of the update of the instrument/cartridge
    '            name array. This is called from clsFileIOHandler.
    Private Sub OnUpdateInstruCartridges(ByRef arrvarInstruCart As Object, ByVal intSelectedCombiIndex As Short, ByVal intSelectedInstrumentNo As Short)

        Dim varOtherControls As Object()
        Dim bIsFilterSatisfied As Boolean
        Dim i As Short
        Dim itestLoop As Interop.AgtDiagDCCont.ITest
        Dim itestTestSet As Interop.AgtDiagDCCont.ITests
        Dim nNoOfInstrCartCombi As Short
        Dim nodeToAdd As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim nodeTestLevel As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim nodeTestSubLevelCfg As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim nodeTestSubLevelRes As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim strKey As String
        Dim strNiceName As String

        ' UI components are notified only when the instrument number changes. The cartridge type
        ' and the tree below are refreshed on every call.
        If mintSelectedInstruNo <> intSelectedInstrumentNo Then
            'the instrument selection has changed, so let's notify my UI Components
            mintSelectedInstruNo = intSelectedInstrumentNo

            'usage of a DCM command
            If mintSelectedInstruNo <> -1 Then

                m_ifcDlgMgr.ActivePort(marrInstruConn(mintSelectedInstruNo))

            End If

            ' The array is sent with notification 2001 in this fixed order: Nothing, the DAQ
            ' object, the current file's DiagDC, the selected instrument's connection, then the FS
            ' provider. Keep the positions unchanged.
            varOtherControls = New Object() {Nothing, m_clsDAQ, mcollOpenFiles(mlngCurrentFileID).DiagDC, If(mintSelectedInstruNo <> -1, marrInstruConn(mintSelectedInstruNo), INVALID_CONNECTION), m_clsFSProvider}

            mifcAgtUIContainer.NotifyUIComp(mlngCookie, AgtVespucciEventTypes.eUIFW_EVENT_DISPLAYMODE_CHANGED, varOtherControls)

        End If

        'retrieve cartridge type for later visibility processing
        If mintSelectedInstruNo <> -1 Then
            m_cartridgeType = GetCartridgeType(marrInstruConn(mintSelectedInstruNo), m_clsDAQ, mifcAppContext.Registry)
        End If

        'keep track of newly selected instrument
        With treValidationContext.Nodes

            'Find the subnodes in the Explorer Tree
            'to later add the instrument, cartridge combination nodes to

            'Find the Cartridge node ...
            nodeTestLevel = FindNode(treValidationContext, "Root/" & CStr(mlngCurrentFileID) & "/" & CStr(0) & "/" & CStr(1))
            ' ... then find the sub nodes for expanding the configuration and result trees
            nodeTestSubLevelCfg = FindNode(treValidationContext, "Root/" & CStr(mlngCurrentFileID) & "/" & CStr(1) & "/" & CStr(1))

            'Now switch to remove mode and add instrument/cartridge combination nodes to
            'both configure and result sub tree
            nNoOfInstrCartCombi = CType((GetArrayBound(arrvarInstruCart)) + 1, Short)

            'Find the last instrument/cartridge node in the configure tree
            i = nodeTestLevel.Nodes.Count

            ' Counts i down from the child count of nodeTestLevel and removes child i from both
            ' subtrees, so both are expected to hold the same number of combination nodes. The
            ' loop leaves i at 0, which is where the add loop starts.
            While i > 0
                i = i - 1
                .Remove(FindNode(treValidationContext, (GetKey(nodeTestLevel) & "/" & CStr(i))))
                .Remove(FindNode(treValidationContext, (GetKey(nodeTestSubLevelCfg) & "/" & CStr(i))))
            End While

            'Disable selection within the grid
            miSelInstruCartCombiIndex = -1

            'Now switch to add mode and add instrument/cartridge combination nodes to
            'both configure and result sub tree
            While i < nNoOfInstrCartCombi
                'Add the instrument/cartridge node to the configure sub tree
                treValidationContext.AppendNode(New Object() {"New node", (GetKey(nodeTestLevel) & "/" & CStr(i))}, FindNode(treValidationContext, (GetKey(nodeTestLevel))).Id, 1, 1, -1)
                'Add the instrument/cartridge node to the results  sub tree
                treValidationContext.AppendNode(New Object() {"New node", (GetKey(nodeTestSubLevelCfg) & "/" & CStr(i))}, FindNode(treValidationContext, (GetKey(nodeTestSubLevelCfg))).Id, 1, 1, -1)
                ' The add loop runs until i equals the element count of arrvarInstruCart, which is
                ' its upper bound plus one; a bound of 2 gives 3 nodes per subtree. Each new node
                ' shows "New node" until the loop below sets its text. Its key is the parent key
                ' plus the index, e.g. "Root/3/0/1/2" for index 2 of file 3.
                i = i + 1
            End While

            'Now switch to set mode and set text of style for selected/unselected combination of instrument/cartridge
            'First update the nodes in the configure sub tree
            nNoOfInstrCartCombi = nNoOfInstrCartCombi - 1
            ' Walks the indices from the last down to 0. Both subtrees get the same text and image
            ' for each index, so they stay in step.
            While nNoOfInstrCartCombi >= 0
                Dim treInstrCartChild As DevExpress.XtraTreeList.Nodes.TreeListNode
                treInstrCartChild = FindNode(treValidationContext, (GetKey(nodeTestLevel) & "/" & CStr(nNoOfInstrCartCombi)))
                With treInstrCartChild
                    .SetDisplayString(CStr(arrvarInstruCart(nNoOfInstrCartCombi)))
                    'Collapse the sub tree
                    .Expanded = False
                    'Set the selected image if combination of instrument and cartridge is selected
                    If nNoOfInstrCartCombi = intSelectedCombiIndex Then
                        .SetImageIndices(NodeImageType.imgNoTestSelected)
                    Else
                        .SetImageIndices(NodeImageType.imgTestSelectionNotAllowed)
                    End If
                End With
                treInstrCartChild = Nothing

                'Set style of nodes in the result sub tree
                Dim treInstrCartChild3 As DevExpress.XtraTreeList.Nodes.TreeListNode
                treInstrCartChild3 = FindNode(treValidationContext, (GetKey(nodeTestSubLevelCfg) & "/" & CStr(nNoOfInstrCartCombi)))
                With treInstrCartChild3
                    .SetDisplayString(CStr(arrvarInstruCart(nNoOfInstrCartCombi)))
                    'Collapse the result sub tree
                    .Expanded = False
                    'Set the selected image if combination of instrument and cartridge is selected
                    If nNoOfInstrCartCombi = intSelectedCombiIndex Then
                        .SetImageIndices(NodeImageType.imgNoTestSelected)
                    Else
                        .SetImageIndices(NodeImageType.imgTestSelectionNotAllowed)
                    End If
                End With
                treInstrCartChild3 = Nothing
                nNoOfInstrCartCombi = nNoOfInstrCartCombi - 1
            End While

            ' -1 means no combination is selected. In that case only the combination nodes are
            ' rebuilt and no test nodes are added.
            If (Not (intSelectedCombiIndex = -1)) Then

                'Add nodes for configuration
                nodeTestLevel = FindNode(treValidationContext, (GetKey(nodeTestLevel) & "/" & CStr(intSelectedCombiIndex)))
                nodeTestSubLevelCfg = FindNode(treValidationContext, (GetKey(nodeTestSubLevelCfg) & "/" & CStr(intSelectedCombiIndex)))
                nodeTestLevel.ExpandAll()
                nodeTestSubLevelCfg.ExpandAll()

                itestTestSet = CType(mcollOpenFiles(mlngCurrentFileID).DiagDC, Interop.AgtDiagDCCont.IAgtVespucciDiagDC).TestSet.Tests
                'build new test set hierarchy for selected instrument and cartridge combination
                For Each itestLoop In itestTestSet
                    nodeToAdd = Nothing

                    ' Configuration tests go under the selected child of "Root/<id>/0/1" and
                    ' qualification tests under the selected child of "Root/<id>/1/1". Undefined
                    ' tests get no node.
                    Select Case itestLoop.Qualification()
                        Case Interop.AgtDiagDCCont.QualificationType_Constants.ctQualIQHW
                            ' Instrument configuration or cartridge configuration
                            bIsFilterSatisfied = FilterSatisfied(itestLoop)
                            nodeToAdd = nodeTestLevel
                        Case Interop.AgtDiagDCCont.QualificationType_Constants.ctQualOQHW
                            ' Instrument qualification or cartridge qualification
                            bIsFilterSatisfied = FilterSatisfied(itestLoop)
                            nodeToAdd = nodeTestSubLevelCfg
                        Case Interop.AgtDiagDCCont.QualificationType_Constants.QUALIFICATION_TYPE_UNDEFINED
                            ' User-defined or undefined
                            nodeToAdd = Nothing
                    End Select

                    ' bIsFilterSatisfied is not reset for each test. Undefined tests set nodeToAdd
                    ' to Nothing, so a value left from an earlier test never adds them.
                    If ((Not (nodeToAdd Is Nothing)) And bIsFilterSatisfied) Then
                        ' Check if test is enabled
                        strKey = GetKey(nodeToAdd) & "/" & CStr(itestLoop.ID())
                        strNiceName = itestLoop.NiceName()

                        ' Enter all data into the result tree structure and add to that node the selectability attribute
                        If (itestLoop.Apply()) Then
                            ' Applied tests get image 8 and the others get 2. The key is the
                            ' parent key plus the test ID, e.g. "Root/3/0/1/2/17" for test 17
                            ' under combination 2 of file 3. Tag keeps the test ID.
                            nodeTestSubLevelRes = treValidationContext.AppendNode(New Object() {strNiceName, strKey}, FindNode(treValidationContext, (GetKey(nodeToAdd))).Id, NodeImageType.imgAllTestsSelected, NodeImageType.imgAllTestsSelected, -1)
                        Else
                            nodeTestSubLevelRes = treValidationContext.AppendNode(New Object() {strNiceName, strKey}, FindNode(treValidationContext, (GetKey(nodeToAdd))).Id, NodeImageType.imgNoTestSelected, NodeImageType.imgNoTestSelected, -1)
                        End If

                        ' Set parameter 'strTestID' of 'nodeTestSubLevelRes'
                        nodeTestSubLevelRes.Tag = itestLoop.ID()
                    End If
                Next

                ' Update selection images of the tree
                UpdateTestSelectionInTree(nodeTestLevel, Interop.AgtDiagDCCont.QualificationType_Constants.ctQualIQHW)
                ' Both selected combination nodes are passed in only after their tests are added,
                ' since each one's image is derived from its children.
                UpdateTestSelectionInTree(nodeTestSubLevelCfg, Interop.AgtDiagDCCont.QualificationType_Constants.ctQualOQHW)

            End If

        End With

        ' The index reads -1 throughout the rebuild and takes the new value only once all nodes
        ' are in place.
        miSelInstruCartCombiIndex = intSelectedCombiIndex

    End Sub

    '--------------------------------------------------------------------------
    '   Name:       ProcessFileClose
    '   Parameters: lngFileID (Integer) - file to be closed
    '   Comments:   Closes the indicated file. If the file is running a validation
    '               this will give the end user the opportunity to stop the validation
    '               running first
    '
    '   Revision History
    '   Date        Reason
    '   07-12-00    Created
    '   07-17-00    Changed handling of closing of the current file in tree
    '               selected and the close of the currently open file(s)
    '   09-19-00    Treat possibility "STOP" button selected in
    '               "CancelValidationAndCloseFile"
    '               Set cursor and reset after validation run stopped
    '   11-22-00    Set miTreeAction to 0 to avoid any flags setting for FILE_CLOSE
    '               that have already taken place inside clsFileIOHandler
    '               OnCloseFile method only need to update the grid rows
    ''' <summary>
    ''' ProcessFileClose
    ''' </summary>
    ''' <param name="lngFileID"></param>
    ''' <returns></returns>
    ''' <remarks>called to complete process of closing a Validation file.
    ''' If the file has been changed, the user is given the option of confirming
    ''' the closure, if the file is being closed, then any remaining open
    ''' file is given focus within the treeview. If no file remains, then the
    ''' treeview is re-initialized.  Finally, if a
    ''' Validation run is in progress for the current file, then the run is
    ''' canceled.</remarks>
    Private Function ProcessFileClose(ByVal lngFileID As Integer, Optional ByVal blnProcessingCloseAllFiles As Boolean = False) As Boolean
        Dim objFileInfo As CValidFileInfo
        Dim blnReturn As Boolean = False
        Dim bResult As Boolean

        ' lngFileID must be a key in mcollOpenFiles; otherwise the Dictionary indexer throws
        ' KeyNotFoundException.
        objFileInfo = mcollOpenFiles(lngFileID)

        'Only New Validations can be modified.
        ' the user is given the option to cancel the processing of File->Close
        ' at this point.
        bResult = True

        ' Only new validations can ask the user to confirm, and other files close without a
        ' prompt. If confirmation is refused, the file stays open and False is returned.
        If objFileInfo.IsNewValidation Then
            bResult = CanCloseActiveValidation(lngFileID, False, False)
        End If

        If bResult Then

            ' Select another file only if we are processing "Close File",
            ' i.e. do not select another file if this closure is part of 
            ' "Close All" processing.
            If Not blnProcessingCloseAllFiles Then
                ' Runs before the file is removed, since the neighbouring file is found from the
                ' node of the file being closed.
                SelectAnotherRemainingFile(lngFileID)
            End If

            'Remove the current file from memory
            RemoveValidationFile(lngFileID)

            ' set the return flag to true
            ' this means the file was successfully closed
            blnReturn = True

        End If

        Return blnReturn
    End Function

    Private Sub SelectAnotherRemainingFile(lngFileID As Long)
        Dim selNode As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim selNode2 As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim sFileKey As String


        sFileKey = "Root/" & CStr(lngFileID)

        ' The next file node is preferred, then the previous one. With no sibling left, focus
        ' falls back to rootNode.
        If FindNode(treValidationContext, (sFileKey)).NextNode IsNot Nothing Then
            selNode = FindNode(treValidationContext, (sFileKey)).NextNode
        Else
            If FindNode(treValidationContext, (sFileKey)).PrevNode IsNot Nothing Then
                selNode = FindNode(treValidationContext, (sFileKey)).PrevNode
            Else
                selNode = rootNode
            End If
        End If

        ' The previously focused node is kept so the handler receives it as the old node.
        selNode2 = treValidationContext.FocusedNode
        treValidationContext.FocusedNode = selNode                    'SetFocus

        selNode.Visible = True
        treValidationContext_FocusedNodeChanged(treValidationContext, New DevExpress.XtraTreeList.FocusedNodeChangedEventArgs(selNode2, selNode))
    End Sub

    '--------------------------------------------------------------------------
    '   Name:       ProcessFileCloseAll
    '   Parameters: None
    '   Comments:   Closes all open files
    '
    '   Revision History
    '   Date       Reason
    '   07-12-00   Created
    ''' <summary>
    ''' ProcessFileCloseAll
    ''' </summary>
    ''' <remarks>Close all open Validation Files</remarks>
    Private Sub ProcessFileCloseAll()
        Dim bln As Boolean

        bln = True

        Dim objValidationFile As CValidFileInfo
        Dim lngFileID As Integer
        ' Counting down from Count - 1 keeps i in range while closed files leave the collection; a
        ' declined file simply stays.
        Dim i As Integer

        ' Start with the highest index of the collection holding
        ' all open files in memory
        For i = mcollOpenFiles.Count - 1 To 0 Step -1

            ' obtain the current object.
            objValidationFile = mcollOpenFiles.Values.ElementAt(i)

            ' and get the key of that object
            lngFileID = objValidationFile.FileID

            ' Now use the file ID to close that file.
            ' The parameter True is used to specify that
            ' CloseFileAll processing should happen.  This will
            ' accomplish the removal of the file from the Validation
            ' area, but it will ignore updates to the UI.
            bln = bln And ProcessFileClose(lngFileID, True)
        Next

        ' bln is True only if every ProcessFileClose returned True. The And in the loop does not
        ' short-circuit, so every file is still offered for closing after one is declined. If any
        ' close was declined, no focus change is made here, and close-all processing also skips
        ' SelectAnotherRemainingFile.
        If bln Then
            ' Now that all the Validation Files are closed,
            ' the currently focused node must be changed.
            ' This is accomplished by selecting the Root as the
            ' focused Node, then changing all the relevant UI elements

            treValidationContext_FocusedNodeChanged(treValidationContext, New DevExpress.XtraTreeList.FocusedNodeChangedEventArgs(treValidationContext.FocusedNode, rootNode))
        End If

    End Sub

    Private Sub SendWindowsList(ByRef varCaptionNames As Object, ByRef varSelectedItem As Object)
        'prepares and sends parameter to be send to UI Components that are supporting an IAgtUISendWindowsList interface

        Dim conBranchNode As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim i As Short
        Dim varKeyArray() As String
        Dim strSelectedFile As String = ""

        If mlngCurrentFileID <> -1 Then	'there is a file selected
            strSelectedFile = mcollOpenFiles(mlngCurrentFileID).FileName
        End If

        'create caption names array
        'point to first instrument node
        conBranchNode = rootNode

        ' Each child of rootNode is a file node keyed "Root/<fileID>", so element 1 of the split
        ' key is the file ID. With no file nodes, varCaptionNames is not resized.
        If conBranchNode.Nodes.Count > 0 Then
            ReDim varCaptionNames(conBranchNode.Nodes.Count - 1)
            conBranchNode = conBranchNode.FirstNode

            i = 0
            Do While Not (conBranchNode Is Nothing)

                varKeyArray = VB.Split(GetKey(conBranchNode), "/")

                varCaptionNames(i) = mcollOpenFiles(CInt(varKeyArray(1))).FileName
                ' varSelectedItem is one-based, so a match on the third file node gives 3. Files
                ' are matched by name, so the last node with the selected file's name wins. If
                ' none matches, varSelectedItem is left unchanged.
                If varCaptionNames(i) = strSelectedFile Then
                    varSelectedItem = i + 1
                End If
                conBranchNode = conBranchNode.NextNode
                i = i + 1

            Loop

        End If

    End Sub

    '--------------------------------------------------------------------------
    '   Name:       TabIdToProgId
    '   Parameters: lngTabId (Long) - id of the tab
    '   Returns:    ProgId (String) - probid of the associated UI Component
    '   Comments:   Returns UI Component's ProgId associated to tab ID
    '
    '   Revision History
    '   Date       Reason
    '   07-28-00   Created
    ''' <summary>
    ''' TabIdToProgId
    ''' </summary>
    ''' <param name="lngTabId"></param>
    ''' <returns></returns>
    ''' <remarks>Translates tabId to progId</remarks>
    Private Shared Function TabIdToProgId(ByVal lngTabId As Integer) As String
        Dim strProgId As String
        'translates tab ID into UI Component ProgId

        'init
        strProgId = ""

        Select Case lngTabId

            Case TAB_CONFIGURATION
                strProgId = "AgtUICompValidConfig.AgtConfiguration"
            Case TAB_RESULTS
                strProgId = "AgtUICompValidResults.AgtUICompValidRes"
            Case TAB_LOGBOOK
                strProgId = "AgtUICompValidResults.AgtUICompValidLog"

        End Select

        Return strProgId

    End Function

    '--------------------------------------------------------------------------
    '   Name:       UpdateAppCaption
    '   Parameters: None
    '   Comments:   Based on selected node in the explorer, updates the caption
    '               of the application
    '
    '   Revision History
    '   Date        Reason
    '   09-09-00    Created
    '   09-25-00    Remove the CART name in the instrument combo box display (CAB/NMR)
    '   02-28-01    Changed VaVe to Validation
    ''' <summary>
    ''' UpdateAppCaption
    ''' </summary>
    ''' <remarks>updates the AppCaption based on the current Validation File that is in the focus of the Treeview.
    ''' When a New Validation File is selected for the file, no indicator will be displayed. For a Previously saved
    ''' Validation File, then a (read-only) label will be appended to the caption.  Only Validation Files can be
    ''' opened as (read-only).  CDA's can NOT be opened this way.</remarks>
    Private Sub UpdateAppCaption()

        Dim varUpdateInfo As System.Array
        Dim strReadOnly As String
        Dim fileSelected As CValidFileInfo

        ' Any non-zero file ID is treated as a selection here. The suffix is " - " plus the path
        ' shortened with TruncatePath to 100, with " (Read-Only)" added for files that are not new
        ' validations. An empty suffix shows no file.
        If mlngCurrentFileID <> 0 Then

            fileSelected = mcollOpenFiles(mlngCurrentFileID)

            ' Set by Validation File information.

            strReadOnly = " - " & TruncatePath(fileSelected.FileName, 100)
            If Not fileSelected.IsNewValidation() Then
                strReadOnly = strReadOnly & " (Read-Only)"
            End If

        Else
            'display no file in the caption
            strReadOnly = ""
        End If

        varUpdateInfo = Array.CreateInstance(GetType(Object), 1)
        varUpdateInfo(0) = strReadOnly
        mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_SET_APP_CAPTION, varUpdateInfo)

    End Sub

    ''--------------------------------------------------------------------------
    ''   Name:       UpdateMenuItems
    ''   Parameters: None
    ''   Comments:   Enables/disables standard menu items based on context's
    ''               state.
    ''
    ''   Revision History
    ''   Date       Reason
    ''   08-15-00   Created
    ''   11-08-00   More complex logic for disabling File-Save and File->SaveAs
    '--------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' UpdateMenuItems
    ''' </summary>
    ''' <remarks>Enables/disables standard menu items based on context's state.    </remarks>
    Private Sub UpdateMenuItems()

        Dim lngItem As Integer

        ' Values that decide if: File->Print is enabled
        Dim blnExistTestResultsAvailable As Boolean = False
        Dim blnExistTestResultsAvailableForPrinting As Boolean = False

        'Is validation running at all ?
        Dim blnIsValidationRunning As Boolean = False

        Dim OpenCAB As Boolean

        Dim itestLoop As Interop.AgtDiagDCCont.ITest
        Dim fileSelected As CValidFileInfo = Nothing
        Dim menuParent As Interop.AgtUIFramework.IAgtMenu

        ' Only IDs above 0 count as a selected file. With none, fileSelected stays Nothing and no
        ' run is taken as active.
        If mlngCurrentFileID > 0 Then 'Checking any of the currently open validation files
            fileSelected = mcollOpenFiles(mlngCurrentFileID)
            blnIsValidationRunning = fileSelected.IsRunning

        End If

        'set up a reference to the PARENT menu object
        menuParent = Me.mifcAgtUIFWInteraction.Menu

        menuParent.Enable(TALLALOR_UI_FW_MENU_ITEM_NEW) = Me.IsNewEnable()

        ' While a run is active, open, close all, page setup, print, the recent-file entries 37 to
        ' 46 and item 22 are disabled. Close stays enabled only for files that are not new
        ' validations, and 402 is shown in place of 401.
        If blnIsValidationRunning Then

            menuParent.Enable(TALLALOR_UI_FW_MENU_ITEM_CLOSE) = Not fileSelected.IsNewValidation

            menuParent.Enable(TALLALOR_UI_FW_MENU_ITEM_OPEN) = False
            menuParent.Enable(TALLALOR_UI_FW_MENU_ITEM_CLOSEALL) = False

            'activate Stop Run... / Run ... menuitem states
            menuParent.Visible(GALROLIO_START) = False
            menuParent.Visible(GALROLIO_STOP) = True

            menuParent.Enable(TALLALOR_UI_FW_MENU_ITEM_PAGESETUP) = False
            menuParent.Enable(TALLALOR_UI_FW_MENU_ITEM_PRINT) = False

            'disable validation context specific toolbar entry
            cntlActiveBar.Bands.Item("GALROLIO_MENU").Tools.Item("AGT_CONTEXT_MENU_ITEM_PRINT").Enabled = False

            ' initialize reopen last opened file entries
            For lngItem = 0 To 9
                menuParent.Enable(TALLALOR_UI_FW_MENU_ITEM_RECENTFILE1 + lngItem) = False
            Next lngItem

            ' disallow any user selection in explorer window
            menuParent.Enable(TALLALOR_UI_FW_MENU_WINDOWS) = False

        Else

            ''disable these menu items when no file is open in memory

            menuParent.Enable(TALLALOR_UI_FW_MENU_ITEM_CLOSE) = (mcollOpenFiles.Count > 0)

            menuParent.Enable(TALLALOR_UI_FW_MENU_ITEM_OPEN) = True
            menuParent.Enable(TALLALOR_UI_FW_MENU_ITEM_CLOSEALL) = (mcollOpenFiles.Count > 0)

            menuParent.Enable(TALLALOR_UI_FW_MENU_ITEM_PAGESETUP) = True

            If Not fileSelected Is Nothing Then

                ' Print (29) and the toolbar print tool need at least one test of the selected
                ' file with results; with no file, both are disabled.
                For Each itestLoop In CType(fileSelected.DiagDC, Interop.AgtDiagDCCont.IAgtVespucciDiagDC).TestSet.Tests

                    If (itestLoop.Results.Count > 0) Then
                        blnExistTestResultsAvailable = True
                        Exit For
                    End If

                Next itestLoop

            End If

            menuParent.Enable(TALLALOR_UI_FW_MENU_ITEM_PRINT) = blnExistTestResultsAvailable
            'disable validation context specific toolbar entry
            cntlActiveBar.Bands.Item("GALROLIO_MENU").Tools.Item("AGT_CONTEXT_MENU_ITEM_PRINT").Enabled = blnExistTestResultsAvailable

            If Not fileSelected Is Nothing Then

                ' OpenCAB stays False without a selected file, so 401 is hidden then.
                OpenCAB = fileSelected.IsNewValidation
                For Each itestLoop In CType(fileSelected.DiagDC, Interop.AgtDiagDCCont.IAgtVespucciDiagDC).TestSet.Tests
                    If itestLoop.Apply Then
                        blnExistTestResultsAvailableForPrinting = True
                        Exit For
                    End If
                Next itestLoop

            End If

            ' hide this option in CAB context until it gets implemented
            menuParent.Visible(GALROLIO_START) = OpenCAB

            'Disabling or Enabling Run Validations Menu depending on Licenses
            If Not m_clsFSProvider Is Nothing Then
                ' blnExistTestResultsAvailableForPrinting decides whether 401 is enabled. It is
                ' true only when a test has Apply set and, if the FS provider exists,
                ' CanStartValidationRun is also true.
                blnExistTestResultsAvailableForPrinting = m_clsFSProvider.CanStartValidationRun And blnExistTestResultsAvailableForPrinting
            End If
            menuParent.Enable(GALROLIO_START) = blnExistTestResultsAvailableForPrinting

            menuParent.Visible(GALROLIO_STOP) = False

            ' initialize reopen last opened file entries
            For lngItem = 0 To 9
                menuParent.Enable(TALLALOR_UI_FW_MENU_ITEM_RECENTFILE1 + lngItem) = True
            Next lngItem

            ' allow any user selection in explorer window
            menuParent.Enable(TALLALOR_UI_FW_MENU_WINDOWS) = (mcollOpenFiles.Count > 0)
        End If

        menuParent = Nothing

    End Sub

    Private Sub UpdateTestResultInTree(ByVal testNode As DevExpress.XtraTreeList.Nodes.TreeListNode, Optional ByVal eTestStatus As Interop.AgtDiagDCCont.TestStatus_Constants = Interop.AgtDiagDCCont.TestStatus_Constants.agtTestStatusNotRun, Optional ByRef eTestStatusImage As NodeImageType = NodeImageType.imgNoTestSelected, Optional ByVal blnRunning As Boolean = False)
        ' eTestStatusImage [in/out]. Specifies to which image (and test status) the given test node should be set, depending on 
        ' its acutal test result. 
        ' When "eTestStatus" is requested, it equals to the Test Result of the Validation Test, 
        ' Otherwise "eTestStatusImage" takes value that depends on the store in Validation Test elements and bits 
        ' specified by Vessucci "ITestStatus" ->"Status"

        Select Case eTestStatus
            ' eTestStatusImage is ByRef, so the chosen image is returned to the caller. A status
            ' not listed keeps the caller's value, imgNoTestSelected by default, as the node
            ' image. A verified test shows imgRunPending while blnRunning is True.
            Case Interop.AgtDiagDCCont.TestStatus_Constants.TEST_STATUS_EXECUTED_VERIFIED
                ' All measurements in Pass
                ' Set the test result image according to test state (if it is in progress or already finished)
                If blnRunning Then
                    eTestStatusImage = NodeImageType.imgRunPending
                Else
                    eTestStatusImage = NodeImageType.imgAllTestsSelected
                End If
            Case Interop.AgtDiagDCCont.TestStatus_Constants.TEST_STATUS_EXECUTED_NOT_VERIFIED
                ' At least one of the measurements has failed
                eTestStatusImage = NodeImageType.imgTestFailed
            Case 12
                eTestStatusImage = NodeImageType.imgTestPassed
            Case 7
                eTestStatusImage = NodeImageType.imgTestFailed
            Case 13
                eTestStatusImage = NodeImageType.imgTestPassed
            Case 9
                eTestStatusImage = NodeImageType.imgTestFailed
            Case 11
                eTestStatusImage = NodeImageType.imgTestPassed
            Case 10
                eTestStatusImage = NodeImageType.imgTestPassed
            Case 8
                eTestStatusImage = NodeImageType.imgTestWithMixedResults
            Case 5
                eTestStatusImage = NodeImageType.imgTestWithMixedResults
            Case 6
                eTestStatusImage = NodeImageType.imgTestWithMixedResults
        End Select

        testNode.SetImageIndices(eTestStatusImage)

        UpdateTestResultWRTTestStatus(testNode)

    End Sub

    Private Sub UpdateTestSelectionInTree(ByVal nodeLevel4or5 As DevExpress.XtraTreeList.Nodes.TreeListNode, ByVal qualification As Interop.AgtDiagDCCont.QualificationType_Constants)
        Dim nodeInstrumentLevel, nodeSubNodes As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim eNewImage, eChildNodeImage As NodeImageType
        Dim nNoOfSelectedTests As Integer
        Dim strFileKey As String

        If qualification = Interop.AgtDiagDCCont.QualificationType_Constants.QUALIFICATION_TYPE_UNDEFINED Then
            Codesite.TraceError("Invalid qualification in UpdateTestSelectionInTree()")
            Exit Sub
        End If

        ' Walk down the tree (sub-nodes) and increment the count for all selected tests
        nodeSubNodes = nodeLevel4or5.FirstNode
        While Not (nodeSubNodes Is Nothing)
            ' Only image index 8 counts as selected. 8 is the index OnUpdateInstruCartridges gives
            ' to tests whose Apply() is true, so the two must stay in step.
            If nodeSubNodes.ImageIndex = NodeImageType.imgAllTestsSelected Then
                nNoOfSelectedTests = nNoOfSelectedTests + 1
            End If
            nodeSubNodes = nodeSubNodes.NextNode
        End While

        If nNoOfSelectedTests = 0 Then
            ' If the number of selected tests in the instrument is zero then the instrument must have been selected before
            ' during selecting the test from the tree.
        ElseIf nodeLevel4or5.Nodes.Count = nNoOfSelectedTests Then
            ' If the node number is identical with the selection count then all tests are selected.
            nodeLevel4or5.SetImageIndices(NodeImageType.imgAllTestsSelected)
        Else
            ' If the selection count is >0 and < node count then at least one test of the selected instrument is not selected.
            nodeLevel4or5.SetImageIndices(NodeImageType.imgSomeTestsSelected)
        End If

        ' Walk up the tree (parent) and set for every node either:
        ' - image to "FULL" if all test nodes are selected
        ' - image to "PARTLY" if some test nodes are selected
        ' - image to "NONE" if no test node is selected
        With treValidationContext.Nodes
            strFileKey = "Root/" & CStr(mlngCurrentFileID)
            nodeInstrumentLevel = nodeLevel4or5

            ' Climbs one level per pass until the current file's node "Root/<id>" is reached, so
            ' nodeLevel4or5 must lie under that file's node. Each pass folds the images of the
            ' node and all its siblings through GetImageStatus and gives the result to the parent.
            ' Starting at "Root/3/0/1/2", this sets "Root/3/0/1", then "Root/3/0", then "Root/3".
            While GetKey(nodeInstrumentLevel) <> strFileKey
                eNewImage = nodeInstrumentLevel.ImageIndex
                nodeSubNodes = nodeInstrumentLevel.ParentNode.FirstNode
                While Not (nodeSubNodes Is Nothing)
                    eChildNodeImage = nodeSubNodes.ImageIndex
                    eNewImage = GetImageStatus(eNewImage, eChildNodeImage)
                    nodeSubNodes = nodeSubNodes.NextNode
                End While
                nodeInstrumentLevel = nodeInstrumentLevel.ParentNode
                nodeInstrumentLevel.SetImageIndices(eNewImage)
            End While
        End With

    End Sub

End Class 'ctrlValidation
