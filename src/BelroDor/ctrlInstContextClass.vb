' Presents the instrument context as a COM-visible user control. It shows a tree of instruments
' under an "All Instruments" root, and keeps a hidden command bar whose only job is to supply the
' context's menu and toolbar bands to the UI framework. The framework drives the control through
' Enter, Leave and Terminate. Enter obtains the resource manager the first time, registers the
' instrument feature with it and then connects to the instruments. Leave refuses while a
' diagnostics run is active and otherwise releases the manager and resets the UI. Terminate closes
' each open instrument connection and saves every pane's default assay and port to the registry.
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports DevExpress.XtraTreeList.Nodes
Imports System.Threading
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FControl)> _
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Runtime.InteropServices.ProgId("BelroDor.ctrlInstContext")> _
<System.Runtime.InteropServices.Guid("4EA93AFA-C278-4A2F-A24D-0B0D4089FADA")> _
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ComSourceInterfaces(GetType(BelroDor.Interfaces.__ctrlInstContext))> _
Partial Public NotInheritable Class ctrlInstContextClass
    Inherits System.Windows.Forms.UserControl
    Implements BelroDor.Interfaces._ctrlInstContext
    Implements BelroDor.Interfaces.__ctrlInstContext_Event

#Region "Windows Form Designer generated code "

    ''' <summary>
    ''' Owns the timer and both image lists created in InitializeComponent, so disposing it releases
    ''' them.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Managed components are disposed only on an explicit Dispose, not from the finalizer; the
        ' base call then disposes the child controls added in InitializeComponent.
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    ''' <summary>
    ''' Set to a 1 ms interval, so ticks arrive as fast as the message loop delivers them; Terminate
    ''' disables it before tearing down connections.
    ''' </summary>
    Friend WithEvents tmrPollProcess As System.Windows.Forms.Timer
    Friend WithEvents HtmlHelpControl1 As AxInterop.hpchtmlhelp.AxHtmlHelpControl
    Friend WithEvents TreeImages As System.Windows.Forms.ImageList

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrlInstContextClass))
        Me.tmrPollProcess = New System.Windows.Forms.Timer(Me.components)
        Me.HtmlHelpControl1 = New AxInterop.hpchtmlhelp.AxHtmlHelpControl()
        Me.TreeImages = New System.Windows.Forms.ImageList(Me.components)
        Me.contextImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ActiveBar21 = New AxInterop.Actbar2.AxActiveBar2()
        Me.instrumentsTree = New DevExpress.XtraTreeList.TreeList()
        Me.VisibleTextColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.KeyColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.BoldFontColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        CType(Me.HtmlHelpControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ActiveBar21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.instrumentsTree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tmrPollProcess
        '
        Me.tmrPollProcess.Interval = 1
        '
        'HtmlHelpControl1
        '
        Me.HtmlHelpControl1.Enabled = True
        Me.HtmlHelpControl1.Location = New System.Drawing.Point(56, 176)
        Me.HtmlHelpControl1.Name = "HtmlHelpControl1"
        Me.HtmlHelpControl1.OcxState = CType(resources.GetObject("HtmlHelpControl1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.HtmlHelpControl1.Size = New System.Drawing.Size(94, 49)
        Me.HtmlHelpControl1.TabIndex = 0
        '
        'TreeImages
        '
        Me.TreeImages.ImageStream = CType(resources.GetObject("TreeImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.TreeImages.TransparentColor = System.Drawing.Color.Magenta
        Me.TreeImages.Images.SetKeyName(0, "2100_Expert_Instrument-lid_open_16.bmp")
        Me.TreeImages.Images.SetKeyName(1, "dna_chip_16.png")
        Me.TreeImages.Images.SetKeyName(2, "cell_chip_16.png")
        Me.TreeImages.Images.SetKeyName(3, "2100_Expert_Instrument-lid_closed_16_d.bmp")
        Me.TreeImages.Images.SetKeyName(4, "2100_Expert_Instrument-lid_closed_16.bmp")
        Me.TreeImages.Images.SetKeyName(5, "Instrument_not_connected_16.bmp")
        Me.TreeImages.Images.SetKeyName(6, "warning")
        Me.TreeImages.Images.SetKeyName(7, "error")
        Me.TreeImages.Images.SetKeyName(8, "runcomplete")
        Me.TreeImages.Images.SetKeyName(9, "protein_chip_16.png")
        Me.TreeImages.Images.SetKeyName(10, "rna_chip_16.png")
        Me.TreeImages.Images.SetKeyName(11, "2100_Expert_Instrument-lid_closed_16.bmp")
        Me.TreeImages.Images.SetKeyName(12, "diversi_chip_16.png")
        Me.TreeImages.Images.SetKeyName(13, "lipid_chip_16.png")
        '
        'contextImageList
        '
        Me.contextImageList.ImageStream = CType(resources.GetObject("contextImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.contextImageList.TransparentColor = System.Drawing.Color.Magenta
        Me.contextImageList.Images.SetKeyName(0, "2100_Expert_Instrument-lid_closed_32.bmp")
        '
        'ActiveBar21
        '
        Me.ActiveBar21.Location = New System.Drawing.Point(176, 202)
        Me.ActiveBar21.Name = "ActiveBar21"
        Me.ActiveBar21.OcxState = CType(resources.GetObject("ActiveBar21.OcxState"), System.Windows.Forms.AxHost.State)
        Me.ActiveBar21.Size = New System.Drawing.Size(75, 23)
        Me.ActiveBar21.TabIndex = 4
        Me.ActiveBar21.Visible = False
        '
        'instrumentsTree
        '
        Me.instrumentsTree.Appearance.FocusedCell.BackColor = System.Drawing.Color.Lavender
        Me.instrumentsTree.Appearance.FocusedCell.BackColor2 = System.Drawing.Color.Lavender
        Me.instrumentsTree.Appearance.FocusedCell.Options.UseBackColor = True
        Me.instrumentsTree.Appearance.SelectedRow.BackColor = System.Drawing.Color.Lavender
        Me.instrumentsTree.Appearance.SelectedRow.BackColor2 = System.Drawing.Color.Lavender
        Me.instrumentsTree.Appearance.SelectedRow.ForeColor = System.Drawing.Color.Black
        Me.instrumentsTree.Appearance.SelectedRow.Options.UseBackColor = True
        Me.instrumentsTree.Appearance.SelectedRow.Options.UseForeColor = True
        Me.instrumentsTree.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.VisibleTextColumn, Me.KeyColumn, Me.BoldFontColumn})
        Me.instrumentsTree.ColumnsImageList = Me.TreeImages
        Me.instrumentsTree.Location = New System.Drawing.Point(16, 14)
        Me.instrumentsTree.LookAndFeel.UseDefaultLookAndFeel = False
        Me.instrumentsTree.LookAndFeel.UseWindowsXPTheme = True
        Me.instrumentsTree.Name = "instrumentsTree"
        Me.instrumentsTree.BeginUnboundLoad()
        Me.instrumentsTree.AppendNode(New Object() {"All Instruments", Nothing, Nothing}, -1, 11, 11, -1)
        Me.instrumentsTree.EndUnboundLoad()
        Me.instrumentsTree.OptionsBehavior.AllowExpandOnDblClick = False
        Me.instrumentsTree.OptionsBehavior.Editable = False
        Me.instrumentsTree.OptionsView.ShowColumns = False
        Me.instrumentsTree.OptionsView.ShowHorzLines = False
        Me.instrumentsTree.OptionsView.ShowIndicator = False
        Me.instrumentsTree.OptionsView.ShowRoot = False
        Me.instrumentsTree.OptionsView.ShowVertLines = False
        Me.instrumentsTree.SelectImageList = Me.TreeImages
        Me.instrumentsTree.Size = New System.Drawing.Size(134, 137)
        Me.instrumentsTree.TabIndex = 5
        '
        'VisibleTextColumn
        '
        Me.VisibleTextColumn.Caption = "VisibleTextColumn"
        Me.VisibleTextColumn.FieldName = "VisibleTextColumn"
        Me.VisibleTextColumn.Name = "VisibleTextColumn"
        Me.VisibleTextColumn.Visible = True
        Me.VisibleTextColumn.VisibleIndex = 0
        '
        'KeyColumn
        '
        Me.KeyColumn.Caption = "KeyColumn"
        Me.KeyColumn.FieldName = "KeyColumn"
        Me.KeyColumn.Name = "KeyColumn"
        '
        'BoldFontColumn
        '
        Me.BoldFontColumn.Caption = "BoldFontColumn"
        Me.BoldFontColumn.FieldName = "BoldFontColumn"
        Me.BoldFontColumn.Name = "BoldFontColumn"
        '
        'ctrlInstContextClass
        '
        Me.Controls.Add(Me.instrumentsTree)
        Me.Controls.Add(Me.ActiveBar21)
        Me.Controls.Add(Me.HtmlHelpControl1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ctrlInstContextClass"
        Me.Size = New System.Drawing.Size(320, 240)
        CType(Me.HtmlHelpControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ActiveBar21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.instrumentsTree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents contextImageList As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Never shown; it only holds the AGT_CONTEXT_MENU and AGT_CONTEXT_TOOLBAR bands that MenuItems
    ''' and ToolBarItems hand to the framework.
    ''' </summary>
    Friend WithEvents ActiveBar21 As AxInterop.Actbar2.AxActiveBar2
    ''' <summary>
    ''' Neither this column nor BoldFontColumn is visible; only VisibleTextColumn has a visible
    ''' index in the tree.
    ''' </summary>
    Friend WithEvents KeyColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents BoldFontColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
#End Region

#Region "Private Constants"
    ''' <summary>
    ''' Command ids for the single-view and grid-view menu items.
    ''' </summary>
    Private Const TALLALOR_CONTEXT_MENU_ITEM_SINGLEVIEW As Short = 503
    Private Const TALLALOR_COMPONENT_MENU_ITEM_GRIDVIEW As Short = 504

    Private Const DUMMY_GUID As String = "{B6AF4D67-FE47-4578-B7D1-189516A1474D}"

    Private Const TALLALOR_SINGLE_MODE As Short = 1
    Private Const TALLALOR_GRID_MODE As Short = 0

