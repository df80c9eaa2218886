Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class dlgTestFailed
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
	Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents Picture1 As System.Windows.Forms.PictureBox
    Public WithEvents cmdContinue As System.Windows.Forms.Button
    Public WithEvents cmdAbort As System.Windows.Forms.Button
    Public WithEvents cmdRepeat As System.Windows.Forms.Button
    Public WithEvents lblError As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(dlgTestFailed))
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.Picture1 = New System.Windows.Forms.PictureBox
        Me.cmdContinue = New System.Windows.Forms.Button
        Me.cmdAbort = New System.Windows.Forms.Button
        Me.cmdRepeat = New System.Windows.Forms.Button
        Me.lblError = New System.Windows.Forms.Label
        Me.SuspendLayout()
        Me.ToolTip1.Active = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Text = "Test Failed"
        Me.ClientSize = New System.Drawing.Size(292, 94)
        Me.Location = New System.Drawing.Point(184, 250)
        Me.ControlBox = False
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Enabled = True
        Me.KeyPreview = False
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HelpButton = False
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.Name = "dlgTestFailed"
        Me.Picture1.Size = New System.Drawing.Size(41, 41)
        Me.Picture1.Location = New System.Drawing.Point(8, 16)
        Me.Picture1.Image = CType(resources.GetObject("Picture1.Image"), System.Drawing.Image)
        Me.Picture1.TabIndex = 4
        Me.Picture1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Picture1.Dock = System.Windows.Forms.DockStyle.None
        Me.Picture1.BackColor = System.Drawing.SystemColors.Control
        Me.Picture1.CausesValidation = True
        Me.Picture1.Enabled = True
        Me.Picture1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.TabStop = True
        Me.Picture1.Visible = True
        Me.Picture1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Normal
        Me.Picture1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Picture1.Name = "Picture1"
        Me.cmdContinue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdContinue.Text = "Continue"
        Me.cmdContinue.Size = New System.Drawing.Size(65, 25)
        Me.cmdContinue.Location = New System.Drawing.Point(218, 64)
        Me.cmdContinue.TabIndex = 3
        Me.cmdContinue.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdContinue.BackColor = System.Drawing.SystemColors.Control
        Me.cmdContinue.CausesValidation = True
        Me.cmdContinue.Enabled = True
        Me.cmdContinue.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdContinue.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdContinue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdContinue.TabStop = True
        Me.cmdContinue.Name = "cmdContinue"
        Me.cmdAbort.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdAbort.Text = "Abort"
        Me.cmdAbort.Size = New System.Drawing.Size(65, 25)
        Me.cmdAbort.Location = New System.Drawing.Point(137, 64)
        Me.cmdAbort.TabIndex = 2
        Me.cmdAbort.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAbort.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAbort.CausesValidation = True
        Me.cmdAbort.Enabled = True
        Me.cmdAbort.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAbort.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAbort.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAbort.TabStop = True
        Me.cmdAbort.Name = "cmdAbort"
        Me.cmdRepeat.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdRepeat.Text = "Repeat"
        Me.cmdRepeat.Size = New System.Drawing.Size(65, 25)
        Me.cmdRepeat.Location = New System.Drawing.Point(56, 64)
        Me.cmdRepeat.TabIndex = 0
        Me.cmdRepeat.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRepeat.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRepeat.CausesValidation = True
        Me.cmdRepeat.Enabled = True
        Me.cmdRepeat.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRepeat.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRepeat.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRepeat.TabStop = True
        Me.cmdRepeat.Name = "cmdRepeat"
        Me.lblError.Text = "Do you want to Re-Perform Test?"
        Me.lblError.Size = New System.Drawing.Size(225, 41)
        Me.lblError.Location = New System.Drawing.Point(56, 8)
        Me.lblError.TabIndex = 1
        Me.lblError.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblError.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lblError.BackColor = System.Drawing.SystemColors.Control
        Me.lblError.Enabled = True
        Me.lblError.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblError.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblError.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblError.UseMnemonic = True
        Me.lblError.Visible = True
        Me.lblError.AutoSize = False
        Me.lblError.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblError.Name = "lblError"
        Me.Controls.Add(Picture1)
        Me.Controls.Add(cmdContinue)
        Me.Controls.Add(cmdAbort)
        Me.Controls.Add(cmdRepeat)
        Me.Controls.Add(lblError)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
#End Region
End Class
