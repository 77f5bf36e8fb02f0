<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAlteraSenha
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAlteraSenha))
        Me.rot_Confsenha = New System.Windows.Forms.Label()
        Me.txtConfirmacao = New System.Windows.Forms.TextBox()
        Me.lblUsuário = New System.Windows.Forms.Label()
        Me.lblsenha = New System.Windows.Forms.Label()
        Me.txtSenhaAtual = New System.Windows.Forms.TextBox()
        Me.btnGravar = New System.Windows.Forms.Button()
        Me.txtNovaSenha = New System.Windows.Forms.TextBox()
        Me.btn_Cancelar = New System.Windows.Forms.Button()
        Me.rot_loginsistema = New System.Windows.Forms.Label()
        Me.btnsenha = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'rot_Confsenha
        '
        Me.rot_Confsenha.AutoSize = True
        Me.rot_Confsenha.BackColor = System.Drawing.Color.Transparent
        Me.rot_Confsenha.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rot_Confsenha.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.rot_Confsenha.Location = New System.Drawing.Point(42, 121)
        Me.rot_Confsenha.Name = "rot_Confsenha"
        Me.rot_Confsenha.Size = New System.Drawing.Size(103, 19)
        Me.rot_Confsenha.TabIndex = 18
        Me.rot_Confsenha.Text = "Confirmação "
        '
        'txtConfirmacao
        '
        Me.txtConfirmacao.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtConfirmacao.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtConfirmacao.Location = New System.Drawing.Point(141, 121)
        Me.txtConfirmacao.MaxLength = 100
        Me.txtConfirmacao.Name = "txtConfirmacao"
        Me.txtConfirmacao.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtConfirmacao.Size = New System.Drawing.Size(137, 27)
        Me.txtConfirmacao.TabIndex = 2
        '
        'lblUsuário
        '
        Me.lblUsuário.AutoSize = True
        Me.lblUsuário.BackColor = System.Drawing.Color.Transparent
        Me.lblUsuário.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUsuário.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.lblUsuário.Location = New System.Drawing.Point(41, 50)
        Me.lblUsuário.Name = "lblUsuário"
        Me.lblUsuário.Size = New System.Drawing.Size(94, 19)
        Me.lblUsuário.TabIndex = 16
        Me.lblUsuário.Text = "Senha Atual"
        '
        'lblsenha
        '
        Me.lblsenha.AutoSize = True
        Me.lblsenha.BackColor = System.Drawing.Color.Transparent
        Me.lblsenha.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblsenha.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.lblsenha.Location = New System.Drawing.Point(42, 86)
        Me.lblsenha.Name = "lblsenha"
        Me.lblsenha.Size = New System.Drawing.Size(93, 19)
        Me.lblsenha.TabIndex = 17
        Me.lblsenha.Text = "Nova Senha"
        '
        'txtSenhaAtual
        '
        Me.txtSenhaAtual.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSenhaAtual.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtSenhaAtual.Location = New System.Drawing.Point(141, 51)
        Me.txtSenhaAtual.MaxLength = 100
        Me.txtSenhaAtual.Name = "txtSenhaAtual"
        Me.txtSenhaAtual.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSenhaAtual.Size = New System.Drawing.Size(137, 27)
        Me.txtSenhaAtual.TabIndex = 0
        '
        'btnGravar
        '
        Me.btnGravar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnGravar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnGravar.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGravar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.btnGravar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGravar.Location = New System.Drawing.Point(211, 171)
        Me.btnGravar.Name = "btnGravar"
        Me.btnGravar.Size = New System.Drawing.Size(96, 30)
        Me.btnGravar.TabIndex = 4
        Me.btnGravar.Text = "Salvar"
        Me.btnGravar.UseVisualStyleBackColor = True
        '
        'txtNovaSenha
        '
        Me.txtNovaSenha.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNovaSenha.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtNovaSenha.Location = New System.Drawing.Point(141, 86)
        Me.txtNovaSenha.MaxLength = 100
        Me.txtNovaSenha.Name = "txtNovaSenha"
        Me.txtNovaSenha.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtNovaSenha.Size = New System.Drawing.Size(137, 27)
        Me.txtNovaSenha.TabIndex = 1
        '
        'btn_Cancelar
        '
        Me.btn_Cancelar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btn_Cancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_Cancelar.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Cancelar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.btn_Cancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_Cancelar.Location = New System.Drawing.Point(111, 171)
        Me.btn_Cancelar.Name = "btn_Cancelar"
        Me.btn_Cancelar.Size = New System.Drawing.Size(94, 30)
        Me.btn_Cancelar.TabIndex = 3
        Me.btn_Cancelar.Text = "Cancelar"
        Me.btn_Cancelar.UseVisualStyleBackColor = True
        '
        'rot_loginsistema
        '
        Me.rot_loginsistema.AutoSize = True
        Me.rot_loginsistema.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rot_loginsistema.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.rot_loginsistema.Location = New System.Drawing.Point(103, 11)
        Me.rot_loginsistema.Name = "rot_loginsistema"
        Me.rot_loginsistema.Size = New System.Drawing.Size(147, 25)
        Me.rot_loginsistema.TabIndex = 22
        Me.rot_loginsistema.Text = "Alterar Senha "
        '
        'btnsenha
        '
        Me.btnsenha.Enabled = False
        Me.btnsenha.FlatAppearance.BorderSize = 0
        Me.btnsenha.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ActiveCaption
        Me.btnsenha.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.btnsenha.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnsenha.Image = CType(resources.GetObject("btnsenha.Image"), System.Drawing.Image)
        Me.btnsenha.Location = New System.Drawing.Point(71, 9)
        Me.btnsenha.Name = "btnsenha"
        Me.btnsenha.Size = New System.Drawing.Size(30, 29)
        Me.btnsenha.TabIndex = 23
        Me.btnsenha.TabStop = False
        Me.btnsenha.UseVisualStyleBackColor = True
        '
        'frmAlteraSenha
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(316, 212)
        Me.Controls.Add(Me.txtConfirmacao)
        Me.Controls.Add(Me.txtSenhaAtual)
        Me.Controls.Add(Me.txtNovaSenha)
        Me.Controls.Add(Me.btnsenha)
        Me.Controls.Add(Me.rot_loginsistema)
        Me.Controls.Add(Me.rot_Confsenha)
        Me.Controls.Add(Me.lblUsuário)
        Me.Controls.Add(Me.lblsenha)
        Me.Controls.Add(Me.btnGravar)
        Me.Controls.Add(Me.btn_Cancelar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAlteraSenha"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Alterar Senha | Client"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rot_Confsenha As System.Windows.Forms.Label
    Friend WithEvents txtConfirmacao As System.Windows.Forms.TextBox
    Friend WithEvents lblUsuário As System.Windows.Forms.Label
    Friend WithEvents lblsenha As System.Windows.Forms.Label
    Friend WithEvents txtSenhaAtual As System.Windows.Forms.TextBox
    Friend WithEvents btnGravar As System.Windows.Forms.Button
    Friend WithEvents txtNovaSenha As System.Windows.Forms.TextBox
    Friend WithEvents btn_Cancelar As System.Windows.Forms.Button
    Friend WithEvents rot_loginsistema As System.Windows.Forms.Label
    Friend WithEvents btnsenha As System.Windows.Forms.Button
End Class
