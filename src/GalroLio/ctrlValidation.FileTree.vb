' Builds the tree view that shows one validation file, and keeps the list of recently opened
' validation files. CreateTreeView adds a file node, then installation and system verification
' branches with software, hardware, computer and assay-category nodes, then places each test under
' the node chosen by its qualification and assay class. Every node is reached through a
' slash-separated key that FindNode resolves, and AddAtFirstPosition is used when a node must go
' to the top of its parent. A new validation lists every software test, while an existing file
' lists only tests that have results and then prunes branches left empty.
' AddToRecentValidationFileList rewrites ten registry slots so the opened path comes first, then
' calls UpdateRecentValidationFileMenu to copy those slots into the framework's menu items;
' GetArrayBound is a shared helper that returns an upper bound, or -1 on error.
Option Strict Off
Option Explicit On

Imports Interop
Imports Interop.AgtRegAccess
Imports DevExpress.XtraTreeList.Nodes

Partial Public NotInheritable Class ctrlValidation
    Inherits UserControl

    '######### The one and only "App Registry" reference

    '######### The link to AgtUIFramework's "main" interface to allow access to the main panel of the Data Review, Instrument Validation, and System Validation tree views
#Region " Methods - Private "

    '******************************************************************************************************
    '*  Routine:     CreateTreeView
    '*
    '*
    '*  Purpose:     This will add the node of a validation file and its verification nodes and attach to each node the appropriate icon
    '*
    '*  Inputs:      'Instrument Data from file
    '*
    '*  Returns:     Nothing
    '*
    '*  Implements:
    '*
    '*  Create:      March 2009
    '******************************************************************************************************
    Private Sub CreateTreeView(ByVal lngFileID As Integer, ByVal blnIsNewValidation As Boolean, ByVal strFileName As String, ByVal clsAgtVespucciDiagDC As AgtDiagDCCont.AgtVespucciDiagDC)
        Dim strKey As String
        Dim theNewNode As TreeListNode
        Dim theChildNode As TreeListNode
        Dim blnHasElectrophoresisDNA As Boolean
        Dim blnHasElectrophoresisRNA As Boolean
        Dim blnHasElectrophoresisProtein As Boolean
        Dim blnHasFlowCytometry As Boolean
        Dim blnHasSRD As Boolean
        Dim tmpString As String
        Dim strComputerName As String
        Dim strNewText As String
        Dim theTest As AgtDiagDCCont.ITest
        Dim theVerifiedNode As TreeListNode
        Dim thePartOKTestNode As TreeListNode
        Dim theValidatedNode As TreeListNode
        Dim theNotValidatedNode As TreeListNode
        Dim theTmpNode As TreeListNode
        Dim theNode As TreeListNode
        Dim targetNodeParentName As String
        Dim blnNoVerifiedTest As Boolean
        Dim blnNoNotVerifiedTest As Boolean
        Dim blnNoValidatedTest As Boolean
        Dim blnNoNotValidatedTest As Boolean
        Dim blnNoDNATest As Boolean
        Dim blnNoRNATest As Boolean
        Dim blnNoProteinTest As Boolean
        Dim blnNoFCTest As Boolean
        Dim blnNoSRDTest As Boolean


        ' Every node in the file's subtree is keyed by a slash path grown from this key. For file
        ' ID 5 the file node is "Root/5", its installation branch "Root/5/0", that branch's
        ' software node "Root/5/0/0" and the computer node under it "Root/5/0/0/0". Later lookups
        ' rebuild these strings, so the numbering here and below must stay in step.
        strKey = "Root/" & CStr(lngFileID)
        theTmpNode = Nothing

        'The nodes at the top level of the validation tree
        Dim myTreeNodes As TreeListNodes = treValidationContext.Nodes

        ' A new validation goes to the top of the root node's children, while an existing file is
        ' appended after its siblings under "Root". Both get image 2 and a Tag of -1, which sets
        ' the file node apart from test nodes, whose Tag holds the test ID.
        If blnIsNewValidation Then

            'Add the validation file node
            theNewNode = AddAtFirstPosition(rootNode, strKey, System.IO.Path.GetFileName(strFileName))
            theNewNode.SetImageIndices(2)
            theNewNode.Tag = -1
        Else
            theNewNode = Me.treValidationContext.AppendNode(New Object() {System.IO.Path.GetFileName(strFileName), strKey}, FindNode(treValidationContext, "Root").Id, 2, 2, -1)
            theNewNode.Tag = -1
        End If

        treValidationContext.FocusedNode = theNewNode

        ' When the data container is writable the tree shows this machine's name; a read-only
        ' container shows the computer name stored with its test set.
        If Not clsAgtVespucciDiagDC.IsReadOnly Then
            'Running on the clinical instrument
            strComputerName = Environment.MachineName
        Else
            strComputerName = clsAgtVespucciDiagDC.TestSet.ComputerName
        End If

        'Installation verification node with its software and hardware nodes
        tmpString = strKey & "/" & CStr(0)
        ' Each AppendNode finds its parent by key through FindNode, so a parent must be appended
        ' before any key that names it. theChildNode is reassigned at each step, and its current
        ' key is the one the following computer node attaches to.
        theChildNode = Me.treValidationContext.AppendNode(New Object() {"Installation Verification", tmpString}, FindNode(treValidationContext, strKey).Id, 2, 2, -1)

        strNewText = tmpString & "/" & CStr(0)
        theChildNode = Me.treValidationContext.AppendNode(New Object() {"Software", strNewText}, FindNode(treValidationContext, tmpString).Id, 2, 2, -1)
        strNewText = tmpString & "/" & CStr(0) & "/" & "0"
        theChildNode = Me.treValidationContext.AppendNode(New Object() {strComputerName, strNewText}, FindNode(treValidationContext, theChildNode.GetKey).Id, 2, 2, -1)

        strNewText = tmpString & "/" & CStr(1)
        theChildNode = Me.treValidationContext.AppendNode(New Object() {"Hardware", strNewText}, FindNode(treValidationContext, tmpString).Id, 2, 2, -1)

        'System verification node with its software and hardware nodes
        tmpString = strKey & "/" & CStr(1)
        ' The system branch mirrors the installation one, with "Root/5/1", software "Root/5/1/0"
        ' and computer "Root/5/1/0/0". Its hardware node is added only after the category nodes,
        ' because those categories hang off theChildNode while it still holds the computer node.
        theChildNode = Me.treValidationContext.AppendNode(New Object() {"System Verification", tmpString}, FindNode(treValidationContext, strKey).Id, 2, 2, -1)

        strNewText = tmpString & "/" & CStr(0)
        theChildNode = Me.treValidationContext.AppendNode(New Object() {"Software", strNewText}, FindNode(treValidationContext, tmpString).Id, 2, 2, -1)
        strNewText = tmpString & "/" & CStr(0) & "/" & "0"
        theChildNode = Me.treValidationContext.AppendNode(New Object() {strComputerName, strNewText}, FindNode(treValidationContext, theChildNode.GetKey).Id, 2, 2, -1)


        ' The scan covers every test regardless of qualification or results, so a category node
        ' appears whenever any test has that assay class. Classes not listed add nothing, and no
        ' category with suffix 03 is created in this loop.
        For Each theTest In clsAgtVespucciDiagDC.TestSet.Tests
            'Find the categories that have tests
            Select Case theTest.AssayClass
                Case AgtDiagDCCont.AssayClassType_Constants.atDNA
                    blnHasElectrophoresisDNA = True
                Case AgtDiagDCCont.AssayClassType_Constants.atRNA
                    blnHasElectrophoresisRNA = True
                Case AgtDiagDCCont.AssayClassType_Constants.atProtein
                    blnHasElectrophoresisProtein = True
                Case AgtDiagDCCont.AssayClassType_Constants.atLabelChip
                    blnHasFlowCytometry = True
                Case AgtDiagDCCont.AssayClassType_Constants.atMdx
                    blnHasSRD = True
            End Select
        Next

        'Create a subnode of the computer node for each category that has tests
        If blnHasElectrophoresisDNA Then
            ' Category keys extend the computer key with a two-digit code; for example, DNA under
            ' file 5 becomes "Root/5/1/0/0/00". The same suffixes 00, 01, 02, 04 and 05 are used
            ' again when tests are placed and when empty categories are pruned.
            strNewText = tmpString & "/" & CStr(0) & "/" & "0/00"
            Me.treValidationContext.AppendNode(New Object() {"Electrophoresis DNA", strNewText}, FindNode(treValidationContext, theChildNode.GetKey).Id, 2, 2, -1)
        End If
        If blnHasElectrophoresisRNA Then
            strNewText = tmpString & "/" & CStr(0) & "/" & "0/01"
            Me.treValidationContext.AppendNode(New Object() {"Electrophoresis RNA", strNewText}, FindNode(treValidationContext, theChildNode.GetKey).Id, 2, 2, -1)
        End If
        If blnHasElectrophoresisProtein Then
            strNewText = tmpString & "/" & CStr(0) & "/" & "0/02"
            Me.treValidationContext.AppendNode(New Object() {"Electrophoresis Protein", strNewText}, FindNode(treValidationContext, theChildNode.GetKey).Id, 2, 2, -1)
        End If
        If blnHasFlowCytometry Then
            strNewText = tmpString & "/" & CStr(0) & "/" & "0/04"
            Me.treValidationContext.AppendNode(New Object() {"FlowCytometry Assay", strNewText}, FindNode(treValidationContext, theChildNode.GetKey).Id, 2, 2, -1)
        End If
        If blnHasSRD Then
            strNewText = tmpString & "/" & CStr(0) & "/" & "0/05"
            Me.treValidationContext.AppendNode(New Object() {"Cardiovascular", strNewText}, FindNode(treValidationContext, theChildNode.GetKey).Id, 2, 2, -1)
        End If

        'Add the hardware node
        strNewText = tmpString & "/" & CStr(1)
        theChildNode = Me.treValidationContext.AppendNode(New Object() {"Hardware", strNewText}, FindNode(treValidationContext, tmpString).Id, 2, 2, -1)

        ' Despite their names, the four nodes fetched below are, for file 5, the installation
        ' software ("Root/5/0/0"), installation hardware ("Root/5/0/1"), system software
        ' ("Root/5/1/0") and system hardware ("Root/5/1/1") nodes.
        targetNodeParentName = "Root/" & CStr(lngFileID) & "/"

        'Get the software node of the installation verification
        theVerifiedNode = FindNode(treValidationContext, targetNodeParentName & CStr(0) & "/" & CStr(0))
        'Get the hardware node of the installation verification
        thePartOKTestNode = FindNode(treValidationContext, targetNodeParentName & CStr(0) & "/" & CStr(1))
        'Get the software node of the system verification
        theValidatedNode = FindNode(treValidationContext, targetNodeParentName & CStr(1) & "/" & CStr(0))
        'Get the hardware node of the system verification
        theNotValidatedNode = FindNode(treValidationContext, targetNodeParentName & CStr(1) & "/" & CStr(1))

        ' For an existing file each "no test" flag starts True and is cleared when a test with
        ' results lands in its branch; whatever stays True is pruned after the loop.
        If Not blnIsNewValidation Then
            blnNoNotVerifiedTest = True
            blnNoNotValidatedTest = True
            blnNoVerifiedTest = True
            blnNoValidatedTest = True
            blnNoSRDTest = True
            blnNoDNATest = True
            blnNoRNATest = True
            blnNoProteinTest = True
            blnNoFCTest = True

            ' The same instrument label, serial number and clamshell identifier joined by a slash,
            ' is added as child "/0" under both hardware nodes. For file 5 this gives
            ' "Root/5/0/1/0" and "Root/5/1/1/0", which hardware tests then use as their parent.
            Dim instrumentName As String = clsAgtVespucciDiagDC.TestSet.Instrument.SerialNumber & "/" & clsAgtVespucciDiagDC.TestSet.Instrument.Clamshell.Identifier

            'Add the instrument node to the hardware nodes
            Me.treValidationContext.AppendNode(New Object() {instrumentName, thePartOKTestNode.GetKey & "/" & CStr(0)}, FindNode(treValidationContext, thePartOKTestNode.GetKey).Id, 2, 2, -1)

            instrumentName = clsAgtVespucciDiagDC.TestSet.Instrument.SerialNumber & "/" & clsAgtVespucciDiagDC.TestSet.Instrument.Clamshell.Identifier
            Me.treValidationContext.AppendNode(New Object() {instrumentName, theNotValidatedNode.GetKey & "/" & CStr(0)}, FindNode(treValidationContext, theNotValidatedNode.GetKey).Id, 2, 2, -1)


            For Each theTest In clsAgtVespucciDiagDC.TestSet.Tests
                ' Tests without any results are skipped, so they neither appear in the tree nor
                ' keep their branch from being pruned.
                If theTest.Results.Count > 0 Then

                    'The results for each test are added to the verification trees
                    Select Case theTest.Qualification
                        Case AgtDiagDCCont.QualificationType_Constants.ctQualIQSW
                            blnNoVerifiedTest = False
                            ' Installation software tests go under the installation computer node,
                            ' and installation hardware tests go under the instrument node added
                            ' above.
                            theTmpNode = FindNode(treValidationContext, theVerifiedNode.GetKey & "/0")
                        Case AgtDiagDCCont.QualificationType_Constants.ctQualIQHW
                            blnNoNotVerifiedTest = False
                            theTmpNode = FindNode(treValidationContext, thePartOKTestNode.GetKey & "/0")
                        Case AgtDiagDCCont.QualificationType_Constants.ctQualOQSW
                            blnNoValidatedTest = False
                            Select Case theTest.AssayClass
                                Case AgtDiagDCCont.AssayClassType_Constants.atMdx
                                    blnNoSRDTest = False
                                    ' System software tests are routed by assay class to the
                                    ' matching category node, so a labelchip test for file 5
                                    ' targets "Root/5/1/0/0/04".
                                    theTmpNode = FindNode(treValidationContext, theValidatedNode.GetKey & "/0/05")
                                Case AgtDiagDCCont.AssayClassType_Constants.atLabelChip
                                    blnNoFCTest = False
                                    theTmpNode = FindNode(treValidationContext, theValidatedNode.GetKey & "/0/04")
                                Case AgtDiagDCCont.AssayClassType_Constants.atDNA
                                    blnNoDNATest = False
                                    theTmpNode = FindNode(treValidationContext, theValidatedNode.GetKey & "/0/00")
                                Case AgtDiagDCCont.AssayClassType_Constants.atProtein
                                    blnNoProteinTest = False
                                    theTmpNode = FindNode(treValidationContext, theValidatedNode.GetKey & "/0/02")
                                Case AgtDiagDCCont.AssayClassType_Constants.atRNA
                                    blnNoRNATest = False
                                    theTmpNode = FindNode(treValidationContext, theValidatedNode.GetKey & "/0/01")
                                Case AgtDiagDCCont.AssayClassType_Constants.atOther
                                    theTmpNode = FindNode(treValidationContext, theValidatedNode.GetKey & "/0/03")
                                ' A test with an undefined assay class is put directly at the top
                                ' of the system computer node, keyed by its ID. theTmpNode is
                                ' cleared so the generic append below does not add it a second
                                ' time.
                                Case AgtDiagDCCont.AssayClassType_Constants.atUndefined
                                    theTmpNode = Nothing
                                    theChildNode = Me.AddAtFirstPosition(FindNode(treValidationContext, theValidatedNode.GetKey & "/0"), theValidatedNode.GetKey & "/0/" & CStr(theTest.ID), theTest.NiceName)
                                    theChildNode.Tag = theTest.ID
                                    Me.UpdateTestResultInTree(theChildNode, theTest.Status, NodeImageType.imgNoTestSelected, False)
                            End Select
                        Case AgtDiagDCCont.QualificationType_Constants.ctQualOQHW
                            blnNoNotValidatedTest = False
                            theTmpNode = FindNode(treValidationContext, theNotValidatedNode.GetKey & "/0")
                        Case AgtDiagDCCont.QualificationType_Constants.QUALIFICATION_TYPE_UNDEFINED
                            theTmpNode = Nothing
                    End Select

                    'Add the tree node for the current test
                    If Not theTmpNode Is Nothing Then
                        ' Test nodes are keyed by parent key plus test ID and carry the test ID in
                        ' Tag. They start with image 0 before UpdateTestResultInTree sets their
                        ' look from the test status.
                        strKey = theTmpNode.GetKey & "/" & CStr(theTest.ID)
                        strNewText = theTest.NiceName
                        theChildNode = Me.treValidationContext.AppendNode(New Object() {strNewText, strKey}, FindNode(treValidationContext, theTmpNode.GetKey).Id, 0, 0, 0)
                        theChildNode.Tag = theTest.ID
                        Me.UpdateTestResultInTree(theChildNode, theTest.Status, NodeImageType.imgNoTestSelected, False)
                    End If
                End If
            Next

            'Remove the nodes that have no test results
            On Error Resume Next
            ' Because of On Error Resume Next, each removal below still runs even if an earlier
            ' one raised an error.
            If blnNoNotVerifiedTest Then
                myTreeNodes.Remove(thePartOKTestNode)
            End If
            If blnNoVerifiedTest Then
                myTreeNodes.Remove(theVerifiedNode)
            End If
            If blnNoNotValidatedTest Then
                myTreeNodes.Remove(theNotValidatedNode)
            End If
            ' Empty category nodes are checked before the system software node itself, so the
            ' pruning works from the leaves upward.
            If blnNoDNATest Then
                myTreeNodes.Remove(FindNode(treValidationContext, theValidatedNode.GetKey & "/0/00"))
            End If
            If blnNoRNATest Then
                myTreeNodes.Remove(FindNode(treValidationContext, theValidatedNode.GetKey & "/0/01"))
            End If
            If blnNoProteinTest Then
                myTreeNodes.Remove(FindNode(treValidationContext, theValidatedNode.GetKey & "/0/02"))
            End If
            If blnNoFCTest Then
                myTreeNodes.Remove(FindNode(treValidationContext, theValidatedNode.GetKey & "/0/04"))
            End If
            If blnNoSRDTest Then
                myTreeNodes.Remove(FindNode(treValidationContext, theValidatedNode.GetKey & "/0/05"))
            End If
            If blnNoValidatedTest Then
                myTreeNodes.Remove(theValidatedNode)
            End If

            'Delete nodes in the result tree if they don't contain sub-nodes
            theNode = FindNode(treValidationContext, targetNodeParentName & CStr(0))
            If theNode.Nodes.Count = 0 Then
                myTreeNodes.Remove(theNode)
            End If

            theNode = FindNode(treValidationContext, targetNodeParentName & CStr(1))
            If theNode.Nodes.Count = 0 Then
                myTreeNodes.Remove(theNode)
            End If

        Else
            ' For a new validation every software test is listed regardless of results, and both
            ' software nodes are expanded. No instrument nodes are added, so the hardware nodes
            ' stay empty.
            theVerifiedNode.ExpandAll()
            theValidatedNode.ExpandAll()

            For Each theTest In clsAgtVespucciDiagDC.TestSet.Tests

                ' Reset on each pass, so a test whose qualification matches no case below, such as
                ' a hardware test, is skipped instead of going under the previous test's parent.
                theTmpNode = Nothing

                'The tests are added to the verification trees
                Select Case theTest.Qualification
                    Case AgtDiagDCCont.QualificationType_Constants.ctQualIQSW
                        theTmpNode = FindNode(treValidationContext, theVerifiedNode.GetKey & "/0")
                    Case AgtDiagDCCont.QualificationType_Constants.ctQualOQSW
                        Select Case theTest.AssayClass
                            Case AgtDiagDCCont.AssayClassType_Constants.atMdx
                                theTmpNode = FindNode(treValidationContext, theValidatedNode.GetKey & "/0/05")
                            Case AgtDiagDCCont.AssayClassType_Constants.atLabelChip
                                theTmpNode = FindNode(treValidationContext, theValidatedNode.GetKey & "/0/04")
                            Case AgtDiagDCCont.AssayClassType_Constants.atDNA
                                theTmpNode = FindNode(treValidationContext, theValidatedNode.GetKey & "/0/00")
                            Case AgtDiagDCCont.AssayClassType_Constants.atProtein
                                theTmpNode = FindNode(treValidationContext, theValidatedNode.GetKey & "/0/02")
                            Case AgtDiagDCCont.AssayClassType_Constants.atRNA
                                theTmpNode = FindNode(treValidationContext, theValidatedNode.GetKey & "/0/01")
                            Case AgtDiagDCCont.AssayClassType_Constants.atOther
                                theTmpNode = FindNode(treValidationContext, theValidatedNode.GetKey & "/0/03")
                            Case AgtDiagDCCont.AssayClassType_Constants.atUndefined
                                theTmpNode = Nothing
                                ' As in the existing-file branch, a test with an undefined assay
                                ' class goes to the top of the system computer node, but here it
                                ' gets image 2 and no status update.
                                theChildNode = Me.AddAtFirstPosition(FindNode(treValidationContext, theValidatedNode.GetKey & "/0"), theValidatedNode.GetKey & "/0/" & CStr(theTest.ID), theTest.NiceName)
                                theChildNode.Tag = theTest.ID
                                theChildNode.SetImageIndices(2)
                        End Select

                    Case AgtDiagDCCont.QualificationType_Constants.QUALIFICATION_TYPE_UNDEFINED
                        theTmpNode = Nothing
                End Select

                'Add the tree node for the current test
                If Not theTmpNode Is Nothing Then
                    strKey = theTmpNode.GetKey & "/" & CStr(theTest.ID)
                    strNewText = theTest.NiceName
                    ' Unlike the existing-file branch, test nodes here get image 2 and Tag set to
                    ' the test ID, without any call to UpdateTestResultInTree.
                    theChildNode = Me.treValidationContext.AppendNode(New Object() {strNewText, strKey}, FindNode(treValidationContext, theTmpNode.GetKey).Id, 2, 2, -1)
                    theChildNode.Tag = theTest.ID
                End If

            Next
        End If

        'Open the new node
        theNewNode.Expanded = True

        myTreeNodes = Nothing

    End Sub
    '******************************************************************************************************
    '*  Routine:     AddAtFirstPosition
    '*
    '*
    '*  Purpose:     This will add a node in the tree at the first position
    '*
    '*  Inputs:      The parent node of the node to add
    '*               The node key of the node to add
    '*               The display text of the node to add
    '*
    '*  Returns:     The node that been added
    '*
    '*  Implements:
    '*
    '*  Create:      December 2008
    '******************************************************************************************************
    Private Function AddAtFirstPosition(ByVal parentNode As TreeListNode, ByVal strNodeKey As String, ByVal strDisplayText As String) As TreeListNode

        ' When children exist, the new node is appended under the first child's parent, which is
        ' the given node, and then moved to index 0. With no children, a plain append already puts
        ' it first. Either way it gets image 0, so callers wanting another icon, such as the file
        ' node, must set it afterwards.
        If parentNode.Nodes.Count > 0 Then
            Dim theAddedNode As TreeListNode = treValidationContext.AppendNode(New Object() {strDisplayText, strNodeKey}, FindNode(treValidationContext, parentNode.FirstNode.GetKey).ParentNode.Id, 0, 0, -1)
            treValidationContext.SetNodeIndex(theAddedNode, 0)
            Return theAddedNode
        Else
            Return treValidationContext.AppendNode(New Object() {strDisplayText, strNodeKey}, FindNode(treValidationContext, parentNode.GetKey).Id, 0, 0, -1)
        End If

    End Function
