' Runs the verification tree's reaction to diagnosis events and node clicks, and keeps the open
' validation files in step with the tree. Start events from mclsDiagnose and ProcessTreeNodeClick
' take the same path: find the tree node by its "Root/<fileID>/..." key or by a Tag holding a test
' ID, update the context bar and tabs through the UI framework, then load or notify a UI component
' by ProgID. mlngCurrentFileID, mcollOpenFiles, m_lngCurrTab and mstrCurrentProgId are shared
' state that later calls read back. A file is first registered in mcollOpenFiles and the tree, and
' both are later removed together through RemoveValidationFile.
Option Strict Off
Option Explicit On

Imports expo=Interfaces.ADInterfaces
Imports dbExpo=Interfaces.ExpoInterfaces
Imports System.Xml.XPath
Imports DevExpress.XtraTreeList.Nodes
Imports Interop.AgtUIFramework
Imports Interop.Ax.Actbar2
Imports Interop.AgtDiagDCCont
Imports System.Collections.Generic
Imports Interop.RSManager
Imports SystemConstants = Interop.SystemDataAccess.SystemConstants
Imports Interop.SystemInfoLibVB
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Interop.AgtDataAccess
Imports Interop.AgtLicenseAccess
Imports Interop.AgtRegAccess
Imports Interop.AgtDiagDCMgr
Imports Interop.AgtESigDialog
Imports Interop.BASecurity
Imports acBarBuild=GalroLio.clsActBarBuilder


Partial Public NotInheritable Class ctrlValidation
    Inherits System.Windows.Forms.UserControl
    Implements Interop.AgtUIFramework.IAgtUIContext

#Region ""

    ' InstrumentType as per agtdiag dc
    ' selected instrument

    'current active FileID

    ' need to store current context to determine if we need to drop the errors in the report

    'When node changes are disabled, stop highlighting a node

#End Region ' 

#Region "IADContext Calls (QI callback mechanism)"

#Region "IADContext"


#Region "Property: hwnd"
#End Region 'property hwnd

