' Supplies the validation control's lifecycle and UI-framework hooks. Initialization decodes the
' preview XML and XSL resources into strings and resets the file-tracking state that the other
' handlers read. Leave refuses to switch context while the current file runs or cannot be closed;
' otherwise it resets the file IDs, ends the run flag in other views and releases the DAQ,
' listener and RSManager client. Terminate then clears the FS provider. Update routes framework
' events to handlers and marks the current file dirty after events that change its data, while
' SetFeatures recomputes the module-licence flags.
Option Strict Off
Option Explicit On

Partial Public NotInheritable Class ctrlValidation
    Inherits System.Windows.Forms.UserControl
    Implements Interfaces._ctrlValidation
    Implements Interfaces.__ctrlValidation_Event
    Implements AgtUIFramework.IAgtUIContext

    ' AgtUIFramework variables
    'Utils automation components
    'Diagnose container
    ' Last selected instrument/cartridge combination
    'in case of an instrument run this flag is used from stopping the run
    'Preview XML and XSL as strings

    Private Sub mclsFileOpenDlg_OnFileChange(ByVal strNewFileName As String) Handles mclsFileOpenDlg.OnFileChange

        Dim objXMLDoc As MSXML4.DOMDocument40
        Dim objNode As MSXML4.IXMLDOMNode
        Dim objXSLDoc As MSXML4.DOMDocument40
        Dim objCFSStorage As AgtDiagDCMgr.AgtDataAccessDiagDC
        Dim objHTMLDoc As mshtml.IHTMLDocument2
        Dim vRs

        Try

            ' The preview takes the data-access preview XML of the newly chosen file and
            ' transforms it with the XSL string decoded in UserControl_Initialize, so that method
            ' must have run first.
            objHTMLDoc = mclsFileOpenDlg.HTMLDoc

            objCFSStorage = New AgtDiagDCMgr.AgtDataAccessDiagDC

            vRs = Nothing
            ' The registry stylesheet is added only when the document has none, so later file
            ' changes reuse it rather than stacking copies; index -1 appends it at the end.
            If objHTMLDoc.styleSheets.length = 0 Then
                mclsAppRegistry.GetValue("AppStyleSheet", vRs)
                objHTMLDoc.createStyleSheet(vRs.ToString, -1)
            End If

            objXMLDoc = New MSXML4.DOMDocument40Class
            ' With async set to False, loadXML parses synchronously, so the return value and the
            ' document can be used at once.
            objXMLDoc.async = False
            If objXMLDoc.loadXML(CType(objCFSStorage, AgtDataAccess.IAgtDataAccess).Preview(strNewFileName)) = True Then

                ' Outside secure mode, the first Versions element at any depth is removed before
                ' the transform, so the preview leaves it out; in secure mode it is kept.
                If mifcAppContext.IsSecureMode = False Then
                    objNode = objXMLDoc.selectSingleNode("//Versions")
                    If Not objNode Is Nothing Then
                        objNode.parentNode.removeChild(objNode)
                    End If
                End If

                objXSLDoc = New MSXML4.DOMDocument40Class
                objXSLDoc.async = False
                objXSLDoc.loadXML(m_strXSLValidationPreview)

                ' transformNode returns the transform output as a string, and this string replaces
                ' the whole body.
                objHTMLDoc.body.innerHTML = objXMLDoc.transformNode(objXSLDoc.documentElement)

            Else
                ' This branch runs when loadXML returns False, i.e. the preview text did not parse
                ' as XML.
                objHTMLDoc.body.innerHTML = "Preview not available."
            End If

        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    Private Sub UserControl_Initialize()
        Dim bytStream() As Byte

        'required for resource XMLs
        Try

            'put the resources into the strings
            bytStream = My.Resources.XML_XML_VALIDATION_PREVIEW
            ' Both resources are decoded with code page 1252 into strings, because the preview
            ' handler and its transform work on strings rather than bytes.
            m_strXMLValidationPreview = System.Text.Encoding.GetEncoding(1252).GetString(bytStream)
            bytStream = My.Resources.XSL_XSL_VALIDATION_PREVIEW
            m_strXSLValidationPreview = System.Text.Encoding.GetEncoding(1252).GetString(bytStream)

            ' Open files are keyed by FileID. A current-file ID of 0 means no file is current,
            ' which MarkCurrentFileAsDirty and Update test for.
            mcollOpenFiles = New Dictionary(Of Integer, CValidFileInfo)
            mclsDiagnose = New clsDiagWrapper
            InitializeTree()
            mlngCurrentFileID = 0
            mlngCurrentFileIDConfig = 0
            mlngCurrentFileIDResults = 0
            mlngCurrentFileIDLogBook = 0

            ' The timer belongs to frmDialog and stays disabled until it is needed. An index of -1
            ' means no instrument/cartridge combination is selected.
            m_tmrInstrumentWentOffline = frmDialog.Timer2
            m_tmrInstrumentWentOffline.Enabled = False
            miSelInstruCartCombiIndex = -1
            m_blnRunAborted = False

            m_clsFSProvider = Nothing
            ' The provider starts as Nothing and the flag records that it has not been initialized
            ' yet.
            m_blnFSProviderAlreadyInit = False
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
    Private Sub ctrlValidation_Resize(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Resize
        Try
            ' The tree always fills the whole client area, whatever size the control takes.
            treValidationContext.SetBounds(0, 0, ClientRectangle.Width, ClientRectangle.Height)

        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    Private Sub UserControl_Terminate()
        Dim clsFileInfo As CValidFileInfo

        Try

            ' ToList takes a snapshot of the values, because removing entries while enumerating
            ' the live Values collection would throw InvalidOperationException.
            For Each clsFileInfo In mcollOpenFiles.Values.ToList()
                mcollOpenFiles.Remove(clsFileInfo.FileID)
            Next

            m_blnFSProviderAlreadyInit = False

            frmDialog.Close()

        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

#Region "IAgtUIContainer General Serveice"

    ''' <summary>
    ''' Setting blnCancel to True tells the framework to stay in this context. Teardown happens only
    ''' after both the running check and CanCloseActiveValidation pass.
    ''' </summary>
    Private Sub Leave(ByRef blnCancel As Boolean) Implements AgtUIFramework.IAgtUIContext.Leave
        Dim vParameter As Array
        Try

            'If a run is going on inform user that context cannot be switched
            If mcollOpenFiles.Count > 0 Then
                If mcollOpenFiles.Item(mlngCurrentFileID).IsRunning = True Then
                    MessageBox.Show("Run is going on hence cannot leave the context.", "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    blnCancel = True
                    Exit Sub
                End If
            End If

            If CanCloseActiveValidation(-1, True, True) = False Then
                blnCancel = True
                Exit Sub
            End If

            'reset the IDs
            mlngCurrentFileID = 0
            mlngCurrentFileIDConfig = 0
            mlngCurrentFileIDResults = 0
            mlngCurrentFileIDLogBook = 0
            UpdateAppCaption()

            'MultiContext: inform all other not active contexts
            UpdateContextBar()

            'remove all queued prompts
            mifcAgtUIFWInteraction.StatusBar.Text = ""

            'End run flag
            vParameter = Array.CreateInstance(GetType(Object), 1)
            'Send only to unactive views of the same instance
            vParameter(0) = CShort(AgtUIFramework.EnumAgtViewSelect.AGT_VIEW_CURRENT_INSTANCE)
            ' The same end-of-run event goes out twice through the one-element parameter array:
            ' first to views of the current instance, then to other instances.
            mifcAgtUIFramework.Update(AgtUIFramework.EnumAgtUIEventType.AGT_UI_INFO_IN_RUN, vParameter)
            vParameter(0) = CShort(AgtUIFramework.EnumAgtViewSelect.AGT_VIEW_OTHER_INSTANCE)
            mifcAgtUIFramework.Update(AgtUIFramework.EnumAgtUIEventType.AGT_UI_INFO_IN_RUN, vParameter)

            ' The DAQ event handlers are removed before the DAQ reference is dropped, so the
            ' released object cannot raise events back into this control.
            RemoveDAQEventHandlers()

            'The interface should be free to close the instrument
            m_clsDAQ = Nothing
            'Dispose EDSListener Class
            m_clsEDSListener = Nothing

            If mRSManager IsNot Nothing Then
                ' The provider is disabled as an RSManager client before the data connection is
                ' released.
                mRSManager.SetClientEnabled(m_clsFSProvider, False)
                mRSManager.ReleaseDC()
            End If
            ' With this flag False, a later SetFeatures callback no longer rebuilds the menu
            ' items.
            m_blnIsCurrentContext = False

        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub Terminate() Implements AgtUIFramework.IAgtUIContext.Terminate
        Try

            ' The provider is cleared before its reference is dropped. The tree's focus handler is
            ' unhooked so the terminated control stops reacting to tree focus changes.
            If m_clsFSProvider IsNot Nothing Then
                m_clsFSProvider.Clear()
            End If

            m_clsFSProvider = Nothing
            mRSManager = Nothing
            RemoveHandler treValidationContext.FocusedNodeChanged, AddressOf treValidationContext_FocusedNodeChanged

            isTerminated = True

        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    Private Sub MarkCurrentFileAsDirty()

        ' The guard skips the lookup when no file is current (ID 0).
        If mlngCurrentFileID > 0 Then
            mcollOpenFiles(mlngCurrentFileID).IsDirty = True
        End If

    End Sub

    ''' <summary>
    ''' Handles UI Framework events.
    ''' </summary>
    ''' <param name="lngEventType">ID of the event</param>
    ''' <param name="args">Parameters of the event</param>
    Private Sub Update(ByVal lngEventType As Integer, ByRef args As System.Array) Implements AgtUIFramework.IAgtUIContext.Update
        ' args is passed ByRef, so some cases return results through args(0). After a commit it
        ' holds the current file name, or "" when none is open. Before a reverse it holds the
        ' file's DiagDC, and it stays untouched when no file is open.
        Dim clsFileInfo As CValidFileInfo
        Try
            Select Case lngEventType
                Case AgtUIFramework.EnumAgtUIEventType.AGT_UI_MENU_ITEM_CLICK
                    HandleMenuItemClick(args)
                Case AgtUIFramework.EnumAgtUIEventType.AGT_UI_TAB_SWITCH
                    OnTabSwitch(args)

                Case AgtUIFramework.EnumAgtUIEventType.AGT_UI_WINDOWSLIST_CHECK

                    SendWindowsList(args(0), args(1))

                Case AgtUIFramework.EnumAgtUIEventType.AGT_UI_ASSISTANT_AFTER_COMMIT
                    If mlngCurrentFileID = 0 Then
                        args(0) = ""
                    Else
                        args(0) = mcollOpenFiles.Item(mlngCurrentFileID).FileName
                    End If
                Case AgtUIFramework.EnumAgtUIEventType.AGT_UI_ASSISTANT_BEFORE_REVERSE
                    If mlngCurrentFileID > 0 Then
                        args(0) = mcollOpenFiles.Item(mlngCurrentFileID).DiagDC
                    End If

                    'says that at least one element has been checked
                Case AgtUIFramework.EnumAgtUIEventType.AGT_UI_REL_DATA_CATEGORY_CHECKED
                    ' Each event that changes test data or selection is followed by
                    ' MarkCurrentFileAsDirty, which does nothing when no file is current.
                    OnUpdateInstruCartridges(args(0), args(1), args(2))
                    MarkCurrentFileAsDirty()
                    'Notifications (execution time)
                Case AgtUIFramework.EnumAgtUIEventType.AGT_UI_GIVE_NOTIFICATION
                    OnTestsSelectedForRun(args)
                    MarkCurrentFileAsDirty()
                    'says that an element has been selected in the tree
                Case AgtUIFramework.EnumAgtUIEventType.AGT_UI_EXPLORER_NODE_SELECTED
                    OnExplorerNodeSelected(args(0))
                    MarkCurrentFileAsDirty()
                Case AgtUIFramework.EnumAgtUIEventType.AGT_UI_SAMPLE_SELECT
                    OnSampleChange(TryCast(args(0), AgtDiagDCCont.ITest))
                    MarkCurrentFileAsDirty()
                Case AgtUIFramework.EnumAgtUIEventType.AGT_UI_REL_DATA_INSTANCE_STATUS_CHANGED
                    OnTestStatusChanged(args(0))
                    MarkCurrentFileAsDirty()
                Case AgtUIFramework.EnumAgtUIEventType.AGT_UI_FILE_SELECTED_IN_UI
                    SelectFileInValidationContext(CStr(args(0)))
                    MarkCurrentFileAsDirty()
                Case AgtUIFramework.EnumAgtUIEventType.AGT_UI_FILE_IS_DIRTY
                    If mlngCurrentFileID > 0 Then
                        clsFileInfo = mcollOpenFiles.Item(mlngCurrentFileID)
                        ' A failed save is only traced as a warning and is not reported back
                        ' through args. When no file is current, args(0) is set to False instead.
                        If SaveFile(clsFileInfo.FileName, True) = False Then Codesite.TraceWarning("Unable to save test results into file: " & mcollOpenFiles.Item(mlngCurrentFileID).FileName)
                    Else
                        args(0) = False
                    End If
                Case AgtUIFramework.EnumAgtUIEventType.AGT_UI_LOCK_WOTKSPACE
                    ' Locking the workspace disables the tree, which blocks node selection until
                    ' the matching unlock event arrives.
                    treValidationContext.Enabled = False
                Case AgtUIFramework.EnumAgtUIEventType.AGT_UI_UNLOCK_WOTKSPACE
                    treValidationContext.Enabled = True
            End Select

        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub


    Private Sub m_clsFSProvider_SetFeatures(ByVal pFSAccess As RSManager.IFSAccess) Handles m_clsFSProvider.SetFeatures

        Dim varEventArgs() As Object

        Try

            varEventArgs = Nothing

            If m_clsFSProvider IsNot Nothing Then

                ' Work happens only when the provider's IgnoreModuleLicenses differs from the
                ' cached value. For example, cached False and provider True refreshes the online
                ' instrument information, sends a sample-info-changed event to the basic config
                ' component and caches True.
                If m_bIgnoreModuleLicence <> m_clsFSProvider.IgnoreModuleLicenses Then
                    m_bIgnoreModuleLicence = m_clsFSProvider.IgnoreModuleLicenses
                    Call GetOnlineInstrumentInformation()
                    Call SetEventArgumentUICompBasicConfig(varEventArgs, True)
                    mifcAgtUIContainer.SendEventToUIComp("AgtUICompValidBasicCon.AgtBasicConfig", mlngCookie, AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_INFO_CHANGED, varEventArgs)
                End If

                ' Ignoring module licences sets both module flags to True; otherwise each flag
                ' comes from the licence query.
                If m_clsFSProvider.IgnoreModuleLicenses Then
                    m_blnIsMolecularModuleLicensed = True
                    m_blnIsCellModuleLicensed = True
                Else
                    m_blnIsMolecularModuleLicensed = UpgradeSupport.AgtLicenseAccessCProductId_definst.IsMolecularModuleLicensed()
                    m_blnIsCellModuleLicensed = UpgradeSupport.AgtLicenseAccessCProductId_definst.IsCellModuleLicensed()
                End If
            Else
                'Ignore Module Licensing not possible anymore
                m_blnIsMolecularModuleLicensed = UpgradeSupport.AgtLicenseAccessCProductId_definst.IsMolecularModuleLicensed()
                m_blnIsCellModuleLicensed = UpgradeSupport.AgtLicenseAccessCProductId_definst.IsCellModuleLicensed()
            End If

            ' The start-run check runs after the licence flags are set, and menus are refreshed
            ' only while this control is the current context.
            CheckUserCanStartValidationRun()

            If m_blnIsCurrentContext Then
                UpdateMenuItems()
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

#End Region


End Class
