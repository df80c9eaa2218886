<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProgressBarControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            UserControl_Terminate()
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents prgRunProgress As System.Windows.Forms.ProgressBar

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.prgRunProgress = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'ToolTip1
        '
        Me.ToolTip1.Active = True
        '
        'ProgressBarControl
        '
        Me.ClientSize = New System.Drawing.Size(251, 19)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ProgressBarControl"
        '
        'prgRunProgress
        '
        Me.prgRunProgress.Size = New System.Drawing.Size(249, 20)
        Me.prgRunProgress.Location = New System.Drawing.Point(0, 0)
        Me.prgRunProgress.TabIndex = 0
        Me.prgRunProgress.Name = "prgRunProgress"
        Me.Controls.Add(Me.prgRunProgress)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