#End Region

#Region "Private Variables"



    Private m_clsAppRegistry As Interop.AgtRegAccess.CRegAccess

    Private m_strContextName As String
    Private m_strTabCaption As String


    Dim availableCOMPorts As New List(Of Integer)

    Private m_strCurrentProgId As String
    Private m_blnIsIgnoreNodeClick As Boolean
    Private m_strDefaultUIComp As String

    Private m_lngOldNumDataPoints As Integer
    Private m_lngOldNumEvents As Integer

    Private WithEvents m_clsFileOpenDlg As Interop.AgtFileOpenDialog.CAgtFileDialog
    Private WithEvents m_clsEDSListner As Interop.AgtEDSListener.clsEDSListener
    ''' <summary>
    ''' When True, the next Enter runs CheckAndDoRecovery and clears the flag, so recovery runs once
    ''' per time the flag is set.
    ''' </summary>
    Private m_blnHasEnteredFirstTime As Boolean
    Private m_blnDAQcrashed As Boolean
    Private m_lDAQPID As Integer
    Private m_ifcSignatureDOMNode As Interop.msxml4.IXMLDOMNode
    Private m_blnConnectionToAllInstrumentsDone As Boolean

#End Region

#Region "Windows API Declarations"
    ' API function:
    Private Declare Function CreateFile Lib "kernel32" Alias "CreateFileA" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As Integer, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As IntPtr) As Integer
