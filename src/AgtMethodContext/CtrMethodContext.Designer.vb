Option Strict Off
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CtrMethodContext
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CtrMethodContext))
        Me.HtmlHelpControl1 = New AxInterop.hpchtmlhelp.AxHtmlHelpControl
        Me.ActiveBar21 = New AxInterop.Actbar2.AxActiveBar2
        Me.imgLstTreeViewImages = New System.Windows.Forms.ImageList(Me.components)
        Me.contextImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.AxActiveBar21 = New AxInterop.Actbar2.AxActiveBar2
        Me.tmrProcessNodeClick = New System.Windows.Forms.Timer(Me.components)
        Me.treDataContext = New DevExpress.XtraTreeList.TreeList
        Me.TreeListColumn1 = New DevExpress.XtraTreeList.Columns.TreeListColumn
        Me.TreeListColumn2 = New DevExpress.XtraTreeList.Columns.TreeListColumn
        CType(Me.HtmlHelpControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ActiveBar21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AxActiveBar21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.treDataContext, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'HtmlHelpControl1
        '
        Me.HtmlHelpControl1.Enabled = True
        Me.HtmlHelpControl1.Location = New System.Drawing.Point(392, 137)
        Me.HtmlHelpControl1.Name = "HtmlHelpControl1"
        Me.HtmlHelpControl1.OcxState = CType(resources.GetObject("HtmlHelpControl1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.HtmlHelpControl1.Size = New System.Drawing.Size(94, 49)
        Me.HtmlHelpControl1.TabIndex = 3
        '
        'ActiveBar21
        '
        Me.ActiveBar21.Location = New System.Drawing.Point(392, 59)
        Me.ActiveBar21.Name = "ActiveBar21"
        Me.ActiveBar21.OcxState = CType(resources.GetObject("ActiveBar21.OcxState"), System.Windows.Forms.AxHost.State)
        Me.ActiveBar21.Size = New System.Drawing.Size(65, 25)
        Me.ActiveBar21.TabIndex = 1
        Me.ActiveBar21.Visible = False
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
        Me.imgLstTreeViewImages.Images.SetKeyName(7, "")
        Me.imgLstTreeViewImages.Images.SetKeyName(8, "diversi_chip_16.png")
        Me.imgLstTreeViewImages.Images.SetKeyName(9, "lipid_chip_16.png")
        '
        'contextImageList
        '
        Me.contextImageList.ImageStream = CType(resources.GetObject("contextImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.contextImageList.TransparentColor = System.Drawing.Color.Magenta
        Me.contextImageList.Images.SetKeyName(0, "assay_context_32.bmp")
        '
        'AxActiveBar21
        '
        Me.AxActiveBar21.Location = New System.Drawing.Point(392, 90)
        Me.AxActiveBar21.Name = "AxActiveBar21"
        Me.AxActiveBar21.OcxState = CType(resources.GetObject("AxActiveBar21.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxActiveBar21.Size = New System.Drawing.Size(75, 23)
        Me.AxActiveBar21.TabIndex = 4
        Me.AxActiveBar21.Visible = False
        '
        'tmrProcessNodeClick
        '
        Me.tmrProcessNodeClick.Enabled = True
        Me.tmrProcessNodeClick.Interval = 400
        '
        'treDataContext
        '
        Me.treDataContext.Appearance.FocusedCell.BackColor = System.Drawing.Color.Lavender
        Me.treDataContext.Appearance.FocusedCell.BackColor2 = System.Drawing.Color.Lavender
        Me.treDataContext.Appearance.FocusedCell.Options.UseBackColor = True
        Me.treDataContext.Appearance.SelectedRow.BackColor = System.Drawing.Color.Lavender
        Me.treDataContext.Appearance.SelectedRow.BackColor2 = System.Drawing.Color.Lavender
        Me.treDataContext.Appearance.SelectedRow.ForeColor = System.Drawing.Color.Black
        Me.treDataContext.Appearance.SelectedRow.Options.UseBackColor = True
        Me.treDataContext.Appearance.SelectedRow.Options.UseForeColor = True
        Me.treDataContext.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.TreeListColumn1, Me.TreeListColumn2})
        Me.treDataContext.ColumnsImageList = Me.imgLstTreeViewImages
        Me.treDataContext.Location = New System.Drawing.Point(3, 43)
        Me.treDataContext.LookAndFeel.UseDefaultLookAndFeel = False
        Me.treDataContext.LookAndFeel.UseWindowsXPTheme = True
        Me.treDataContext.Name = "treDataContext"
        Me.treDataContext.BeginUnboundLoad()
        Me.treDataContext.AppendNode(New Object() {"All Files", "Root"}, -1, 2, 2, -1)
        Me.treDataContext.EndUnboundLoad()
        Me.treDataContext.OptionsBehavior.AllowExpandOnDblClick = False
        Me.treDataContext.OptionsBehavior.AutoChangeParent = False
        Me.treDataContext.OptionsBehavior.Editable = False
        Me.treDataContext.OptionsView.ShowColumns = False
        Me.treDataContext.OptionsView.ShowHorzLines = False
        Me.treDataContext.OptionsView.ShowIndicator = False
        Me.treDataContext.OptionsView.ShowRoot = False
        Me.treDataContext.OptionsView.ShowVertLines = False
        Me.treDataContext.SelectImageList = Me.imgLstTreeViewImages
        Me.treDataContext.Size = New System.Drawing.Size(328, 166)
        Me.treDataContext.TabIndex = 5
        '
        'TreeListColumn1
        '
        Me.TreeListColumn1.Caption = "TreeListColumn1"
        Me.TreeListColumn1.FieldName = "TreeListColumn1"
        Me.TreeListColumn1.MinWidth = 53
        Me.TreeListColumn1.Name = "TreeListColumn1"
        Me.TreeListColumn1.Visible = True
        Me.TreeListColumn1.VisibleIndex = 0
        Me.TreeListColumn1.Width = 108
        '
        'TreeListColumn2
        '
        Me.TreeListColumn2.Caption = "TreeListColumn2"
        Me.TreeListColumn2.FieldName = "TreeListColumn2"
        Me.TreeListColumn2.Name = "TreeListColumn2"
        '
        'CtrMethodContext
        '
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Controls.Add(Me.treDataContext)
        Me.Controls.Add(Me.AxActiveBar21)
        Me.Controls.Add(Me.HtmlHelpControl1)
        Me.Controls.Add(Me.ActiveBar21)
        Me.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CtrMethodContext"
        Me.Size = New System.Drawing.Size(534, 313)
        CType(Me.HtmlHelpControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ActiveBar21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AxActiveBar21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.treDataContext, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HtmlHelpControl1 As AxInterop.hpchtmlhelp.AxHtmlHelpControl
    Friend WithEvents ActiveBar21 As AxInterop.Actbar2.AxActiveBar2
    Friend WithEvents imgLstTreeViewImages As System.Windows.Forms.ImageList
    Friend WithEvents contextImageList As System.Windows.Forms.ImageList
    Friend WithEvents AxActiveBar21 As AxInterop.Actbar2.AxActiveBar2
    Public WithEvents tmrProcessNodeClick As System.Windows.Forms.Timer
    Friend WithEvents treDataContext As DevExpress.XtraTreeList.TreeList
    Friend WithEvents VisibleTextColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents NodeKeyColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeListColumn1 As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeListColumn2 As DevExpress.XtraTreeList.Columns.TreeListColumn

End Class
