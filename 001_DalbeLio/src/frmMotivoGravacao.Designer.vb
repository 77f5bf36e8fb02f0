<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMotivoGravacao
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMotivoGravacao))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabMotivo = New System.Windows.Forms.TabPage()
        Me.lblregistrar = New System.Windows.Forms.Label()
        Me.lblgravar = New System.Windows.Forms.Label()
        Me.lblsair = New System.Windows.Forms.Label()
        Me.cmdRegistrar = New System.Windows.Forms.Button()
        Me.cmdgravar = New System.Windows.Forms.Button()
        Me.cmdsair = New System.Windows.Forms.Button()
        Me.txtobs = New System.Windows.Forms.TextBox()
        Me.lblobs = New System.Windows.Forms.Label()
        Me.lsvMotivos = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblmotivo = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.btncancela = New System.Windows.Forms.Button()
        Me.btngravar = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.tabMotivo.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabMotivo)
        Me.TabControl1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(7, 4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(361, 276)
        Me.TabControl1.TabIndex = 0
        '
        'tabMotivo
        '
        Me.tabMotivo.Controls.Add(Me.lblregistrar)
        Me.tabMotivo.Controls.Add(Me.lblgravar)
        Me.tabMotivo.Controls.Add(Me.lblsair)
        Me.tabMotivo.Controls.Add(Me.cmdRegistrar)
        Me.tabMotivo.Controls.Add(Me.cmdgravar)
        Me.tabMotivo.Controls.Add(Me.cmdsair)
        Me.tabMotivo.Controls.Add(Me.txtobs)
        Me.tabMotivo.Controls.Add(Me.lblobs)
        Me.tabMotivo.Controls.Add(Me.lsvMotivos)
        Me.tabMotivo.Controls.Add(Me.PictureBox1)
        Me.tabMotivo.Controls.Add(Me.lblmotivo)
        Me.tabMotivo.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabMotivo.Location = New System.Drawing.Point(4, 23)
        Me.tabMotivo.Name = "tabMotivo"
        Me.tabMotivo.Padding = New System.Windows.Forms.Padding(3)
        Me.tabMotivo.Size = New System.Drawing.Size(353, 249)
        Me.tabMotivo.TabIndex = 1
        Me.tabMotivo.Text = "LanmeZo Cliente - Motivo do Atendimento"
        Me.tabMotivo.UseVisualStyleBackColor = True
        '
        'lblregistrar
        '
        Me.lblregistrar.AutoSize = True
        Me.lblregistrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblregistrar.Location = New System.Drawing.Point(49, 292)
        Me.lblregistrar.Name = "lblregistrar"
        Me.lblregistrar.Size = New System.Drawing.Size(49, 13)
        Me.lblregistrar.TabIndex = 7
        Me.lblregistrar.Text = "Registrar"
        Me.lblregistrar.Visible = False
        '
        'lblgravar
        '
        Me.lblgravar.AutoSize = True
        Me.lblgravar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblgravar.Location = New System.Drawing.Point(5, 292)
        Me.lblgravar.Name = "lblgravar"
        Me.lblgravar.Size = New System.Drawing.Size(39, 13)
        Me.lblgravar.TabIndex = 6
        Me.lblgravar.Text = "Gravar"
        '
        'lblsair
        '
        Me.lblsair.AutoSize = True
        Me.lblsair.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblsair.Location = New System.Drawing.Point(110, 292)
        Me.lblsair.Name = "lblsair"
        Me.lblsair.Size = New System.Drawing.Size(25, 13)
        Me.lblsair.TabIndex = 5
        Me.lblsair.Text = "Sair"
        '
        'cmdRegistrar
        '
        Me.cmdRegistrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRegistrar.Image = CType(resources.GetObject("cmdRegistrar.Image"), System.Drawing.Image)
        Me.cmdRegistrar.Location = New System.Drawing.Point(58, 259)
        Me.cmdRegistrar.Name = "cmdRegistrar"
        Me.cmdRegistrar.Size = New System.Drawing.Size(30, 30)
        Me.cmdRegistrar.TabIndex = 2
        Me.cmdRegistrar.UseVisualStyleBackColor = True
        Me.cmdRegistrar.Visible = False
        '
        'cmdgravar
        '
        Me.cmdgravar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdgravar.Image = CType(resources.GetObject("cmdgravar.Image"), System.Drawing.Image)
        Me.cmdgravar.Location = New System.Drawing.Point(8, 259)
        Me.cmdgravar.Name = "cmdgravar"
        Me.cmdgravar.Size = New System.Drawing.Size(30, 30)
        Me.cmdgravar.TabIndex = 3
        Me.cmdgravar.UseVisualStyleBackColor = True
        '
        'cmdsair
        '
        Me.cmdsair.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdsair.Image = CType(resources.GetObject("cmdsair.Image"), System.Drawing.Image)
        Me.cmdsair.Location = New System.Drawing.Point(107, 259)
        Me.cmdsair.Name = "cmdsair"
        Me.cmdsair.Size = New System.Drawing.Size(30, 30)
        Me.cmdsair.TabIndex = 4
        Me.cmdsair.UseVisualStyleBackColor = True
        '
        'txtobs
        '
        Me.txtobs.Location = New System.Drawing.Point(8, 193)
        Me.txtobs.Multiline = True
        Me.txtobs.Name = "txtobs"
        Me.txtobs.Size = New System.Drawing.Size(336, 47)
        Me.txtobs.TabIndex = 4
        '
        'lblobs
        '
        Me.lblobs.AutoSize = True
        Me.lblobs.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblobs.Location = New System.Drawing.Point(8, 177)
        Me.lblobs.Name = "lblobs"
        Me.lblobs.Size = New System.Drawing.Size(219, 13)
        Me.lblobs.TabIndex = 3
        Me.lblobs.Text = "Observações para este atendimento:"
        '
        'lsvMotivos
        '
        Me.lsvMotivos.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lsvMotivos.GridLines = True
        Me.lsvMotivos.HideSelection = False
        Me.lsvMotivos.Location = New System.Drawing.Point(8, 43)
        Me.lsvMotivos.Name = "lsvMotivos"
        Me.lsvMotivos.Size = New System.Drawing.Size(336, 124)
        Me.lsvMotivos.TabIndex = 2
        Me.lsvMotivos.UseCompatibleStateImageBehavior = False
        Me.lsvMotivos.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = ""
        Me.ColumnHeader1.Width = 327
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(6, 3)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(30, 30)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'lblmotivo
        '
        Me.lblmotivo.AutoSize = True
        Me.lblmotivo.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblmotivo.Location = New System.Drawing.Point(42, 3)
        Me.lblmotivo.Name = "lblmotivo"
        Me.lblmotivo.Size = New System.Drawing.Size(273, 18)
        Me.lblmotivo.TabIndex = 0
        Me.lblmotivo.Text = "Selecione o Motivo da Gravação:"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(6, 201)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(334, 52)
        Me.TextBox1.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 185)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(219, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Observações para este atendimento:"
        '
        'ListView1
        '
        Me.ListView1.Location = New System.Drawing.Point(9, 22)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(331, 151)
        Me.ListView1.TabIndex = 0
        Me.ListView1.UseCompatibleStateImageBehavior = False
        '
        'btncancela
        '
        Me.btncancela.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btncancela.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btncancela.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btncancela.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.btncancela.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btncancela.Location = New System.Drawing.Point(166, 286)
        Me.btncancela.Name = "btncancela"
        Me.btncancela.Size = New System.Drawing.Size(96, 32)
        Me.btncancela.TabIndex = 11
        Me.btncancela.Text = "Cancelar"
        Me.btncancela.UseVisualStyleBackColor = True
        '
        'btngravar
        '
        Me.btngravar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btngravar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btngravar.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btngravar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.btngravar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btngravar.Location = New System.Drawing.Point(268, 286)
        Me.btngravar.Name = "btngravar"
        Me.btngravar.Size = New System.Drawing.Size(96, 32)
        Me.btngravar.TabIndex = 12
        Me.btngravar.Text = "Gravar"
        Me.btngravar.UseVisualStyleBackColor = True
        '
        'frmMotivoGravacao
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(373, 327)
        Me.ControlBox = False
        Me.Controls.Add(Me.btngravar)
        Me.Controls.Add(Me.btncancela)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMotivoGravacao"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Motivo da Gravação"
        Me.TabControl1.ResumeLayout(False)
        Me.tabMotivo.ResumeLayout(False)
        Me.tabMotivo.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabMotivo As System.Windows.Forms.TabPage
    Friend WithEvents lblmotivo As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents cmdRegistrar As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents txtobs As System.Windows.Forms.TextBox
    Friend WithEvents lblobs As System.Windows.Forms.Label
    Friend WithEvents cmdgravar As System.Windows.Forms.Button
    Friend WithEvents lblgravar As System.Windows.Forms.Label
    Friend WithEvents lblregistrar As System.Windows.Forms.Label
    Friend WithEvents lsvMotivos As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btncancela As System.Windows.Forms.Button
    Friend WithEvents btngravar As System.Windows.Forms.Button
    Friend WithEvents lblsair As System.Windows.Forms.Label
    Friend WithEvents cmdsair As System.Windows.Forms.Button
End Class
