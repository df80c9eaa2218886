' Builds the event lists that the validation control hands to its UI components, and converts
' between tree-node keys and qualification or assay types. Node keys are slash-separated strings
' of the form Root/fileID/a/b/index with an optional assay suffix: GetNodeKeyFromQualification
' writes them, and GetQualificationFromNode and GetAssayClassFromNode read them back. Each
' InvokeUIComp method fills ByRef one-based events and eventparams arrays with event codes and
' their argument arrays, then sets the container to the user explorer. Three of them add a
' display-mode event only when their own remembered file ID differs from mlngCurrentFileID. All of
' them read shared class state: mcollOpenFiles indexed by mlngCurrentFileID, the current
' qualification and assay class, the selected instrument, and the focused node of
' treValidationContext.
Imports Interop.AgtDialogManager.DialogConstants
Imports Interop.ObvaLin
Imports Interop.AgtDiagDCCont
Imports Interop.AgtFileOpenDialog
Imports Interop.AgtGraphInterface
Imports Interop.AgtDataContainer
Imports Interop.AgtReportManager
Imports Interop.AgtFSProviderUtils
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public NotInheritable Class ctrlValidation
    Inherits System.Windows.Forms.UserControl
    Implements Interfaces._ctrlValidation 'Used in debug mode to Access the Control in vb6
    Implements Interfaces.__ctrlValidation_Event 'Seulement utile si je veux détecter les clicks par exemple a l'exterieur du control
    Implements AgtUIFramework.IAgtUIContext




    'ClassVariable

    'FileID of the currently displayed structure in the UIcomp

#Region "UI exposed Properties Methods Events"

#End Region

#Region "GUI Command Handling"

#End Region

#Region "UI element behaviours methods"

    ''' <summary>
    ''' Returns the test named by the current file's CurrentTestID only when that test's
    ''' qualification equals m_typCurrentQualification. A missing ID, an ID not in the test set, or
    ''' a different qualification all give Nothing. Any error raised during the lookup is traced,
    ''' and the function returns Nothing because its result is assigned only at the end.
    ''' </summary>
    Private Function GetCurrentTest() As AgtDiagDCCont.ITest
        On Error GoTo ErrHandler

        Dim tstRes As AgtDiagDCCont.ITest = Nothing

        With mcollOpenFiles.Item(mlngCurrentFileID)
            With CType(.DiagDC, AgtDiagDCCont.IAgtVespucciDiagDC).TestSet.Tests
                If Not IsNothing(mcollOpenFiles.Item(mlngCurrentFileID).CurrentTestID) Then
                    If .Exists(mcollOpenFiles.Item(mlngCurrentFileID).CurrentTestID) Then
                        tstRes = .Item(mcollOpenFiles.Item(mlngCurrentFileID).CurrentTestID)
                        ' A test from another qualification is dropped, so InvokeUICompConfig and
                        ' InvokeUICompResult only ever pass on a test matching the qualification
                        ' currently shown.
                        If Not m_typCurrentQualification = tstRes.Qualification() Then
                            tstRes = Nothing
                        End If
                    End If
                End If
            End With
        End With
        GetCurrentTest = tstRes
16:     Exit Function
ErrHandler:
        Codesite.TraceError(Err.Description)
21:     Exit Function
    End Function

    ''' <summary>
    ''' Refreshes the framework context bar from the current file. With no file (ID 0 or below), the
    ''' event state and context text are cleared. While the file is running nothing is changed, so
    ''' the bar keeps whatever it showed last. Otherwise it shows the file name shortened by
    ''' TruncatePath to 30 and a warning-level state.
    ''' </summary>
    Private Sub UpdateContextBar()
        If mlngCurrentFileID > 0 Then
            If mcollOpenFiles.Item(mlngCurrentFileID).IsRunning Then
            Else
