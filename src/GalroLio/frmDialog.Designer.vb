Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class frmDialog
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
	Public WithEvents Timer2 As System.Windows.Forms.Timer
	Public WithEvents Timer1 As System.Windows.Forms.Timer
	Public WithEvents ActiveBar21 As AxInterop.Actbar2.AxActiveBar2
	Public WithEvents cntlImageListTestStatus As System.Windows.Forms.ImageList
    Public WithEvents cntlImageListExecutionStatus As System.Windows.Forms.ImageList
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDialog))
        Me.Timer2 = New System.Windows.Forms.Timer(components)
        Me.Timer1 = New System.Windows.Forms.Timer(components)
        Me.ActiveBar21 = New AxInterop.Actbar2.AxActiveBar2
        Me.cntlImageListTestStatus = New System.Windows.Forms.ImageList(components)
        Me.cntlImageListExecutionStatus = New System.Windows.Forms.ImageList(components)
        CType(Me.ActiveBar21, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.Timer2.Enabled = True
        Me.Timer2.Interval = 500
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 400
        Me.ActiveBar21.Location = New System.Drawing.Point(16, 8)
        Me.ActiveBar21.Name = "ActiveBar21"
        Me.ActiveBar21.OcxState = CType(resources.GetObject("ActiveBar21.OcxState"), System.Windows.Forms.AxHost.State)
        Me.ActiveBar21.Size = New System.Drawing.Size(329, 57)
        Me.ActiveBar21.TabIndex = 0
        Me.cntlImageListTestStatus.ImageStream = CType(resources.GetObject("cntlImageListTestStatus.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.cntlImageListTestStatus.TransparentColor = System.Drawing.Color.Magenta
        Me.cntlImageListTestStatus.Images.SetKeyName(0, "Not selected")
        Me.cntlImageListTestStatus.Images.SetKeyName(1, "Selected")
        Me.cntlImageListTestStatus.Images.SetKeyName(2, "Execution pending")
        Me.cntlImageListTestStatus.Images.SetKeyName(3, "Executing")
        Me.cntlImageListTestStatus.Images.SetKeyName(4, "Executed, failed")
        Me.cntlImageListTestStatus.Images.SetKeyName(5, "Executed, aborted")
        Me.cntlImageListTestStatus.Images.SetKeyName(6, "Executed, all executions aborted")
        Me.cntlImageListTestStatus.Images.SetKeyName(7, "Executed, all executions failed")
        Me.cntlImageListTestStatus.Images.SetKeyName(8, "Executed, mixed results after multiple execution(s)")
        Me.cntlImageListTestStatus.Images.SetKeyName(9, "Executed, failed after multiple execution(s)")
        Me.cntlImageListTestStatus.Images.SetKeyName(10, "Executed, passed after correction(s)")
        Me.cntlImageListTestStatus.Images.SetKeyName(11, "Executed, passed after multiple execution(s)")
        Me.cntlImageListTestStatus.Images.SetKeyName(12, "Executed, passed")
        Me.cntlImageListTestStatus.Images.SetKeyName(13, "Executed, all executions passed")
        Me.cntlImageListExecutionStatus.ImageStream = CType(resources.GetObject("cntlImageListExecutionStatus.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.cntlImageListExecutionStatus.TransparentColor = System.Drawing.Color.Magenta
        Me.cntlImageListExecutionStatus.Images.SetKeyName(0, "Not set")
        Me.cntlImageListExecutionStatus.Images.SetKeyName(1, "Passed")
        Me.cntlImageListExecutionStatus.Images.SetKeyName(2, "Failed")
        Me.cntlImageListExecutionStatus.Images.SetKeyName(3, "Aborted by system")
        Me.cntlImageListExecutionStatus.Images.SetKeyName(4, "Aborted by user")
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(395, 149)
        Me.Controls.Add(ActiveBar21)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "frmDialog"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Form1"
        CType(Me.ActiveBar21, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
#End Region
End Class
