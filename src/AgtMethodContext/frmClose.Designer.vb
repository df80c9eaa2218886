<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmClose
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
	Public WithEvents HtmlHelpControl1 As AxInterop.hpchtmlhelp.AxHtmlHelpControl
	Public WithEvents lstFiles As System.Windows.Forms.ListBox
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdNo As System.Windows.Forms.Button
	Public WithEvents cmdYes As System.Windows.Forms.Button
	Public WithEvents lblWarning As System.Windows.Forms.Label
	Public WithEvents lblSave As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmClose))
		Me.components = New System.ComponentModel.Container
		Me.HtmlHelpControl1 = New AxInterop.hpchtmlhelp.AxHtmlHelpControl
		Me.lstFiles = New System.Windows.Forms.ListBox
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdNo = New System.Windows.Forms.Button
		Me.cmdYes = New System.Windows.Forms.Button
		Me.lblWarning = New System.Windows.Forms.Label
		Me.lblSave = New System.Windows.Forms.Label
		Me.SuspendLayout()
		CType(Me.HtmlHelpControl1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Text = "2100 expert"
		Me.ClientSize = New System.Drawing.Size(364, 334)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ControlBox = True
		Me.Enabled = True
		Me.KeyPreview = False
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.HelpButton = False
		Me.WindowState = System.Windows.Forms.FormWindowState.Normal
		Me.Name = "frmClose"
		Me.HtmlHelpControl1.OcxState = CType(resources.GetObject("HtmlHelpControl1.OcxState"), System.Windows.Forms.AxHost.State)
		Me.HtmlHelpControl1.Location = New System.Drawing.Point(288, 232)
		Me.HtmlHelpControl1.Name = "HtmlHelpControl1"
		Me.lstFiles.Size = New System.Drawing.Size(257, 254)
		Me.lstFiles.Location = New System.Drawing.Point(8, 72)
		Me.lstFiles.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
		Me.lstFiles.TabIndex = 4
		Me.lstFiles.Font = New System.Drawing.Font("Tahoma", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lstFiles.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.lstFiles.BackColor = System.Drawing.SystemColors.Window
		Me.lstFiles.CausesValidation = True
		Me.lstFiles.Enabled = True
		Me.lstFiles.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lstFiles.IntegralHeight = True
		Me.lstFiles.Cursor = System.Windows.Forms.Cursors.Default
		Me.lstFiles.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lstFiles.Sorted = False
		Me.lstFiles.TabStop = True
		Me.lstFiles.Visible = True
		Me.lstFiles.MultiColumn = False
		Me.lstFiles.Name = "lstFiles"
		Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.CancelButton = Me.cmdCancel
		Me.cmdCancel.Text = "Cancel"
		Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
		Me.cmdCancel.Location = New System.Drawing.Point(280, 82)
		Me.cmdCancel.TabIndex = 3
		Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.CausesValidation = True
		Me.cmdCancel.Enabled = True
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.TabStop = True
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdNo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.cmdNo.Text = "&No"
		Me.cmdNo.Size = New System.Drawing.Size(73, 25)
		Me.cmdNo.Location = New System.Drawing.Point(280, 49)
		Me.cmdNo.TabIndex = 2
		Me.cmdNo.Font = New System.Drawing.Font("Tahoma", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdNo.BackColor = System.Drawing.SystemColors.Control
		Me.cmdNo.CausesValidation = True
		Me.cmdNo.Enabled = True
		Me.cmdNo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdNo.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdNo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdNo.TabStop = True
		Me.cmdNo.Name = "cmdNo"
		Me.cmdYes.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.cmdYes.Text = "&Yes"
		Me.AcceptButton = Me.cmdYes
		Me.cmdYes.Size = New System.Drawing.Size(73, 25)
		Me.cmdYes.Location = New System.Drawing.Point(280, 16)
		Me.cmdYes.TabIndex = 1
		Me.cmdYes.Font = New System.Drawing.Font("Tahoma", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdYes.BackColor = System.Drawing.SystemColors.Control
		Me.cmdYes.CausesValidation = True
		Me.cmdYes.Enabled = True
		Me.cmdYes.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdYes.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdYes.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdYes.TabStop = True
		Me.cmdYes.Name = "cmdYes"
		Me.lblWarning.Text = "'No' will discard your unsaved changes!"
		Me.lblWarning.ForeColor = System.Drawing.Color.Blue
		Me.lblWarning.Size = New System.Drawing.Size(233, 17)
		Me.lblWarning.Location = New System.Drawing.Point(8, 40)
		Me.lblWarning.TabIndex = 5
		Me.lblWarning.Font = New System.Drawing.Font("Tahoma", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me.lblWarning.BackColor = System.Drawing.SystemColors.Control
		Me.lblWarning.Enabled = True
		Me.lblWarning.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblWarning.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblWarning.UseMnemonic = True
		Me.lblWarning.Visible = True
		Me.lblWarning.AutoSize = False
		Me.lblWarning.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.lblWarning.Name = "lblWarning"
		Me.lblSave.Text = "Save changes to the following files?"
		Me.lblSave.Size = New System.Drawing.Size(249, 17)
		Me.lblSave.Location = New System.Drawing.Point(8, 16)
		Me.lblSave.TabIndex = 0
		Me.lblSave.Font = New System.Drawing.Font("Tahoma", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblSave.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me.lblSave.BackColor = System.Drawing.SystemColors.Control
		Me.lblSave.Enabled = True
		Me.lblSave.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblSave.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblSave.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblSave.UseMnemonic = True
		Me.lblSave.Visible = True
		Me.lblSave.AutoSize = False
		Me.lblSave.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.lblSave.Name = "lblSave"
		Me.Controls.Add(HtmlHelpControl1)
		Me.Controls.Add(lstFiles)
		Me.Controls.Add(cmdCancel)
		Me.Controls.Add(cmdNo)
		Me.Controls.Add(cmdYes)
		Me.Controls.Add(lblWarning)
		Me.Controls.Add(lblSave)
		CType(Me.HtmlHelpControl1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region 
End Class
