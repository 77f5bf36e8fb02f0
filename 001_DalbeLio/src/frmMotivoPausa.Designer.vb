<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMotivoPausa
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMotivoPausa))
        Me.tabMotivo = New System.Windows.Forms.TabControl()
        Me.Tabpausa = New System.Windows.Forms.TabPage()
        Me.lsvMotivos = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmdDiscar = New System.Windows.Forms.Button()
        Me.cmdSair = New System.Windows.Forms.Button()
        Me.lblmotivo = New System.Windows.Forms.Label()
        Me.picpausa = New System.Windows.Forms.PictureBox()
        Me.tmrFim = New System.Windows.Forms.Timer(Me.components)
        Me.tabMotivo.SuspendLayout()
        Me.Tabpausa.SuspendLayout()
        CType(Me.picpausa, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tabMotivo
        '
        Me.tabMotivo.Controls.Add(Me.Tabpausa)
        Me.tabMotivo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabMotivo.Location = New System.Drawing.Point(1, 3)
        Me.tabMotivo.Name = "tabMotivo"
        Me.tabMotivo.SelectedIndex = 0
        Me.tabMotivo.Size = New System.Drawing.Size(381, 294)
        Me.tabMotivo.TabIndex = 0
        '
        'Tabpausa
        '
        Me.Tabpausa.Controls.Add(Me.lsvMotivos)
        Me.Tabpausa.Controls.Add(Me.cmdDiscar)
        Me.Tabpausa.Controls.Add(Me.cmdSair)
        Me.Tabpausa.Controls.Add(Me.lblmotivo)
        Me.Tabpausa.Controls.Add(Me.picpausa)
        Me.Tabpausa.Location = New System.Drawing.Point(4, 22)
        Me.Tabpausa.Name = "Tabpausa"
        Me.Tabpausa.Padding = New System.Windows.Forms.Padding(3)
        Me.Tabpausa.Size = New System.Drawing.Size(373, 268)
        Me.Tabpausa.TabIndex = 0
        Me.Tabpausa.Text = "LanmeZo Cliente - Pausa Produtiva"
        Me.Tabpausa.UseVisualStyleBackColor = True
        '
        'lsvMotivos
        '
        Me.lsvMotivos.AllowColumnReorder = True
        Me.lsvMotivos.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lsvMotivos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.lsvMotivos.FullRowSelect = True
        Me.lsvMotivos.GridLines = True
        Me.lsvMotivos.HideSelection = False
        Me.lsvMotivos.LabelWrap = False
        Me.lsvMotivos.Location = New System.Drawing.Point(8, 57)
        Me.lsvMotivos.MultiSelect = False
        Me.lsvMotivos.Name = "lsvMotivos"
        Me.lsvMotivos.Size = New System.Drawing.Size(358, 160)
        Me.lsvMotivos.TabIndex = 8
        Me.lsvMotivos.UseCompatibleStateImageBehavior = False
        Me.lsvMotivos.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = ""
        Me.ColumnHeader1.Width = 348
        '
        'cmdDiscar
        '
        Me.cmdDiscar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.cmdDiscar.Location = New System.Drawing.Point(270, 223)
        Me.cmdDiscar.Name = "cmdDiscar"
        Me.cmdDiscar.Size = New System.Drawing.Size(96, 32)
        Me.cmdDiscar.TabIndex = 5
        Me.cmdDiscar.Text = "Salvar"
        Me.cmdDiscar.UseVisualStyleBackColor = True
        '
        'cmdSair
        '
        Me.cmdSair.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.cmdSair.Location = New System.Drawing.Point(168, 223)
        Me.cmdSair.Name = "cmdSair"
        Me.cmdSair.Size = New System.Drawing.Size(96, 32)
        Me.cmdSair.TabIndex = 3
        Me.cmdSair.Text = "Cancelar"
        Me.cmdSair.UseVisualStyleBackColor = True
        '
        'lblmotivo
        '
        Me.lblmotivo.AutoSize = True
        Me.lblmotivo.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblmotivo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.lblmotivo.Location = New System.Drawing.Point(37, 12)
        Me.lblmotivo.Name = "lblmotivo"
        Me.lblmotivo.Size = New System.Drawing.Size(330, 19)
        Me.lblmotivo.TabIndex = 1
        Me.lblmotivo.Text = "Selecione o Motivo da Pausa Produtiva!"
        '
        'picpausa
        '
        Me.picpausa.Image = CType(resources.GetObject("picpausa.Image"), System.Drawing.Image)
        Me.picpausa.Location = New System.Drawing.Point(8, 12)
        Me.picpausa.Name = "picpausa"
        Me.picpausa.Size = New System.Drawing.Size(35, 32)
        Me.picpausa.TabIndex = 0
        Me.picpausa.TabStop = False
        '
        'tmrFim
        '
        Me.tmrFim.Enabled = True
        Me.tmrFim.Interval = 5000
        '
        'frmMotivoPausa
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(382, 297)
        Me.ControlBox = False
        Me.Controls.Add(Me.tabMotivo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMotivoPausa"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ATIVAR PAUSA PRODUTIVA"
        Me.tabMotivo.ResumeLayout(False)
        Me.Tabpausa.ResumeLayout(False)
        Me.Tabpausa.PerformLayout()
        CType(Me.picpausa, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabMotivo As System.Windows.Forms.TabControl
    Friend WithEvents Tabpausa As System.Windows.Forms.TabPage
    Friend WithEvents lblmotivo As System.Windows.Forms.Label
    Friend WithEvents picpausa As System.Windows.Forms.PictureBox
    Friend WithEvents cmdSair As System.Windows.Forms.Button
    Friend WithEvents cmdDiscar As System.Windows.Forms.Button
    Friend WithEvents lsvMotivos As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents tmrFim As System.Windows.Forms.Timer
End Class
