Option Strict Off
Option Explicit On

Imports DevExpress.XtraTreeList.Nodes
Imports Interop

Partial Public NotInheritable Class ctrlInstContextClass
    Inherits System.Windows.Forms.UserControl

#Region "DAQ notification delegates"
    ''' <summary>
    ''' Every delegate takes the connection handle hconn as its first parameter.
    ''' </summary>
    Private Delegate Sub DownloadFirmwareProgressEvent(ByVal hconn As Integer, ByVal Value As Integer, ByVal Max As Integer, ByVal Description As String)
    Private Delegate Sub DownloadScriptProgressEvent(ByVal hconn As Integer, ByVal Value As Integer, ByVal Max As Integer)
    Private Delegate Sub InstrumentErrorOccurredEvent(ByVal hconn As Integer, ByVal desc As String, ByVal errorCode As Integer, ByVal errorLevel As Integer)
    Private Delegate Sub InstrumentWentOfflineEvent(ByVal hconn As Integer)
    Private Delegate Sub InstrumentWentOnlineEvent(ByVal hconn As Integer, ByVal fw As String, ByVal productId As String, ByVal serialNum As String, ByVal clamShell As String, ByVal company As String, ByVal instName As String, ByVal downloadedFirmware As Boolean)
    Private Delegate Sub OnErrorEvent(ByVal hconn As Integer, ByVal number As Integer, ByVal level As Integer, ByVal Description As String)
    Private Delegate Sub RunStateChangedEvent(ByVal hconn As Integer, ByVal previousState As DataAcqServer.DAQS_RUN_STATE, ByVal currentState As DataAcqServer.DAQS_RUN_STATE)
    Private Delegate Sub UserInteractionRequiredEvent(ByVal hconn As Integer, ByVal strPrompt As String, ByVal nButtons As Integer, ByVal strTitle As String, ByVal strHelpFile As String, ByVal lContext As Integer)
#End Region

    ''' <summary>
    ''' Called by the framework once after creation: keeps its objects, creates the instrument
    ''' utilities and features, and builds one pane and tree node per available port (port 0 is
    ''' the simulation) under "All Instruments".
    ''' </summary>
    Private Sub Init(ByVal lngCookie As Integer, ByVal pAppContext As AgtUIFramework.IAgtAppContext, ByVal pUIContainer As AgtUIFramework.IAgtUIContainer, ByVal pUIFramework As AgtUIFramework.IAgtUIFramework) Implements AgtUIFramework.IAgtUIContext.Init
        Try
            m_lngContextCookie = lngCookie
            m_ifcAppContext = pAppContext
            m_ifcAgtUIContainer = pUIContainer
            m_ifcAgtUIFramework = pUIFramework
            ' The registry object is kept here because GetRegistryValue and SetRegistryValue both
            ' use m_clsAppRegistry, so it must be set before the registry reads at the end of
            ' Init.
            m_ifcAgtUIFWInteraction = pAppContext.UIFWInteraction
            m_clsAppRegistry = pAppContext.Registry

            m_clsInstFeature = New AgtFSProviderUtils.CInstrumentFeatures
            m_clsDiagFeatures = New AgtFSProviderUtils.CValidDiagFeatures
            m_clsDialogMgr = New AgtDialogMgr.CDialogManager

            m_clsInstUtils = New InstrumentUtilities
            ' m_clsInstFeature is created just above, so it exists before it is handed to the
            ' utilities.
            m_clsInstUtils.Init(m_DAQ, m_ifcAppContext, m_clsInstFeature)

            m_blnHasEnteredFirstTime = True

            ' Every instrument node is appended under the tree's first node, using its Id as the
            ' parent.
            rootNode = instrumentsTree.Nodes(0)
            ' The pane key is the index into availableCOMPorts, not the port number. For example,
            ' three ports give keys 0, 1 and 2 with captions "Instrument 1" to "Instrument 3";
            ' GetInstrumentNode looks nodes up by this key.
            For lngPane As Integer = 0 To availableCOMPorts.Count - 1
                Dim clsInstPaneInfo As New CInstPaneInfoClass
                clsInstPaneInfo.DAQ = m_DAQ
                clsInstPaneInfo.TreeNode = instrumentsTree.AppendNode(New Object() {String.Format("Instrument {0}", lngPane + 1), lngPane, False}, rootNode.Id, Image_Inst, Image_Inst, -1)
                m_collInstrumentInfo.Add(lngPane, clsInstPaneInfo)
            Next
            rootNode.Expanded = True

            GetDefaultSettingsFromRegistry()
            ' Convert.ToString turns a missing value (Nothing) into an empty string, so an absent
            ' "Help" entry sets an empty help file.
            HtmlHelpControl1.HelpFile = Convert.ToString(GetRegistryValue("Help"))
        Catch ex As Exception
            ' A failure skips the remaining steps, so panes after the failing one and the registry
            ' defaults are never set up.
            ShowError(ex)
        End Try
    End Sub

    Private Sub CheckedConnectToAllInstruments()
        ' The flag is set before connecting, so ConnectToAllInstruments runs at most once, even if
        ' it fails or re-enters.
        If m_blnConnectionToAllInstrumentsDone Then Exit Sub
        m_blnConnectionToAllInstrumentsDone = True
        ConnectToAllInstruments()
    End Sub

    ''' <summary>
    ''' Opens an assay for the current instrument: the named file, or the one the user picks. A
    ''' file opened is added to the recent assays.
    ''' </summary>
    Private Function HandleOpenAssay(Optional ByVal strFileName As String = "", Optional ByVal blnSilent As Boolean = False) As Boolean
        ' Without a selected pane the method returns False before any dialog appears.
        If m_clsCurrentInstPaneInfo Is Nothing Then Return False
        If String.IsNullOrEmpty(strFileName) Then
            m_clsFileOpenDlg = New AgtFileOpenDialog.CAgtFileDialog
            m_clsFileOpenDlg.Title = "Open File to Run"
            m_clsFileOpenDlg.Filter = "Assay and data files|*.xsy;*.xad|Assay files|*.xsy|Data files|*.xad"
            m_clsFileOpenDlg.InitialDir = IO.Path.Combine(Convert.ToString(GetRegistryValue("InstallDirectory")), "Assays")
            ' Cancelling the dialog returns False with no message.
            If Not m_clsFileOpenDlg.ShowOpen() Then Return False
            strFileName = m_clsFileOpenDlg.FileName
        End If
        ' A name passed in by the caller is checked too; blnSilent only hides the message, and the
        ' result is still False.
        If Not IO.File.Exists(strFileName) Then
            If Not blnSilent Then MessageBox.Show(String.Format("File ""{0}"" not found.", strFileName), m_ifcAppContext.AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        ' The recent list changes only after ProcessOpenAssay succeeds.
        If Not ProcessOpenAssay(m_clsCurrentInstPaneInfo, strFileName) Then Return False

        AddToRecentAssays(strFileName)
        UpdateMenuRecentFileList()
        ' The current UI component is invoked again only while this context is active and a ProgId
        ' is set.
        If m_blnIsCurrentContext AndAlso Not String.IsNullOrEmpty(m_strCurrentProgId) Then InvokeUIComp(m_strCurrentProgId)
        Return True
    End Function

    ''' <summary>RecentAssay1 is the newest; a file already listed moves to the top.</summary>
    Private Sub AddToRecentAssays(ByVal strFileName As String)
        ' Example: the stored list is A, B, C and B is opened. The list starts as {B}, A and C
        ' follow, and B is skipped by the case-insensitive compare. The result is RecentAssay1 =
        ' B, 2 = A, 3 = C, 4 and 5 empty.
        Dim lstRecent As New List(Of String) From {strFileName}
        For i As Integer = 1 To 5
            Dim strItem As String = Convert.ToString(GetRegistryValue("RecentAssay" & i))
            If Not String.IsNullOrEmpty(strItem) AndAlso StrComp(strItem, strFileName, CompareMethod.Text) <> 0 Then lstRecent.Add(strItem)
        Next
        ' Up to six names can be gathered, but only five slots are written, so the oldest drops
        ' off. Unused slots are cleared to "".
        For i As Integer = 1 To 5
            SetRegistryValue("RecentAssay" & i, If(i <= lstRecent.Count, lstRecent(i - 1), ""))
        Next
        m_clsAppRegistry.SaveAll()
    End Sub

    ''' <summary>A file renamed elsewhere keeps its place in the panes.</summary>
    Private Sub HandleFileNameChanged(ByVal strOldName As String, ByVal strNewName As String)
        ' Each of the three fields is compared without regard to case, and every pane holding the
        ' old name is updated.
        For Each clsInstPaneInfo As CInstPaneInfoClass In m_collInstrumentInfo.Values
            If StrComp(clsInstPaneInfo.AssayFile, strOldName, CompareMethod.Text) = 0 Then clsInstPaneInfo.AssayFile = strNewName
            If StrComp(clsInstPaneInfo.DefaultAssay, strOldName, CompareMethod.Text) = 0 Then clsInstPaneInfo.DefaultAssay = strNewName
            If StrComp(clsInstPaneInfo.DataFile, strOldName, CompareMethod.Text) = 0 Then clsInstPaneInfo.DataFile = strNewName
        Next
    End Sub

    ''' <summary>
    ''' In secure mode the user signs the start of the run; the signature is committed with the
    ''' run's transaction. Outside secure mode the run starts unsigned.
    ''' </summary>
    Private Function OnBeforeRunStart(ByVal clsInstInfo As CInstPaneInfoClass, ByRef ifcXmlDOM As MSXML2.IXMLDOMNode) As Boolean
        If Not m_ifcAppContext.IsSecureMode Then Return True
        Dim ifcESigDiag As AgtESigDialog.CAgtESigDialog = New AgtESigDialog.CAgtESigDialogClass
        ifcESigDiag.Init(m_clsAppRegistry)
        ' The return value is whatever Show returns. ifcXmlDOM is passed on ByRef, so the dialog
        ' can change the caller's node.
        Return ifcESigDiag.Show(Nothing, m_ifcAppContext.CurrentUserInfo, ifcXmlDOM, AgtESigDialog.ESIG_MEANING.ESIG_MEANING_STARTRUN_COMPLETE, False)
    End Function

    Private Function GetInstrumentNode(ByVal lngPane As Integer) As TreeListNode
        ' lngPane is the index key assigned in Init.
        Return m_collInstrumentInfo(lngPane).TreeNode
    End Function

    ''' <summary>A negative key leaves the node's image as it is.</summary>
    Private Shared Sub SetImageKey(ByVal node As TreeListNode, ByVal lngKey As Integer)
        ' Or evaluates both sides, which is harmless here because the key test does not touch
        ' node.
        If node Is Nothing Or lngKey < 0 Then Exit Sub
        node.ImageIndex = lngKey
        ' Setting the selected image as well keeps the icon the same when the node is selected.
        node.SelectImageIndex = lngKey
    End Sub

    ''' <summary>Sends the pane's board read command to its instrument; blnRead tells whether it was answered.</summary>
    Private Sub RetrieveData(ByVal hconn As Integer, ByRef blnRead As Boolean, ByVal dc As AgtDataContainer.IAgtVespucciDC)
        Dim clsInstPaneInfo As CInstPaneInfoClass = GetInstPaneInfo(hconn)
        ' When no pane matches hconn, blnRead keeps the caller's value.
        If clsInstPaneInfo Is Nothing Then Exit Sub
        ' The command text sent is the name of the BoardCmd enum member. Enum.GetName returns
        ' Nothing for a value that is not defined in enumBoardCmds.
        blnRead = m_DAQ.SendCommand(hconn, [Enum].GetName(GetType(enumBoardCmds), clsInstPaneInfo.BoardCmd))
    End Sub

    Private Sub LoadLabelsFromResourceDLL()
        ' Both labels are fixed strings; nothing is read from a resource file.
        m_strContextName = "Instrument"
        m_strTabCaption = "Instrument"
    End Sub

    Private Function GetRegistryValue(ByVal key As String) As Object
        Dim objValue As Object = Nothing
        ' GetValue fills objValue through its second argument; callers usually pass the result
        ' through Convert.ToString.
        m_clsAppRegistry.GetValue(key, objValue)
        Return objValue
    End Function

    Private Sub SetRegistryValue(ByVal key As String, ByVal value As Object)
        m_clsAppRegistry.SetValue(key, value)
    End Sub

    ''' <summary>An array of the type with the given length whose first index is 1.</summary>
    Private Shared Function CreateOneBasedArray(ByVal type As System.Type, ByVal length As Integer) As System.Array
        ' The lower bound is 1, so a length of 3 gives valid indices 1 to 3.
        Return System.Array.CreateInstance(type, New Integer() {length}, New Integer() {1})
    End Function
End Class