#End Region ' Methods - Private

#Region " Methods - Friend "

    '******************************************************************************************************
    '*  Routine:     AddToRecentValidationFileList
    '*
    '*
    '*  Purpose:     This will place the opened validation file at the top of the Recent list
    '*
    '*  Inputs:      strFilename - path to opened validation file
    '*
    '*  Returns:     Nothing
    '*
    '*  Implements:
    '*
    '*  Create:      December 2008
    '******************************************************************************************************
    Private Sub AddToRecentValidationFileList(ByVal strFileName As String)

        ' The list lives in ten registry values, RecentVldFile1 to RecentVldFile10, with slot 1
        ' holding the newest path.
        Dim intCounter As Integer
        Dim intL1 As Integer
        Dim strRecent As String = ""

        'If file already in list, remove the matching entry
        'Look for matching file entry
        For intCounter = 1 To 10
            mclsAppRegistry.GetValue("RecentVldFile" & CStr(intCounter), strRecent)
            ' Text comparison ignores case, so a path differing only in letter case counts as the
            ' same file, and only the first match is removed.
            If StrComp(strRecent, strFileName, CompareMethod.Text) = 0 Then
                'Found match

                'Move every entry past the match up by one
                For intL1 = intCounter + 1 To 10
                    'Get next entry and place it in the previous entry of the list
                    mclsAppRegistry.GetValue("RecentVldFile" & CStr(intL1), strRecent)
                    ' Example: with slots A, B, C and B reopened, the match is slot 2. Slots 3 to
                    ' 10 shift up to give A, C and blanks, and slot 10 is then cleared.
                    mclsAppRegistry.SetValue("RecentVldFile" & CStr(intL1 - 1), strRecent)
                Next intL1
                mclsAppRegistry.SetValue("RecentVldFile" & CStr(10), "")
                Exit For
            End If
        Next intCounter

        'Insert Entry to top of list by cascading entries down list
        For intL1 = 9 To 1 Step -1
            ' Every entry moves down one slot, overwriting slot 10. Continuing the example, A, C
            ' becomes blank, A, C, and once slot 1 is set the list reads B, A, C. When the file
            ' was not already listed and all ten slots are full, the old slot 10 entry is lost.
            mclsAppRegistry.GetValue("RecentVldFile" & CStr(intL1), strRecent)
            mclsAppRegistry.SetValue("RecentVldFile" & CStr(intL1 + 1), strRecent)
        Next intL1

        'Finally, set current file in the top Entry
        mclsAppRegistry.SetValue("RecentVldFile" & CStr(1), strFileName)

        'Update File menu - name and text
        UpdateRecentValidationFileMenu()

    End Sub
    '******************************************************************************************************
    '*  Routine:     UpdateRecentValidationFileMenu
    '*
    '*
    '*  Purpose:     This will load the Recent files menu with possible files
    '*
    '*  Inputs:
    '*
    '*  Returns:     Nothing
    '*
    '*  Implements:
    '*
    '*  Create:      December 2008
    '******************************************************************************************************
    Private Sub UpdateRecentValidationFileMenu()

        Dim intL1 As Integer
        Dim strRecent As String = ""

        'Load the Recent files
        With mifcAgtUIFWInteraction.Menu

            ' Slot n maps to menu item RECENTFILE1 + (n - 1), so the ten recent-file menu item IDs
            ' must be consecutive.
            For intL1 = 1 To 10
                mclsAppRegistry.GetValue("RecentVldFile" & CStr(intL1), strRecent)
                ' Len returns a number that Option Strict Off accepts as a condition: any
                ' non-empty path is True, and an empty slot hides its menu item.
                If Len(strRecent) Then

                    'If entries exist...
                    .Caption(TALLALOR_UI_FW_MENU_ITEM_RECENTFILE1 + (intL1 - 1)) = TruncatePath(strRecent, 40)
                    .ToolTipText(TALLALOR_UI_FW_MENU_ITEM_RECENTFILE1 + (intL1 - 1)) = strRecent
                    .Visible(TALLALOR_UI_FW_MENU_ITEM_RECENTFILE1 + (intL1 - 1)) = True
                Else
                    .Visible(TALLALOR_UI_FW_MENU_ITEM_RECENTFILE1 + (intL1 - 1)) = False
                End If
            Next intL1
        End With

    End Sub
    '******************************************************************************************************
    '*  Routine:     GetArrayBound
    '*
    '*
    '*  Purpose:     This will retrieve the last used element in a Variant returned XML array
    '*
    '*  Inputs:      arrVariant - the Variant that holds the array
    '*
    '*  Returns:     The last used element of the specified array
    '*
    '*  Implements:
    '*
    '*  Create:      March 2009
    '******************************************************************************************************
    Friend Shared Function GetArrayBound(ByRef arrVariant As Object) As Short

        ' UBound is called late bound on an Object, so a value that is not an array raises an
        ' error, which the handler turns into -1.
        On Error GoTo errRoutine

        ' A zero-length array also gives -1 from UBound. An upper bound above 32767 cannot be
        ' converted to Short and likewise ends in -1, so callers cannot tell these cases apart.
        GetArrayBound = UBound(arrVariant)

        Exit Function

errRoutine:

        GetArrayBound = -1

    End Function
#End Region ' Methods - Friend

End Class