#End Region

    ''' <summary>
    ''' InitializeComponent must run first so the designer controls exist before
    ''' UserControl_Initialize runs.
    ''' </summary>
    Sub New()
        MyBase.New()
        InitializeComponent()
        UserControl_Initialize()
    End Sub

    ''' <summary>
    ''' Moves focus through every child of rootNode in order, so whatever reacts to a focus change
    ''' runs once per instrument, then leaves the first child focused; Nodes(0) requires at least
    ''' one child.
    ''' </summary>
    Private Sub ConnectToAllInstruments()
        For Each tn As TreeListNode In rootNode.Nodes
            instrumentsTree.SetFocusedNode(tn)
        Next
        instrumentsTree.SetFocusedNode(rootNode.Nodes(0))
    End Sub

#Region "ITallalorUIContext Methods"

    Private Sub Enter() Implements Interop.AgtUIFramework.IAgtUIContext.Enter
        Dim blnCancel As Boolean
        Try
            Dim blnIsFirstTime As Boolean
            ' The flag is copied before being cleared so that only this call treats itself as the
            ' first entry.
            blnIsFirstTime = m_blnHasEnteredFirstTime
            If m_blnHasEnteredFirstTime Then
                m_blnHasEnteredFirstTime = False
            End If

            If blnIsFirstTime Then
                CheckAndDoRecovery(blnCancel)
                ' If recovery cancels, the menus, resource manager and connections are left
                ' untouched.
                If blnCancel Then
                    Exit Sub
                End If
            End If

            InitializeMenuForContext()
            UpdateMenuRecentFileList()

            m_blnIsCurrentContext = True

            ' The manager is fetched from the application context and the feature is registered
            ' only on the first entry that gets this far; later entries reuse it.
            If m_clsRSManager Is Nothing Then
                m_clsRSManager = m_ifcAppContext.RSManager
                m_clsRSManager.Register(m_clsInstFeature)
            End If

            If Not m_clsRSManager Is Nothing Then
                m_clsRSManager.SetClientEnabled(m_clsInstFeature, True)
            End If

            ' With no panes, a low-priority notice is raised but entry continues.
            If m_lngPaneCount < 1 Then
                m_ifcAgtUIFWInteraction.ContextBar.SetEventState(Interop.AgtUIFramework.AgtEventLevel.PRIORITY_LOW, "No available COM Port detected!", String.Format("No available COM Port detected!{0}Please check your hardware.", Environment.NewLine))
            End If

            instrumentsTree.Focus()
            CheckedConnectToAllInstruments()

        Catch exc As Exception
            ShowError(exc)
        End Try
    End Sub

    Private Sub Leave(ByRef blnCancel As Boolean) Implements Interop.AgtUIFramework.IAgtUIContext.Leave
        Try
            ' An active diagnostics run blocks leaving: blnCancel tells the framework to stay, and
            ' nothing is released.
            If IsAnyOnGoingDiagRun() Then
                m_ifcAgtUIFWInteraction.ContextBar.SetEventState(Interop.AgtUIFramework.AgtEventLevel.PRIORITY_HIGH, "Cannot leave context", "Diagnostics Run is being performed in the Instrument Context")
                blnCancel = True
                Exit Sub
            Else

                If Not m_clsRSManager Is Nothing Then
                    m_clsRSManager.SetClientEnabled(m_clsInstFeature, False)
                    m_clsRSManager.ReleaseDC()
                End If


                'Set the default menu caption
                m_ifcAgtUIFWInteraction.Menu.Caption(modAppConstants.AGT_UI_FW_MENU_ITEM_OPEN) = "&Open..."

                'Deactivate Diagnostics tab if active
                Dim aryActiveUIComp As System.Array
                ' A one-element array holding the diagnostics tab id is passed as the argument
                ' array for TABS_SET_ACTIVE.
                aryActiveUIComp = System.Array.CreateInstance(GetType(System.Object), 1)
                aryActiveUIComp(0) = ContextTabConstants.TAB_DIAGNOSTICS

                m_ifcAgtUIFramework.Update(Interop.AgtUIFramework.AgtFrameworkMethodIDs.TABS_SET_ACTIVE, aryActiveUIComp)

                m_blnIsCurrentContext = False

                ClearUI()
                'if object is not NULL, release the lock on the ups
                If Not m_clsRSManager Is Nothing Then
                    m_clsRSManager.ReleaseDC()
                End If

                m_clsAssayInstrument = Nothing
                m_Assay = Nothing


                ' Sets the DefaultUIComp to empty here in order to release the previous UIComp
                '   when this context is loaded in next time.
                Dim aryInt As System.Array = System.Array.CreateInstance(GetType(Integer), 0)
                Dim aryObj As System.Array = System.Array.CreateInstance(GetType(Object), 0)
                m_ifcAgtUIContainer.InvokeUIComp("", aryInt, aryObj)

            End If


        Catch exc As Exception
            ShowError(exc)
        End Try

    End Sub

    Private ReadOnly Property Image() As Object Implements Interop.AgtUIFramework.IAgtUIContext.Image
        Get
            ' Converts the first context image into an OLE picture object, the form a COM caller
            ' can consume.
            Image = VB6.ImageToIPicture(contextImageList.Images(0))
        End Get
    End Property

    Private ReadOnly Property MenuItems() As Object Implements Interop.AgtUIFramework.IAgtUIContext.MenuItems
        Get
            Dim objSubBands As Object = Nothing
            ' The menu comes from the hidden command bar's band named AGT_CONTEXT_MENU; the
            ' toolbar below uses AGT_CONTEXT_TOOLBAR the same way.
            GetSubBands(ActiveBar21, "AGT_CONTEXT_MENU", objSubBands)
            MenuItems = objSubBands
        End Get
    End Property

    Private ReadOnly Property IAgtUIContext_Name() As String Implements Interop.AgtUIFramework.IAgtUIContext.Name
        Get
            IAgtUIContext_Name = m_strContextName
        End Get
    End Property

    Private ReadOnly Property ToolBarItems() As Object Implements Interop.AgtUIFramework.IAgtUIContext.ToolBarItems
        Get
            Dim objSubBands As Object = Nothing
            GetSubBands(ActiveBar21, "AGT_CONTEXT_TOOLBAR", objSubBands)
            ToolBarItems = objSubBands
        End Get
    End Property

    Private Sub Terminate() Implements Interop.AgtUIFramework.IAgtUIContext.Terminate

        Dim clsInstPaneInfo As CInstPaneInfoClass

        Dim strDefaultAssayList As String

        Try
            m_clsInstUtils = Nothing
            ' The poll timer is stopped first so no tick runs against objects that are being
            ' released below.
            tmrPollProcess.Enabled = False

            If Not m_clsRSManager Is Nothing Then
                m_clsRSManager.ReleaseDC()
            End If

            m_clsAssayInstrument = Nothing
            m_Assay = Nothing

            m_clsInstFeature.Clear()
            ' The manager is registered on the first Enter; a context never entered has none.
            If Not m_clsRSManager Is Nothing Then m_clsRSManager.UnRegister(m_clsInstFeature)
            m_clsRSManager = Nothing
            m_clsInstFeature = Nothing
            m_clsDialogMgr = Nothing

            m_clsDiagFeatures.Clear()
            m_clsDiagFeatures = Nothing

            For Each clsInstPaneInfo In m_collInstrumentInfo.Values
                With clsInstPaneInfo
                    ' A nonzero handle converts to True, so only panes with an open connection are
                    ' unadvised and closed.
                    If .ConnectionHandle Then
                        m_DAQ.UnAdvise(.ConnectionHandle, Me)
                        m_DAQ.TerminateConnection(.ConnectionHandle)
                    End If

                    .IAssayPtr = Nothing
                End With
            Next

            strDefaultAssayList = ""

            ' Builds assay,port pairs in the collection's order, each ending with a semicolon. For
            ' example, panes with assays A and B on ports 3 and 4 give "A,3;B,4;".
            For Each clsInstPaneInfo In m_collInstrumentInfo.Values
                strDefaultAssayList = String.Format("{0}{1},", strDefaultAssayList, clsInstPaneInfo.DefaultAssay)
                strDefaultAssayList = String.Format("{0}{1};", strDefaultAssayList, clsInstPaneInfo.DefaultPort)
            Next

            SetRegistryValue("DefaultInstrumentPaneSettings", strDefaultAssayList)

        Catch exc As Exception
            ShowError(exc)
        End Try
    End Sub

#End Region

    Private Shared ReadOnly Property ProgIdToTabId(ByVal strProgID As String) As Integer
        Get
            ' Matches the three listed prog ids; any other value is traced as an error and the
            ' property returns 0, the Integer default.
            Select Case strProgID
                Case "agtuicompinstrdiag.agtinstrdiag"
                    ProgIdToTabId = ContextTabConstants.TAB_DIAGNOSTICS
                Case "agtuicompsingleinstrument.agtsingleinst"
                    ProgIdToTabId = ContextTabConstants.TAB_SINGLE
                Case "agtuicomplogbook.agtlogbook"
                    ProgIdToTabId = ContextTabConstants.TAB_LOGBOOK
                Case Else
                    'Error, bad prog id
                    Codesite.TraceError("Invalid ProgId")
            End Select
        End Get
    End Property


End Class
