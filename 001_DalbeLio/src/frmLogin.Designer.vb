<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogin
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLogin))
        Me.fraLogin = New System.Windows.Forms.Panel()
        Me.txtAgente = New System.Windows.Forms.TextBox()
        Me.Lblgrupo = New System.Windows.Forms.Label()
        Me.txtSenha = New System.Windows.Forms.TextBox()
        Me.txtGrupo = New System.Windows.Forms.TextBox()
        Me.Usuário = New System.Windows.Forms.Label()
        Me.lblsenha = New System.Windows.Forms.Label()
        Me.btn_parametros = New System.Windows.Forms.Button()
        Me.btnLogin = New System.Windows.Forms.Button()
        Me.lbllogversão = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.fraLogin.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'fraLogin
        '
        Me.fraLogin.BackColor = System.Drawing.Color.Transparent
        Me.fraLogin.Controls.Add(Me.txtAgente)
        Me.fraLogin.Controls.Add(Me.Lblgrupo)
        Me.fraLogin.Controls.Add(Me.txtSenha)
        Me.fraLogin.Controls.Add(Me.txtGrupo)
        Me.fraLogin.Controls.Add(Me.Usuário)
        Me.fraLogin.Controls.Add(Me.lblsenha)
        Me.fraLogin.Location = New System.Drawing.Point(5, 52)
        Me.fraLogin.Name = "fraLogin"
        Me.fraLogin.Size = New System.Drawing.Size(320, 105)
        Me.fraLogin.TabIndex = 26
        '
        'txtAgente
        '
        Me.txtAgente.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAgente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtAgente.Location = New System.Drawing.Point(120, 7)
        Me.txtAgente.MaxLength = 100
        Me.txtAgente.Name = "txtAgente"
        Me.txtAgente.Size = New System.Drawing.Size(142, 27)
        Me.txtAgente.TabIndex = 0
        '
        'Lblgrupo
        '
        Me.Lblgrupo.AutoSize = True
        Me.Lblgrupo.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lblgrupo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Lblgrupo.Location = New System.Drawing.Point(56, 75)
        Me.Lblgrupo.Name = "Lblgrupo"
        Me.Lblgrupo.Size = New System.Drawing.Size(53, 19)
        Me.Lblgrupo.TabIndex = 27
        Me.Lblgrupo.Text = "Grupo"
        '
        'txtSenha
        '
        Me.txtSenha.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSenha.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtSenha.Location = New System.Drawing.Point(120, 41)
        Me.txtSenha.MaxLength = 100
        Me.txtSenha.Name = "txtSenha"
        Me.txtSenha.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSenha.Size = New System.Drawing.Size(142, 27)
        Me.txtSenha.TabIndex = 1
        '
        'txtGrupo
        '
        Me.txtGrupo.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGrupo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtGrupo.Location = New System.Drawing.Point(120, 75)
        Me.txtGrupo.MaxLength = 100
        Me.txtGrupo.Name = "txtGrupo"
        Me.txtGrupo.Size = New System.Drawing.Size(142, 27)
        Me.txtGrupo.TabIndex = 2
        '
        'Usuário
        '
        Me.Usuário.AutoSize = True
        Me.Usuário.BackColor = System.Drawing.Color.Transparent
        Me.Usuário.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Usuário.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Usuário.Location = New System.Drawing.Point(55, 10)
        Me.Usuário.Name = "Usuário"
        Me.Usuário.Size = New System.Drawing.Size(63, 19)
        Me.Usuário.TabIndex = 25
        Me.Usuário.Text = "Usuário"
        '
        'lblsenha
        '
        Me.lblsenha.AutoSize = True
        Me.lblsenha.BackColor = System.Drawing.Color.Transparent
        Me.lblsenha.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblsenha.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.lblsenha.Location = New System.Drawing.Point(55, 44)
        Me.lblsenha.Name = "lblsenha"
        Me.lblsenha.Size = New System.Drawing.Size(52, 19)
        Me.lblsenha.TabIndex = 26
        Me.lblsenha.Text = "Senha"
        '
        'btn_parametros
        '
        Me.btn_parametros.BackgroundImage = CType(resources.GetObject("btn_parametros.BackgroundImage"), System.Drawing.Image)
        Me.btn_parametros.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btn_parametros.Location = New System.Drawing.Point(181, 169)
        Me.btn_parametros.Name = "btn_parametros"
        Me.btn_parametros.Size = New System.Drawing.Size(32, 30)
        Me.btn_parametros.TabIndex = 29
        Me.btn_parametros.UseVisualStyleBackColor = True
        '
        'btnLogin
        '
        Me.btnLogin.AutoSize = True
        Me.btnLogin.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnLogin.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLogin.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnLogin.Location = New System.Drawing.Point(221, 169)
        Me.btnLogin.Name = "btnLogin"
        Me.btnLogin.Size = New System.Drawing.Size(96, 30)
        Me.btnLogin.TabIndex = 27
        Me.btnLogin.Text = "Entrar"
        Me.btnLogin.UseVisualStyleBackColor = True
        '
        'lbllogversão
        '
        Me.lbllogversão.AutoSize = True
        Me.lbllogversão.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.lbllogversão.Location = New System.Drawing.Point(5, 178)
        Me.lbllogversão.Name = "lbllogversão"
        Me.lbllogversão.Size = New System.Drawing.Size(43, 13)
        Me.lbllogversão.TabIndex = 31
        Me.lbllogversão.Text = "Versão:"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(14, 2)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(297, 50)
        Me.PictureBox1.TabIndex = 28
        Me.PictureBox1.TabStop = False
        '
        'frmLogin
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(325, 208)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lbllogversão)
        Me.Controls.Add(Me.fraLogin)
        Me.Controls.Add(Me.btn_parametros)
        Me.Controls.Add(Me.btnLogin)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLogin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "LanmeZo - Soluções Inteligentes em Atendimento"
        Me.fraLogin.ResumeLayout(False)
        Me.fraLogin.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents fraLogin As System.Windows.Forms.Panel
    Friend WithEvents txtAgente As System.Windows.Forms.TextBox
    Friend WithEvents Lblgrupo As System.Windows.Forms.Label
    Friend WithEvents txtSenha As System.Windows.Forms.TextBox
    Friend WithEvents txtGrupo As System.Windows.Forms.TextBox
    Friend WithEvents Usuário As System.Windows.Forms.Label
    Friend WithEvents lblsenha As System.Windows.Forms.Label
    Friend WithEvents btn_parametros As System.Windows.Forms.Button
    Friend WithEvents btnLogin As System.Windows.Forms.Button
    Friend WithEvents lbllogversão As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