99:             mifcAgtUIFWInteraction.ContextBar.Context = TruncatePath(mcollOpenFiles.Item(mlngCurrentFileID).FileName, 30)
                ' New validations are reported as able to run tests; any other opened file is
                ' shown as read only.
                If mcollOpenFiles.Item(mlngCurrentFileID).IsNewValidation() Then
104:                mifcAgtUIFWInteraction.ContextBar.SetEventState(AgtUIFramework.AgtEventLevel.eWARNING, "Active Verification", "Can perform test", CObj(-1))
                Else
106:                mifcAgtUIFWInteraction.ContextBar.SetEventState(AgtUIFramework.AgtEventLevel.eWARNING, "Read Only", "Cannot perform test", CObj(-1))
                End If
            End If
        Else
112:         mifcAgtUIFWInteraction.ContextBar.SetEventState(AgtUIFramework.AgtEventLevel.eNONE, "", "", CObj(-1))
113:         mifcAgtUIFWInteraction.ContextBar.Context = ""
        End If
    End Sub

    ''' <summary>
    ''' Splits the node key on "/". Part 2 separates the IQ side ("0") from the OQ side. Part 3,
    ''' compared with the string form of QUALIFICATION_TYPE_UNDEFINED, picks the SW or HW variant,
    ''' matching the layout GetNodeKeyFromQualification writes. Keys that are too short give
    ''' QUALIFICATION_TYPE_UNDEFINED, but a Nothing node skips all of this and returns the enum's
    ''' default value instead.
    ''' </summary>
    Private Shared Function GetQualificationFromNode(ByVal nod As DevExpress.XtraTreeList.Nodes.TreeListNode) As AgtDiagDCCont.QualificationType_Constants
        Dim lngQualification As AgtDiagDCCont.QualificationType_Constants
        Dim vntKeyParts() As String
        If nod Is Nothing Then
            'No focused node
        Else
            ' For example, "Root/7/0/1/2" splits into Root, 7, 0, 1 and 2, so part 2 is "0" and
            ' part 3 is "1".
            vntKeyParts = Split(nod.GetKey(), "/")
            lngQualification = QualificationType_Constants.QUALIFICATION_TYPE_UNDEFINED
            ' Parts 2 and 3 are read only after GetArrayBound reports at least 3, so shorter keys
            ' fall through as QUALIFICATION_TYPE_UNDEFINED.
            If GetArrayBound(vntKeyParts) >= 3 Then
                If vntKeyParts(2) = CStr(0) _
                        Then   'OQ = root or Root or CartNode or CartOrganiserNode

                    If vntKeyParts(3) = CStr(QualificationType_Constants.QUALIFICATION_TYPE_UNDEFINED) Then 'root
                        lngQualification = QualificationType_Constants.ctQualIQSW
                    Else 'cartNode or CartOrganiserNode, none of the two contain informations
                        lngQualification = QualificationType_Constants.ctQualIQHW
                    End If
                Else
                    If vntKeyParts(3) = CStr(QualificationType_Constants.QUALIFICATION_TYPE_UNDEFINED) Then
                        lngQualification = QualificationType_Constants.ctQualOQSW
                    Else
                        lngQualification = QualificationType_Constants.ctQualOQHW
                    End If

                End If
            End If
        End If

        Return lngQualification
    End Function

    ''' <summary>
    ''' Builds the tree key for a qualification, the reverse of GetQualificationFromNode and
    ''' GetAssayClassFromNode. The key is Root/fileID, then 0 or 1 for IQ or OQ, then 0 or 1 for SW
    ''' or HW, then an index. SW keys end in a fixed 0 and HW keys in miSelInstruCartCombiIndex, and
    ''' OQ SW keys may add a two-digit assay suffix. UNDEFINED is traced and returns Nothing. HW
    ''' with no selection (-1), an unlisted qualification, or an unlisted assay class returns an
    ''' empty string.
    ''' </summary>
    Private Function GetNodeKeyFromQualification(ByVal lngQualification As QualificationType_Constants, ByVal lngAssayConstant As AssayClassType_Constants) As String
        Dim strRes As String = Nothing
        Dim KeyPrefix As String = ""

        Select Case lngQualification
            Case QualificationType_Constants.ctQualIQSW
                KeyPrefix = "Root/" & CStr(mlngCurrentFileID) & "/" & CStr(0) & "/" & CStr(0) & "/0"
            Case QualificationType_Constants.ctQualIQHW
                If miSelInstruCartCombiIndex > -1 Then
                    ' With file 7 and combination index 2, this gives "Root/7/0/1/2".
                    KeyPrefix = "Root/" & CStr(mlngCurrentFileID) & "/" & CStr(0) & "/" & CStr(1) _
                                & "/" & CStr(miSelInstruCartCombiIndex)
                End If
            Case QualificationType_Constants.ctQualOQSW

                Dim strKeyBase As String
                strKeyBase = "Root/" & CStr(mlngCurrentFileID) & "/" & CStr(1) & "/" & CStr(0) & "/0"

                ' The suffixes match the part-5 values that GetAssayClassFromNode reads back. With
                ' file 7 and atProtein the key is "Root/7/1/0/0/02", while atUndefined leaves the
                ' bare five-part base.
                Select Case lngAssayConstant
                    Case AssayClassType_Constants.atMdx
                        KeyPrefix = strKeyBase & "/05"
                    Case AssayClassType_Constants.atLabelChip
                        KeyPrefix = strKeyBase & "/04"
                    Case AssayClassType_Constants.atDNA ' (amplifier harmonics and Ac parameters)
                        KeyPrefix = strKeyBase & "/00"
                    Case AssayClassType_Constants.atProtein
                        KeyPrefix = strKeyBase & "/02"
                    Case AssayClassType_Constants.atOther
                        KeyPrefix = strKeyBase & "/03"
                    Case AssayClassType_Constants.atRNA
                        KeyPrefix = strKeyBase & "/01"
                    Case AssayClassType_Constants.atUndefined
                        KeyPrefix = strKeyBase
                End Select
            Case QualificationType_Constants.ctQualOQHW
                If miSelInstruCartCombiIndex > -1 Then
                    KeyPrefix = "Root/" & CStr(mlngCurrentFileID) & "/" & CStr(1) & "/" & CStr(1) _
                                & "/" & CStr(miSelInstruCartCombiIndex)
                End If
            Case QualificationType_Constants.QUALIFICATION_TYPE_UNDEFINED
                Codesite.TraceError("Invalid Qualification")
                ' Jumping past the assignment below leaves strRes as Nothing, unlike the empty
                ' string returned for the other keys that cannot be built.
                GoTo NextStep
        End Select
        strRes = KeyPrefix
NextStep:    'Clean End of function. The function is structured to avoid Exit Functions and use goto statements (Error Handling and other reasons)
        Return strRes

    End Function

    ''' <summary>
    ''' First asks the framework to show the HTML container using the caller's events and
    ''' eventparams. Then it replaces both ByRef arrays with a single DISPLAY_HTML_PAGE event whose
    ''' parameter is the validation help page path under the install directory read from the
    ''' registry, and returns the user explorer as the container.
    ''' </summary>
    Private Sub InvokeUICompHTMLDisplay(ByRef events As System.Array,
                                        ByRef eventparams As System.Array,
                                        ByRef lngContainer As AgtUIFramework.AgtUIContainerTypes)
        Dim strHelpFileLocation As String

        'Wkt the UICOmp is in the container 2
        mifcAgtUIContainer.InvokeUIComp("", events, eventparams, AgtUIFramework.AgtUIContainerTypes.eHTML_CONTAINER)

        ' The incoming arrays were already handed to InvokeUIComp above, so replacing them here
        ' only changes what the caller gets back.
        events = CreateOneBasedArray(GetType(Integer), 1)
        eventparams = CreateOneBasedArray(GetType(Object), 1)
        ' The outer events and eventparams arrays are indexed from 1, while each event's own
        ' parameter list is an ordinary zero-based array.
        Dim arrEventParams(0) As Object
        'Get File Name
        strHelpFileLocation = ""
        mclsAppRegistry.GetValue("InstallDirectory", strHelpFileLocation)
        strHelpFileLocation = strHelpFileLocation & "\Configuration\Validation_Context_Help_Page.htm"
        events(1) = AgtVespucciEventTypes.eUIFW_EVENT_DISPLAY_HTML_PAGE
        arrEventParams(0) = strHelpFileLocation
        eventparams(1) = CopyArray(arrEventParams)
        lngContainer = AgtUIFramework.AgtUIContainerTypes.eUSER_EXPLORER

    End Sub

    ''' <summary>
    ''' Fills args with five basic-configuration values in order: DAQ reference, instrument
    ''' connections, new-validation flag, update-connections flag and file-system provider. Nothing
    ''' is written when no file is open (ID 0 or below), so args keeps what the caller passed, which
    ''' is Nothing when called from InvokeUICompBasicConfig.
    ''' </summary>
    Private Sub SetEventArgumentUICompBasicConfig(ByRef args() As Object, Optional ByVal blnUpdateConnections As Boolean = False)

        If mlngCurrentFileID > 0 Then
            ReDim args(4)
            With mcollOpenFiles.Item(mlngCurrentFileID)
                args(0) = m_clsDAQ 'ClassReference
                'Arg 2 changes according to the new validation flag
                args(1) = IIf(.IsNewValidation,
                              marrInstruConn,
                              INVALID_CONNECTION)   'InstruConnection (Array sizes can vary)
                ' The flag sent is stricter than IsNewValidation: a new validation that is running
                ' or has run at least once is reported as False. For example, IsNewValidation
                ' True, IsRunning False and AtleastRanOnce True gives False.
                Dim blnIsNewValid As Boolean
                If .IsNewValidation Then 'Toggling the newValidationBool
                    If .IsRunning Or .AtleastRanOnce Then 'Case of running a new test: Set the ctrl to false temporarily in order to track changes
                        'and avoid false message.
                        blnIsNewValid = False
                    Else 'Not Running
                        'continue
                        blnIsNewValid = True
                    End If
                Else 'Not a new Validation
                    blnIsNewValid = False
                End If
288:             args(2) = blnIsNewValid  'NewValidation
                ' This stays False unless the caller asks otherwise; InvokeUICompBasicConfig never
                ' passes it.
                args(3) = blnUpdateConnections
                args(4) = m_clsFSProvider
            End With
        End If

    End Sub

    ''' <summary>
    ''' Sends the basic configuration as one SAMPLE_INFO_CHANGED event, using parameters from
    ''' SetEventArgumentUICompBasicConfig without a connection update.
    ''' </summary>
    Private Sub InvokeUICompBasicConfig(ByRef events As System.Array,
                                        ByRef eventparams As System.Array,
                                        ByRef lngContainer As AgtUIFramework.AgtUIContainerTypes)

        Dim args() As Object = Nothing
        SetEventArgumentUICompBasicConfig(args)
        'Send the event
        events = CreateOneBasedArray(GetType(Integer), 1)
        eventparams = CreateOneBasedArray(GetType(Object), 1)
        events(1) = AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_INFO_CHANGED
        eventparams(1) = CopyArray(args)

        lngContainer = AgtUIFramework.AgtUIContainerTypes.eUSER_EXPLORER
    End Sub

    ''' <summary>
    ''' When mlngCurrentFileIDConfig differs from the current file ID, four events go out. The first
    ''' is DISPLAYMODE_CHANGED, carrying the dialog manager, DAQ, DiagDC, selected connection and
    ''' file-system provider. Otherwise only the qualification, current-test and valid-flag events
    ''' are built. This method never assigns mlngCurrentFileIDConfig itself.
    ''' </summary>
    Private Sub InvokeUICompConfig(ByRef events As System.Array,
                                   ByRef eventparams As System.Array,
                                   ByRef lngContainer As AgtUIFramework.AgtUIContainerTypes)
        Dim args(4) As Object
        If mlngCurrentFileIDConfig <> mlngCurrentFileID Then
            events = CreateOneBasedArray(GetType(Integer), 4)
            eventparams = CreateOneBasedArray(GetType(Object), 4)
            args(0) = m_ifcDlgMgr 'ClassReference
            args(1) = m_clsDAQ 'ClassReference
            args(2) = mcollOpenFiles.Item(mlngCurrentFileID).DiagDC
            ' With no instrument selected (-1) the connection goes out as INVALID_CONNECTION.
            args(3) = If(mintSelectedInstruNo <> -1, marrInstruConn(mintSelectedInstruNo), INVALID_CONNECTION)
            args(4) = m_clsFSProvider
            events(1) = AgtVespucciEventTypes.eUIFW_EVENT_DISPLAYMODE_CHANGED
            eventparams(1) = CopyArray(args)
            ' ReDim without Preserve gives args a fresh two-slot array (qualification, then assay
            ' class), so values from the previous event's five slots are not carried over.
            ReDim args(2 - 1)
            args(0) = m_typCurrentQualification
            args(1) = m_typCurrentAssayClass
            events(2) = AgtVespucciEventTypes.eUIFW_EVENT_QUALIFICATION_CHANGED
            eventparams(2) = CopyArray(args)

            'Send the current Test
            ReDim args(1 - 1)
            args(0) = GetCurrentTest()
            events(3) = AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_CHANGED
            eventparams(3) = CopyArray(args)

            'Send the NewValidation Flag
            Dim blnValidFlag As Boolean
            ' The valid flag is True only for a new validation that is not running and whose
            ' focused tree node exists and is not marked imgTestSelectionNotAllowed. Unlike
            ' SetEventArgumentUICompBasicConfig, AtleastRanOnce is not checked here.
            If mcollOpenFiles.Item(mlngCurrentFileID).IsNewValidation Then
                If mcollOpenFiles.Item(mlngCurrentFileID).IsRunning Then 'Case of running a new test: Set the ctrl to false temporarily in order to track changes
                    'and avoid false message.
                Else 'Not Running
                    'continue
                    If Not treValidationContext.FocusedNode Is Nothing Then
                        If Not treValidationContext.FocusedNode.ImageIndex = NodeImageType.imgTestSelectionNotAllowed Then
                            blnValidFlag = True
                        End If
                    End If
                End If
            End If
            ReDim args(1 - 1)
            args(0) = blnValidFlag
            events(4) = AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_INFO_CHANGED
            eventparams(4) = CopyArray(args)
        Else

            ' For the same file, the display-mode event is left out and the remaining three events
            ' move to indices 1 to 3.
            events = CreateOneBasedArray(GetType(Integer), 3)
            eventparams = CreateOneBasedArray(GetType(Object), 3)
            ReDim args(2 - 1)
            args(0) = m_typCurrentQualification
            args(1) = m_typCurrentAssayClass
            events(1) = AgtVespucciEventTypes.eUIFW_EVENT_QUALIFICATION_CHANGED
            eventparams(1) = CopyArray(args)

            'Send the current Test
            ReDim args(1 - 1)
            args(0) = GetCurrentTest()
            events(2) = AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_CHANGED
            eventparams(2) = CopyArray(args)

            'Send the NewValidation Flag
            Dim blnValidFlag As Boolean
            If mcollOpenFiles.Item(mlngCurrentFileID).IsNewValidation Then
                If mcollOpenFiles.Item(mlngCurrentFileID).IsRunning Then 'Case of running a new test: Set the ctrl to false temporarily in order to track changes
                    'and avoid false message.
                Else 'Not Running
                    'continue
                    If Not treValidationContext.FocusedNode Is Nothing Then
                        If Not treValidationContext.FocusedNode.ImageIndex = NodeImageType.imgTestSelectionNotAllowed Then
                            blnValidFlag = True
                        End If
                    End If
                End If
            End If
            ReDim args(1 - 1)
            args(0) = blnValidFlag
            events(3) = AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_INFO_CHANGED
            eventparams(3) = CopyArray(args)
        End If
        lngContainer = AgtUIFramework.AgtUIContainerTypes.eUSER_EXPLORER
    End Sub

    ''' <summary>
    ''' Follows the same structure as InvokeUICompConfig but is keyed on mlngCurrentFileIDResults.
    ''' Its DISPLAYMODE_CHANGED parameters leave the dialog manager and DAQ slots as Nothing and put
    ''' 0 in the connection slot, so only the DiagDC and file-system provider are passed as objects.
    ''' </summary>
    Private Sub InvokeUICompResult(ByRef events As System.Array,
                                   ByRef eventparams As System.Array,
                                   ByRef lngContainer As AgtUIFramework.AgtUIContainerTypes)
        Dim args() As Object
        Dim blnValidFlag As Boolean

        If mlngCurrentFileIDResults <> mlngCurrentFileID Then
            events = CreateOneBasedArray(GetType(Integer), 4)
            eventparams = CreateOneBasedArray(GetType(Object), 4)
            events(1) = AgtVespucciEventTypes.eUIFW_EVENT_DISPLAYMODE_CHANGED

            ReDim args(4)
            args(0) = Nothing
            args(1) = Nothing
            args(2) = mcollOpenFiles.Item(mlngCurrentFileID).DiagDC
            args(3) = 0
            args(4) = m_clsFSProvider
            eventparams(1) = CopyArray(args)

            events(2) = AgtVespucciEventTypes.eUIFW_EVENT_QUALIFICATION_CHANGED
            ReDim args(2 - 1)

            args(0) = m_typCurrentQualification
            args(1) = m_typCurrentAssayClass
            eventparams(2) = CopyArray(args)

            events(3) = AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_CHANGED
            ReDim args(1 - 1)
            args(0) = GetCurrentTest()
            eventparams(3) = CopyArray(args)

            'Send the NewValidation Flag
            blnValidFlag = False
            ' blnValidFlag has just been reset to False, so only the running and focused-node rule
            ' used in InvokeUICompConfig can turn it True.
            If mcollOpenFiles.Item(mlngCurrentFileID).IsNewValidation Then
                If mcollOpenFiles.Item(mlngCurrentFileID).IsRunning Then 'Case of running a new test: Set the ctrl to false temporarily in order to track changes
                    'and avoid false message.
                Else 'Not Running
                    'continue
                    If Not treValidationContext.FocusedNode Is Nothing Then
                        If Not treValidationContext.FocusedNode.ImageIndex = NodeImageType.imgTestSelectionNotAllowed Then
                            blnValidFlag = True
                        End If
                    End If
                End If
            End If
            ReDim args(1 - 1)
            args(0) = blnValidFlag
            events(4) = AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_INFO_CHANGED
            eventparams(4) = CopyArray(args)
        Else
            ' For the same file, only three events are built, beginning with the qualification
            ' change.
            events = CreateOneBasedArray(GetType(Integer), 3)
            eventparams = CreateOneBasedArray(GetType(Object), 3)
            events(1) = AgtVespucciEventTypes.eUIFW_EVENT_QUALIFICATION_CHANGED
            ReDim args(2 - 1)
            args(0) = m_typCurrentQualification
            args(1) = m_typCurrentAssayClass
            eventparams(1) = CopyArray(args)

            'Send the current Test
            events(2) = AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_CHANGED
            ReDim args(1 - 1)
            args(0) = GetCurrentTest()
            eventparams(2) = CopyArray(args)

            'Send the NewValidation Flag
            blnValidFlag = False
            If mcollOpenFiles.Item(mlngCurrentFileID).IsNewValidation Then
                If mcollOpenFiles.Item(mlngCurrentFileID).IsRunning Then 'Case of running a new test: Set the ctrl to false temporarily in order to track changes
                    'and avoid false message.
                Else 'Not Running
                    If treValidationContext.FocusedNode IsNot Nothing Then
                        If Not treValidationContext.FocusedNode.ImageIndex = NodeImageType.imgTestSelectionNotAllowed Then
                            blnValidFlag = True
                        End If
                    End If
                End If
            End If
            ReDim args(1 - 1)
            args(0) = blnValidFlag
            events(3) = AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_INFO_CHANGED
            eventparams(3) = CopyArray(args)
        End If
        lngContainer = AgtUIFramework.AgtUIContainerTypes.eUSER_EXPLORER

    End Sub

    ''' <summary>
    ''' When the log panel already shows the current file, events and eventparams are
    ''' returned unchanged from the caller. Only the container is set.
    ''' </summary>
    Private Sub InvokeUICompValidLog(ByRef events As System.Array,
                                     ByRef eventparams As System.Array,
                                     ByRef lngContainer As AgtUIFramework.AgtUIContainerTypes)
        Dim args() As Object
        ' Only a change of file sends the log a DISPLAYMODE_CHANGED event, with the file's DiagDC
        ' as its single parameter. mlngCurrentFileIDLogBook is not assigned here.
        If mlngCurrentFileIDLogBook <> mlngCurrentFileID Then
            events = CreateOneBasedArray(GetType(Integer), 1)
            eventparams = CreateOneBasedArray(GetType(Object), 1)
            events(1) = AgtVespucciEventTypes.eUIFW_EVENT_DISPLAYMODE_CHANGED
            'Access the log
            ReDim args(1 - 1)
            args(0) = mcollOpenFiles.Item(mlngCurrentFileID).DiagDC
            eventparams(1) = CopyArray(args)
        End If
        lngContainer = AgtUIFramework.AgtUIContainerTypes.eUSER_EXPLORER
    End Sub

    ''' <summary>
    ''' Sends the user explorer one SAMPLE_CHANGED event whose only parameter is an array of
    ''' "display;key" strings, one per child of the focused tree node. With no focused node or no
    ''' children, the array instead holds one placeholder entry whose key part after the semicolon
    ''' is empty.
    ''' </summary>
    Private Sub InvokeUICompBasicExplorer(ByRef events As System.Array,
                                          ByRef eventparams As System.Array,
                                          ByRef lngContainer As AgtUIFramework.AgtUIContainerTypes)


        Dim args(0) As Object   'User explorer args
        Dim lstNode As DevExpress.XtraTreeList.Nodes.TreeListNode
