Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports Interop.AgtAssayManagement
Imports Interop.AgtDataAccess
Imports ZennoFen.ApplicationConstants
Imports Interop.AgtDCPreview
Imports Interop.AgtFileOpenDialog
Imports Interop.AgtFSProviderUtils
Imports Interop.AgtLogObject
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes

<System.Runtime.InteropServices.ProgId("ZennoFen.CtrlDataContext")> _
<System.Runtime.InteropServices.ComSourceInterfaces(GetType(ZennoFen.Interfaces.__CtrlDataContext))> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.TypeLibType(CShort(36))> _
<System.Runtime.InteropServices.Guid("CED37692-94B3-4C78-ADE6-BC7C76E5F7BF")> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class CtrlDataContext
    Inherits System.Windows.Forms.UserControl
    Implements ZennoFen.Interfaces._CtrlDataContext, ZennoFen.Interfaces.__CtrlDataContext_Event, Interop.AgtUIFramework.IAgtUIContext

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents HtmlHelpControl1 As AxInterop.hpchtmlhelp.AxHtmlHelpControl
    ''' <summary>
    ''' Hidden by the designer, so it takes no screen space; its menu layout comes from the OcxState
    ''' stored in the form resources.
    ''' </summary>
    Friend WithEvents contextMenuBar As AxInterop.Actbar2.AxActiveBar2
    ''' <summary>
    ''' Entries 3 to 9 hold the per-chip-type icons. Entry 2 is the select and state image of the
    ''' "All Data Files" root node.
    ''' </summary>
    Friend WithEvents imgLstTreeViewImages As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Holds a single image keyed "data_context_32.bmp". Magenta pixels are drawn transparent, as
    ''' in the tree image list.
    ''' </summary>
    Friend WithEvents contextImageList As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Like contextMenuBar, this bar is hidden and loads its state from the resource OcxState.
    ''' </summary>
    Friend WithEvents AxActiveBar21 As AxInterop.Actbar2.AxActiveBar2
    ''' <summary>
    ''' The designer sets only a 1000 ms interval and never enables the timer, so it ticks only
    ''' after being started elsewhere.
    ''' </summary>
    Friend WithEvents AcquistionBlinkTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' The tree uses this controller for its tooltips, so tooltip timing comes from here. After a
    ''' tooltip closes, the next one waits 500 ms before showing.
    ''' </summary>
    Friend WithEvents ToolTipController1 As DevExpress.Utils.ToolTipController
    ''' <summary>
    ''' An unbound, read-only tree with multiple selection and drag-and-drop enabled. The designer
    ''' loads one node, "All Data Files", which uses image 2. Column headers and the root expander
    ''' are hidden, and double-clicking does not expand a node.
    ''' </summary>
    Friend WithEvents DataContextTree As DevExpress.XtraTreeList.TreeList
    ''' <summary>
    ''' The designer makes only this column visible, so it is the only text the user sees.
    ''' AppendNode fills values by column position, and this column gets the first one.
    ''' </summary>
    Friend WithEvents VisibleTextColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    ''' <summary>
    ''' The designer does not make this column or the five after it visible, so they keep values for
    ''' each node without showing them.
    ''' </summary>
    Friend WithEvents KeyColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TooltipColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents FilePathColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents AssayColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TransactionColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents LastActiveSampleColumn As DevExpress.XtraTreeList.Columns.TreeListColumn

    ''' <summary>
    ''' Each tab id is the zero-based position of its caption in the pipe-separated caption strings
    ''' below. For example, 6 is "Log Book" in both lists.
    ''' </summary>
    Private Const DATA_CONTEXT_TAB_METHOD_PROPERTIES As Short = 0
    Private Const DATA_CONTEXT_TAB_ASSAY_PROPERTIES As Short = 1
    Private Const DATA_CONTEXT_TAB_CHIP_SUMMARY As Short = 2
    ''' <summary>
    ''' This id shares the value 3 with DATA_CONTEXT_TAB_MOL_GEL, so the two names cannot be told
    ''' apart at run time.
    ''' </summary>
    Private Const DATA_CONTEXT_TAB_CEL_HISTOGRAM As Short = 3
    ''' <summary>
    ''' Molecular and cell tab ids share the values 3 to 5. The same id names a different tab
    ''' depending on which caption list is in use.
    ''' </summary>
    Private Const DATA_CONTEXT_TAB_MOL_GEL As Short = 3
    Private Const DATA_CONTEXT_TAB_CEL_DOTPLOT As Short = 4
    Private Const DATA_CONTEXT_TAB_MOL_ELECTROPHEROGRAM As Short = 4
    Private Const DATA_CONTEXT_TAB_MOL_RFUI As Short = 5
    Private Const DATA_CONTEXT_TAB_CELL_DUMMY As Short = 5
    Private Const DATA_CONTEXT_TAB_LOGBOOK As Short = 6
    ''' <summary>
    ''' Raw data (7) and recorder (8) are the highest ids and are the same in both caption lists.
    ''' </summary>
    Private Const DATA_CONTEXT_TAB_RAW_DATA As Short = 7
    Private Const DATA_CONTEXT_TAB_RECORDER As Short = 8

    'UIFW related
    Private Const TALLALOR_CONTEXT_MENU_ITEM_HISTOGRAM As Short = 451
    Private Const TALLALOR_CONTEXT_MENU_ITEM_DOTPLOT As Short = 452
    Private Const TALLALOR_CONTEXT_MENU_ITEM_RAWDATA As Short = 453
    Private Const TALLALOR_CONTEXT_MENU_ITEM_ELECTROPHEROGRAM As Short = 454
    Private Const TALLALOR_CONTEXT_MENU_ITEM_GEL As Short = 455
    Private Const TALLALOR_CONTEXT_MENU_ITEM_METHOD_PROPERTIES As Short = 459

    ' tree list related
    Private Const CONTEXT_NAME As String = "Data"
    ''' <summary>
    ''' Declared without New, so it is Nothing until it is assigned. Any lookup before then throws.
    ''' </summary>
    Private mcollRunningFiles As System.Collections.Generic.Dictionary(Of String, DevExpress.XtraTreeList.Nodes.TreeListNode)
    ''' <summary>
    ''' Because it is declared WithEvents, handlers marked Handles dataFeature receive events only
    ''' while this field holds an object. Assigning a new object moves the handlers to it.
    ''' </summary>
    Private WithEvents dataFeature As Interop.AgtFSProviderUtils.CDataMethodFeatures

    Private m_clsUIFWFeature As Interop.AgtFSProviderUtils.CUIFWFeatures
    Private isCurrentContext As Boolean
    Private m_blnLockedByAssayAnalysisStarted As Boolean
    Private m_bIsAutoPrintExport As Boolean
    Private WithEvents fileOpenDialog As Interop.AgtFileOpenDialog.CAgtFileDialog

    Private mclsAnalysisProgress As AssayAnalysisProgress

    ''' <summary>
    ''' -1 lies outside the 0 to 8 tab id range, so it matches no tab until one is set.
    ''' </summary>
    Private currentTabId As Integer = -1
    ''' <summary>
    ''' 4 is the Electropherogram tab in the molecular list and the Dot Plot tab in the cell list.
    ''' </summary>
    Private lastSelectedSampleTabId As Integer = 4
    ''' <summary>
    ''' This field is not set here. The designer's "All Data Files" node exists in the tree, but
    ''' this field stays Nothing until it is assigned.
    ''' </summary>
    Private dataContextTreeRootNode As TreeListNode
    ''' <summary>
    ''' Starts in grid mode until the mode is changed.
    ''' </summary>
    Private CurrentDisplayMode As ApplicationConstants.AgtVespucciDisplayModeTypes = ApplicationConstants.AgtVespucciDisplayModeTypes.UIFW_DISPLAY_MODE_GRID

    'UI Framework related
    Private appContext As Interop.AgtUIFramework.IAgtAppContext  ' private reference to application context object
    Private uiFramework As Interop.AgtUIFramework.IAgtUIFramework  ' private reference to UI Framework object
    Private uiContainer As Interop.AgtUIFramework.IAgtUIContainer  ' private reference to Container Object
    Private cookie As Integer                                    'Store Event Cookie
    Private currentProgId As String

    Private ignoreDisableOverlayEvent As Boolean
    ''' <summary>
    ''' Declared WithEvents, so assigning a different assay moves its event handlers from the old
    ''' assay to the new one.
    ''' </summary>
    Private WithEvents currentSelectedAssay As Interop.AgtAssayManagement.Assay

    ''' <summary>
    ''' With Just My Code enabled, the debugger steps over this constructor.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        ' The base UserControl must be built before InitializeComponent adds child controls to it.
        MyBase.New()
        InitializeComponent()
        ' This runs after InitializeComponent so that the designer-created tree, image lists and
        ' menu bars already exist.
        UserControl_Initialize()
    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Disposing is True when Dispose() is called directly. It is False when the finalizer
        ' runs, and then other managed objects may already be finalized, so they are not touched.
        If Disposing Then
            ' This runs before components.Dispose, so the timer, image lists and tooltip
            ' controller are still undisposed during it. It is skipped when Disposing is False.
            UserControl_Terminate()
            If Not (components Is Nothing) Then
                ' This disposes only the components registered with the container: both image
                ' lists, the timer and the tooltip controller. The tree, the help control and both
                ' bars are child controls, so MyBase.Dispose disposes them instead.
                components.Dispose()
            End If
        End If
        ' The base class is always disposed, whether or not Disposing is set.
        MyBase.Dispose(Disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CtrlDataContext))
        Me.imgLstTreeViewImages = New System.Windows.Forms.ImageList(Me.components)
        Me.HtmlHelpControl1 = New AxInterop.hpchtmlhelp.AxHtmlHelpControl
        Me.contextMenuBar = New AxInterop.Actbar2.AxActiveBar2
        Me.contextImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.AxActiveBar21 = New AxInterop.Actbar2.AxActiveBar2
        Me.AcquistionBlinkTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTipController1 = New DevExpress.Utils.ToolTipController(Me.components)
        Me.DataContextTree = New DevExpress.XtraTreeList.TreeList
        Me.VisibleTextColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn
        Me.KeyColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn
        Me.TooltipColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn
        Me.FilePathColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn
        Me.AssayColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn
        Me.TransactionColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn
        Me.LastActiveSampleColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn
        CType(Me.HtmlHelpControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.contextMenuBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AxActiveBar21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataContextTree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'imgLstTreeViewImages
        '
        Me.imgLstTreeViewImages.ImageStream = CType(resources.GetObject("imgLstTreeViewImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgLstTreeViewImages.TransparentColor = System.Drawing.Color.Magenta
        Me.imgLstTreeViewImages.Images.SetKeyName(0, "")
        Me.imgLstTreeViewImages.Images.SetKeyName(1, "")
        Me.imgLstTreeViewImages.Images.SetKeyName(2, "")
        Me.imgLstTreeViewImages.Images.SetKeyName(3, "dna_chip_16.png")
        Me.imgLstTreeViewImages.Images.SetKeyName(4, "protein_chip_16.png")
        Me.imgLstTreeViewImages.Images.SetKeyName(5, "rna_chip_16.png")
        Me.imgLstTreeViewImages.Images.SetKeyName(6, "cell_chip_16.png")
        Me.imgLstTreeViewImages.Images.SetKeyName(7, "diversi_chip_16.png")
        Me.imgLstTreeViewImages.Images.SetKeyName(8, "lipid_chip_16.png")
        Me.imgLstTreeViewImages.Images.SetKeyName(9, "neutral_chip_16.png")
        Me.imgLstTreeViewImages.Images.SetKeyName(10, "")
        '
        'HtmlHelpControl1
        '
        Me.HtmlHelpControl1.Enabled = True
        Me.HtmlHelpControl1.Location = New System.Drawing.Point(24, 176)
        Me.HtmlHelpControl1.Name = "HtmlHelpControl1"
        Me.HtmlHelpControl1.OcxState = CType(resources.GetObject("HtmlHelpControl1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.HtmlHelpControl1.Size = New System.Drawing.Size(94, 49)
        Me.HtmlHelpControl1.TabIndex = 0
        '
        'contextMenuBar
        '
        Me.contextMenuBar.Location = New System.Drawing.Point(216, 16)
        Me.contextMenuBar.Name = "contextMenuBar"
        Me.contextMenuBar.OcxState = CType(resources.GetObject("contextMenuBar.OcxState"), System.Windows.Forms.AxHost.State)
        Me.contextMenuBar.Size = New System.Drawing.Size(133, 25)
        Me.contextMenuBar.TabIndex = 1
        Me.contextMenuBar.Visible = False
        '
        'contextImageList
        '
        Me.contextImageList.ImageStream = CType(resources.GetObject("contextImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.contextImageList.TransparentColor = System.Drawing.Color.Magenta
        Me.contextImageList.Images.SetKeyName(0, "data_context_32.bmp")
        '
        'AxActiveBar21
        '
        Me.AxActiveBar21.Location = New System.Drawing.Point(128, 270)
        Me.AxActiveBar21.Name = "AxActiveBar21"
        Me.AxActiveBar21.OcxState = CType(resources.GetObject("AxActiveBar21.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxActiveBar21.Size = New System.Drawing.Size(253, 53)
        Me.AxActiveBar21.TabIndex = 2
        Me.AxActiveBar21.Visible = False
        '
        'AcquistionBlinkTimer
        '
        Me.AcquistionBlinkTimer.Interval = 1000
        '
        'ToolTipController1
        '
        Me.ToolTipController1.ReshowDelay = 500
        '
        'DataContextTree
        '
        Me.DataContextTree.AllowDrop = True
        Me.DataContextTree.Appearance.FocusedCell.BackColor = System.Drawing.Color.Lavender
        Me.DataContextTree.Appearance.FocusedCell.BackColor2 = System.Drawing.Color.Lavender
        Me.DataContextTree.Appearance.FocusedCell.Options.UseBackColor = True
        Me.DataContextTree.Appearance.SelectedRow.BackColor = System.Drawing.Color.Lavender
        Me.DataContextTree.Appearance.SelectedRow.BackColor2 = System.Drawing.Color.Lavender
        Me.DataContextTree.Appearance.SelectedRow.ForeColor = System.Drawing.Color.Black
        Me.DataContextTree.Appearance.SelectedRow.Options.UseBackColor = True
        Me.DataContextTree.Appearance.SelectedRow.Options.UseForeColor = True
        Me.DataContextTree.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.VisibleTextColumn, Me.KeyColumn, Me.TooltipColumn, Me.FilePathColumn, Me.AssayColumn, Me.TransactionColumn, Me.LastActiveSampleColumn})
        Me.DataContextTree.ColumnsImageList = Me.imgLstTreeViewImages
        Me.DataContextTree.Location = New System.Drawing.Point(13, 16)
        Me.DataContextTree.LookAndFeel.UseDefaultLookAndFeel = False
        Me.DataContextTree.LookAndFeel.UseWindowsXPTheme = True
        Me.DataContextTree.Name = "DataContextTree"
        Me.DataContextTree.BeginUnboundLoad()
        Me.DataContextTree.AppendNode(New Object() {"All Data Files", Nothing, Nothing, Nothing, Nothing, Nothing}, -1, 2, 2, -1)
        Me.DataContextTree.EndUnboundLoad()
        Me.DataContextTree.OptionsBehavior.AllowExpandOnDblClick = False
        Me.DataContextTree.OptionsBehavior.AutoChangeParent = False
        Me.DataContextTree.OptionsBehavior.Editable = False
        Me.DataContextTree.OptionsBehavior.KeepSelectedOnClick = False
        Me.DataContextTree.OptionsSelection.MultiSelect = True
        Me.DataContextTree.OptionsView.ShowColumns = False
        Me.DataContextTree.OptionsView.ShowHorzLines = False
        Me.DataContextTree.OptionsView.ShowIndicator = False
        Me.DataContextTree.OptionsView.ShowRoot = False
        Me.DataContextTree.OptionsView.ShowVertLines = False
        Me.DataContextTree.SelectImageList = Me.imgLstTreeViewImages
        Me.DataContextTree.Size = New System.Drawing.Size(140, 140)
        Me.DataContextTree.TabIndex = 3
        Me.DataContextTree.ToolTipController = Me.ToolTipController1
        '
        'VisibleTextColumn
        '
        Me.VisibleTextColumn.Caption = "TreeListColumn1"
        Me.VisibleTextColumn.FieldName = "TreeListColumn1"
        Me.VisibleTextColumn.MinWidth = 35
        Me.VisibleTextColumn.Name = "VisibleTextColumn"
        Me.VisibleTextColumn.Visible = True
        Me.VisibleTextColumn.VisibleIndex = 0
        Me.VisibleTextColumn.Width = 92
        '
        'KeyColumn
        '
        Me.KeyColumn.Caption = "TreeListColumn2"
        Me.KeyColumn.FieldName = "TreeListColumn2"
        Me.KeyColumn.Name = "KeyColumn"
        '
        'TooltipColumn
        '
        Me.TooltipColumn.Caption = "TreeListColumn3"
        Me.TooltipColumn.FieldName = "TreeListColumn3"
        Me.TooltipColumn.Name = "TooltipColumn"
        '
        'FilePathColumn
        '
        Me.FilePathColumn.Caption = "TreeListColumn1"
        Me.FilePathColumn.FieldName = "TreeListColumn1"
        Me.FilePathColumn.Name = "FilePathColumn"
        '
        'AssayColumn
        '
        Me.AssayColumn.Caption = "TreeListColumn2"
        Me.AssayColumn.FieldName = "TreeListColumn2"
        Me.AssayColumn.Name = "AssayColumn"
        '
        'TransactionColumn
        '
        Me.TransactionColumn.Caption = "TreeListColumn3"
        Me.TransactionColumn.FieldName = "TreeListColumn3"
        Me.TransactionColumn.Name = "TransactionColumn"
        '
        'LastActiveSampleColumn
        '
        Me.LastActiveSampleColumn.Caption = "TreeListColumn4"
        Me.LastActiveSampleColumn.FieldName = "TreeListColumn4"
        Me.LastActiveSampleColumn.Name = "LastActiveSampleColumn"
        '
        'CtrlDataContext
        '
        Me.Controls.Add(Me.DataContextTree)
        Me.Controls.Add(Me.AxActiveBar21)
        Me.Controls.Add(Me.HtmlHelpControl1)
        Me.Controls.Add(Me.contextMenuBar)
        Me.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CtrlDataContext"
        Me.Size = New System.Drawing.Size(403, 341)
        CType(Me.HtmlHelpControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.contextMenuBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AxActiveBar21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataContextTree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
