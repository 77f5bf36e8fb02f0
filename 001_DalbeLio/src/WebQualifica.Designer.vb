<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WebQualifica
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WebBrowser = New System.Windows.Forms.WebBrowser()
        Me.SuspendLayout()
        '
        'WebBrowser
        '
        Me.WebBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser.Name = "WebBrowser"
        Me.WebBrowser.ScriptErrorsSuppressed = True
        '
        'WebQualifica
        '
        Me.ClientSize = New System.Drawing.Size(630, 500)
        Me.Controls.Add(Me.WebBrowser)
        Me.Name = "WebQualifica"
        Me.ResumeLayout(False)
    End Sub
    Friend WithEvents WebBrowser As System.Windows.Forms.WebBrowser

End Class
