<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TallalorDisplayHTML
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents wbrHTML As System.Windows.Forms.WebBrowser

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.wbrHTML = New System.Windows.Forms.WebBrowser
        Me.SuspendLayout()
        '
        'wbrHTML
        '
        Me.wbrHTML.AllowWebBrowserDrop = False
        Me.wbrHTML.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbrHTML.IsWebBrowserContextMenuEnabled = False
        Me.wbrHTML.Location = New System.Drawing.Point(0, 0)
        Me.wbrHTML.Name = "wbrHTML"
        Me.wbrHTML.ScrollBarsEnabled = False
        Me.wbrHTML.Size = New System.Drawing.Size(0, 0)
        Me.wbrHTML.TabIndex = 0
        Me.wbrHTML.Url = New System.Uri("", System.UriKind.Relative)
        '
        'TallalorDisplayHTML
        '
        Me.Controls.Add(Me.wbrHTML)
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "TallalorDisplayHTML"
        Me.Size = New System.Drawing.Size(0, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
