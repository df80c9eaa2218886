Option Strict Off
Option Explicit On

Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes

Partial Public NotInheritable Class ctrlValidation
    Inherits System.Windows.Forms.UserControl

    Private Const FILE_FILTER As String = "Verification Files (*.xml)|*.xml|All Files (*.*)|*.*"

    ''' <summary>
    ''' The context becomes the current one: the online instruments and their features, the menus,
    ''' the licence listener and the role manager's client.
    ''' </summary>
    Private Sub IAgtUIContext_Enter() Implements Interop.AgtUIFramework.IAgtUIContext.Enter
        Try
            m_blnIsCurrentContext = True
            GetOnlineInstrumentInformation()
            InitializeMenuForContext()
            m_clsEDSListener = New Interop.AgtEDSListener.clsEDSListener
            If mRSManager IsNot Nothing AndAlso m_clsFSProvider IsNot Nothing Then
                If Not m_blnFSProviderAlreadyInit Then
                    mRSManager.Register(m_clsFSProvider)
                    m_blnFSProviderAlreadyInit = True
                End If
                mRSManager.SetClientEnabled(m_clsFSProvider, True)
            End If
            UpdateMenuItems()
            UpdateAppCaption()
            If treValidationContext.FocusedNode Is Nothing Then treValidationContext.FocusedNode = rootNode
            ProcessTreeNodeClick(treValidationContext.FocusedNode)
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub AddDAQEventHandlers()
        If m_clsDAQ Is Nothing Then Exit Sub
        AddHandler m_clsDAQ.InstrumentWentOffline, AddressOf m_clsDAQ_InstrumentWentOffline
        AddHandler m_clsDAQ.InstrumentWentOnline, AddressOf m_clsDAQ_InstrumentWentOnline
        AddHandler m_clsDAQ.StatusChanged, AddressOf m_clsDAQ_StatusChanged
        AddHandler m_clsDAQ.QueryClientPID, AddressOf m_clsDAQ_QueryClientPID
    End Sub

    Private Sub RemoveDAQEventHandlers()
        If m_clsDAQ Is Nothing Then Exit Sub
        RemoveHandler m_clsDAQ.InstrumentWentOffline, AddressOf m_clsDAQ_InstrumentWentOffline
        RemoveHandler m_clsDAQ.InstrumentWentOnline, AddressOf m_clsDAQ_InstrumentWentOnline
        RemoveHandler m_clsDAQ.StatusChanged, AddressOf m_clsDAQ_StatusChanged
        RemoveHandler m_clsDAQ.QueryClientPID, AddressOf m_clsDAQ_QueryClientPID
    End Sub

    ''' <summary>
    ''' Menu 61: a new verification from the registry's test set (ValidationTestXML), editable
    ''' until it is closed; it gets its file name when it is first saved.
    ''' </summary>
    Private Sub ProcessFileNew()
        Dim objDiagDC As New Interop.AgtDiagDCCont.AgtVespucciDiagDC
        Dim objFileInfo As New CValidFileInfo
        Dim lngFileID As Integer

        If Not IsNewEnable() Then Exit Sub
        ' Only one new verification is open at a time.
        If Not CanCloseActiveValidation(-1, True, False) Then Exit Sub

        objDiagDC.Open(mstrXMLFile)
        lngFileID = GenerateUniqueFileId()
        objFileInfo.FileID = lngFileID
        objFileInfo.FileName = "Verification" & CStr(lngFileID)
        objFileInfo.DiagDC = objDiagDC
        objFileInfo.IsNewValidation = True
        mcollOpenFiles.Add(lngFileID, objFileInfo)

        CreateTreeView(lngFileID, True, objFileInfo.FileName, objDiagDC)
        SelectFileNode(lngFileID)
    End Sub

    ''' <summary>
    ''' Menu 8 (strFileName "", the file dialog with its preview) and 13001 (a recent file): the
    ''' verification opens read-only; one already open is selected.
    ''' </summary>
    Private Sub ProcessFileOpen(ByVal strFileName As String)
        If strFileName = "" Then
            mclsFileOpenDlg = New Interop.AgtFileOpenDialog.CAgtFileDialog
            mclsFileOpenDlg.Title = "Open Verification"
            mclsFileOpenDlg.Filter = FILE_FILTER
            mclsFileOpenDlg.InitialDir = mstrInstallDir
            If mclsFileOpenDlg.ShowOpen() Then strFileName = mclsFileOpenDlg.FileName
            mclsFileOpenDlg = Nothing
            If strFileName = "" Then Exit Sub
        End If

        If IsFileAlreadyOpen(strFileName) Then
            SelectFileInValidationContext(strFileName)
            Exit Sub
        End If
        If Not System.IO.File.Exists(strFileName) Then
            MessageBox.Show("File " & strFileName & " not found.", mifcAppContext.AppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Using New Hourglass
            SelectFileNode(OpenFile(strFileName))
            AddToRecentValidationFileList(strFileName)
        End Using
    End Sub

    ''' <summary>Opens a verification file read-only in the tree and returns its file ID.</summary>
    Private Function OpenFile(ByVal strFileName As String) As Integer
        Dim objDiagDC As New Interop.AgtDiagDCCont.AgtVespucciDiagDC
        Dim objFileInfo As New CValidFileInfo

        objDiagDC.Open(strFileName, True)
        objFileInfo.FileID = GenerateUniqueFileId()
        objFileInfo.FileName = strFileName
        objFileInfo.DiagDC = objDiagDC
        mcollOpenFiles.Add(objFileInfo.FileID, objFileInfo)
        CreateTreeView(objFileInfo.FileID, False, strFileName, objDiagDC)
        Return objFileInfo.FileID
    End Function

    ''' <summary>
    ''' A new verification that has run becomes read-only: its saved file opens again beside it (the
    ''' caller then removes the new one).
    ''' </summary>
    Private Sub OpenInReadOnlyMode(ByVal clsValidFileInfo As CValidFileInfo)
        If Not SaveFile(clsValidFileInfo.FileName, True) Then Exit Sub
        clsValidFileInfo.IsNewValidation = False
        OpenFile(clsValidFileInfo.FileName)
    End Sub

    Private Sub SelectFileNode(ByVal lngFileID As Integer)
        Dim nod As TreeListNode = FindNode(treValidationContext, "Root/" & CStr(lngFileID))
        mlngCurrentFileID = lngFileID
        treValidationContext.FocusedNode = nod
        ProcessTreeNodeClick(nod)
        UpdateMenuItems()
    End Sub

    ''' <summary>
    ''' Saves the current verification with its preview. An empty strFileName asks for the name
    ''' (the save dialog) and hands it back. Returns False when nothing was saved.
    ''' </summary>
    Private Function SaveFile(ByRef strFileName As String, Optional ByVal blnSilent As Boolean = False) As Boolean
        Dim objFileInfo As CValidFileInfo

        If mlngCurrentFileID = 0 Then Return False
        objFileInfo = mcollOpenFiles(mlngCurrentFileID)
        If objFileInfo.DiagDC.IsReadOnly AndAlso Not objFileInfo.IsNewValidation Then Return False
        ' A new verification that was never saved gets its name from the user, not from a silent save.
        If blnSilent AndAlso objFileInfo.IsNewValidation AndAlso Not objFileInfo.AtleastRanOnce Then Return False

        If strFileName = "" Then
            m_blnInstrunetOfflineDuringFileSaveDialog = False
            m_clsFileSaveDlg = New Interop.AgtFileOpenDialog.CAgtFileDialog
            m_clsFileSaveDlg.Title = "Save Verification"
            m_clsFileSaveDlg.Filter = FILE_FILTER
            m_clsFileSaveDlg.InitialDir = mstrInstallDir
            If m_clsFileSaveDlg.ShowSave() Then strFileName = m_clsFileSaveDlg.FileName
            m_clsFileSaveDlg = Nothing
            ' The instrument went offline while the dialog was open: its handling was deferred.
            If m_blnInstrunetOfflineDuringFileSaveDialog Then
                m_blnInstrunetOfflineDuringFileSaveDialog = False
                OnInstrumentWentOffline(marrInstruConn(mintSelectedInstruNo))
                Return False
            End If
            If strFileName = "" Then Return False
        End If

        SavePreviewInformation()
        objFileInfo.DiagDC.Save(strFileName)
        objFileInfo.IsDirty = False
        Return True
    End Function

    ''' <summary>
    ''' Before a run (blnRunning True) the selected tests under nod show "pending" and the
    ''' selection can no longer change; after it each shows its result.
    ''' </summary>
    Private Sub UpdateTestNodesWRTRun(ByVal nod As TreeListNode, ByVal blnRunning As Boolean)
        Dim ifcTests As Interop.AgtDiagDCCont.ITests
        Dim ifcTest As Interop.AgtDiagDCCont.ITest

        If nod Is Nothing Then Exit Sub
        ifcTests = mcollOpenFiles(mlngCurrentFileID).DiagDC.TestSet.Tests
        For Each child As TreeListNode In nod.Nodes
            If child.Nodes.Count > 0 Then
                UpdateTestNodesWRTRun(child, blnRunning)
            ElseIf child.Tag IsNot Nothing AndAlso ifcTests.Exists(CStr(child.Tag)) Then
                ifcTest = ifcTests.Item(CStr(child.Tag))
                If blnRunning And ifcTest.Apply Then
                    child.SetImageIndices(NodeImageType.imgRunPending)
                ElseIf Not blnRunning And ifcTest.Results.Count > 0 Then
                    UpdateTestResultInTree(child, ifcTest.Status)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The tests chosen for the run: args holds the IDs of the selected tests of the current
    ''' file; every other test is taken out of the run.
    ''' </summary>
    Private Sub OnTestsSelectedForRun(ByRef args As System.Array)
        Dim selected As New List(Of String)
        Dim nod As TreeListNode

        If mlngCurrentFileID = 0 Then Exit Sub
        For Each id As Object In args
            selected.Add(CStr(id))
        Next
        For Each ifcTest As Interop.AgtDiagDCCont.ITest In mcollOpenFiles(mlngCurrentFileID).DiagDC.TestSet.Tests
            ifcTest.Apply = selected.Contains(CStr(ifcTest.ID))
            nod = FindNodeByTag(treValidationContext, ifcTest.ID)
            If nod IsNot Nothing Then
                nod.SetImageIndices(If(ifcTest.Apply, NodeImageType.imgAllTestsSelected, NodeImageType.imgNoTestSelected))
                UpdateTestSelectionInTree(nod.ParentNode, ifcTest.Qualification)
            End If
        Next
        CheckUserCanStartValidationRun()
        UpdateMenuItems()
    End Sub

    ''' <summary>
    ''' While it lives, the tree's focus changes are not handled again (nested uses count).
    ''' </summary>
    Partial Private Class TemporaryEventDisabler
        Public Sub New(ByVal tree As TreeList, ByVal context As ctrlValidation)
            Me.tree = tree
            Me.context = context
            If counter = 0 Then RemoveHandler tree.FocusedNodeChanged, AddressOf context.treValidationContext_FocusedNodeChanged
            counter += 1
        End Sub

        Protected Overrides Sub Finalize()
            If tree Is Nothing Then Exit Sub
            counter -= 1
            If counter = 0 AndAlso Not context.isTerminated Then AddHandler tree.FocusedNodeChanged, AddressOf context.treValidationContext_FocusedNodeChanged
            tree = Nothing
        End Sub
    End Class

End Class
