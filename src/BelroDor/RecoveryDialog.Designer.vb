<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RecoveryDialog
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
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents _ctrlRecFrame_0 As RecoveryControl
	Public WithEvents cmdOk As System.Windows.Forms.Button
	Public WithEvents lblTitle As System.Windows.Forms.Label
	Public WithEvents ctrlRecFrame As ctrlRecoveryArray
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me._ctrlRecFrame_0 = New RecoveryControl
        Me.cmdOk = New System.Windows.Forms.Button
        Me.lblTitle = New System.Windows.Forms.Label
        Me.ctrlRecFrame = New ctrlRecoveryArray(Me.components)
        Me.SuspendLayout()
        '
        'ToolTip1
        '
        Me.ToolTip1.Active = True
        CType(Me.ctrlRecFrame, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'frmRecoveryDialog
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Text = "2100 expert - Crash Recovery"
        Me.ClientSize = New System.Drawing.Size(463, 192)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.ControlBox = False
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Font = New System.Drawing.Font("Tahoma", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Enabled = True
        Me.KeyPreview = False
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HelpButton = False
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.Name = "frmRecoveryDialog"
        '
        '_ctrlRecFrame_0
        '
        Me._ctrlRecFrame_0.Size = New System.Drawing.Size(441, 105)
        Me._ctrlRecFrame_0.Location = New System.Drawing.Point(8, 32)
        Me._ctrlRecFrame_0.TabIndex = 1
        Me._ctrlRecFrame_0.Name = "_ctrlRecFrame_0"
        '
        'cmdOk
        '
        Me.cmdOk.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdOk.Text = "OK"
        Me.cmdOk.Enabled = False
        Me.cmdOk.Size = New System.Drawing.Size(81, 25)
        Me.cmdOk.Location = New System.Drawing.Point(368, 152)
        Me.cmdOk.TabIndex = 0
        Me.cmdOk.Font = New System.Drawing.Font("Tahoma", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.CausesValidation = True
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.TabStop = True
        Me.cmdOk.Name = "cmdOk"
        '
        'lblTitle
        '
        Me.lblTitle.Text = "Following runs were aborted due to DAQ crash"
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Size = New System.Drawing.Size(425, 25)
        Me.lblTitle.Location = New System.Drawing.Point(16, 8)
        Me.lblTitle.TabIndex = 2
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lblTitle.BackColor = System.Drawing.SystemColors.Control
        Me.lblTitle.Enabled = True
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTitle.UseMnemonic = True
        Me.lblTitle.Visible = True
        Me.lblTitle.AutoSize = False
        Me.lblTitle.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblTitle.Name = "lblTitle"
        Me.Controls.Add(_ctrlRecFrame_0)
        Me.Controls.Add(cmdOk)
        Me.Controls.Add(lblTitle)
        '
        'ctrlRecFrame
        '
        Me.ctrlRecFrame.SetIndex(_ctrlRecFrame_0, CType(0, Short))
        CType(Me.ctrlRecFrame, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
	End Sub
#End Region 
End Class
