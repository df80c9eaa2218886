Option Strict Off
Option Explicit On

Imports System.IO
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

<System.Runtime.InteropServices.ComSourceInterfaces(GetType(Interfaces.__ctrlValidation))> _
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ProgId("GalroLio.ctrlValidation")> _
<System.Runtime.InteropServices.Guid("7FD77DE0-208D-4B96-AA15-BE697B0E2530")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FControl Or System.Runtime.InteropServices.TypeLibTypeFlags.FLicensed)> _
Partial Public NotInheritable Class ctrlValidation
    Inherits System.Windows.Forms.UserControl
    Implements Interop.AgtUIFramework.IAgtUIContext
    Implements Interfaces._ctrlValidation
    Implements Interfaces.__ctrlValidation_Event

    ''' <summary>
    ''' Container that owns ToolTip1 and the two image lists, so that one components.Dispose call in
    ''' Dispose releases all of them.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents HtmlHelpControl1 As AxInterop.hpchtmlhelp.AxHtmlHelpControl
    Friend WithEvents ImgLstTreeViewImages As System.Windows.Forms.ImageList
    Friend WithEvents cntlActiveBar As AxInterop.Actbar2.AxActiveBar2
    ''' <summary>
    ''' Tab indices for this context. TAB_CAPTION lists the three captions separated by "|" in the
    ''' same order as the indices 0, 1 and 2.
    ''' </summary>
    Private Const TAB_CONFIGURATION As Short = 0
    Private Const TAB_RESULTS As Short = 1
    Private Const TAB_LOGBOOK As Short = 2
    Private Const TAB_CAPTION As String = "Configuration|Results|Log Book"
    Public WithEvents contextImageList As System.Windows.Forms.ImageList
    Public WithEvents treValidationContext As DevExpress.XtraTreeList.TreeList
    Public WithEvents DisplayStringColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Public WithEvents KeyColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Const CONTEXT_NAME As String = "Verification"
    ''' <summary>
    ''' Marker for "no connection". GetOnlineInstrumentInformation writes it into slot 0 of
    ''' marrInstruConn.
    ''' </summary>
    Const INVALID_CONNECTION As Short = -1
    ''' <summary>
    ''' These three ids, 401 to 403, lie inside the context menu item range (301–750) defined in
    ''' modAppConstants.
    ''' </summary>
    Const GALROLIO_START As Short = 401
    Const GALROLIO_STOP As Short = 402
    Const GALROLIO_PRINT As Short = 403
    ''' <summary>
    ''' Cookie the host passes to Init. It is sent back on each mifcAppContext.Update call, such as
    ''' the online-instrument request, and is 0 until Init runs.
    ''' </summary>
    Private mlngCookie As Integer
    Private WithEvents mclsDiagnose As clsDiagWrapper
    Private WithEvents m_clsDAQ As Interop.DataAcqServer.InstrumentControlClass
    Private mifcAppContext As Interop.AgtUIFramework.IAgtAppContext
    Private mifcAgtUIContainer As Interop.AgtUIFramework.IAgtUIContainer
    Private mifcAgtUIFramework As Interop.AgtUIFramework.IAgtUIFramework
    Private mifcAgtUIFWInteraction As Interop.AgtUIFramework.IAgtUIFWInteraction
    Private mclsAppRegistry As Interop.AgtRegAccess.CRegAccess
    Private m_SDALayer As Interop.SystemDataAccess.SDALayer
    Private mRSManager As Interop.RSManager.RSM

    Private mstrInstallDir As String
    Private mstrXMLFile As String
    Private mstrXSDFile As String

    ''' <summary>
    ''' Index 0 is always INVALID_CONNECTION; real instruments start at 1.
    ''' </summary>
    Private marrInstruConn() As Integer
    Private mstrCurrentProgId As String
    Private mcollOpenFiles As Dictionary(Of Integer, CValidFileInfo)
    Private mintSelectedInstruNo As Short
    Private miSelInstruCartCombiIndex As Short
    Private mlngCurrentFileID As Integer
    Private mlngFileIdCounter As Integer
    ''' <summary>
    ''' Created when the field initializers run, before the constructor body. The dialog therefore
    ''' already exists when the host first reads ToolBarItems.
    ''' </summary>
    Private frmDialog As New frmDialog
    Private m_lngCurrTab As Integer
    Private m_typCurrentQualification As Interop.AgtDiagDCCont.QualificationType_Constants
    Private m_typCurrentAssayClass As Interop.AgtDiagDCCont.AssayClassType_Constants
    Private m_blnRunAborted As Boolean
    Private WithEvents mclsFileOpenDlg As Interop.AgtFileOpenDialog.CAgtFileDialog
    Private m_strXMLValidationPreview As String
    Private m_strXSLValidationPreview As String
    Private mlngCurrentFileIDConfig As Integer
    Private mlngCurrentFileIDResults As Integer
    Private mlngCurrentFileIDLogBook As Integer
    Private canChangeNodes As Boolean 'whether row change is being executed
    ''''''Start Diag Instrunet Offline
    Private WithEvents m_clsEDSListener As Interop.AgtEDSListener.clsEDSListener
    Private m_cartridgeType As modInstrumentUtils.CARTRIDGE_TYPE
    Private m_dlgTestFailed As dlgTestFailed
    Private m_clsFileSaveDlg As Interop.AgtFileOpenDialog.CAgtFileDialog
    Private m_blnInstrunetOfflineDuringRun As Boolean
    Private m_blnInstrunetOfflineDuringFileSaveDialog As Boolean
    Private m_blnDisplayedOpenInReadOnlyMsgbox As Boolean

    Private WithEvents m_tmrInstrumentWentOffline As System.Windows.Forms.Timer
    Private m_ifcDlgMgr As Interop.AgtDialogManager.IAgtDialogManager

    Private m_blnFSProviderAlreadyInit As Boolean
    Private m_bIgnoreModuleLicence As Boolean
    Private m_blnIsMolecularModuleLicensed As Boolean
    Private m_blnIsCellModuleLicensed As Boolean
    Private m_blnIsCurrentContext As Boolean
    Private WithEvents m_clsFSProvider As Interop.AgtFSProviderUtils.CValidDiagFeatures
    Private m_strDefaultInstrumentName As String

    Private rootNode As DevExpress.XtraTreeList.Nodes.TreeListNode
    Private isTerminated As Boolean = False

    ''' <summary>
    ''' Field initializers such as frmDialog run before InitializeComponent, so
    ''' UserControl_Initialize sees both the fields and the designer controls.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Runs after InitializeComponent so the child controls already exist.
        UserControl_Initialize()
    End Sub

    ''' <summary>
    ''' MyBase.Dispose is called in both cases, so the base control is cleaned up even when only the
    ''' finalizer path runs.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            ' UserControl_Terminate runs before the components are disposed, and only for an
            ' explicit Dispose, not from the finalizer.
            UserControl_Terminate()
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrlValidation))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.HtmlHelpControl1 = New AxInterop.hpchtmlhelp.AxHtmlHelpControl()
        Me.ImgLstTreeViewImages = New System.Windows.Forms.ImageList(Me.components)
        Me.cntlActiveBar = New AxInterop.Actbar2.AxActiveBar2()
        Me.contextImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.treValidationContext = New DevExpress.XtraTreeList.TreeList()
        Me.DisplayStringColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.KeyColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        CType(Me.HtmlHelpControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cntlActiveBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.treValidationContext, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolTip1
        '
        Me.ToolTip1.AutomaticDelay = 100
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.InitialDelay = 20
        Me.ToolTip1.ReshowDelay = 20
        Me.ToolTip1.ShowAlways = True
        '
        'HtmlHelpControl1
        '
        Me.HtmlHelpControl1.Enabled = True
        Me.HtmlHelpControl1.Location = New System.Drawing.Point(504, 305)
        Me.HtmlHelpControl1.Name = "HtmlHelpControl1"
        Me.HtmlHelpControl1.OcxState = CType(resources.GetObject("HtmlHelpControl1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.HtmlHelpControl1.Size = New System.Drawing.Size(94, 49)
        Me.HtmlHelpControl1.TabIndex = 0
        '
        'ImgLstTreeViewImages
        '
        Me.ImgLstTreeViewImages.ImageStream = CType(resources.GetObject("ImgLstTreeViewImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgLstTreeViewImages.TransparentColor = System.Drawing.Color.Magenta
        Me.ImgLstTreeViewImages.Images.SetKeyName(0, "")
        Me.ImgLstTreeViewImages.Images.SetKeyName(1, "2100_Expert_Validation_Context_16.bmp")
        Me.ImgLstTreeViewImages.Images.SetKeyName(2, "")
        Me.ImgLstTreeViewImages.Images.SetKeyName(3, "")
        Me.ImgLstTreeViewImages.Images.SetKeyName(4, "")
        Me.ImgLstTreeViewImages.Images.SetKeyName(5, "")
        Me.ImgLstTreeViewImages.Images.SetKeyName(6, "")
        Me.ImgLstTreeViewImages.Images.SetKeyName(7, "")
        Me.ImgLstTreeViewImages.Images.SetKeyName(8, "")
        Me.ImgLstTreeViewImages.Images.SetKeyName(9, "")
        Me.ImgLstTreeViewImages.Images.SetKeyName(10, "")
        '
        'cntlActiveBar
        '
        Me.cntlActiveBar.Location = New System.Drawing.Point(517, 20)
        Me.cntlActiveBar.Name = "cntlActiveBar"
        Me.cntlActiveBar.OcxState = CType(resources.GetObject("cntlActiveBar.OcxState"), System.Windows.Forms.AxHost.State)
        Me.cntlActiveBar.Size = New System.Drawing.Size(81, 25)
        Me.cntlActiveBar.TabIndex = 2
        Me.cntlActiveBar.Visible = False
        '
        'contextImageList
        '
        Me.contextImageList.ImageStream = CType(resources.GetObject("contextImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.contextImageList.TransparentColor = System.Drawing.Color.Magenta
        Me.contextImageList.Images.SetKeyName(0, "2100_Expert_Validation_Context_32.bmp")
        '
        'treValidationContext
        '
        Me.treValidationContext.Appearance.FocusedCell.BackColor = System.Drawing.Color.Lavender
        Me.treValidationContext.Appearance.FocusedCell.BackColor2 = System.Drawing.Color.Lavender
        Me.treValidationContext.Appearance.FocusedCell.Options.UseBackColor = True
        Me.treValidationContext.Appearance.SelectedRow.BackColor = System.Drawing.Color.Lavender
        Me.treValidationContext.Appearance.SelectedRow.BackColor2 = System.Drawing.Color.Lavender
        Me.treValidationContext.Appearance.SelectedRow.ForeColor = System.Drawing.Color.Black
        Me.treValidationContext.Appearance.SelectedRow.Options.UseBackColor = True
        Me.treValidationContext.Appearance.SelectedRow.Options.UseForeColor = True
        Me.treValidationContext.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.DisplayStringColumn, Me.KeyColumn})
        Me.treValidationContext.ColumnsImageList = Me.ImgLstTreeViewImages
        Me.treValidationContext.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.treValidationContext.ImageIndexFieldName = ""
        Me.treValidationContext.Location = New System.Drawing.Point(3, 3)
        Me.treValidationContext.LookAndFeel.UseDefaultLookAndFeel = False
        Me.treValidationContext.LookAndFeel.UseWindowsXPTheme = True
        Me.treValidationContext.Name = "treValidationContext"
        Me.treValidationContext.BeginUnboundLoad()
        Me.treValidationContext.AppendNode(New Object() {"All Verifications", "Root"}, -1, 1, 1, -1)
        Me.treValidationContext.EndUnboundLoad()
        Me.treValidationContext.OptionsBehavior.AllowExpandOnDblClick = False
        Me.treValidationContext.OptionsBehavior.AutoChangeParent = False
        Me.treValidationContext.OptionsBehavior.Editable = False
        Me.treValidationContext.OptionsBehavior.PopulateServiceColumns = True
        Me.treValidationContext.OptionsView.ShowColumns = False
        Me.treValidationContext.OptionsView.ShowHorzLines = False
        Me.treValidationContext.OptionsView.ShowIndicator = False
        Me.treValidationContext.OptionsView.ShowRoot = False
        Me.treValidationContext.OptionsView.ShowVertLines = False
        Me.treValidationContext.SelectImageList = Me.ImgLstTreeViewImages
        Me.treValidationContext.Size = New System.Drawing.Size(328, 166)
        Me.treValidationContext.TabIndex = 5
        '
        'DisplayStringColumn
        '
        Me.DisplayStringColumn.Caption = "DisplayStringColumn"
        Me.DisplayStringColumn.FieldName = "DisplayStringColumn"
        Me.DisplayStringColumn.MinWidth = 53
        Me.DisplayStringColumn.Name = "DisplayStringColumn"
        Me.DisplayStringColumn.Visible = True
        Me.DisplayStringColumn.VisibleIndex = 0
        Me.DisplayStringColumn.Width = 108
        '
        'KeyColumn
        '
        Me.KeyColumn.Caption = "KeyColumn"
        Me.KeyColumn.FieldName = "KeyColumn"
        Me.KeyColumn.Name = "KeyColumn"
        '
        'ctrlValidation
        '
        Me.Controls.Add(Me.HtmlHelpControl1)
        Me.Controls.Add(Me.cntlActiveBar)
        Me.Controls.Add(Me.treValidationContext)
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ctrlValidation"
        Me.Size = New System.Drawing.Size(634, 375)
        CType(Me.HtmlHelpControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cntlActiveBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.treValidationContext, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Asks the host for the online instrument list and unpacks it into m_clsDAQ, m_ifcDlgMgr,
    ''' m_clsFSProvider and marrInstruConn. It reads mifcAppContext and mlngCookie, so Init must
    ''' have stored both first.
    ''' </summary>
    Private Sub GetOnlineInstrumentInformation()

        ' This variable first holds the upper bound of the returned list and is then reused as the
        ' loop counter.
        Dim hr As Short

        Dim varItems() As Object

        ' Update receives a one-slot array and fills slot 0 with the nested list. Every value read
        ' below comes from varItems(0).
        ReDim varItems(0)

        'From the framework, receive the list with pointers for the different features  
        'to get DAQ, DialogManager, LTAccessor.. 
        mifcAppContext.Update(mlngCookie, AgtVespucciEventTypes.eUIFW_EVENT_GET_ONLINE_INSTRUMENTS, varItems)


        ' With Option Strict Off this is a late-bound index into the nested list. Assigning to a
        ' WithEvents field also moves its Handles-clause handlers to the new object.
        m_clsDAQ = varItems(0)(0) '(0) = DAQ

        ' Runs only once m_clsDAQ has been assigned from the list.
        AddDAQEventHandlers()

        m_ifcDlgMgr = varItems(0)(1) '(1) = DialogManager


        ' m_clsFSProvider is WithEvents, so this assignment connects its event handlers as well.
        m_clsFSProvider = varItems(0)(2) '(2) = LTAccessor

        'get number of instruments
        hr = UBound(varItems(0), 1)
        ' The instrument slots start at varItems(0)(3), so the array gets UBound - 2 + 1 entries,
        ' leaving index 0 free. For example, UBound 5 gives marrInstruConn(0 To 3), filled from
        ' entries 3, 4 and 5. The list must hold at least the three feature entries or slot 0 does
        ' not exist.
        ReDim marrInstruConn(hr - 2)
        'get instrument number and ID
        For hr = hr To 3 Step -1
            ' Copies top-down, so entry hr lands at index hr - 2. With no instruments (UBound 2)
            ' the loop does not run.
            marrInstruConn(hr - 2) = varItems(0)(hr)
        Next

        ' Index 0 never holds a real connection, so instruments are addressed from 1.
        marrInstruConn(0) = INVALID_CONNECTION

    End Sub

    ''' <summary>
    ''' Slot 0 of contextImageList is the only image the designer loads into that list.
    ''' </summary>
    Private ReadOnly Property IAgtUIContext_Image() As Object Implements Interop.AgtUIFramework.IAgtUIContext.Image
        Get
            ' The host takes the image as a COM IPicture, not as a .NET Image.
            Return VB6.ImageToIPicture(contextImageList.Images(0))
        End Get
    End Property

    Private ReadOnly Property IAgtUIContext_MenuItems() As Object Implements Interop.AgtUIFramework.IAgtUIContext.MenuItems
        Get
            ' This context adds no menu items to the host.
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property IAgtUIContext_Name() As String Implements Interop.AgtUIFramework.IAgtUIContext.Name
        Get
            ' The host displays this fixed name for the context; it does not depend on any state.
            Return CONTEXT_NAME
        End Get
    End Property

    ''' <summary>
    ''' Builds the toolbar from frmDialog's bands. If GetSubBands throws, the error is shown and the
    ''' property returns Nothing, because it was never assigned.
    ''' </summary>
    Private ReadOnly Property IAgtUIContext_ToolBarItems() As Object Implements Interop.AgtUIFramework.IAgtUIContext.ToolBarItems
        Get
            Dim varMask As Object
            Try
                ' Starting from Nothing makes GetSubBands create a fresh one-slot array, rather
                ' than appending to data left over from an earlier read.
                varMask = Nothing
                With Me.frmDialog
                    ' GetSubBands fills varMask with the toolbar bands of the dialog's
                    ' ActiveBar21.
                    modAppConstants.GetSubBands(.ActiveBar21, "AGT_CONTEXT_TOOLBAR", varMask)
                End With
                ' varMask holds one saved entry per band, the named band first and then its
                ' sub-bands depth-first.
                IAgtUIContext_ToolBarItems = varMask
            Catch ex As Exception
                modGlobal.ShowError(ex)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Host entry point that stores the framework interfaces and the cookie, then reads paths from
    ''' the registry. Each step depends on the ones before it, and any exception skips every later
    ''' step.
    ''' </summary>
    Private Sub IAgtUIContext_Init(ByVal lngCookie As Integer, ByVal pAppContext As Interop.AgtUIFramework.IAgtAppContext, ByVal pAgtUIContainer As Interop.AgtUIFramework.IAgtUIContainer, ByVal pAgtUIFramework As Interop.AgtUIFramework.IAgtUIFramework) Implements Interop.AgtUIFramework.IAgtUIContext.Init
        Dim strHelpFile As String
        Try
            mlngCookie = lngCookie
            mifcAgtUIContainer = pAgtUIContainer
            ' This is read from the parameter rather than from mifcAppContext, which is still
            ' unset at this point.
            mifcAgtUIFWInteraction = pAppContext.UIFWInteraction
            ' Must be set before the Registry, SDAL and RSManager reads below, which go through
            ' it.
            mifcAppContext = pAppContext
            mifcAgtUIFramework = pAgtUIFramework
            mclsAppRegistry = mifcAppContext.Registry
            m_SDALayer = mifcAppContext.SDAL
            ' Passes mifcAppContext.Registry directly, the same object that mclsAppRegistry holds.
            m_strDefaultInstrumentName = modInstrumentUtils.GetDefaultInstrumentNameFromRegistry(mifcAppContext.Registry)
            mRSManager = mifcAppContext.RSManager

            ' GetValue writes the value into the passed variable.
            mclsAppRegistry.GetValue("InstallDirectory", mstrInstallDir)

            mclsAppRegistry.GetValue("ValidationTestXML", mstrXMLFile)
            ' A missing XML or XSD file exits before the help file and the FocusedNodeChanged
            ' handler are set up, so the tree then does not react to node changes.
            If Not File.Exists(mstrXMLFile) Then
                ' The missing file is only traced. Init then returns normally, so the host gets no
                ' error, and the help file and cartridge type are not set up.
                modGlobal.Codesite.TraceError("XML file " & mstrXMLFile & " does not exists")
                Exit Sub
            End If

            mclsAppRegistry.GetValue("DiagnosisAndValidationXSD", mstrXSDFile)
            If Not File.Exists(mstrXSDFile) Then
                modGlobal.Codesite.TraceError("XSD file " & mstrXSDFile & " does not exists")
                Exit Sub
            End If

            ' Every Init starts from demo mode.
            m_cartridgeType = modInstrumentUtils.CARTRIDGE_TYPE.DEMO_MODE

            ' Blank default in case the registry holds no Help value.
            strHelpFile = ""
            mclsAppRegistry.GetValue("Help", strHelpFile)
            HtmlHelpControl1.HelpFile = strHelpFile
            ' HelpTopic takes a string, so the numeric topic constant is converted with CStr.
            HtmlHelpControl1.HelpTopic = CStr(IDH_VALIDATION_CONTEXT_GENERAL)

            ' The handler is attached only when both the XML and XSD files exist and the help
            ' setup above did not throw.
            AddHandler treValidationContext.FocusedNodeChanged, AddressOf treValidationContext_FocusedNodeChanged
        Catch ex As Exception
            ' Any failure in the registry or framework reads ends up here. Fields assigned before
            ' the failure keep their new values, and later ones stay at their defaults.
            modGlobal.ShowError(ex)
        End Try
    End Sub

End Class
