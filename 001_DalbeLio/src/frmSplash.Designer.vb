<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSplash
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblEmpresa = New System.Windows.Forms.Label()
        Me.lsvModulos = New System.Windows.Forms.ListView()
        Me.colModulo = New System.Windows.Forms.ColumnHeader()
        Me.colLicenca = New System.Windows.Forms.ColumnHeader()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblEmpresa
        '
        Me.lblEmpresa.Location = New System.Drawing.Point(12, 9)
        Me.lblEmpresa.Name = "lblEmpresa"
        Me.lblEmpresa.Size = New System.Drawing.Size(360, 120)
        '
        'lsvModulos
        '
        Me.lsvModulos.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colModulo, Me.colLicenca})
        Me.lsvModulos.Location = New System.Drawing.Point(12, 132)
        Me.lsvModulos.Name = "lsvModulos"
        Me.lsvModulos.Size = New System.Drawing.Size(360, 110)
        Me.lsvModulos.View = System.Windows.Forms.View.Details
        Me.colModulo.Text = "Módulo"
        Me.colModulo.Width = 260
        Me.colLicenca.Text = "Licenças"
        Me.colLicenca.Width = 90
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(297, 250)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.Text = "OK"
        '
        'frmSplash
        '
        Me.AcceptButton = Me.btnOK
        Me.ClientSize = New System.Drawing.Size(384, 284)
        Me.Controls.Add(Me.lblEmpresa)
        Me.Controls.Add(Me.lsvModulos)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmSplash"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Licença"
        Me.ResumeLayout(False)
    End Sub
    Friend WithEvents lblEmpresa As System.Windows.Forms.Label
    Friend WithEvents lsvModulos As System.Windows.Forms.ListView
    Friend WithEvents colModulo As System.Windows.Forms.ColumnHeader
    Friend WithEvents colLicenca As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnOK As System.Windows.Forms.Button

End Class