10:     lstNode = treValidationContext.FocusedNode
        Dim vntArgsUserExplorer
        Dim intCounter As Integer
        Dim strDisplKey As String

        If Not lstNode Is Nothing AndAlso lstNode.Nodes.Count > 0 Then
            ' The array is sized to the child count so each child fills one slot; intCounter
            ' starts at 0 and advances once per sibling visited.
            ReDim vntArgsUserExplorer(0 To lstNode.Nodes.Count - 1)
30:         lstNode = lstNode.FirstNode
            While Not lstNode Is Nothing
                ' Display text and key are joined with ";", so a child shown as Test A with key
                ' "Root/7/1/0/0/02" gives "Test A;Root/7/1/0/0/02".
                strDisplKey = lstNode.GetDisplayString() & ";" & lstNode.GetKey()
63:             vntArgsUserExplorer(intCounter) = strDisplKey
                lstNode = lstNode.NextNode
                intCounter += 1
            End While
        Else
71:         ReDim vntArgsUserExplorer(0 To 0)
            Dim vntKeyParts() As String
            ' This message is used when no node is focused, and for a childless focused node
            ' unless the check below replaces it.
            strDisplKey = "No Instrument - Cartridge selected;"
            If Not lstNode Is Nothing Then
97:             vntKeyParts = Split(lstNode.GetKey(), "/")
                ' When GetArrayBound of the split key is 3, the message says no test node is
                ' available instead.
                If GetArrayBound(vntKeyParts) = 3 Then
                    strDisplKey = "No test node available;"
                End If
            End If
            vntArgsUserExplorer(intCounter) = strDisplKey

        End If

        ' The whole string array travels as the single element of args, so the receiver gets an
        ' array nested inside a one-element parameter list.
        args(0) = vntArgsUserExplorer

        events = CreateOneBasedArray(GetType(Integer), 1)
        eventparams = CreateOneBasedArray(GetType(Object), 1)
        events(1) = AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_CHANGED
        'Navigate to
        eventparams(1) = CopyArray(args)
        lngContainer = AgtUIFramework.AgtUIContainerTypes.eUSER_EXPLORER
    End Sub

    ''' <summary>
    ''' Reads the assay class from part 5 of an OQ SW node key, mapping "00" through "05" back to
    ''' the classes GetNodeKeyFromQualification encodes. For example, "Root/7/1/0/0/04" gives
    ''' atLabelChip. OQ SW keys without that part, or with another suffix, give atUndefined. A
    ''' Nothing node or a node of another qualification returns the enum's default value rather than
    ''' atUndefined.
    ''' </summary>
    Private Shared Function GetAssayClassFromNode(ByVal nod As DevExpress.XtraTreeList.Nodes.TreeListNode) As AgtDiagDCCont.AssayClassType_Constants
        Dim lngAssayClass As AgtDiagDCCont.AssayClassType_Constants
        If nod Is Nothing Then
            'No focused node
        Else
            Dim strKey As String
            ' Only OQ SW nodes carry an assay suffix, so any other qualification jumps past the
            ' parsing.
            If Not GetQualificationFromNode(nod) = QualificationType_Constants.ctQualOQSW Then
                GoTo nextStep
            End If
            strKey = nod.GetKey()
10:         Dim vntKeyParts() As String
            vntKeyParts = Split(strKey, "/")
            lngAssayClass = AssayClassType_Constants.atUndefined
15:         If GetArrayBound(vntKeyParts) >= 5 Then
16:             If vntKeyParts(5) = "00" Then
                    lngAssayClass = AssayClassType_Constants.atDNA
                ElseIf vntKeyParts(5) = "01" Then
                    lngAssayClass = AssayClassType_Constants.atRNA
                ElseIf vntKeyParts(5) = "02" Then
                    lngAssayClass = AssayClassType_Constants.atProtein
                ElseIf vntKeyParts(5) = "03" Then
                    lngAssayClass = AssayClassType_Constants.atOther
                ElseIf vntKeyParts(5) = "04" Then
                    lngAssayClass = AssayClassType_Constants.atLabelChip
                ElseIf vntKeyParts(5) = "05" Then
                    lngAssayClass = AssayClassType_Constants.atMdx
                End If
            End If

        End If
nextStep:    'Clean End of function. The function is structured to avoid Exit Functions and use goto statements (Error Handling and other reasons)
        GetAssayClassFromNode = lngAssayClass
22:     Exit Function
    End Function

    ''' <summary>
    ''' Returns the status of the test whose ID is the node's Tag, looked up in the current file's
    ''' test set. nod must not be Nothing, because its Tag is read directly. When the ID is not in
    ''' the test set, the function returns the default TestStatus_Constants value.
    ''' </summary>
    Private Function GetTestStatus(ByVal nod As DevExpress.XtraTreeList.Nodes.TreeListNode) As TestStatus_Constants
        With mcollOpenFiles.Item(mlngCurrentFileID)
            With CType(.DiagDC, AgtDiagDCCont.IAgtVespucciDiagDC).TestSet.Tests
                If .Exists(CStr(nod.Tag())) Then
                    GetTestStatus = .Item(CStr(nod.Tag)).Status
                End If
            End With
        End With
    End Function

#End Region

#Region "Native UI Events"

#End Region

End Class
