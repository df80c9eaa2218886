' Handles notifications about instruments going offline or online, reader status changes, licence
' changes, tree clicks and right-clicks, and registers the control for COM. Instrument and status
' events from the data-acquisition object are passed through Me.Invoke with matching delegates, so
' the handlers run on the control's thread. That lets them touch the tree, dialogs and shared
' fields such as mcollOpenFiles, mintSelectedInstruNo and marrInstruConn. The offline and online
' paths both end by re-reading the online instruments and telling the UI container that sample
' information changed. Handler errors are caught and passed to ShowError instead of going back to
' the event source.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.Collections.Generic
Imports System.Drawing

Imports System.Diagnostics
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility

Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Localization

Partial Public NotInheritable Class ctrlValidation
    Inherits System.Windows.Forms.UserControl

    '<summary>
    'a flag that tells whether the control was terminated or not
    '</summary>

#Region "Event Handlers"

#Region "Event handling -- notifications from the core framework and other components"

    ''' <summary>
    ''' Reached through m_clsDAQ_InstrumentWentOffline on the control's thread. Open files are
    ''' touched only when the lost connection belongs to the selected instrument; otherwise the
    ''' handler just refreshes the instrument list and notifies the container.
    ''' </summary>
    Public Sub OnInstrumentWentOffline(ByVal hConn As Integer)
        Dim varEventArgs() As Object
        Dim pValidFileInfo As CValidFileInfo
        Dim pInstrument As Interop.AgtDiagDCCont.IInstrument
        Dim pHWTestChips As Interop.AgtDiagDCCont.IHWTestChips

        Try
            ' Once the control is torn down, nothing is refreshed or notified.
            If isTerminated Then
                Return
            End If

            pValidFileInfo = Nothing
            ' The -1 test comes first because -1 marks no selected instrument and cannot be used
            ' to index marrInstruConn.
            If mintSelectedInstruNo <> -1 AndAlso hConn = marrInstruConn(mintSelectedInstruNo) Then

                ' pValidFileInfo doubles as the loop variable and is cleared at the end of each
                ' non-matching pass. After the loop it holds the first file with IsNewValidation
                ' set, or Nothing if no file has it or the collection is empty.
                For Each pValidFileInfo In mcollOpenFiles.Values
                    If pValidFileInfo.IsNewValidation Then
                        Exit For
                    End If
                    pValidFileInfo = Nothing
                Next

                If Not pValidFileInfo Is Nothing Then

                    ' During a run, only the run is flagged and the failed-test dialog is told and
                    ' closed. The early return skips the instrument reset, the list refresh and
                    ' the notification below.
                    If pValidFileInfo.IsRunning Then
                        m_blnInstrunetOfflineDuringRun = True
                        If Not m_dlgTestFailed Is Nothing Then
                            m_dlgTestFailed.InstrunetOfflineDuringRun()
                            m_dlgTestFailed.Close()
                        End If
                        Return
                    End If

                    If pValidFileInfo.AtleastRanOnce Then
                        ' The read-only notice is skipped once if it was already shown, and the
                        ' flag is reset so the next disconnect shows it again.
                        If m_blnDisplayedOpenInReadOnlyMsgbox Then
                            m_blnDisplayedOpenInReadOnlyMsgbox = False
                        Else
                            MessageBox.Show("Due to connection termination, Verification file will no longer be active." & vbCrLf & "All results up to the last run will be saved as a read only file.", "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        End If
                        RemoveTestNodes()
                        OpenInReadOnlyMode(pValidFileInfo)
                    Else
                        ' While the save dialog is open, the disconnect is only recorded in
                        ' m_blnInstrunetOfflineDuringFileSaveDialog and all later steps are
                        ' skipped.
                        If Not m_clsFileSaveDlg Is Nothing Then
                            m_blnInstrunetOfflineDuringFileSaveDialog = True
                            Return
                        End If
                        mifcAppContext.Msgbox("Status of online instruments has changed." & vbCrLf & "Please reconfigure if necessary.", "", MsgBoxStyle.Information)
                        RemoveHWTestNodeChildren()
                    End If

                    mintSelectedInstruNo = 0

                    ' Blanks the instrument identity so the file no longer describes the
                    ' disconnected unit.
                    pInstrument = pValidFileInfo.DiagDC.TestSet.Instrument
                    pInstrument.SerialNumber = ""
                    pInstrument.FriendlyName = ""
                    pInstrument.ProductNumber = ""
                    pInstrument.FirmwareVersion = ""
                    pInstrument.Clamshell.Identifier = ""
                    pInstrument = Nothing

                    pHWTestChips = pValidFileInfo.DiagDC.TestSet.HWTestChips
                    ' DeleteAll is called only when chips exist.
                    If pHWTestChips.Count > 0 Then pHWTestChips.DeleteAll(-1)
                    pHWTestChips = Nothing
                End If
            End If

            ' Reached on every path except the early returns, so the instrument list and container
            ' stay current even when no open file was affected.
            GetOnlineInstrumentInformation()

            varEventArgs = Nothing
            SetEventArgumentUICompBasicConfig(varEventArgs, True)
            mifcAgtUIContainer.NotifyUIComp(mlngCookie, AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_INFO_CHANGED, varEventArgs)

        Catch ex As Exception

            ShowError(ex)

        End Try
    End Sub

    ' This event processes when an instrument goes offline.
    Private Sub m_clsDAQ_InstrumentWentOffline(ByVal hconn As Integer)

        ' Me.Invoke runs the handler on the thread that owns the control's handle and blocks the
        ' caller until it finishes.
        Me.Invoke(New InstrumentWentOfflineEvent(AddressOf OnInstrumentWentOffline), hconn)
    End Sub

    Private Sub m_clsDAQ_InstrumentWentOnline(ByVal hconn As Integer, ByVal fw As String, ByVal productId As String, ByVal serialNum As String, ByVal clamShell As String, ByVal company As String, ByVal instName As String, ByVal downloadedFirmware As Boolean)
        Me.Invoke(New InstrumentWentOnlineEvent(AddressOf OnInstrumentWentOnline), hconn, fw, productId, serialNum, clamShell, company, instName, downloadedFirmware)
    End Sub

    ''' <summary>
    ''' The instrument details passed in are not used here; the list is re-read through
    ''' GetOnlineInstrumentInformation instead.
    ''' </summary>
    Private Sub OnInstrumentWentOnline(ByVal hConn As Integer, ByVal fw As String, ByVal productId As String, ByVal serialNum As String, ByVal clamShell As String, ByVal company As String, ByVal instName As String, ByVal downloadedFirmware As Boolean)
        Dim varEventArgs() As Object

        Try
            GetOnlineInstrumentInformation()

            varEventArgs = Nothing
            SetEventArgumentUICompBasicConfig(varEventArgs, True)
            mifcAgtUIContainer.NotifyUIComp(mlngCookie, AgtVespucciEventTypes.eUIFW_EVENT_SAMPLE_INFO_CHANGED, varEventArgs)

        Catch ex As Exception

            ShowError(ex)

        End Try
    End Sub

    Private Sub m_clsDAQ_StatusChanged(ByVal hConn As Integer, ByVal pStatus As Interop.BioReader.IDAQReaderStatus)
        Me.Invoke(New StatusChangedEvent(AddressOf OnStatusChanged), hConn, pStatus)
    End Sub

    Private Sub OnStatusChanged(ByVal hConn As Integer, ByVal pStatus As Interop.BioReader.IDAQReaderStatus)
        Try
            ' Status for an invalid connection is ignored.
            If hConn = INVALID_CONNECTION Then
                Return
            End If

            ' These exceptions land in the Catch below and are shown through ShowError.
            If marrInstruConn Is Nothing Then Throw New ApplicationException("marrInstruConn is Nothing")

            If mintSelectedInstruNo <> -1 AndAlso hConn = marrInstruConn(mintSelectedInstruNo) Then
                If m_clsDAQ Is Nothing Then Throw New ApplicationException("m_clsDAQ is Nothing")

                ' With Option Strict Off, m_clsDAQ is converted implicitly to its instrument-state
                ' interface so the run state of this connection can be read.
                Dim pInstrumentState As Interop.DataAcqServer.IDAQInstrumentState = m_clsDAQ
                Dim eRunState As Interop.DataAcqServer.DAQS_RUN_STATE = pInstrumentState.GetRunState(hConn)

                ' The check applies only while a file is current and not running.
                If eRunState = Interop.DataAcqServer.DAQS_RUN_STATE.DAQS_ONLINE AndAlso mcollOpenFiles.ContainsKey(mlngCurrentFileID) AndAlso Not mcollOpenFiles(mlngCurrentFileID).IsRunning Then
                    ' If the reported cartridge differs from m_cartridgeType, the user is only
                    ' warned; nothing here updates m_cartridgeType or stops work, so later
                    ' qualifying status events warn again.
                    Dim eCartridgeType As modInstrumentUtils.CARTRIDGE_TYPE = GetCartridgeType(hConn, m_clsDAQ, mifcAppContext.Registry)
                    If eCartridgeType <> m_cartridgeType Then MessageBox.Show("Cartridge has been changed." & vbCrLf & "The user is recommended to start a new Verification run for the changed cartridge.", "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If

        Catch ex As Exception

            ShowError(ex)

        End Try
    End Sub

    Private Sub m_clsDAQ_QueryClientPID(ByRef clientPID As Integer)

        ' Answers the data-acquisition object's query through the ByRef argument with this
        ' process's ID.
        clientPID = Process.GetCurrentProcess().Id

    End Sub

    Private Sub m_clsEDSListener_EDSStopping() Handles m_clsEDSListener.EDSStopping
        ' Only logs; nothing here re-subscribes or retries.
        Codesite.TraceError("EDS stopping! Verification context will no longer receive events.")
    End Sub

    Private Sub m_clsEDSListener_LicenseAdded(ByVal varModuleName As Object) Handles m_clsEDSListener.LicenseAdded
        Try
            ' The module name is ignored; any added licence triggers a full refresh of licence and
            ' cartridge information.
            OnUpdateLicenseAndCartridgeInfo()


        Catch ex As Exception

            ShowError(ex)

        End Try

    End Sub

    Private Sub m_clsEDSListener_LicenseDeleted(ByVal varModuleName As Object) Handles m_clsEDSListener.LicenseDeleted

        Try
            ' Same full refresh as for an added licence.
            OnUpdateLicenseAndCartridgeInfo()

        Catch ex As Exception

            ShowError(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Enables the Verify menu action only when a current file is open, at least one of its tests'
    ''' Apply() returns True, and, if a file-system provider exists, the provider also allows a run.
    ''' For example, with mlngCurrentFileID at 0 the flag stays False and the action is disabled
    ''' whatever the provider says.
    ''' </summary>
    Private Sub CheckUserCanStartValidationRun()
        Dim blnEnableValidationTests As Boolean
        Dim pVespucciDiagDC As Interop.AgtDiagDCCont.AgtVespucciDiagDC
        Dim pVespucciTestSet As Interop.AgtDiagDCCont.IAgtVespucciTestSet
        Dim pAgtTest As Interop.AgtDiagDCCont.ITest

        Dim pValidFileInfo As CValidFileInfo
        pValidFileInfo = Nothing
        ' An ID of 0 or less means there is no current file, so the lookup is skipped.
        If mlngCurrentFileID > 0 Then pValidFileInfo = mcollOpenFiles(mlngCurrentFileID)
        If Not pValidFileInfo Is Nothing Then

            pVespucciDiagDC = pValidFileInfo.DiagDC

            pVespucciTestSet = pVespucciDiagDC.TestSet


            For Each pAgtTest In pVespucciTestSet.Tests

                ' Stops at the first applicable test, since one is enough to allow a run.
                If pAgtTest.Apply() Then
                    blnEnableValidationTests = True
                    Exit For
                End If


            Next

        End If

        If Not m_clsFSProvider Is Nothing Then
            ' And does not short-circuit, so CanStartValidationRun is called even when no test
            ' applies.
            blnEnableValidationTests = m_clsFSProvider.CanStartValidationRun() And blnEnableValidationTests
        End If

        mifcAgtUIFWInteraction.Menu.Enable(AGILENTVALIDATIONCONTEXT_MENU_ACTIONS__ENUMS.POPUP_MNU_ACTION_VERIFY) = blnEnableValidationTests

    End Sub

    ''' <summary>
    ''' Builds a one-dimensional array whose indices start at 1. For length 3 the valid indices are
    ''' 1 to 3, and index 0 is out of range.
    ''' </summary>
    Private Shared Function CreateOneBasedArray(ByVal type As System.Type, ByVal length As Integer) As Array
        Dim lbounds As Array = Array.CreateInstance(GetType(Int32), 1)
        lbounds(0) = 1
        Dim dimensions As Array = Array.CreateInstance(GetType(Int32), 1)
        dimensions(0) = length
        Return Array.CreateInstance(type, dimensions, lbounds)
    End Function


    ''' <summary>
    ''' Collapsing a node also focuses it and processes it like a click, so the displayed detail
    ''' follows the collapsed node.
    ''' </summary>
    Private Sub treValidationContext_AfterCollapse(ByVal sender As Object, ByVal e As NodeEventArgs) Handles treValidationContext.AfterCollapse
        Dim pNode As TreeListNode
        pNode = e.Node
        If pNode Is Nothing Then
            Return
        End If

        Try

            treValidationContext.FocusedNode = pNode

            Me.ProcessTreeNodeClick(pNode)

        Catch ex As System.Exception
            ShowError(ex)
        End Try
    End Sub
    Private Sub treValidationContext_FocusedNodeChanged(ByVal sender As Object, ByVal e As DevExpress.XtraTreeList.FocusedNodeChangedEventArgs)

        Dim pNode As TreeListNode
        pNode = e.Node
        If pNode Is Nothing Then
            Return
        End If
        Try

            ' ProcessTreeNodeClick runs inside a TemporaryEventDisabler scope, which Using
            ' disposes even if the call throws.
            Using New TemporaryEventDisabler(treValidationContext, Me)
                Me.ProcessTreeNodeClick(pNode)
            End Using

        Catch ex As System.Exception

            ShowError(ex)

        End Try


    End Sub

    Private Sub treValidationContext_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treValidationContext.MouseUp


        ' Maps WinForms MouseButtons to VB6 button values by integer division by &H100000: Left
        ' (&H100000) gives 1, Right (&H200000) gives 2 and Middle (&H400000) gives 4.
        Dim Button As Short = e.Button \ &H100000

        Try

            If treValidationContext.FocusedNode Is Nothing Then
                Return
            End If

            ' Only a right-button release can open the menu.
            If Button And VB6.MouseButtonConstants.RightButton Then

                ' A node whose text equals its root's text, such as the root itself, gets no popup
                ' menu.
                If Not (treValidationContext.FocusedNode.ToString() = treValidationContext.FocusedNode.RootNode.ToString()) Then

                    ' Show the appropriate menu
                    cntlActiveBar.Bands("GALROLIO_MENU").PopupMenu()


                End If

            End If


        Catch ex As System.Exception

            ShowError(ex)

        End Try

    End Sub

    ''' <summary>
    ''' These signatures mirror the data-acquisition handlers so Me.Invoke can pass the same
    ''' arguments through.
    ''' </summary>
    Public Delegate Sub InstrumentWentOfflineEvent(ByVal hconn As Integer)
    Public Delegate Sub InstrumentWentOnlineEvent(ByVal hconn As Integer, ByVal fw As String, ByVal productId As String, ByVal serialNum As String, ByVal clamShell As String, ByVal company As String, ByVal instName As String, ByVal downloadedFirmware As Boolean)
    Public Delegate Sub StatusChangedEvent(ByVal hConn As Integer, ByVal pStatus As Interop.BioReader.IDAQReaderStatus)

    Private Enum enumLogItemType
        enum_VALIDATION_RUN_STARTED
        enum_VALIDATION_RUN_COMPLETED
        enum_ADDED_INSTRUMENT_TO_THE_CONFIG_FILE
        enum_DISABLED_INSTRUMENT_IN_THE_CONFIG_FILE
        enum_ENABLED_INSTRUMENT_IN_THE_CONFIG_FILE
    End Enum

    Partial Private Class TemporaryEventDisabler
        Implements IDisposable
        ' to prevent double events
        Private tree As TreeList
        Private context As ctrlValidation

        Private Shared counter As Integer


        ''' <summary>
        ''' Runs the finalization logic immediately, then tells the garbage collector not to run it
        ''' again for this instance.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Finalize()
            GC.SuppressFinalize(Me)

        End Sub

    End Class