#Region "Method: ADInit"

    ''' <summary>
    ''' Runs when a single test starts. It shows the test in the status and context bars, sets the
    ''' chip image label from the test's qualification, then selects that test's node under its
    ''' assay node as if it had been clicked.
    ''' </summary>
    Private Sub mclsDiagnose_StartTest(ByVal ifcTest As Interop.AgtDiagDCCont.ITest) Handles mclsDiagnose.StartTest
        Dim objChildNode As TreeListNode
        Dim ssarraySelection() As Object
        Dim strAssayKey As String
        Dim strQual As String

        Try

            'update the status bar
            strQual = ""

            mifcAgtUIFWInteraction.StatusBar.Text = "Test " & ifcTest.NiceName & " started."

            mifcAgtUIFWInteraction.ContextBar.SetEventState(AgtEventLevel.NoEvent, _
                            "Running - " & ifcTest.NiceName, "", -1)

            ' Each qualification pair maps to one label, so both ctQualIQSW and ctQualIQHW give
            ' "IQ".
            Select Case ifcTest.Qualification
                Case QualificationType_Constants.ctQualIQSW, QualificationType_Constants.ctQualIQHW
                    strQual = "IQ"
                Case QualificationType_Constants.ctQualOQSW, QualificationType_Constants.ctQualOQHW
                    strQual = "OQ"
                Case QualificationType_Constants.QUALIFICATION_TYPE_UNDEFINED
                    strQual = ""
            End Select
            mifcAgtUIFWInteraction.ContextBar.SetChipImage(3, strQual, True)

            ' The assay node key comes from the qualification and assay class. The test nodes are
            ' that node's children, and each child's Tag holds a test ID.
            strAssayKey = GetNodeKeyFromQualification(ifcTest.Qualification, ifcTest.AssayClass)


            objChildNode = FindNode(treValidationContext, strAssayKey).FirstNode
            ' The Results tab is enabled before the node is processed, so ProcessTreeNodeClick
            ' finds it available when it picks a tab.
            ReDim ssarraySelection(0)
            ssarraySelection(0) = TAB_RESULTS
            mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_ENABLE_TAB, ssarraySelection)
            ' Walks the siblings until a Tag equals the test ID. If no child matches, the loop
            ' ends on Nothing and nothing is selected or updated.
            Do Until objChildNode Is Nothing
                If objChildNode.Tag = ifcTest.ID Then
                    objChildNode.Visible = True
                    ' Image index 10 is set before the click handling and the result update, which
                    ' may change the image again.
                    objChildNode.SetImageIndices(10)
                    ProcessTreeNodeClick(objChildNode)
                    UpdateTestResultWRTTestStatus(objChildNode)
                    Exit Do
                End If
                objChildNode = objChildNode.NextNode
            Loop

          
        Catch e As Exception
            ShowError(e)
        End Try

    End Sub


    ''' <summary>
    ''' Runs before a run starts. It saves the active file, marks it as having run, renames its tree
    ''' node and tells the application context about the new path. It then removes instrument
    ''' configuration nodes other than the selected one. It returns True straight away if SaveFile
    ''' reports failure, and False after the whole sequence.
    ''' </summary>
    Private Function OnBeforeStartRun() As Boolean

        Dim CurrValidFile As CValidFileInfo
        Dim lCurrentInstru As Short
        Dim objChildNodeIQOQPV, objChildNodeIQOQPVvalue As TreeListNode
        Dim bCanProceed As Boolean = True
        Dim objInstruNodeIQOQPVtest As TreeListNode
        Dim ssaInstr() As Object
        Dim strFileName As String = ""

        ' strFileName is passed to SaveFile and used below as the saved path.
        If Not Me.SaveFile(strFileName, False) Then Return bCanProceed

        ' Lets pending window messages run before the open-file entry and the tree are read.
        Application.DoEvents()

        CurrValidFile = mcollOpenFiles.Item(mlngCurrentFileID)
        ' This flag later makes CanCloseActiveValidation offer read-only mode instead of
        ' discarding the file.
        CurrValidFile.AtleastRanOnce = True

        objChildNodeIQOQPV = FindNode(treValidationContext, "Root/" & CStr(mlngCurrentFileID))
        objChildNodeIQOQPV.SetValue(0, IO.Path.GetFileName(strFileName))

        ' Update code 1008 gets {old path, new path, True}. The old path is read from
        ' CurrValidFile before it is overwritten on the next lines, so the order matters.
        ReDim ssaInstr(2)
        ssaInstr(0) = CurrValidFile.FileName
        ssaInstr(1) = strFileName
        ssaInstr(2) = True

        mifcAppContext.Update(mlngCookie, 1008, ssaInstr)

        CurrValidFile.FileName = strFileName

        AddToRecentValidationFileList(strFileName)
        UpdateContextBar()

        'delete node if other instrument configs removed from list
        objChildNodeIQOQPVvalue = FindNode(treValidationContext, "Root/" & mlngCurrentFileID & "/" & _
                CStr(0) & "/" & CStr(1))

        objInstruNodeIQOQPVtest = FindNode(treValidationContext, "Root/" & mlngCurrentFileID & "/" & _
                            CStr(1) & "/" & CStr(1))

        ' Both subtrees hold one child per instrument/cartridge combination, with the index as the
        ' last key part. Every index except miSelInstruCartCombiIndex is removed from both. The
        ' loop bound is read once at the start, so it stays fixed while children are removed.
        For lCurrentInstru = 0 To objChildNodeIQOQPVvalue.Nodes.Count - 1
            If lCurrentInstru <> miSelInstruCartCombiIndex Then
                treValidationContext.Nodes.Remove(FindNode(treValidationContext, GetKey(objChildNodeIQOQPVvalue) & "/" & lCurrentInstru))
                treValidationContext.Nodes.Remove(FindNode(treValidationContext, GetKey(objInstruNodeIQOQPVtest) & "/" & lCurrentInstru))
            End If
        Next lCurrentInstru

        bCanProceed = False
        UpdateMenuItems()
        UpdateAppCaption()
        Return bCanProceed
    End Function


    ''' <summary>
    ''' Runs when a whole validation run starts. It clears the abort flag, shows a running state,
    ''' writes a run-started log item and enables the Logbook tab.
    ''' </summary>
    Private Sub mclsDiagnose_StartRun() Handles mclsDiagnose.StartRun
        Dim saUpdate() As Object
        Try
            ' Reset at every run start so an abort from an earlier run does not carry over.
            m_blnRunAborted = False

            mifcAgtUIFWInteraction.ContextBar.SetEventState(AgtEventLevel.BasicEvent, _
           "Test Running", "Verification Test Running", -1)

            AddLogItem(enumLogItemType.enum_VALIDATION_RUN_STARTED, "")


            ReDim saUpdate(0)
            saUpdate(0) = TAB_LOGBOOK

            mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_ENABLE_TAB, saUpdate)

        Catch e As Exception
            ShowError(e)
        End Try

    End Sub

#End Region ' ADInit

#Region "helper functions"

    ''' <summary>
    ''' Each call returns the counter plus one and stores it. For example, a counter of 3 returns 4,
    ''' and the next call returns 5.
    ''' </summary>
    Private Function GenerateUniqueFileId() As Integer
        mlngFileIdCounter += 1
        Return mlngFileIdCounter
    End Function

    ''' <summary>
    ''' A new validation is allowed only if the file-system provider, when present, permits a run
    ''' and no new validation file is running. Read-only files that are running do not block it.
    ''' </summary>
    Private Function IsNewEnable() As Boolean
        Dim objValidInfo As CValidFileInfo

        If Not m_clsFSProvider Is Nothing Then
            If Not m_clsFSProvider.CanStartValidationRun Then Return False
        End If

        For Each objValidInfo In mcollOpenFiles.Values
            If objValidInfo.IsNewValidation Then
                If objValidInfo.IsRunning Then
                    Return False     '<< value (spl status : dimmed) - test is run in the new validation file
                End If
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Decides whether the active validation can close, and may close it. With the default -1 it
    ''' looks for the first open file flagged IsNewValidation, and returns True if none exists.
    ''' Otherwise it uses the given ID. A file that has run asks about switching to read-only. A
    ''' file that never ran asks only when it is dirty, and then removes it.
    ''' </summary>
    Private Function CanCloseActiveValidation(Optional ByVal lngFileID As Integer = -1, _
          Optional ByVal blnIsRemoveNode As Boolean = True, _
          Optional ByVal blnCalledFromContextLeave As Boolean = False) As Boolean

        Dim strMsg As String
        Dim blnResult As Boolean
        Dim lngResponse As MsgBoxResult
        Dim CurrValidFile As CValidFileInfo = Nothing

        Dim blnBlankFile As Boolean

        blnResult = True

        If lngFileID = -1 Then
            ' An empty collection also passes through the loop below, finds no new file, and
            ' returns True.
            If mcollOpenFiles.Count = 0 Then
                'no validation file is currently open 
                blnResult = True
            End If

            'look for the blank file
            For Each CurrValidFile In mcollOpenFiles.Values
                If CurrValidFile.IsNewValidation Then
                    blnBlankFile = True
                    Exit For
                End If
            Next CurrValidFile

            If Not blnBlankFile Then
                blnResult = True
                'means there is no active (edit able) file present in the collection
                Return blnResult
            End If

        Else
            ' An ID given directly is looked up without checking that it is a new validation file,
            ' but only new files reach the prompts below.
            CurrValidFile = mcollOpenFiles.Item(lngFileID)
        End If

        If CurrValidFile Is Nothing Then
            blnResult = True
            Return blnResult
        End If

        If CurrValidFile.IsNewValidation Then
            ' Once a file has run, its results are kept. Answering Yes converts the file to
            ' read-only and does not remove it.
            If CurrValidFile.AtleastRanOnce Then
                strMsg = "Verification file will no longer be active. All results up to the last run will be saved as a read only file." & vbCrLf & _
                         "Do you want to continue?"
                lngResponse = mifcAppContext.Msgbox(strMsg, "", AgtMsgBoxStyle.agtMsgQuestion + AgtMsgBoxStyle.agtMsgYesNo)

                If lngResponse = MsgBoxResult.No Then
                    blnResult = False
                    Return blnResult
                Else
                    ' Instrument data is written back only when the selected instrument's
                    ' connection entry is not INVALID_CONNECTION.
                    If marrInstruConn(mintSelectedInstruNo) <> INVALID_CONNECTION Then
                        'update iq-oq-pv nodes
                        UpdateInstrumentsInSDAL(CurrValidFile)
                    End If

                    ' When called from a context leave, the conversion to read-only is skipped,
                    ' and the tree and file stay as they are.
                    If Not blnCalledFromContextLeave Then
                        RemoveTestNodes()
                        OpenInReadOnlyMode(CurrValidFile)
                    End If

                    blnResult = True
                    Return blnResult
                End If
            End If

            If CurrValidFile.IsDirty Then
                strMsg = "All settings made in new verification will be lost." & vbCrLf & _
                                 "Do you want to continue?"
                lngResponse = mifcAppContext.Msgbox(strMsg, "", AgtMsgBoxStyle.agtMsgQuestion + AgtMsgBoxStyle.agtMsgYesNo)
            Else
                ' A clean file that never ran is treated as confirmed, so it is dropped without
                ' asking.
                lngResponse = MsgBoxResult.Yes
            End If

            If (lngResponse = MsgBoxResult.Yes) Then
                ' With blnIsRemoveNode False the caller gets True but the file stays open.
                ' Otherwise another file is selected first, so the current selection does not
                ' point at the node being removed.
                If blnIsRemoveNode Then
                    SelectAnotherRemainingFile(CurrValidFile.FileID)
                    RemoveValidationFile(CurrValidFile.FileID)
                End If

                blnResult = True

            Else

                blnResult = False

            End If

        End If

        Return blnResult

    End Function


    ''' <summary>
    ''' For every test marked Apply in the given data container, it refreshes the status through
    ''' mclsDiagnose, clears Apply and shows the test's node, if any, as not selected. Does nothing
    ''' when the container is Nothing.
    ''' </summary>
    Private Sub UnselectDirtyNodes(ByVal ifcDiagnoseDC As Interop.AgtDiagDCCont.AgtVespucciDiagDC)
        Dim objCurrentTestNode As TreeListNode
        Dim ifcTest As ITest

        If ifcDiagnoseDC Is Nothing Then Exit Sub

        objCurrentTestNode = Nothing

        For Each ifcTest In ifcDiagnoseDC.TestSet.Tests
            If ifcTest.Apply Then

                ' Nodes are found by Tag = test ID. A test without a node still has its status set
                ' and its Apply flag cleared.
                objCurrentTestNode = FindNodeByTag(treValidationContext, ifcTest.ID)

                mclsDiagnose.SetTestStatus(ifcTest)

                ifcTest.Apply = False
                If Not objCurrentTestNode Is Nothing Then
                    objCurrentTestNode.SetImageIndices(NodeImageType.imgNoTestSelected)
                    UpdateTestResultInTree(objCurrentTestNode, ifcTest.Status, _
                                         NodeImageType.imgNoTestSelected, False)
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Removes a file from the tree, the current selection, the application context and
    ''' mcollOpenFiles, in that order.
    ''' </summary>
    Private Sub RemoveValidationFile(ByVal lngFileID As Integer)
        Dim ssarraySelection() As Object


        treValidationContext.Nodes.Remove(FindNode(treValidationContext, "Root/" & CStr(lngFileID)))

        ' Resets the current ID to 0 only when the removed file was the active one.
        If lngFileID = mlngCurrentFileID Then mlngCurrentFileID = 0

        ReDim ssarraySelection(2)
        ' Code 1008 gets {path, "", True}, an empty new path. The path is read from
        ' mcollOpenFiles, so this must run before the Remove below.
        ssarraySelection(0) = mcollOpenFiles.Item(lngFileID).FileName
        ssarraySelection(1) = ""
        ssarraySelection(2) = True
        mifcAppContext.Update(mlngCookie, 1008, ssarraySelection)
        mcollOpenFiles.Remove(lngFileID)

    End Sub

    ''' <summary>
    ''' Compares paths case-insensitively with CompareMethod.Text. If no file matches, the loop ends
    ''' and the function returns the default False.
    ''' </summary>
    Private Function IsFileAlreadyOpen(ByVal strFileName As String) As Boolean
        Dim CurrValidFile As CValidFileInfo
        For Each CurrValidFile In mcollOpenFiles.Values
            If StrComp(CurrValidFile.FileName, strFileName, CompareMethod.Text) = 0 Then
                Return True
            End If
        Next
    End Function

    ''' <summary>
    ''' Stops the diagnosis and shows a warning-level "Test Aborted" state on the context bar.
    ''' </summary>
    Private Sub OnStopValidationRun()
        mclsDiagnose.StopDiagnosis()

        mifcAgtUIFWInteraction.ContextBar.SetEventState(AgtEventLevel.WarnEvent, _
                "Test Aborted", "User has aborted the test.", -1)

    End Sub

    ''' <summary>
    ''' While canChangeNodes is False, no node can take focus, so the highlight stays where it is.
    ''' </summary>
    Private Sub treValidationContext_BeforeFocusNode(ByVal sender As Object, ByVal e As DevExpress.XtraTreeList.BeforeFocusNodeEventArgs) Handles treValidationContext.BeforeFocusNode
        e.CanFocus = canChangeNodes
    End Sub

    ''' <summary>
    ''' Central handler for a selected tree node. The root shows an HTML page. Any other node is
    ''' resolved to a depth from its key, and the depth, with the current tab, chooses the UI
    ''' component ProgID and which tabs to hide, show, enable or disable. The component is reloaded
    ''' only when the file changed, the node is not selectable, or the ProgID differs. Otherwise the
    ''' loaded component is only notified.
    ''' </summary>
    Private Sub ProcessTreeNodeClick(ByVal nod As TreeListNode)

        Dim objParam() As Object
        Dim strProgID As String
        Dim lngQualificationIdx As Short
        Dim strArr() As String
        Dim blnRefreshUI As Boolean
        Dim blnQualChanged As Boolean
        Dim enaVistaResButton As Boolean
        Dim blnAssayChanged As Boolean
        Dim assayClass As AssayClassType_Constants
        Dim eNewQual As QualificationType_Constants
        Dim nodQualRoot As TreeListNode
        Dim objArrActiveProp() As Object

        strProgID = ""

        If nod Is Nothing Then

            ' A Nothing node is rejected with an exception rather than being treated as the root.
            Throw New NullReferenceException("nod is Nothing")

        ElseIf GetKey(nod) = "Root" Then
            InvokeUIComp("gartevia.agtdisplayhtml")
            mifcAgtUIFWInteraction.ContextBar.Context = ""
            mifcAgtUIFWInteraction.ContextBar.SetEventState(AgtEventLevel.NoEvent, "", "", -1)
            mifcAgtUIFWInteraction.StatusBar.Text = ""
        Else
            ' Keys have the form "Root/<fileID>/...", so strArr(1) is the file ID, and the value
            ' from GetArrayBound serves as the node depth.
            strArr = Split(GetKey(nod), "/", -1, CompareMethod.Text)
            lngQualificationIdx = GetArrayBound(strArr)
            eNewQual = GetQualificationFromNode(nod)
            Select Case lngQualificationIdx
                ' For test or measurement depths, focus moves down to the first child, and to its
                ' first child when there is one, so the same leaf is chosen each time. With no
                ' child, the original node is kept.
                Case 4, 5  'nod is ether test or measurement
                    nodQualRoot = nod
                    nod = nod.FirstNode
                    If nod IsNot Nothing AndAlso nod.FirstNode IsNot Nothing Then
                        nod = nod.FirstNode
                    End If

                    If nod IsNot Nothing Then
                        'set the focused node so the application behaviour is 
                        'consistent every time
                        treValidationContext.FocusedNode = nod
                        strArr = Split(GetKey(nod), "/", -1, CompareMethod.Text)
                        lngQualificationIdx = GetArrayBound(strArr)
                    Else
                        nod = nodQualRoot
                        nodQualRoot = Nothing
                    End If
            End Select

            ' Read again because nod may have moved to a child above.
            eNewQual = GetQualificationFromNode(nod)
            assayClass = GetAssayClassFromNode(nod)


            'do the ctx, and uic update only if the nodes selected are differnt. 
            If mlngCurrentFileID <> CInt(strArr(1)) Then
                blnRefreshUI = True
                mlngCurrentFileID = CInt(strArr(1))

                'retain the info of qualification and assay, to update 
                'on file change if qual and assay has been changed 
                m_typCurrentQualification = eNewQual
                m_typCurrentAssayClass = assayClass
            Else
                ' Within the same file, a qualification or assay class change only sets
                ' blnAssayChanged, which leads to a notification below instead of a reload.
                If eNewQual <> m_typCurrentQualification Or _
                   (assayClass <> m_typCurrentAssayClass) Then
                    'if Asay or Qual has been changed 
                    blnAssayChanged = True
                    'retain the info of qualification and assay, to update 
                    'on file change if qual and assay has been changed 
                    m_typCurrentQualification = eNewQual
                    m_typCurrentAssayClass = assayClass
                End If

                ' Nodes shown as not selectable always force a reload.
                If nod.ImageIndex = NodeImageType.imgTestSelectionNotAllowed Then
                    blnRefreshUI = True
                End If
            End If


            ' Depth 1 gives the basic configuration component, and depths 2 and 3 give the basic
            ' explore component. From depth 4 the choice follows m_lngCurrTab: Configuration,
            ' Results, or the log component for any other tab.
            If lngQualificationIdx = 1 Then
                strProgID = "AgtUICompValidBasicCon.AgtBasicConfig"
            ElseIf lngQualificationIdx > 1 And lngQualificationIdx < 4 Then
                strProgID = "AgtUICompValidBasicCon.AgtBasicExplore"
            ElseIf lngQualificationIdx >= 4 Then

                If m_lngCurrTab = TAB_CONFIGURATION Then
                    strProgID = "AgtUICompValidConfig.AgtConfiguration"
                ElseIf m_lngCurrTab = TAB_RESULTS Then
                    strProgID = "AgtUICompValidResults.AgtUICompValidRes"
                Else
                    strProgID = "AgtUICompValidResults.AgtUICompValidLog"
                End If
            End If

            ReDim objArrActiveProp(0)

            ' Instrument-level depths hide the Results and Logbook tabs and switch to
            ' Configuration.
            If lngQualificationIdx >= 1 And lngQualificationIdx < 4 Then
               
                'disable measurement and test selection is the node clicked is instrument
                objArrActiveProp(0) = TAB_RESULTS 'make the saCurrentTestType valid
                mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_HIDE_TAB, objArrActiveProp)
                objArrActiveProp(0) = TAB_LOGBOOK 'make the saCurrentMesurementName valid
                mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_HIDE_TAB, objArrActiveProp)
                objArrActiveProp(0) = TAB_CONFIGURATION 'make the saCurrentRunName valid
                mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_SET_CURRENT_TAB, objArrActiveProp)

            ElseIf lngQualificationIdx >= 4 Then
                ' A depth-4 node with no children is treated like an instrument node. It uses the
                ' explore component and gets the same tab handling.
                If nod.Nodes.Count = 0 And lngQualificationIdx = 4 Then
                    strProgID = "AgtUICompValidBasicCon.AgtBasicExplore"

                    objArrActiveProp(0) = TAB_RESULTS 'make the saCurrentTestType valid
                    mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_HIDE_TAB, objArrActiveProp)
                    objArrActiveProp(0) = TAB_LOGBOOK 'make the saCurrentMesurementName valid
                    mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_HIDE_TAB, objArrActiveProp)
                    objArrActiveProp(0) = TAB_CONFIGURATION 'make the saCurrentRunName valid
                    mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_SET_CURRENT_TAB, objArrActiveProp)
                Else
                    'enable measurement and test selection because user selected either test or inst/meas node
                    objArrActiveProp(0) = TAB_RESULTS 'make the saCurrentTestType valid
                    mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_SHOW_TAB, objArrActiveProp)
                    objArrActiveProp(0) = TAB_LOGBOOK 'make the saCurrentMesurementName valid
                    mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_SHOW_TAB, objArrActiveProp)

                Dim cvOpenFile As CValidFileInfo = mcollOpenFiles(mlngCurrentFileID)
                ' The node Tag is stored as the current test ID. IsEnableResultTab below reads it
                ' back.
                cvOpenFile.CurrentTestID = CInt(nod.Tag)
                ' The Logbook is enabled once the file has run or its data container is read-only.
                ' Otherwise it is disabled.
                If cvOpenFile.AtleastRanOnce Or (CType(cvOpenFile.DiagDC, Interop.AgtDiagDCCont.IAgtVespucciDiagDC)).IsReadOnly Then
                    objArrActiveProp(0) = TAB_LOGBOOK
                    mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_ENABLE_TAB, objArrActiveProp)
                Else
                    objArrActiveProp(0) = TAB_LOGBOOK 'make the saCurrentMesurementName valid
                    mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_DISABLE_TAB, objArrActiveProp)
                End If
                cvOpenFile = Nothing

                ' When the current test has no results, the Results tab is disabled and the view
                ' switches to Configuration, unless the Configuration component is already loaded.
                If IsEnableResultTab() Then
                    'disable result tab
                    objArrActiveProp(0) = TAB_RESULTS
                    mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_ENABLE_TAB, objArrActiveProp)
                Else
                    If Not StrComp(mstrCurrentProgId, "AgtUICompValidConfig.AgtConfiguration", CompareMethod.Text) = 0 Then
                        strProgID = "AgtUICompValidConfig.AgtConfiguration"
                        objArrActiveProp(0) = TAB_CONFIGURATION 'make the saCurrentRunName valid
                        mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_SET_CURRENT_TAB, objArrActiveProp)
                        m_lngCurrTab = TAB_CONFIGURATION
                    End If
                    objArrActiveProp(0) = TAB_RESULTS
                    mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_DISABLE_TAB, objArrActiveProp)
                End If


                ' Makes the framework's current tab match the component that was chosen.
                If StrComp(strProgID, "AgtUICompValidConfig.AgtConfiguration", CompareMethod.Text) = 0 Then
                    objArrActiveProp(0) = TAB_CONFIGURATION 'make the saCurrentRunName valid
                    mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_SET_CURRENT_TAB, objArrActiveProp)
                ElseIf StrComp(strProgID, "AgtUICompValidResults.AgtUICompValidRes", CompareMethod.Text) = 0 Then
                    objArrActiveProp(0) = TAB_RESULTS 'make the saCurrentTestType valid
                    mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_SET_CURRENT_TAB, objArrActiveProp)
                ElseIf StrComp(strProgID, "AgtUICompValidResults.AgtUICompValidLog", CompareMethod.Text) = 0 Then
                    objArrActiveProp(0) = TAB_LOGBOOK 'make the saCurrentAssaySet valid
                    mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_SET_CURRENT_TAB, objArrActiveProp)
                End If

                End If
            End If


            ' Without a reload, the loaded Configuration or Results component receives notices
            ' instead: a qualification change when blnAssayChanged is set, then always the current
            ' test. Any other ProgID is reloaded even when it matches.
            If Not blnRefreshUI And mstrCurrentProgId = strProgID Then
                If strProgID = "AgtUICompValidConfig.AgtConfiguration" Or _
                   strProgID = "AgtUICompValidResults.AgtUICompValidRes" Then

                    If blnAssayChanged Then
                        ReDim objParam(1)
                        objParam(0) = m_typCurrentQualification
                        objParam(1) = m_typCurrentAssayClass
                        mifcAgtUIContainer.NotifyUIComp(mlngCookie, AgtVespucciEventTypes.eUIFW_EVENT_QUALIFICATION_CHANGED, objParam)
                    End If

                    If blnQualChanged Then
                        ReDim objParam(0)
                        enaVistaResButton = False
                        ' The button flag is True only for a new, idle validation file whose
                        ' focused node is selectable.
                        If mcollOpenFiles(mlngCurrentFileID).IsNewValidation Then
                            If Not mcollOpenFiles(mlngCurrentFileID).IsRunning Then
                                If Not treValidationContext.FocusedNode Is Nothing Then
                                    If treValidationContext.FocusedNode.ImageIndex <> NodeImageType.imgTestSelectionNotAllowed Then
                                        enaVistaResButton = True
                                    End If
                                End If
                            End If
                        End If
                        ReDim objParam(0)
                        objParam(0) = enaVistaResButton
                        mifcAgtUIContainer.NotifyUIComp(mlngCookie, AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_INFO_CHANGED, objParam)
                    End If

                    ReDim objParam(0)
                    objParam(0) = GetCurrentTest()
                    mifcAgtUIContainer.NotifyUIComp(mlngCookie, AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_CHANGED, objParam)
                Else
                    InvokeUIComp(strProgID)
                End If

            Else

                InvokeUIComp(strProgID)
            End If


            ' Menus, caption and context bar are refreshed after every non-root click, whether the
            ' component was reloaded or only notified.
            UpdateMenuItems()
            UpdateAppCaption()
            UpdateContextBar()
        End If
    End Sub

    ''' <summary>
    ''' True only when the current file's test set contains CurrentTestID and that test has at least
    ''' one result. A missing ID gives False.
    ''' </summary>
    Private Function IsEnableResultTab() As Boolean
        Dim RetVal As Boolean = False
        Dim ifcTests As ITests
        Dim ifcTest As ITest
        ifcTests = (CType(mcollOpenFiles(mlngCurrentFileID).DiagDC, Interop.AgtDiagDCCont.IAgtVespucciDiagDC)).TestSet.Tests
        If ifcTests.Exists(CStr(mcollOpenFiles(mlngCurrentFileID).CurrentTestID)) Then
            ifcTest = ifcTests.Item(CStr(mcollOpenFiles(mlngCurrentFileID).CurrentTestID))
            If ifcTest.Results.Count > 0 Then
                RetVal = True
            End If
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Moves focus to the node of the given test and enables the Results tab only when that test
    ''' has results. Skipped for a Nothing test, a running file, or no focused node.
    ''' </summary>
    Private Sub OnSampleChange(ByVal ifcTest As Interop.AgtDiagDCCont.ITest)
        Dim objChildNode As TreeListNode
        Dim objCurrentRes() As Object

        If ifcTest Is Nothing Then Exit Sub

        If mcollOpenFiles(mlngCurrentFileID).IsRunning Then Exit Sub

        If treValidationContext.FocusedNode Is Nothing Then Exit Sub

        ' check if node loop needs to start here. 
        objChildNode = treValidationContext.FocusedNode
        ' A Tag of -1 marks a node whose children are the tests. For any other node the search
        ' starts from its parent, so the focused node's siblings are searched.
        If objChildNode.Tag <> -1 Then
            objChildNode = objChildNode.ParentNode
        End If

        objChildNode = objChildNode.FirstNode
        Do Until (objChildNode Is Nothing)
            If objChildNode.Tag = ifcTest.ID Then
                Exit Do
            End If
            objChildNode = objChildNode.NextNode
        Loop


        ' When the test has no node, focus and CurrentTestID stay unchanged, but the Results tab
        ' state is still updated below.
        If Not objChildNode Is Nothing Then
            treValidationContext.FocusedNode = objChildNode
            mcollOpenFiles(mlngCurrentFileID).CurrentTestID = objChildNode.Tag
        End If


        ReDim objCurrentRes(0)
        objCurrentRes(0) = TAB_RESULTS

        If ifcTest.Results.Count > 0 Then
            mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_ENABLE_TAB, objCurrentRes)
        Else
            mifcAgtUIFramework.Update(AgtVespucciEventTypes.eUIFW_EVENT_DISABLE_TAB, objCurrentRes)
        End If

    End Sub


#End Region ' private members

#End Region ' IADContext


#Region "IADContext callback implementation"

#End Region ' callback procedure implementation


#End Region ' IADContext Calls (QI callback mechanism)

End Class
