' Part of a user control that shows verification files in a tree list and plugs into a UI
' framework through the IAgtUIContext interface. Tree keys encode position as
' "Root/<fileID>/<branch>/...", and the methods find and prune nodes by building these keys from
' the file ID. State is shared through mcollOpenFiles (open files keyed by file ID),
' mlngCurrentFileID and the tree treValidationContext. Test results are propagated up the tree,
' nodes for tests with no results are pruned, printing and page setup go through a report manager
' COM object, file names are mapped back to IDs, and log entries are written. A license or
' cartridge change can turn the new verification file read-only, calling RemoveTestNodes before
' OpenInReadOnlyMode, or close it.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports CheckBox = System.Windows.Forms.CheckBox
Imports DevExpress
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.Utils
Imports DevExpress.Utils.Paint


Partial Public Class ctrlValidation
    Inherits System.Windows.Forms.UserControl

    Implements Interop.AgtUIFramework.IAgtUIContext

    'implements a 2nd interface to enable the incorporation into the UI framework
    Private mifcTallalorUIContainer As Interop.AgtUIFramework.IAgtUIContainer
    Private mifcTallalorUIFWInteraction As Interop.AgtUIFramework.IAgtUIFWInteraction



    'Set when files are opened.

    Private Sub OnTestStatusChanged(ByVal ifcTest As Interop.AgtDiagDCCont.ITest)

        Dim CurrentValidationInfo As CValidFileInfo

        ' The handler always works on the currently selected file's entry, whatever file the
        ' changed test belongs to.
        CurrentValidationInfo = mcollOpenFiles(mlngCurrentFileID)

        ' While a run is in progress the tree is not touched here, so status changes during a run
        ' do not redraw nodes one by one.
        If CurrentValidationInfo.IsRunning Then
            Exit Sub
        End If

        If treValidationContext.FocusedNode Is Nothing Then
            Exit Sub
        End If

        With treValidationContext.FocusedNode
            ' Only the focused node is compared, by its Tag against the test ID, so a status
            ' change for any other test leaves the tree unchanged.
            If .Tag = ifcTest.ID Then
                UpdateTestResultInTree(treValidationContext.FocusedNode, ifcTest.Status, NodeImageType.imgNoTestSelected, False)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Recomputes a parent node's image from its children and repeats the step up the chain, so
    ''' each ancestor shows the highest image index among its children. Example: children with image
    ''' indices 2, 5 and 3 give the parent 5, and the grandparent then gets the highest value among
    ''' that parent and its siblings.
    ''' </summary>
    Private Sub UpdateTestResultWRTTestStatus(ByVal nod As TreeListNode)
        Dim arrkey() As String
        Dim intCtr As Integer
        Dim nodparent As TreeListNode
        Dim nodchild As TreeListNode
        Dim lngFinalResult As NodeImageType
        arrkey = Split(TreeListNodeExtensions.GetKey(nod), "/")
        ' The key is split on "/" and the recursion stops once GetArrayBound reports a bound below
        ' 2 for it, which ends the climb near the top of the tree.
        intCtr = GetArrayBound(arrkey)

        If intCtr < 2 Then
            Exit Sub
        End If

        nodparent = nod.ParentNode

        nodchild = nodparent.FirstNode
        ' The walk starts from the node's own index, and siblings with the same index are skipped
        ' because they cannot raise the maximum.
        lngFinalResult = nod.ImageIndex

        While Not nodchild Is Nothing
            If Not nodchild.ImageIndex = nod.ImageIndex Then
                lngFinalResult = IIf(lngFinalResult > nodchild.ImageIndex, lngFinalResult, nodchild.ImageIndex)
            End If
            nodchild = nodchild.NextNode()
        End While

        ' The result is written before recursing, so the next level reads the parent's updated
        ' image as one of its children.
        TreeListNodeExtensions.SetImageIndices(nodparent, lngFinalResult)

        UpdateTestResultWRTTestStatus(nodparent)

    End Sub

    ''' <summary>
    ''' Clears tests with a Qualification of 1 or 3 for the first new verification file, then
    ''' removes the nodes under the two "/1/0" system branches. Ancestor images are recomputed
    ''' before each removal, and the click handling runs again if the focus moved as a result.
    ''' </summary>
    Private Sub RemoveHWTestNodeChildren()

        Dim validFileInfo As CValidFileInfo

        validFileInfo = Nothing
        ' Exit For leaves the first file flagged as a new verification in validFileInfo. The
        ' loop leaves Nothing when no file is, so the check below also covers an empty collection.
        For Each validFileInfo In mcollOpenFiles.Values
            If validFileInfo.IsNewValidation Then Exit For
            validFileInfo = Nothing
        Next

        If validFileInfo Is Nothing Then
            Exit Sub
        End If

        Dim collTests As System.Collections.IEnumerator
        collTests = validFileInfo.DiagDC.TestSet.Tests.GetEnumerator

        Dim itest As Interop.AgtDiagDCCont.ITest

        While collTests.MoveNext
            itest = collTests.Current
            ' These tests have Status reset to 0 and Apply cleared, so they come back unrun and
            ' unapplied.
            If itest.Qualification = 1 Or itest.Qualification = 3 Then
                itest.Status = 0
                itest.Apply = False
            End If
        End While

        ' File ID 3 gives the prefix "Root/3", and the keys below then become "Root/3/0/1/0" and
        ' "Root/3/1/1/0".
        Dim strprefix As String = "Root/" & CType(validFileInfo.FileID, String)

        Dim tmpnode As TreeListNode
        ' The focused node is saved so that a focus change caused by the removals can be detected
        ' afterwards.
        tmpnode = treValidationContext.FocusedNode

        Dim nodes As TreeListNodes
        nodes = treValidationContext.Nodes
        If NodeExists(treValidationContext, strprefix & "/" & CType(0, String) & "/" & CType(1, String) & "/0") Then
            Dim nodBaseLine As TreeListNode = FindNode(treValidationContext, strprefix & "/" & CType(0, String) & "/" & CType(1, String) & "/0")
            ' The parent is reset to imgNoTestSelected and propagated upward before its child
            ' goes, so the ancestors stop showing the removed node's result.
            TreeListNodeExtensions.SetImageIndices(nodBaseLine.ParentNode, NodeImageType.imgNoTestSelected)
            UpdateTestResultWRTTestStatus(nodBaseLine.ParentNode)
            nodes.Remove(nodBaseLine)
        End If

        If NodeExists(treValidationContext, strprefix & "/" & CType(1, String) & "/" & CType(1, String) & "/0") Then
            Dim nodBaseLine As TreeListNode = FindNode(treValidationContext, strprefix & "/" & CType(1, String) & "/" & CType(1, String) & "/0")
            TreeListNodeExtensions.SetImageIndices(nodBaseLine.ParentNode, NodeImageType.imgNoTestSelected)
            UpdateTestResultWRTTestStatus(nodBaseLine.ParentNode)
            nodes.Remove(nodBaseLine)
        End If

        nodes = Nothing
        ' The click handling runs again only when both nodes exist and their keys differ, that is
        ' when removing nodes moved the focus.
        If Not treValidationContext.FocusedNode Is Nothing And Not tmpnode Is Nothing Then
            If Not GetKey(tmpnode) = GetKey(treValidationContext.FocusedNode) Then
                ProcessTreeNodeClick(treValidationContext.FocusedNode)
            End If
        End If
        treValidationContext.Refresh()

    End Sub

    ''' <summary>
    ''' Prunes the tree of the first new verification file after it has run at least once, removing
    ''' each test node whose test has no results. It also removes every ancestor left empty,
    ''' stopping at the file's root node.
    ''' </summary>
    Private Sub RemoveTestNodes()

        Dim validFileInfo As CValidFileInfo

        validFileInfo = Nothing
        For Each validFileInfo In mcollOpenFiles.Values
            If validFileInfo.IsNewValidation Then Exit For
            validFileInfo = Nothing
        Next

        If validFileInfo Is Nothing Then
            Exit Sub
        End If

        ' Before the first run nothing is pruned, because no test has results yet and every node
        ' would go.
        If Not validFileInfo.AtleastRanOnce Then
            Exit Sub
        End If

        ' Dirty nodes are unselected first, before any node is removed.
        UnselectDirtyNodes(validFileInfo.DiagDC)


        Dim itest As Interop.AgtDiagDCCont.ITest

        Dim nodNIST As TreeListNode
        Dim nodNIST_System As TreeListNode

        Dim nodHWTest As TreeListNode
        Dim nodHWTest_System As TreeListNode

        nodNIST = Nothing
        nodNIST_System = Nothing

        nodHWTest = Nothing
        nodHWTest_System = Nothing


        Dim validationFileRootKey As String

        validationFileRootKey = "Root/" & CType(validFileInfo.FileID, String)

        Dim Nodes As TreeListNodes
        Nodes = treValidationContext.Nodes

        'nodNIST - this used to cover the case where NIST test should be hide but not be deleted
        nodNIST = FindNode(treValidationContext, validationFileRootKey & "/" & CType(0, String) & "/" & CType(0, String) & "/0")

        ' When the "/0/1/0" node is missing, the whole "/0/1" branch is dropped and its now-empty
        ' ancestors are removed up to the file root.
        If NodeExists(treValidationContext, validationFileRootKey & "/" & CType(0, String) & "/" & CType(1, String) & "/0") Then
            nodNIST_System = FindNode(treValidationContext, validationFileRootKey & "/" & CType(0, String) & "/" & CType(1, String) & "/0")
        Else
            'delete the node
            Dim nodmyTree As TreeListNode
            Dim nodmyParentTree As TreeListNode
            ' This assumes the "/0/1" node exists whenever its "/0" child is absent, because its
            ' ParentNode is read at once.
            nodmyTree = FindNode(treValidationContext, validationFileRootKey & "/" & CType(0, String) & "/" & CType(1, String))
            nodmyParentTree = nodmyTree.ParentNode
            Nodes.Remove(nodmyTree)

            ' Pruning climbs while the current parent is not the file root and stops at the first
            ' ancestor that still has children.
            While Not (GetKey(nodmyParentTree) = validationFileRootKey)
                If nodmyParentTree.Nodes.Count = 0 Then
                    nodmyTree = nodmyParentTree
                    nodmyParentTree = nodmyParentTree.ParentNode
                    Nodes.Remove(nodmyTree)
                Else
                    Exit While
                End If
            End While

        End If

        'nodHWTest - this used to cover the case where HW test should be hide but not be deleted
        nodHWTest = FindNode(treValidationContext, validationFileRootKey & "/" & CType(1, String) & "/" & CType(0, String) & "/0")

        ' Same handling as the "/0" branch, applied to the "/1/1" system branch.
        If NodeExists(treValidationContext, validationFileRootKey & "/" & CType(1, String) & "/" & CType(1, String) & "/0") Then
            nodHWTest_System = FindNode(treValidationContext, validationFileRootKey & "/" & CType(1, String) & "/" & CType(1, String) & "/0")
        Else
            'delete the node
            Dim nodmyTree As TreeListNode
            Dim nodmyParentTree As TreeListNode
            nodmyTree = FindNode(treValidationContext, validationFileRootKey & "/" & CType(1, String) & "/" & CType(1, String))
            nodmyParentTree = nodmyTree.ParentNode
            Nodes.Remove(nodmyTree)

            While Not (GetKey(nodmyParentTree) = validationFileRootKey)

                If nodmyParentTree.Nodes.Count = 0 Then
                    nodmyTree = nodmyParentTree
                    nodmyParentTree = nodmyParentTree.ParentNode
                    Nodes.Remove(nodmyTree)
                Else
                    Exit While
                End If
            End While

        End If

        Dim collTests As System.Collections.IEnumerator
        collTests = validFileInfo.DiagDC.TestSet.Tests.GetEnumerator

        'Run through the list of tests that has been run in diagenc and remove the nodes that contain them
        While collTests.MoveNext

            itest = collTests.Current

            Dim nod As TreeListNode = Nothing
            ' Only tests with no results lose their nodes; tests that produced results stay in the
            ' tree.
            If itest.Results.Count = 0 Then
                ' Qualification picks one of the four anchor nodes. An anchor set to Nothing,
                ' because it was missing or already pruned, leaves nod as Nothing and skips the
                ' search.
                Select Case itest.Qualification
                    Case Interop.AgtDiagDCCont.QualificationType_Constants.ctQualIQHW
                        If Not nodNIST_System Is Nothing Then
                            nod = nodNIST_System.FirstNode
                        End If
                    Case Interop.AgtDiagDCCont.QualificationType_Constants.ctQualIQSW
                        If Not nodNIST Is Nothing Then
                            nod = nodNIST.FirstNode
                        End If
                    Case Interop.AgtDiagDCCont.QualificationType_Constants.ctQualOQHW
                        If Not nodHWTest_System Is Nothing Then
                            nod = nodHWTest_System.FirstNode
                        End If
                    Case Interop.AgtDiagDCCont.QualificationType_Constants.ctQualOQSW
                        If Not nodHWTest Is Nothing Then
                            ' Under nodHWTest each assay class has its own sub-branch. Example: if
                            ' nodHWTest has key "Root/3/1/0/0", an RNA test is searched under
                            ' "Root/3/1/0/0/01", and atUndefined tests directly under nodHWTest.
                            Select Case itest.AssayClass
                                Case Interop.AgtDiagDCCont.AssayClassType_Constants.atMdx
                                    nod = FindNode(treValidationContext, GetKey(nodHWTest) & "/05").FirstNode
                                Case Interop.AgtDiagDCCont.AssayClassType_Constants.atLabelChip
                                    nod = FindNode(treValidationContext, GetKey(nodHWTest) & "/04").FirstNode
                                Case Interop.AgtDiagDCCont.AssayClassType_Constants.atDNA
                                    nod = FindNode(treValidationContext, GetKey(nodHWTest) & "/00").FirstNode
                                Case Interop.AgtDiagDCCont.AssayClassType_Constants.atProtein
                                    nod = FindNode(treValidationContext, GetKey(nodHWTest) & "/02").FirstNode
                                Case Interop.AgtDiagDCCont.AssayClassType_Constants.atRNA
                                    nod = FindNode(treValidationContext, GetKey(nodHWTest) & "/01").FirstNode
                                Case Interop.AgtDiagDCCont.AssayClassType_Constants.atOther
                                    nod = FindNode(treValidationContext, GetKey(nodHWTest) & "/03").FirstNode
                                Case Interop.AgtDiagDCCont.AssayClassType_Constants.atUndefined
                                    nod = nodHWTest.FirstNode
                            End Select
                        End If
                End Select

                ' Siblings are scanned for a node whose Tag equals the test ID.
                While Not nod Is Nothing
                    If nod.Tag = itest.ID Then

                        Dim parentNod As TreeListNode
                        parentNod = nod.ParentNode

                        ' The parent is captured before the node is removed so that pruning can
                        ' climb from it.
                        Nodes.Remove(nod)

                        While Not (GetKey(parentNod) = validationFileRootKey)

                            If parentNod.Nodes.Count = 0 Then
                                nod = parentNod
                                parentNod = parentNod.ParentNode

                                ' An anchor that is pruned is cleared, so tests handled later do
                                ' not search under a node that has been removed.
                                If Not nodHWTest Is Nothing Then
                                    If GetKey(nod) = GetKey(nodHWTest) Then
                                        nodHWTest = Nothing
                                    End If
                                End If

                                If Not nodNIST_System Is Nothing Then
                                    If GetKey(nod) = GetKey(nodNIST_System) Then
                                        nodNIST_System = Nothing
                                    End If
                                End If

                                If Not nodHWTest_System Is Nothing Then
                                    If GetKey(nod) = GetKey(nodHWTest_System) Then
                                        nodHWTest_System = Nothing
                                    End If
                                End If

                                If Not nodNIST Is Nothing Then
                                    If GetKey(nod) = GetKey(nodNIST) Then
                                        nodNIST = Nothing
                                    End If
                                End If

                                Nodes.Remove(nod)
                            Else
                                Exit While
                            End If

                        End While
                        ' After the first matching node has been handled the scan ends, so at most
                        ' one node per test is removed.
                        Exit While

                    End If
                    nod = nod.NextNode()
                End While

            End If

        End While

        Nodes = Nothing
        treValidationContext.Refresh()

    End Sub
    ''' <summary>
    ''' Shows the report manager's page setup dialog, owned by the application window, without
    ''' passing a report source.
    ''' </summary>
    Private Sub LaunchPageSetupDialog()

        Dim olerep As New Interop.AgtReportManager.CAgtReportManagerClass

        Try
            olerep.Initialize(Nothing, mclsAppRegistry)

            olerep.PageSetup(mifcAppContext.hWnd)
        Finally
            ' The COM object is released in Finally, so it is freed even when Initialize or
            ' PageSetup throws.
            If System.Runtime.InteropServices.Marshal.IsComObject(olerep) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(olerep)
        End Try

    End Sub

    ''' <summary>
    ''' Prints the selected verification file through the report manager, with a CReporting object
    ''' that gives it the file, the tree and the framework interfaces.
    ''' </summary>
    Private Sub LaunchPrintDialog()
        Dim reporter As CReporting
        Dim olerep As Interop.AgtReportManager.CAgtReportManager

        Dim objFileInfo As CValidFileInfo = Nothing
        ' Only a positive ID is looked up; otherwise objFileInfo stays Nothing and the user is
        ' told that no file is selected.
        If mlngCurrentFileID > 0 Then
            objFileInfo = mcollOpenFiles(mlngCurrentFileID)
        End If
        If objFileInfo Is Nothing Then
            MessageBox.Show("File not selected for printing.", "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        reporter = New CReporting
        reporter.Init(objFileInfo, treValidationContext, mifcAgtUIContainer, mifcAppContext, mifcAgtUIFWInteraction)

        olerep = New Interop.AgtReportManager.CAgtReportManagerClass()

        Try
            ' The reporter passed here is the report manager's source for the print content of the
            ' selected file.
            olerep.Initialize(reporter, mclsAppRegistry)

            olerep.ShowValidationPrintDialog(mcollOpenFiles(mlngCurrentFileID).FileName)
        Finally
            If System.Runtime.InteropServices.Marshal.IsComObject(olerep) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(olerep)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the preview of the selected file from the XML preview template, the current tree,
    ''' secure mode and the default instrument name, and stores it on the file's DiagDC.
    ''' </summary>
    Private Sub SavePreviewInformation()

        Dim objFileInfo As CValidFileInfo = Nothing


        If mlngCurrentFileID > 0 Then
            objFileInfo = mcollOpenFiles(mlngCurrentFileID)
        End If

        If objFileInfo Is Nothing Then
            Codesite.TraceError("No current file selected for save")
            Exit Sub
        End If


        ' The stored preview is replaced each time, so it reflects the tree as it is at the moment
        ' of the call.
        objFileInfo.DiagDC.Preview = GetValidationPreview(objFileInfo, m_strXMLValidationPreview, treValidationContext, _
                                                                 mifcAppContext.IsSecureMode, m_strDefaultInstrumentName)

    End Sub

    ''' <summary>
    ''' Selects a file's root node by file name and runs the same processing as a user click.
    ''' </summary>
    Private Sub SelectFileInValidationContext(ByVal strFileName As String)

        Dim lngFileId As Integer

        'look up file id based on file name
        lngFileId = LookupFileIdUsingFileName(strFileName)

        'error handling if record not present
        If lngFileId = 0 Then
            Codesite.TraceError("File not present in Verification Context.")
            MessageBox.Show("File not present in Verification Context.", "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        'select node based on file id given
        Dim nod As TreeListNode
        ' A file's root node key is "Root/" followed by its ID, for example "Root/3".
        nod = FindNode(treValidationContext, "Root/" & CType(lngFileId, String))

        If Not nod Is Nothing Then
            treValidationContext.FocusedNode = nod
            ' Setting FocusedNode alone is not relied on, so the click handling is called
            ' directly.
            ProcessTreeNodeClick(nod)
        End If

    End Sub

    ''' <summary>
    ''' Returns the ID of the open file whose name matches, or 0 when none does. IDs run from 1 to
    ''' mlngFileIdCounter, so 0 never names a file.
    ''' </summary>
    Private Function LookupFileIdUsingFileName(ByVal strFileName As String) As Integer

        Dim lngLoopCounter As Integer

        'There is no other way to map between fileid (primary key) and the filename
        'Also fileid and filename are unique, which means that filename is also unique

        For lngLoopCounter = 1 To mlngFileIdCounter
            ' IDs of closed files leave gaps, so each ID is checked before its entry is read.
            If mcollOpenFiles.ContainsKey(lngLoopCounter) Then
                ' The comparison ignores case, so "Run1.xml" matches "RUN1.XML".
                If StrComp(strFileName, mcollOpenFiles(lngLoopCounter).FileName, CompareMethod.Text) = 0 Then
                    LookupFileIdUsingFileName = lngLoopCounter
                    Exit Function
                End If
            End If
        Next

        ' The loop ran out without a match, so 0 signals "not found" to callers such as
        ' SelectFileInValidationContext.
        LookupFileIdUsingFileName = 0

    End Function

    ''' <summary>
    ''' Writes an information entry to the system log book for a verification run or an instrument
    ''' config change. It does nothing but trace an error when the application has no log.
    ''' </summary>
    Private Sub AddLogItem(ByVal logItemType As enumLogItemType, Optional ByVal strSerialNumber As String = "")

        If mifcAppContext.Log Is Nothing Then
            Codesite.TraceError("Log Empty")
            Exit Sub
        End If

        Dim strMessage As String = ""
        Dim strFileName As String = ""
        ' The current file name is looked up whenever the ID is not -1.
        If mlngCurrentFileID <> -1 Then
            strFileName = mcollOpenFiles(mlngCurrentFileID).FileName
        End If

        ' Run messages use the file name and config messages use the serial number; the other
        ' value is ignored.
        Select Case logItemType
            Case enumLogItemType.enum_VALIDATION_RUN_STARTED
                strMessage = "Verification started on file " + strFileName + "."
            Case enumLogItemType.enum_VALIDATION_RUN_COMPLETED
                strMessage = "Verification ended on file " + strFileName + "."
            Case enumLogItemType.enum_ADDED_INSTRUMENT_TO_THE_CONFIG_FILE
                strMessage = "Added instrument (Serial No:" & strSerialNumber & ") to the system config file."
            Case enumLogItemType.enum_DISABLED_INSTRUMENT_IN_THE_CONFIG_FILE
                strMessage = "Disabled instrument (Serial No:" & strSerialNumber & ") in the system config file."
            Case enumLogItemType.enum_ENABLED_INSTRUMENT_IN_THE_CONFIG_FILE
                strMessage = "Enabled instrument (Serial No:" & strSerialNumber & ") in the system config file."
        End Select

        mifcAppContext.Log.AddLogItem( _
            strMessage, 0, 0, _
            "Verification Context", Interop.SystemDataAccess.EventType.EventType_Information, Interop.SystemDataAccess.Source.srcApplication, _
            Interop.SystemDataAccess.Category.catControl, 0, Nothing, Interop.AgtLogObject.LogBook.SystemLogBook)

    End Sub

    ''' <summary>
    ''' Handles the context menu tools only when a file is selected, closing it or printing it.
    ''' </summary>
    Private Sub cntlActiveBar_ToolClick(ByVal eventSender As Object, ByVal eventArgs As AxInterop.Actbar2.IActiveBar2Events_ToolClickEvent) Handles cntlActiveBar.ToolClick

        Try
            If mlngCurrentFileID > 0 Then
                Select Case eventArgs.tool.Name
                    Case "AGT_CONTEXT_MENU_ITEM_CLOSE"
                        ProcessFileClose(mlngCurrentFileID, False)
                    Case "AGT_CONTEXT_MENU_ITEM_PRINT"
                        LaunchPrintDialog()
                End Select
            End If
        Catch ex As Exception
            ' Errors are shown to the user and are not passed back to the toolbar control's event.
            ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Decides whether a test is allowed under the current licenses and cartridge. The result is
    ''' True by default, including for Nothing, and only tests whose ExecutionEngine is 2 or 4 can
    ''' be filtered out.
    ''' </summary>
    Private Function FilterSatisfied(ByVal ifcTest As Interop.AgtDiagDCCont.ITest) As Boolean

        Try
            FilterSatisfied = True
            If ifcTest Is Nothing Then
                Exit Function
            End If

            ' Type 2 needs the cell module license and a pressure cartridge. Example: Type 2,
            ' engine 4, cell licensed but an electrode cartridge fitted gives False.
            If (ifcTest.Type = 2 And (ifcTest.ExecutionEngine = 2 Or ifcTest.ExecutionEngine = 4)) Then
                If Not (m_blnIsCellModuleLicensed) Or Not (m_cartridgeType = CARTRIDGE_TYPE.PRESSURE_CARTRIDGE) Then
                    Return False
                End If
            ElseIf (ifcTest.Type = 1 And (ifcTest.ExecutionEngine = 2 Or ifcTest.ExecutionEngine = 4)) Then
                ' Type 1 needs the molecular module license and an electrode cartridge.
                If Not (m_blnIsMolecularModuleLicensed) Or Not (m_cartridgeType = CARTRIDGE_TYPE.ELECTRODE_CARTRIDGE) Then
                    Return False
                End If
            ElseIf (ifcTest.Type = 0 And (ifcTest.ExecutionEngine = 2 Or ifcTest.ExecutionEngine = 4)) Then
                ' Type 0 passes when either module is licensed and fails only when neither is.
                If Not (m_blnIsMolecularModuleLicensed) And Not (m_blnIsCellModuleLicensed) Then
                    Return False
                End If
            End If

        Catch ex As Exception
            ' The result is set to False and the error traced before the exception is rethrown to
            ' the caller.
            FilterSatisfied = False
            Codesite.TraceError(ex.ToString)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Reads the cartridge type of the selected instrument and checks it against the module
    ''' licenses. An unlicensed cartridge makes the new verification file read-only if it has run,
    ''' or closes it if it has not. The basic config component is notified of the change in every
    ''' case.
    ''' </summary>
    Private Sub OnUpdateLicenseAndCartridgeInfo()

        ' Cartridge and license are checked only when the selected instrument's connection value
        ' is positive.
        If marrInstruConn(mintSelectedInstruNo) > 0 Then

            Dim bIsLicensed As Boolean

            bIsLicensed = True

            m_cartridgeType = GetCartridgeType(marrInstruConn(mintSelectedInstruNo), m_clsDAQ, mifcAppContext.Registry)
            ' Cartridge types other than these two keep bIsLicensed at True.
            Select Case m_cartridgeType
                Case CARTRIDGE_TYPE.ELECTRODE_CARTRIDGE : bIsLicensed = IIf(m_blnIsMolecularModuleLicensed, True, False)
                Case CARTRIDGE_TYPE.PRESSURE_CARTRIDGE : bIsLicensed = IIf(m_blnIsCellModuleLicensed, True, False)
            End Select

            If Not bIsLicensed Then

                Dim CurrentValidationInfo As CValidFileInfo
                For Each CurrentValidationInfo In mcollOpenFiles.Values
                    If CurrentValidationInfo.IsNewValidation Then
                        Exit For
                    End If
                Next


                If Not CurrentValidationInfo Is Nothing Then
                    ' Results of earlier runs are kept: unrun test nodes are pruned first, then
                    ' the file is reopened read-only.
                    If CurrentValidationInfo.AtleastRanOnce Then
                        MessageBox.Show("Valid license not available for cartridge selected." & vbCrLf & _
                                        "Verification file will no longer be active." & vbCrLf & _
                                        "All results up to the last run will be saved as a read only file.", _
                                        "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        RemoveTestNodes()
                        OpenInReadOnlyMode(CurrentValidationInfo)
                    Else
                        MessageBox.Show("Valid license not available for cartridge selected." & vbCrLf & _
                                        "Verification file will no longer be active." & vbCrLf & _
                                          "All settings made in new Verification will be lost and file will be closed.", _
                                          "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ' A file that never ran has nothing to keep, so it is removed outright.
                        RemoveValidationFile(CurrentValidationInfo.FileID)
                        Dim tmpnode As TreeListNode
                        tmpnode = treValidationContext.FocusedNode
                        treValidationContext.FocusedNode = rootNode
                        ' The focus change handler is called directly with the old and new nodes,
                        ' so the views update as they would after a user click.
                        treValidationContext_FocusedNodeChanged(treValidationContext, New FocusedNodeChangedEventArgs(tmpnode, rootNode))
                    End If
                End If

            End If

        End If

        ' Sent on every call, whether or not any check ran, so the basic config component always
        ' refreshes its license information.
        mifcAgtUIContainer.SendEventToUIComp("AgtUICompValidBasicCon.AgtBasicConfig", mlngCookie, AgtVespucciEventTypes.eUIFW_EVENT_LICENSEINFO_CHANGED, Nothing)

    End Sub


End Class