#End Region 'Event handling

#End Region 'Event handlers

#Region "Registration of the control - for COM purposes"


    '=========================================================================
    '
    '' ComRegister and ComUnregister - these two functions are needed to prevent
    '  an entry in the "programmable" category of the COM registry.
    ' NOTE:  this code is a bit dicey :-(

    <ComRegisterFunction()> _
    Private Shared Sub ComRegister(ByVal t As Type)
        ' Called during COM registration to add the Control, MiscStatus, TypeLib and Version
        ' subkeys under the type's CLSID key in HKEY_CLASSES_ROOT. The key must already exist,
        ' because OpenSubKey returns Nothing otherwise and the first CreateSubKey call then fails.
        Dim regkey As RegistryKey
        Dim subRegKey As RegistryKey

        Const PARAM_FORMAT As String = "CLSID\\{0}"
        ' The "B" format writes the GUID wrapped in braces.
        Dim strParam As String = String.Format(PARAM_FORMAT, t.GUID.ToString("B"))

        'Open the CLSID\{guid} key for write access
        regkey = Registry.ClassesRoot.OpenSubKey(strParam, True)

        'And create the 'Control' key - this allows it to show up in
        ' the ActiveX control container 
        subRegKey = regkey.CreateSubKey("Control")
        subRegKey.Close()
        'Next create the MiscStatus key - needed to show that control is not 
        ' 'Invisible at Runtime'
        ' From Q244782
        ' OLEMISC enumeration from OLEIDL.H
        ' OLEMISC_RECOMPOSEONRESIZE           0x00000001
        ' OLEMISC_ONLYICONIC                  0x00000002
        ' OLEMISC_INSERTNOTREPLACE            0x00000004
        ' OLEMISC_STATIC                      0x00000008
        ' OLEMISC_CANTLINKINSIDE              0x00000010
        ' OLEMISC_CANLINKBYOLE1               0x00000020
        ' OLEMISC_ISLINKOBJECT                0x00000040
        ' OLEMISC_INSIDEOUT                   0x00000080
        ' OLEMISC_ACTIVATEWHENVISIBLE         0x00000100
        ' OLEMISC_RENDERINGISDEVICEINDEPENDENT            0x00000200
        ' OLEMISC_INVISIBLEATRUNTIME  0x00000400
        ' OLEMISC_ALWAYSRUN         0x00000800
        ' OLEMISC_ACTSLIKEBUTTON    0x00001000
        ' OLEMISC_ACTSLIKELABEL     0x00002000
        ' OLEMISC_NOUIACTIVATE      0x00004000
        ' OLEMISC_ALIGNABLE          0x00008000
        ' OLEMISC_SIMPLEFRAME                 0x00010000
        ' OLEMISC_SETCLIENTSITEFIRST          0x00020000
        ' OLEMISC_IMEMODE           0x00040000
        ' OLEMISC_CONTAINSALTERNATEMONIKER    0x00080000
        'Note:  '... this enumeration value [OLEMISC_SIMPLEFRAME] should not be used when marking 
        ' controls for Internet Explorer (and the .NET runtime), as it prevents proper control 
        ' activation on a form.'

        Const STATUS As String = "131457"
        'OLEMISC_RECOMPOSEONRESIZE           0x00000001
        'OLEMISC_CANTLINKINSIDE              0x00000010
        'OLEMISC_INSIDEOUT                   0x00000080
        'OLEMISC_SETCLIENTSITEFIRST          0x00020000

        subRegKey = regkey.CreateSubKey("MiscStatus")
        ' The value is written to the key's default (unnamed) entry.
        subRegKey.SetValue("", STATUS)
        subRegKey.Close()

        'Next create the TypeLib entry
        ' Also, to avoid being added to the 'Programmable' category.  
        ' From Q221464:
        '
        ' Each programmable component that is implemented by a type library
        ' should have a key entry under HKCR\Component Categories
        ' For every component listed in the type library, add a key under
        ' HKCR\CLSID\{CLSID of coclass}\Implemented Categories for
        ' HKCR\Component Categories\{32DD1BEB-1B37-101A-953F-08002B2B6B49}

        subRegKey = regkey.CreateSubKey("TypeLib")
        Dim typeLibGuid As Guid
        ' The TypeLib default value is the assembly's type library GUID, again in brace format.
        typeLibGuid = System.Runtime.InteropServices.Marshal.GetTypeLibGuidForAssembly(t.Assembly)
        subRegKey.SetValue("", typeLibGuid.ToString("B"))
        subRegKey.Close()

        'Optional - but a good idea anyway: create the Version entry
        subRegKey = regkey.CreateSubKey("Version")
        Dim Version As Version = t.Assembly.GetName().Version
        Dim strVersion As String = _
            String.Format(System.Globalization.CultureInfo.InvariantCulture, _
               "{0}.{1}", Version.Major, Version.Minor)
        ' if major/minor are 0 then don't put a Version subkey.
        If strVersion = "0.0" Then strVersion = "1.0"
        subRegKey.SetValue("", strVersion)
        subRegKey.Close()
        ' Each subkey is closed after writing, and the parent key is closed last.
        regkey.Close()

    End Sub

    ''' <summary>
    ''' Removes the type's whole CLSID key along with every subkey ComRegister created.
    ''' DeleteSubKeyTree throws if the key does not exist.
    ''' </summary>
    <ComUnregisterFunction()> _
    Private Shared Sub ComUnregister(ByVal t As Type)

        Const PARAM_FORMAT As String = "CLSID\\{0}"
        Dim strParam As String = String.Format(PARAM_FORMAT, t.GUID.ToString("B"))

        Registry.ClassesRoot.DeleteSubKeyTree(strParam)

    End Sub

#End Region 'Registration
End Class
